/*
 * Plain data holder for a King job: number, description, import type, whether to keep a job log,
 * and the data, log and error file names; no property raises change notification.
 */
using SELVINIA.DAL;
using SELVINIA.Helpers;

namespace SELVINIA.Common.Model
{
    public class KingJob : ObjectBase
    {
        public string Jobnumber { get; set; }
        public string Description { get; set; }
        public string ImportType { get; set; }
        public bool MakeJoblog { get; set; }
        public string Filename { get; set; }
        public string LogFilename { get; set; }
        public string ErrorFilename { get; set; }
        public string combined { get; set; }
    }
}
