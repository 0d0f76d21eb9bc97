/*
 * Holds one approver-to-group link as three integer IDs, with no behavior.
 */
namespace SELVINIA.Common.Model
{
    public class WorkflowApproverGroupMatch
    {
        #region Properties

        public int ID { get; set; }
        public int ApproverID { get; set; }
        public int ApproverGroupID { get; set; }

        #endregion
    }
}
