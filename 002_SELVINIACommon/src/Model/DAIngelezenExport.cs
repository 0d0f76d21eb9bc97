namespace SELVINIA.Common.Model
{
    /// <summary>
    /// A digital archive document found in the accounting package: its number, file and external
    /// ID.
    /// </summary>
    public class DAIngelezenExport
    {
        public string DAIngelezen { get; set; }
        public string KingPDFLocation { get; set; }
        public string DAExternID { get; set; }
    }
}
