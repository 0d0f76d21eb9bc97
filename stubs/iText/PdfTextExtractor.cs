// Stands in for iText 7 kernel: iText.Kernel.Pdf.Canvas.Parser PdfTextExtractor and
// .Listener LocationTextExtractionStrategy, the page text as lines in reading order, from PdfPig's words.
using System;
using System.Collections.Generic;
using System.Linq;
using iText.Kernel.Pdf.Canvas.Parser.Listener;

namespace iText.Kernel.Pdf.Canvas.Parser
{
    public static class PdfTextExtractor
    {
        public static string GetTextFromPage(PdfPage page, LocationTextExtractionStrategy strategy)
        {
            return PdfDocument.Read(() => strategy.GetResultantText(page));
        }
    }
}

namespace iText.Kernel.Pdf.Canvas.Parser.Listener
{
    public class LocationTextExtractionStrategy
    {
        // Words whose baselines lie within half a word height of a line's first word share that
        // line; lines run top to bottom, words left to right, joined by a space; lines by "\n".
        internal string GetResultantText(PdfPage page)
        {
            var lines = new List<List<UglyToad.PdfPig.Content.Word>>();
            foreach (var word in page.Page.GetWords().OrderByDescending(w => w.Letters[0].StartBaseLine.Y))
            {
                var line = lines.LastOrDefault();
                if (line == null || Math.Abs(line[0].Letters[0].StartBaseLine.Y - word.Letters[0].StartBaseLine.Y) > Math.Max(line[0].BoundingBox.Height, word.BoundingBox.Height) / 2)
                {
                    lines.Add(line = new List<UglyToad.PdfPig.Content.Word>());
                }
                line.Add(word);
            }
            return string.Join("\n", lines.Select(l => string.Join(" ", l.OrderBy(w => w.BoundingBox.Left).Select(w => w.Text))));
        }
    }
}
