// Stands in for iText 7 kernel: iText.Kernel.Pdf PdfReader, PdfDocument and PdfPage, read by PdfPig.
using System;
using System.IO;

namespace iText.Kernel.Pdf
{
    public class PdfReader
    {
        internal readonly byte[] Bytes;

        // A missing file throws here, as iText's reader does; parsing waits for PdfDocument.
        public PdfReader(string filename)
        {
            Bytes = File.ReadAllBytes(filename);
        }
    }

    public class PdfDocument : IDisposable
    {
        private readonly UglyToad.PdfPig.PdfDocument document;

        public PdfDocument(PdfReader reader)
        {
            document = Read(() => UglyToad.PdfPig.PdfDocument.Open(reader.Bytes));
        }

        public int GetNumberOfPages() => Read(() => document.NumberOfPages);

        // Pages count from 1, as in iText.
        public PdfPage GetPage(int pageNum) => new PdfPage(Read(() => document.GetPage(pageNum)));

        public void Dispose() => document.Dispose();

        // Any parse failure of PdfPig surfaces as iText's PdfException.
        internal static T Read<T>(Func<T> read)
        {
            try
            {
                return read();
            }
            catch (Exception ex) when (!(ex is PdfException))
            {
                throw new PdfException(ex.Message, ex);
            }
        }
    }

    public class PdfPage
    {
        internal readonly UglyToad.PdfPig.Content.Page Page;

        internal PdfPage(UglyToad.PdfPig.Content.Page page)
        {
            Page = page;
        }
    }
}
