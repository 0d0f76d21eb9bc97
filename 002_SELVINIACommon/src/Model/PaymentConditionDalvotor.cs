using System;

namespace SELVINIA.Common.Model
{
    /// <summary>
    /// The payment conditions of the Dalvotor custom development, which override the due date
    /// that the accounting package gives. The numbers are stored on invoices and redirects.
    /// </summary>
    public static class PaymentConditionDalvotor
    {
        public enum DalvotorPaymentConditionType
        {
            /// <summary>
            /// The accounting package's own condition (0/30/60 days), the default of a new invoice.
            /// </summary>
            KingDefault = 0,
            _0_30_60_dagen = KingDefault,
            FifteenthOfNextMonth = 1,
            EndOfNextMonth = 2,
            EndOfMonthIn60Days = 3
        }

        /// <summary>
        /// The due date for a condition: the 15th of the next month, the last day of the next
        /// month, or the last day of the month 60 days on. KingDefault has no rule of its own and
        /// gives the invoice date back.
        /// </summary>
        public static DateTime CalculateDueDate(DateTime invoiceDate, DalvotorPaymentConditionType conditionType)
        {
            var firstOfMonth = new DateTime(invoiceDate.Year, invoiceDate.Month, 1);
            switch (conditionType)
            {
                case DalvotorPaymentConditionType.FifteenthOfNextMonth:
                    return firstOfMonth.AddMonths(1).AddDays(14);
                case DalvotorPaymentConditionType.EndOfNextMonth:
                    return firstOfMonth.AddMonths(2).AddDays(-1);
                case DalvotorPaymentConditionType.EndOfMonthIn60Days:
                    var in60Days = invoiceDate.AddDays(60);
                    return new DateTime(in60Days.Year, in60Days.Month, 1).AddMonths(1).AddDays(-1);
                default:
                    return invoiceDate;
            }
        }
    }

    /// <summary>
    /// One choice of the Dalvotor payment condition list on the check screen: the condition and
    /// the text shown for it.
    /// </summary>
    public class CustomPaymentCondition
    {
        public PaymentConditionDalvotor.DalvotorPaymentConditionType ConditionCode { get; set; }
        public string Description { get; set; }
    }
}
