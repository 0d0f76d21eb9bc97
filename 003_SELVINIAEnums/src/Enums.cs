using System.ComponentModel;

namespace SELVINIA.Enums
{
    /// <summary>
    /// Container class only groups the nested enums; callers reach them as Enums.X.
    /// </summary>
    public class Enums
    {
        /// <summary>
        /// Values are explicit and not contiguous (4 and 7 to 49 unused), so stored numbers must
        /// never be renumbered.
        /// </summary>
        public enum ApproveInvoiceStatus
        {
            Nieuw = 0,
            Goedgekeurd = 1,
            Afgekeurd = 2,
            Verlopen = 3,
            In_proces = 5,
            Afgerond = 6,
            Verwerkt = 50,
            Geannuleerd = 99
        }

        public enum DatabaseType
        {
            SQLCeCompact,
            SQLServer
        }

        public enum SELVINIAType
        {
            SU,
            MU
        }

        public enum ImportProcessType
        {
            ImportInvoice = 1, 
            ApproveInvoice = 2,
            ValidateZENNEDEXInvoice = 3,
            ImportSalesInvoice = 4,
            ShowWorkflowInvoice = 5,
            ImportUBLInvoice = 6,
            ImportUBLSalesInvoice = 7,
            EditWorkflowInvoice = 8
        }

        /// <summary>
        /// Members before Geannuleerd take implicit values 0 to 7 by position, so inserting a
        /// member shifts every later stored value; Geannuleerd stays 99.
        /// </summary>
        public enum InvoiceStatus
        {
            Geimporteerd,
            Ingelezen,
            Bewerkt,
            Goedgekeurd,            
            Geexporteerd,
            Valideren,
            GedeblokkeerdInKing,
            TijdelijkeFactuur,
            Geannuleerd = 99
        }

        /// <summary>
        /// Description text is the readable name per job type; member order fixes the implicit
        /// numbers 0 to 5.
        /// </summary>
        public enum KingJobType
        {
            [Description("digitaal archiefstukken")]
            Archive,
            [Description("journaal")]
            Journal,
            [Description("crediteuren")]
            Creditor,
            [Description("debiteuren")]
            Debtor,
            [Description("grootboekrekeningen")]
            Ledger,
            [Description("projectmutaties")]
            ProjectMutation
        }

        /// <summary>
        /// Starts at 1, so a default 0 matches no member.
        /// </summary>
        public enum MatchNumberType
        {
            Btw = 1,
            Kvk = 2,
            IBAN = 3
        }

        public enum ProjectReferenceField
        {
            CreditorNumber = 0,
            MutationNumber = 1,
            ProjectCode = 2
        }
    }
}
