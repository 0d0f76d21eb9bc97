// Stands in for iText 7 kernel: iText.Kernel.PdfException, thrown for a PDF that cannot be read.
using System;

namespace iText.Kernel
{
    public class PdfException : Exception
    {
        public PdfException(string message) : base(message) { }

        public PdfException(string message, Exception innerException) : base(message, innerException) { }
    }
}
