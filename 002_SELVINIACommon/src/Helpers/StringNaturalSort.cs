/*
 * Sorts strings in natural order. Each string is split into runs of digits and runs of other text,
 * and the pieces are compared in pairs from the left: text case-insensitively, digit runs by
 * numeric value. The first unequal pair decides. A digit run sorts before text in the same
 * position, and a string whose pieces all match the start of the other sorts first. Order flips
 * every nonzero result, so one instance sorts either ascending or descending.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace SELVINIA.Common.Helpers
{
    public class StringNaturalSort : IComparer<string>
        {
            /// <summary>
            /// Index of the current pair of pieces inside Compare; it is reset to 0 at the start of
            /// each call, so no position carries over from an earlier comparison.
            /// </summary>
            private int Position = 0;
            /// <summary>
            /// Multiplier applied to every nonzero result: 1 keeps ascending order and -1 reverses
            /// it.
            /// </summary>
            private int Order = 1;

         
            public StringNaturalSort(bool Ascending = true)
            {
                if (!Ascending)
                {
                    Order = -1;
                }
            }

            private static bool EmptyText(string s)
            {
                return string.Empty.Equals(s);
            }


            public int Compare(string x, string y)
            {
                // The capture group keeps the digit runs in the split output, so "file10" yields
                // "file", "10" and an empty trailing piece; RemoveAll below drops the empty pieces
                // before pairing.
                var xs = new System.Collections.Generic.List<string>(Regex.Split(x, @"(\d+)", RegexOptions.IgnoreCase));

                var ys = new System.Collections.Generic.List<string>(Regex.Split(y, @"(\d+)", RegexOptions.IgnoreCase));

                xs.RemoveAll(EmptyText);

                ys.RemoveAll(EmptyText);

                Position = 0;
                foreach (string s in xs)
                {
                    if (ys.Count > Position)
                    {
                        if (Microsoft.VisualBasic.Information.IsNumeric(s) == false && Microsoft.VisualBasic.Information.IsNumeric(ys[Position]) == false)
                        {
                            int compareResult = string.Compare(s, ys[Position],true);
                            if (compareResult != 0)
                            {
                                return compareResult * Order;
                            }
                            else
                            {
                                Position++;
                            }
                        }
                        else
                        {
                            if (Microsoft.VisualBasic.Information.IsNumeric(s) == true && Microsoft.VisualBasic.Information.IsNumeric(ys[Position]) == false)
                            {
                                return -1 * Order;
                            }
                            else if (Microsoft.VisualBasic.Information.IsNumeric(s) == false && Microsoft.VisualBasic.Information.IsNumeric(ys[Position]) == true)
                            {
                                return Order;
                            }
                            else if (Microsoft.VisualBasic.Information.IsNumeric(s) == true && Microsoft.VisualBasic.Information.IsNumeric(ys[Position]) == true)
                            {
                                decimal result;

                                if (decimal.TryParse(s, out result))
                                {
                                    // Compares by numeric value rather than by characters. For
                                    // "file10" against "file9", the equal "file" pieces advance
                                    // Position, then 10 > 9 gives 1 times Order, which places
                                    // "file10" after "file9".
                                    int compareResult = decimal.Compare(decimal.Parse(s), decimal.Parse(ys[Position]));
                                    if (compareResult == 0)
                                    {
                                        Position++;
                                    }
                                    else
                                    {
                                        return compareResult * Order;
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        // y has no piece left while x still has one, so x sorts after y; for
                        // example "abc1" against "abc" returns Order.
                        return Order;
                    }
                }

                if (Position == xs.Count && ys.Count == Position)
                {
                    return 0;
                }

                // Every piece of x matched but y still has more, as in "abc" against "abc1", so x
                // sorts first.
                return -1 * Order;
            }


        }
}
