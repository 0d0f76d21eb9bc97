using System.Reflection;
using SELVINIA.AnalyzePDF;
using Xunit;

namespace SELVINIA.Tests.AnalyzePDF
{
    /// <summary>
    /// The text lines of a PDF, read by the DevExpress processor or, when that fails, by iText.
    /// </summary>
    public class InvoiceLinesTests : AnalyzeFiles
    {
        [Fact]
        public void ThePdfsLinesAreGivenPageAfterPage()
        {
            string pdf = Pdf(new[] { "Leverancier BV", "Factuurnummer: 240457" }, new[] { "Totaal 121,00" });

            Assert.Equal(new[] { "Leverancier BV", "Factuurnummer: 240457", "Totaal 121,00" }, Analyze.GetInvoiceLines(pdf));
        }

        // Both stand-ins read through PdfPig, so the first reader cannot fail on a file the second
        // reads; the second reader is called here as GetInvoiceLines calls it when the first fails.
        [Fact]
        public void TheSecondReaderAlsoGivesEveryPagesLines()
        {
            string pdf = Pdf(new[] { "Leverancier BV", "Factuurnummer: 240457" }, new[] { "Totaal 121,00" });

            var lines = typeof(Analyze).GetMethod("GetInvoiceLinesWithIText", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { pdf });

            Assert.Equal(new[] { "Leverancier BV", "Factuurnummer: 240457", "Totaal 121,00" }, lines);
        }

        [Fact]
        public void AFileNeitherReaderCanReadIsReportedAsAnUnreadablePdf()
        {
            string file = Write("scan.pdf", System.Text.Encoding.ASCII.GetBytes("geen pdf"));

            Assert.Equal("Het PDF bestand is niet leesbaar", Assert.Throws<iText.Kernel.PdfException>(() => Analyze.GetInvoiceLines(file)).Message);
        }
    }
}
