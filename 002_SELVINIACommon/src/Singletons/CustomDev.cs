using System;
using SELVINIA.DAL;

namespace SELVINIA.Common.Singletons
{
    /// <summary>
    /// Which custom development the licence switched on, from the extra functionality code that
    /// the licence check stores with the configurations. A code starts with the name of its
    /// development, e.g. "Jaguar_2013_19_04".
    /// </summary>
    public class CustomDev
    {
        private static bool IsActive(string name)
        {
            string code = KingConfigDAL.GetExtraFunctionalityCode();
            return code != null && code.StartsWith(name + "_", StringComparison.OrdinalIgnoreCase);
        }

        public bool IsDalvotorCustomDevActive()
        {
            return IsActive("Dalvotor");
        }

        public bool IsPrideVikCustomDevActive()
        {
            return IsActive("PrideVik");
        }

        public bool IsJaguarCustomDevActive()
        {
            return IsActive("Jaguar");
        }
    }
}
