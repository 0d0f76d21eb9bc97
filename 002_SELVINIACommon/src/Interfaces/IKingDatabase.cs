/*
 * Declares lookups for loading debtors and for resolving a King VAT code from a tariff, creditor
 * number and non-VAT flag, with a separate row variant.
 */
using System.Collections.Generic;
using SELVINIA.Common.Model;

namespace SELVINIA.Common.Interfaces
{
    public interface IKingDatabase
    {
        List<Debtor> LoadDebtors(bool shortform);
        string GetKingVATCode(decimal? KingVattarriff, string CreditorNumber, bool NoneVATCompany);
        string GetKingVATCodeRow(decimal? KingVattarriff, string CreditorNumber, bool NoneVATCompany);
    }
}
