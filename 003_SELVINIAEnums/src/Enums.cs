/*
 * Defines the program's shared enumerations, nested in one container class: status codes for
 * approvals and invoices, database and product kinds, import process kinds, King job types, match
 * number kinds and project reference fields. System.ComponentModel supplies the Description
 * attribute that attaches Dutch text to each King job type.
 */
using System.ComponentModel;

namespace SELVINIA.Enums
{
    /// <summary>
    /// The namespace and the class share the name Enums, so a full reference reads
    /// SELVINIA.Enums.Enums.ApproveInvoiceStatus.
    /// </summary>
    public class Enums
    {
        /// <summary>
        /// Values are explicit and not contiguous (4 and 7 to 49 unused), so stored numbers must
        /// never be renumbered. Wachten, Geblokkeerd and Wachten_op_meerdere_goedkeuringen are the
        /// data layer's names of a row waiting for its approver, a rejected row and an invoice
        /// in process, so they share those numbers; the first names stay the ones shown.
        /// </summary>
        public enum ApproveInvoiceStatus
        {
            Nieuw = 0,
            Goedgekeurd = 1,
            Afgekeurd = 2,
            Verlopen = 3,
            In_proces = 5,
            Afgerond = 6,
            Geblokkeerd = Afgekeurd,
            Wachten = Nieuw,
            Wachten_op_meerdere_goedkeuringen = In_proces,
            Verwerkt = 50,
            Geannuleerd = 99
        }

        /// <summary>
        /// Numbered implicitly from 0 (SQLCeCompact 0, SQLServer 1, Access 2), so reordering the
        /// members changes their numbers.
        /// </summary>
        public enum DatabaseType
        {
            SQLCeCompact,
            SQLServer,
            Access
        }

        public enum SELVINIAType
        {
            SU,
            MU,
            Simple
        }

        /// <summary>
        /// Numbers are explicit and skip 10, 13 and 25; casting one of those to this type gives a
        /// value that matches no name.
        /// </summary>
        public enum ImportProcessType
        {
            ImportInvoice = 1, 
            ApproveInvoice = 2,
            ValidateZENNEDEXInvoice = 3,
            ImportSalesInvoice = 4,
            ShowWorkflowInvoice = 5,
            ImportUBLInvoice = 6,
            ImportUBLSalesInvoice = 7,
            EditWorkflowInvoice = 8,
            ChangeDocumentType = 9,
            Customers = 11,
            DeleteOPForBSInvoices = 12,
            ExpenseClaim = 14,
            GMB = 15,
            GMBSkipBarcode = 16,
            IMPORT_PURCHASE_ORDER = 17,
            IMPORT_PURCHASE_RETURN = 18,
            ImportSplitFacturen = 19,
            KINGIMPORT = 20,
            MakeCreditInvoice = 21,
            MakeCreditLedger = 22,
            MatchWithoutExcel = 23,
            Nieuwe_Verkoop = 24,
            Rekendebiteuren = 26,
            SalesInvoiceProduction = 27,
            SalesInvoiceToStockCompanyAdditionalData = 28,
            SalesProcessFromCSV = 29,
            SalesProcessFromFile = 30,
            UBLToKing = 31,
            UBLToKingCombined = 32,
            WithoutInvoice = 33,
            prestashop_customers = 34
        }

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
            /// <summary>
            /// The members above take 0 to 7 implicitly, so 8 continues that run; inserting a
            /// member above would push TijdelijkeFactuur to 8 and make it collide with
            /// Gearchiveerd.
            /// </summary>
            Gearchiveerd = 8,
            Verwijderen = 9,
            Mislukt = 10,
            Concern = 11,
            Geannuleerd = 99
        }

        public enum KingJobType
        {
            /// <summary>
            /// The Description text is only reachable through DescriptionAttribute by reflection;
            /// ToString still returns the member name, such as Archive.
            /// </summary>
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
        /// Starts at 1, so default(MatchNumberType) is 0 and matches no member.
        /// </summary>
        public enum MatchNumberType
        {
            Btw = 1,
            Kvk = 2,
            IBAN = 3,
            Invoice = 4
        }

        public enum ProjectReferenceField
        {
            CreditorNumber = 0,
            MutationNumber = 1,
            ProjectCode = 2,
            FactuurNummer = 3
        }
    }
}
