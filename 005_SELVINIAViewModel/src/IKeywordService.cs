/*
 * Declares keyword-based correction checks, one for a whole invoice with its lines and split rows
 * and one for a single line description.
 */
using DevExpress.Mvvm;
using SELVINIA.Common.Model;
using SELVINIA.Helpers;

namespace SELVINIA.ViewModel
{
    public interface IKeywordService
    {
        /// <summary>
        /// An implementation may reassign any parameter passed by ref, which replaces the caller's
        /// own variable.
        /// </summary>
        void CheckKeywordsForCorrections(ref Invoice invoice, ref string[] SplitInvoiceLines, ref FullyObservableCollection<SplitInvoiceRow> SplitInvoiceCollection, bool CancelChangingCreditor, string AdministratieCode, string CreditorType, ref ISplashScreenService SplashScreenService, FullyObservableCollection<Ledger> LedgerCollection_GAccount);
        Keyword CheckRowMatchingKeywordsForCorrections(string LineDescription, string AdministratieCode, string CreditorNumber, string CreditorType);
    }
}
