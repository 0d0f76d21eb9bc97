using System;
using System.Diagnostics;
using System.Globalization;
using System.Linq;

namespace SELVINIA.Helpers
{
    public static class CleanUp
    {
        /// <summary>
        /// Reads an amount as written on Dutch and foreign invoices: "1.234,56", "1,234.56",
        /// "1234,56", "21,00", "€ 12,50", "12,50-" or "12,50cr" (credit, negative). With both
        /// separators the last one is the decimal separator; a single comma is decimal; a single
        /// dot is a thousands separator only when exactly three digits follow it ("1.234").
        /// Empty, missing or unreadable text gives 0.
        /// </summary>
        public static decimal ConvertToCurrency(this string value)
        {
            if (string.IsNullOrWhiteSpace(value))
                return 0;

            string text = value.Trim().Replace("€", "").Replace("EUR", "").Replace(" ", "");
            bool negative = false;
            if (text.EndsWith("cr", StringComparison.OrdinalIgnoreCase))
            {
                negative = true;
                text = text.Substring(0, text.Length - 2);
            }
            if (text.EndsWith("-") || text.StartsWith("-"))
            {
                negative = true;
                text = text.Trim('-');
            }

            int lastComma = text.LastIndexOf(',');
            int lastDot = text.LastIndexOf('.');
            char decimalSeparator;
            if (lastComma >= 0 && lastDot >= 0)
                decimalSeparator = lastComma > lastDot ? ',' : '.';
            else if (lastComma >= 0)
                decimalSeparator = text.Count(c => c == ',') > 1 ? '\0' : ',';
            else if (lastDot >= 0)
                decimalSeparator = text.Count(c => c == '.') > 1 || text.Length - lastDot - 1 == 3 ? '\0' : '.';
            else
                decimalSeparator = '\0';

            string digits = decimalSeparator == '\0'
                ? text.Replace(",", "").Replace(".", "")
                : text.Replace(decimalSeparator == ',' ? "." : ",", "").Replace(decimalSeparator, '.');

            if (!decimal.TryParse(digits, NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, out decimal result))
                return 0;
            return negative ? -result : result;
        }

        /// <summary>
        /// Closes the Adobe Reader windows that were opened after this program started (the
        /// invoices shown on the second screen), so their files are no longer locked. Readers
        /// the user had open before are left alone.
        /// </summary>
        public static void ReleaseFromAdobe()
        {
            DateTime started = Process.GetCurrentProcess().StartTime;
            foreach (var name in new[] { "AcroRd32", "Acrobat", "AcroCEF" })
            {
                foreach (var process in Process.GetProcessesByName(name))
                {
                    try
                    {
                        if (process.StartTime >= started)
                            process.Kill();
                    }
                    catch (Exception)
                    {
                        // The reader may already have closed, or belong to another user.
                    }
                }
            }
        }
    }
}
