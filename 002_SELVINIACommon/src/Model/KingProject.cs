namespace SELVINIA.Common.Model
{
    /// <summary>
    /// A project of the accounting package.
    /// </summary>
    public class KingProject
    {
        public string ProjectCode { get; set; }
        public string ProjectDescription { get; set; }
    }

    /// <summary>
    /// A subproject of a project.
    /// </summary>
    public class KingSubProject
    {
        public string ProjectCode { get; set; }
        public string SubProjectCode { get; set; }
        public string SubProjectDescription { get; set; }
    }

    /// <summary>
    /// A project tariff with its percentage.
    /// </summary>
    public class KingProjectTariff
    {
        public string TariffCode { get; set; }
        public decimal TariffPercentage { get; set; }
        public string TariffDescription { get; set; }
    }
}
