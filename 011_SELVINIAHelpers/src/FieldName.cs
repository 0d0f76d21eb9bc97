/*
 * Holds a fixed table of editable fields for two kinds, "invoice" and "splitrow", each entry
 * pairing the stored field ID with the Dutch label shown to users. GetListOfNames looks up one
 * kind's fields in that table. GetFieldName builds on it to turn a stored property name into a
 * label, optionally prefixed with the kind. Lookups of both kind and field ID are exact and
 * case-sensitive.
 */
using System.Collections.Generic;
using System.Linq;

namespace SELVINIA.Helpers
{
    /// <summary>
    /// The invoice and split-row fields an approver may be allowed to edit. FieldID is the
    /// property (or grid column) name, as stored in the rights JSON; NameForUser is shown.
    /// </summary>
    public static class FieldName
    {
        public class Field
        {
            public string FieldID { get; set; }
            public string NameForUser { get; set; }
        }

        /// <summary>
        /// Keyed by kind with the default, case-sensitive string comparer, so "Invoice" finds
        /// nothing. Each array's order is the order callers receive the fields in.
        /// </summary>
        private static readonly Dictionary<string, Field[]> Fields = new Dictionary<string, Field[]>
        {
            ["invoice"] = new[]
            {
                new Field { FieldID = "MatchNumberType", NameForUser = "Koppelen op" },
                new Field { FieldID = "VATNumber", NameForUser = "BTW-nummer" },
                new Field { FieldID = "CreditorNumber", NameForUser = "Crediteur" },
                new Field { FieldID = "ExternalCustomerID", NameForUser = "Klantnummer" },
                new Field { FieldID = "ExternalInvoiceID", NameForUser = "Factuurnummer" },
                new Field { FieldID = "JournalrowReferenceNumber", NameForUser = "Referentienummer" },
                new Field { FieldID = "InvoiceDate", NameForUser = "Factuurdatum" },
                new Field { FieldID = "InvoiceBookingDate", NameForUser = "Boekdatum" },
                new Field { FieldID = "InvoiceCostBookingDate", NameForUser = "Kostendatum" },
                new Field { FieldID = "InvoiceDueDate", NameForUser = "Vervaldatum" },
                new Field { FieldID = "InvoiceDescription", NameForUser = "Omschrijving" },
                new Field { FieldID = "JournalRowDescription", NameForUser = "Journaalpost omschrijving" },
                new Field { FieldID = "PaymentDescription", NameForUser = "Betalingskenmerk" },
                new Field { FieldID = "CurrencyCode", NameForUser = "Valuta" },
                new Field { FieldID = "InvoiceTotal", NameForUser = "Factuurtotaal" },
                new Field { FieldID = "KingVATCode", NameForUser = "BTW-code" },
                new Field { FieldID = "InvoiceVATTotal", NameForUser = "BTW-bedrag" },
                new Field { FieldID = "LedgerNumber", NameForUser = "Tegenrekening" },
                new Field { FieldID = "PaymentConditionType", NameForUser = "Betalingsconditie" }
            },
            ["splitrow"] = new[]
            {
                new Field { FieldID = "LineType", NameForUser = "Kostensoort" },
                new Field { FieldID = "LineText", NameForUser = "Tekstkenmerk" },
                new Field { FieldID = "LineTotal", NameForUser = "Regelbedrag" },
                new Field { FieldID = "LineVATTarriff", NameForUser = "BTW tarief" },
                new Field { FieldID = "LineVATTotal", NameForUser = "BTW bedrag" },
                new Field { FieldID = "LineLedgerNumber", NameForUser = "Tegenrekening" },
                new Field { FieldID = "LineDepartment", NameForUser = "Afdeling" },
                new Field { FieldID = "LineWarehouseValue", NameForUser = "Magazijnwaarde" },
                new Field { FieldID = "ProjectCode", NameForUser = "Projectnr" },
                new Field { FieldID = "SubProjectCode", NameForUser = "Subprojectnr" }
            }
        };

        /// <summary>
        /// The fields of one kind: "invoice" or "splitrow".
        /// </summary>
        public static IEnumerable<Field> GetListOfNames(string kind)
        {
            // A kind that is not a key gives an empty sequence rather than an error, but a null
            // kind makes TryGetValue throw ArgumentNullException.
            return Fields.TryGetValue(kind, out var fields) ? fields : Enumerable.Empty<Field>();
        }

        /// <summary>
        /// The name shown for a field; the field's own name when it is not in the list. With
        /// withKind the kind goes before it ("Factuur: ..." or "Verdeelregel: ...").
        /// </summary>
        public static string GetFieldName(string propertyName, string kind, bool withKind)
        {
            // FieldID is compared with ==, so the match is exact. Example: ("LineTotal",
            // "splitrow") gives "Regelbedrag", while ("LineTotal", "invoice") finds nothing in the
            // invoice list and gives "LineTotal" itself.
            string name = GetListOfNames(kind).FirstOrDefault(x => x.FieldID == propertyName)?.NameForUser ?? propertyName;
            if (!withKind)
                return name;
            // Any kind other than "splitrow", even one that is not in the table, gets the
            // "Factuur: " prefix. For example, ("LineTotal", "splitrow", true) gives
            // "Verdeelregel: Regelbedrag".
            return (kind == "splitrow" ? "Verdeelregel: " : "Factuur: ") + name;
        }
    }
}
