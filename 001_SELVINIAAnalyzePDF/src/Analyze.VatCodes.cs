/*
 * For each VAT rate that matches InvoiceVATHigh or InvoiceVATLow, works out candidate VAT amounts
 * from scanned amounts and passes each one to DecimalListContainsVATTotal, which updates the
 * invoice passed by reference. Candidates come from the stated total, from an optional check
 * total, and from each distinct nonzero value in FoundDecimalsList. Each found value is tried both
 * as a VAT-inclusive and as a VAT-exclusive amount. A band of rates 0.01 around the nominal rate
 * absorbs rounding done on the source document.
 */
using System;
using SELVINIA.Common.Model;
using System.Collections.Generic;
using System.Linq;
using SELVINIA.Enums;
using SELVINIA.Helpers;
using SELVINIA.AnalyzePDF;

namespace SELVINIA.AnalyzePDF
{
    /// <summary>
    /// Class to analyze the scanned results and determine the invoice
    /// </summary>
    public static partial class Analyze
    {
        #region ProcessKingVatCodes
        /// <summary>
        /// A vattotalcheck of zero means there is no check total. blnFoundInvoiceTotalText is
        /// passed on for the total and found-value candidates but not for the check total.
        /// </summary>
        private static void ProcessKingVatCodes(List<KingVATCode> kingvatcodes, decimal total, decimal vattotalcheck, bool blnFoundInvoiceTotalText, ref Invoice invoice)
        {
            // Avoid edge cases where only highest and 0% are relvant (e.g. python PDF files)
            // Decided to drop the 0% all together, in both cases
            foreach (KingVATCode k in kingvatcodes.Where(x => x.vatpercentage == InvoiceVATHigh || x.vatpercentage == InvoiceVATLow))
            {
                // The NVT code and 0% rates are skipped because they yield no VAT amount to match.
                if (k.vatcode != "NVT" && k.vatpercentage != 0)
                {
                    // VAT share of an inclusive total is total / (100 + p) * p, so 121 at 21%
                    // gives 121 / 121 * 21 = 21.00.
                    decimal vattotal = decimal.Round(total / (100 + k.vatpercentage) * k.vatpercentage, 2, MidpointRounding.AwayFromZero);
                    DecimalListContainsVATTotal(ref invoice, total, k.vatpercentage, vattotal, k.vatcode, blnFoundInvoiceTotalText);

                    if (vattotalcheck != 0)
                    {
                        // Computes the same share as gross minus net for the check total, and
                        // always passes false as the found-text flag.
                        decimal vattotalchecked = decimal.Round((vattotalcheck - (vattotalcheck / (100 + k.vatpercentage) * 100)), 2, MidpointRounding.AwayFromZero);
                        DecimalListContainsVATTotal(ref invoice, vattotalcheck, k.vatpercentage, vattotalchecked, k.vatcode, false);
                    }
                    // Distinct tests each value only once per rate.
                    foreach (decimal d in FoundDecimalsList.Distinct())
                    {
                        if (d != 0)
                        {
                            // Treats d as a VAT-inclusive amount.
                            decimal vatexclcheck = decimal.Round(d - d / (100 + k.vatpercentage) * 100, 2, MidpointRounding.AwayFromZero);
                            DecimalListContainsVATTotal(ref invoice, d, k.vatpercentage, vatexclcheck, k.vatcode, blnFoundInvoiceTotalText);



                            // Rates 0.01 below and above the nominal rate bound a band of VAT
                            // amounts. For d = 121 at 21%, the bounds are 20.99 and 21.01.
                            vatexclcheck = decimal.Round(d - d / (100 + k.vatpercentage - Convert.ToDecimal(0.01)) * 100, 2, MidpointRounding.AwayFromZero);
                            var vatexclcheckHigh = decimal.Round(d - d / (100 + k.vatpercentage + Convert.ToDecimal(0.01)) * 100, 2, MidpointRounding.AwayFromZero);
                            // The band is walked in 0.01 steps from one bound to the other, both
                            // ends included. Equal bounds add nothing beyond the centre value
                            // tested above.
                            if (vatexclcheck < vatexclcheckHigh)
                            {
                                for (decimal i = vatexclcheck; i <= vatexclcheckHigh; i = i + Convert.ToDecimal(0.01))
                                {
                                    DecimalListContainsVATTotal(ref invoice, d, k.vatpercentage, decimal.Round(i, 2), k.vatcode, blnFoundInvoiceTotalText);
                                }
                            }
                            else if (vatexclcheck > vatexclcheckHigh)
                            {
                                for (decimal i = vatexclcheck; i >= vatexclcheckHigh; i = i + Convert.ToDecimal(-0.01))
                                {
                                    DecimalListContainsVATTotal(ref invoice, d, k.vatpercentage, decimal.Round(i, 2), k.vatcode, blnFoundInvoiceTotalText);
                                }
                            }


                            // Treats d as a VAT-exclusive amount, so 100 at 21% gives 21. This
                            // rounding call gives no midpoint mode, so .NET's default to-even
                            // rounding applies.
                            var productvat = d * (k.vatpercentage / 100);
                            DecimalListContainsVATTotal(ref invoice, d, k.vatpercentage, decimal.Round(productvat, 2), k.vatcode, blnFoundInvoiceTotalText);
                            // Same ±0.01 rate band for the exclusive case. For d = 100 at 21%,
                            // this tests 20.99, 21.00 and 21.01.
                            productvat = decimal.Round(d * (k.vatpercentage - Convert.ToDecimal(0.01)) / 100, 2, MidpointRounding.AwayFromZero);
                            var productvatHigh = decimal.Round(d * (k.vatpercentage + Convert.ToDecimal(0.01)) / 100, 2, MidpointRounding.AwayFromZero);
                            if (productvat < productvatHigh)
                            {
                                for (decimal i = productvat; i <= productvatHigh; i = i + Convert.ToDecimal(0.01))
                                {
                                    DecimalListContainsVATTotal(ref invoice, d, k.vatpercentage, decimal.Round(i, 2), k.vatcode, blnFoundInvoiceTotalText);
                                }
                            }
                            else if (productvat > productvatHigh)
                            {
                                for (decimal i = productvat; i >= productvatHigh; i = i + Convert.ToDecimal(-0.01))
                                {
                                    DecimalListContainsVATTotal(ref invoice, d, k.vatpercentage, decimal.Round(i, 2), k.vatcode, blnFoundInvoiceTotalText);
                                }
                            }
                        }
                    }
                }
            }
        }
        #endregion
    }
}
