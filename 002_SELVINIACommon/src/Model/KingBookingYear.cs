/*
 * Names one booking year by code, with its start and end dates kept as strings.
 */
using SELVINIA.Common.Model;
using SELVINIA.DAL;
using SELVINIA.Helpers;

namespace SELVINIA.Common.Model
{
    public class KingBookingYear
    {
        public string Code { get; set; }
        public string StartDate { get; set; }
        public string EndDate { get; set; }
    }
}
