namespace SELVINIA.Common.Model
{
    /// <summary>
    /// One column of a supplier's item table: its id (column name or position), what it holds and
    /// its value or caption.
    /// </summary>
    public class SplitRowColumn
    {
        public string Id { get; set; }
        public ColumnType Type { get; set; }
        public string Value { get; set; }
    }
}
