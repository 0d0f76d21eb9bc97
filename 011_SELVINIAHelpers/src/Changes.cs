namespace SELVINIA.Helpers
{
    /// <summary>
    /// One field changed by an approver; kept as JSON on the invoice or split row.
    /// </summary>
    public class Changes
    {
        public string PropertyName { get; set; }
        public string OldValue { get; set; }
        public string NewValue { get; set; }
        public string ApproverName { get; set; }
    }
}
