using SELVINIA.Helpers;

namespace SELVINIA.Common.Model
{
    /// <summary>
    /// One row of a supplier's item table (Excel or UBL): its cells as columns. The first row read
    /// from a sheet holds the column names.
    /// </summary>
    public class SplitRowConfigSettings
    {
        public FullyObservableCollection<SplitRowColumn> Columns { get; set; }
    }
}
