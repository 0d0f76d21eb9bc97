/*
 * Holds a payment condition: id, description, a stored combined label, term fields, ledger number
 * and name, a percentage, due dates, and setup flags for discount, credit reduction and direct
 * debit. All are plain properties, and the DateTime ones stay DateTime.MinValue until set.
 */
using SELVINIA.DAL;
using System;

namespace SELVINIA.Common.Model
{
    public class PaymentCondition : ObjectBase
    {
        public string ID { get; set; }
        public string Description { get; set; }
        public string Combined { get; set; }
        public int Type { get; set; }
        public int DaysOrMonths { get; set; }
        public int NumberOfDaysMonths { get; set; }
        public string LedgerNumber { get; set; }
        public string LedgerName { get; set; }
        public decimal Percentage { get; set; }
        public DateTime PaymentDue { get; set; }
        public DateTime SpecialPaymentDue { get; set; }
        public bool PaymentDiscountSetup { get; set; }
        public bool PaymentCreditReductionSetup { get; set; }
        public bool PaymentDirectDebitSetup { get; set; }
        public int ValidDaysOrMonths { get; set; }
        public int ValidNumberOfDaysMonths { get; set; }
    }
}
