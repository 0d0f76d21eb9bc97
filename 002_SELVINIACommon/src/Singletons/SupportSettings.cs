using SELVINIA.DAL;

namespace SELVINIA.Common.Singletons
{
    /// <summary>
    /// Support settings kept with the configurations rather than in the user's settings.
    /// </summary>
    public static class SupportSettings
    {
        /// <summary>
        /// Whether logs and crash reports must leave out invoice and company data.
        /// </summary>
        public static bool AnonimizeLogging()
        {
            return KingConfigDAL.GetAnonimizeLogging();
        }
    }
}
