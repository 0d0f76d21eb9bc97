// Stand-in for DevExpress DevExpress.Pdf (called members only): PdfDocumentProcessor, reading the document with PdfPig.
// Text gives the words of each page as lines in reading order (top to bottom, left to right), lines and pages
// separated by CRLF. PdfPig cannot render pages, so CreateBitmap gives a blank white bitmap of the page's proportions in
// place of the rendered page.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using UglyToad.PdfPig.Content;

namespace DevExpress.Pdf
{
    public class PdfDocumentProcessor : IDisposable
    {
        private byte[] bytes;
        private UglyToad.PdfPig.PdfDocument document;

        // Kept only: no page images are cached here.
        public int ImageCacheSize { get; set; }

        public string Text => string.Join("\r\n", Document.GetPages().Select(PageText));

        private UglyToad.PdfPig.PdfDocument Document => document ?? throw NotLoaded();

        // A file that is no PDF throws here.
        public void LoadDocument(string path) => Load(File.ReadAllBytes(path));

        // Reads the stream from its position to its end; the stream stays open.
        public void LoadDocument(Stream stream)
        {
            using (var copy = new MemoryStream())
            {
                stream.CopyTo(copy);
                Load(copy.ToArray());
            }
        }

        // Writes the loaded document as it was read.
        public void SaveDocument(string path) => File.WriteAllBytes(path, bytes ?? throw NotLoaded());

        // pageNumber counts from 1; largestEdgeLength is the pixel length of the page's longer side.
        public Bitmap CreateBitmap(int pageNumber, int largestEdgeLength)
        {
            var page = Document.GetPage(pageNumber);
            var scale = largestEdgeLength / Math.Max(page.Width, page.Height);
            var bitmap = new Bitmap(Math.Max(1, (int)Math.Round(page.Width * scale)), Math.Max(1, (int)Math.Round(page.Height * scale)));
            using (var graphics = Graphics.FromImage(bitmap))
            {
                graphics.Clear(Color.White);
            }
            return bitmap;
        }

        public void Dispose()
        {
            document?.Dispose();
            document = null;
        }

        private static InvalidOperationException NotLoaded() => new InvalidOperationException("No document is loaded.");

        private void Load(byte[] content)
        {
            var opened = UglyToad.PdfPig.PdfDocument.Open(content);
            Dispose();
            document = opened;
            bytes = content;
        }

        // Words whose baselines lie within half a word's height of a line's first word belong to that line.
        private static string PageText(Page page)
        {
            var lines = new List<List<Word>>();
            foreach (var word in page.GetWords().OrderByDescending(Baseline))
            {
                var line = lines.LastOrDefault();
                if (line == null || Math.Abs(Baseline(line[0]) - Baseline(word)) > Math.Max(line[0].BoundingBox.Height, word.BoundingBox.Height) / 2)
                {
                    lines.Add(line = new List<Word>());
                }
                line.Add(word);
            }
            return string.Join("\r\n", lines.Select(l => string.Join(" ", l.OrderBy(w => w.BoundingBox.Left).Select(w => w.Text))));
        }

        private static double Baseline(Word word) => word.Letters[0].StartBaseLine.Y;
    }
}
