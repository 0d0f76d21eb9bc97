namespace SELVINIA.DAL.Properties
{
    /// <summary>
    /// Strongly typed access to the resources of this assembly (Resources.resx).
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("SELVINIA.DAL.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        /// <summary>
        /// The script that creates the application database (Properties/createdb.sql).
        /// </summary>
        internal static string createdb
        {
            get { return ResourceManager.GetString("createdb"); }
        }
    }
}
