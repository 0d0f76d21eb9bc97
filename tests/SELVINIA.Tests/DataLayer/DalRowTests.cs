/*
 * Round-trip tests for KeywordDAL and InvoiceDAL working directly on a fresh test database built
 * before each test. One test takes a keyword through save, lookup by administration code, creditor
 * type and keyword type, update and delete. The other test locks an invoice for a user ID,
 * releases the lock and deletes the invoice. The DAL reads return lists, so a missing row shows up
 * as an empty list.
 */
using System.Linq;
using SELVINIA.DAL;
using Xunit;

namespace SELVINIA.Tests.DataLayer
{
    /// <summary>
    /// Rows saved, read back, changed and removed through the data layer's own classes.
    /// </summary>
    public class DalRowTests
    {
        public DalRowTests()
        {
            TestDatabase.Create();
        }

        /// <summary>
        /// Every string column is given a value, empty where the test does not care.
        /// </summary>
        private static InvoiceDAL NewInvoice()
        {
            return new InvoiceDAL
            {
                CreditorNumber = "1001", CustomerName = "Leverancier BV", ExternalCustomerID = "K12", ExternalInvoiceID = "F2024-1",
                InvoiceDescription = "", JournalRowDescription = "", PaymentDescription = "", PDFLocation = "/scan/f1.pdf", VATNumber = "",
                CustomXMLLocation = "", BlockInKingComments = "", ItemNumber = "", JournalrowReferenceNumber = "", ProcessorQuestion = "",
                KingConfigID = 1, InvoiceType = "INKOOP", InvoiceTotal = 121.00m, InvoiceVATTotal = 21.00m
            };
        }

        [Fact]
        public void AKeywordIsSavedFoundChangedAndDeleted()
        {
            var keyword = new KeywordDAL
            {
                AdministratieCode = "TEST", CreditorType = "CRED", KeywordType = "INVOICE", FilterType = "EXACT", Keyword = "huur kantoor",
                CreditorNumber = "1001", LedgerNumber = "4100", JournalRowDescription = new string('x', 60)
            };

            keyword.ID = KeywordDAL.SaveKeyword(keyword);
            var stored = KeywordDAL.GetKeywordsByAdministratieCode("TEST", "CRED", "INVOICE").Single();
            Assert.Equal("huur kantoor", stored.Keyword);
            // A 60-character journal row description comes back as 50 characters, so the save cuts
            // it to that length.
            Assert.Equal(50, stored.JournalRowDescription.Length);

            keyword.LedgerNumber = "4200";
            // UpdateKeyword returns the keyword's ID.
            Assert.Equal(keyword.ID, KeywordDAL.UpdateKeyword(keyword));
            Assert.Equal("4200", KeywordDAL.GetKeywordsByAdministratieCode("TEST", "CRED", "INVOICE").Single().LedgerNumber);

            Assert.True(KeywordDAL.DeleteKeyword(keyword.ID));
            // A second delete of the same ID returns false, because no row is left to remove.
            Assert.False(KeywordDAL.DeleteKeyword(keyword.ID));
            Assert.Empty(KeywordDAL.GetKeywordsByAdministratieCode("TEST", "CRED", "INVOICE"));
        }

        [Fact]
        public void AnInvoiceIsMarkedInUseByTheRawStatementAndReleased()
        {
            long id = InvoiceDAL.SaveInvoice(NewInvoice());

            // Locks the invoice for user 7; the in-use list then holds only this invoice, with 7
            // in isUsedByID.
            InvoiceDAL.UpdateInvoiceInUseStatus(id, true, 7);
            var inUse = InvoiceDAL.GetInUseInvoiceIDList().Single();
            Assert.Equal(id, inUse.ID);
            Assert.Equal(7, inUse.isUsedByID);

            InvoiceDAL.UpdateInvoiceInUseStatus(id, false, 0);
            Assert.Empty(InvoiceDAL.GetInUseInvoiceIDList());
            // Releasing the lock leaves the invoice's data, here the total of 121.00, unchanged.
            Assert.Equal(121.00m, InvoiceDAL.GetInvoiceByID(id).Single().InvoiceTotal);

            Assert.True(InvoiceDAL.DeleteInvoiceByID(id));
            Assert.Empty(InvoiceDAL.GetInvoiceByID(id));
        }
    }
}
