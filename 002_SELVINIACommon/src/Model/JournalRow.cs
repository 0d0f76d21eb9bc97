/*
 * Plain data holder for one journal row; value is nullable, so a row may carry no amount at all.
 */
using SELVINIA.Helpers;
using SELVINIA.DAL;

namespace SELVINIA.Common.Model
{
    public class JournalRow : ObjectBase
    {
        public string reference { get; set; }
        public decimal? value { get; set; }
        public string combined { get; set; }
        public string iscreditboeking { get; set; }
        public string rksinvoer { get; set; }
        public string remaining { get; set; }
    }
}
