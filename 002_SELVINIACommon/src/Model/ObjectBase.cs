/*
 * Gives model objects property-change notification and a per-property error store that WPF
 * bindings read through IDataErrorInfo. The validation methods check one value for a given
 * property name, consult database lookups and the configuration singletons, and add or remove
 * fixed Dutch messages under that name (or under a related key) through AddError and RemoveError.
 * The validity properties then judge a whole screen by which keys are present in the shared errors
 * dictionary. GetErrorString turns the offending configuration keys into a sorted, readable list.
 * Each check only adds or removes its own messages, so a message stays until the same check runs
 * again and passes, or a SkipInvoice call clears it.
 */
using SELVINIA.Common.Singletons;
using SELVINIA.DAL;
using SELVINIA.Helpers;
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;

namespace SELVINIA.Common.Model
{
    /// <summary>
    /// Base for bindable model classes. The single errors dictionary further down is the state that
    /// every validator writes and every validity property reads, so all checks on one instance
    /// share it.
    /// </summary>
    public class ObjectBase : INotifyPropertyChanged, IDataErrorInfo
    {
        #region Events
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion //Events

        #region Methods
        /// <summary>
        /// Raises PropertyChanged for the given name. The delegate is copied to a local first, so
        /// an unsubscribe between the null test and the call cannot leave a null delegate being
        /// invoked.
        /// </summary>
        protected void OnPropertyChanged(string name)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        #region Validation methods

        /// <summary>
        /// Returns true, and records an error under AzureADAccount, when the account is already
        /// linked to a different user name. The comparison is an exact string match, so the user
        /// who already holds the account passes. When DoNotSkipCheck is false, or no user holds the
        /// account, the message is cleared and false is returned.
        /// </summary>
        public bool AzureADAccountAlreadySet(string UserName, string AzureADAccount, bool DoNotSkipCheck)
        {
            if (DoNotSkipCheck)
            {
                #region Customer AzureADAccountSetForUser
                // Looks up which user name currently holds this account; a null or whitespace
                // answer means the account is free.
                string User = UserDAL.AzureADAccountSetForUser(AzureADAccount);
                #endregion

                if (!String.IsNullOrWhiteSpace(User))
                {
                    if (!(UserName == User))
                    {
                        AddError("AzureADAccount", "Factuurportal account kan maar aan één gebruiker worden toegewezen.", false);
                        return true;
                    }
                }
            }
            // Reached on every path without a conflict, so an earlier conflict message disappears
            // as soon as the check passes or is skipped.
            RemoveError("AzureADAccount", "Factuurportal account kan maar aan één gebruiker worden toegewezen.");
            return false;
        }

        /// <summary>
        /// Returns true when Go2UBLAzureADAccount already belongs to another administration code,
        /// and files the message under the Go2UBLAccount key that the configuration properties
        /// test. A blank account or a skipped check clears the message and returns false.
        /// </summary>
        public bool Go2UBLAzureADAccountAlreadySet(string AdministratieCode, string Go2UBLAzureADAccount, bool DoNotSkipCheck)
        {
            if (!String.IsNullOrWhiteSpace(Go2UBLAzureADAccount))
            {
                if (DoNotSkipCheck)
                {
                    #region Customer Go2UBLAzureADAccountSetForAdministration
                    string administratieCodeInUse = KingConfigDAL.AzureADAccountSetForGo2UBL(Go2UBLAzureADAccount);
                    #endregion

                    if (!String.IsNullOrWhiteSpace(administratieCodeInUse))
                    {
                        // An administration coded DEFAULT never conflicts. Example: the account is
                        // held by code A; a call with code B adds the error and returns true,
                        // while a call with A or DEFAULT clears it and returns false.
                        if (!(AdministratieCode == administratieCodeInUse) && AdministratieCode != "DEFAULT")
                        {
                            AddError("Go2UBLAccount", "go2UBL account kan maar aan één administratie worden toegewezen.", false);
                            return true;
                        }
                    }
                }
            }
            RemoveError("Go2UBLAccount", "go2UBL account kan maar aan één administratie worden toegewezen.");
            return false;
        }

        /// <summary>
        /// Same rule as Go2UBLAzureADAccountAlreadySet for the InvoiceSharing account, using
        /// KingConfigDAL.InvoiceSharingAccountSet for the lookup and the InvoiceSharingUser error
        /// key.
        /// </summary>
        public bool InvoiceSharingAccountAlreadySet(string AdministratieCode, string InvoiceSharingAccount, bool DoNotSkipCheck)
        {
            if (!String.IsNullOrWhiteSpace(InvoiceSharingAccount))
            {
                if (DoNotSkipCheck)
                {
                    #region Customer InvoiceSharingAccountSet
                    string administratieCodeInUse = KingConfigDAL.InvoiceSharingAccountSet(InvoiceSharingAccount);
                    #endregion

                    if (!String.IsNullOrWhiteSpace(administratieCodeInUse))
                    {
                        // As above, an administration coded DEFAULT is exempt, and the
                        // administration that already holds the account passes.
                        if (!(AdministratieCode == administratieCodeInUse) && AdministratieCode != "DEFAULT")
                        {
                            AddError("InvoiceSharingUser", "InvoiceSharing account kan maar aan één administratie worden toegewezen.", false);
                            return true;
                        }
                    }
                }
            }
            RemoveError("InvoiceSharingUser", "InvoiceSharing account kan maar aan één administratie worden toegewezen.");
            return false;
        }

        /// <summary>
        /// Overload that takes RequiredValue as a mandatory argument and applies only the
        /// required-value rule: a null or whitespace value adds the message and returns false when
        /// RequiredValue is true, and in every other case the message is cleared. None of the
        /// length, lookup or per-property rules of the five-argument overload run here.
        /// </summary>
        public bool IsNameValid(string PropertyName, string value, bool SkipInvoice, bool SplitRows, string ValueShouldBe, bool RequiredValue)
        {
            var result = true;

            if (RequiredValue)
            {
                if (String.IsNullOrWhiteSpace(value))
                {
                    AddError(PropertyName, "Veld moet een waarde bevatten.", false);
                    result = false;
                }
                else
                {
                    RemoveError(PropertyName, "Veld moet een waarde bevatten.");
                }
            }
            else
            {
                RemoveError(PropertyName, "Veld moet een waarde bevatten.");
            }
            return result;
        }

        /// <summary>
        /// Tests only for a missing value. Null adds the required-value message and returns false;
        /// any number, including zero or a negative one, clears it and returns true.
        /// </summary>
        public bool IsDecimalValid(string PropertyName, decimal? value, bool SkipInvoice, bool SplitRows = false)
        {
            var result = true;
            if (value == null)
            {
                AddError(PropertyName, "Veld moet een waarde bevatten.", false);
                result = false;
            }
            else
            {
                RemoveError(PropertyName, "Veld moet een waarde bevatten.");
            }
            return result;

        }

        /// <summary>
        /// Main text validator. It applies, in order, the exemptions that return early, the
        /// required-value rule with its per-property exceptions, and then at most one
        /// property-specific rule chosen by PropertyName. Most length failures are added as
        /// warnings and make the result false, while lookup failures reuse the required-value
        /// message as a hard error without changing the result. Some PropertyName values are flags
        /// rather than fields: their value is the text of a bool, and the message is filed under
        /// another key.
        /// </summary>
        public bool IsNameValid(string PropertyName, string value, bool SkipInvoice = false, bool SplitRows = false, string ValueShouldBe = null)
        {
            // The webservice location and port and the three password fields are validated only
            // when ConfigValidation.Instance.AllowBlockInvoices is on; otherwise they count as
            // valid and their required-value message is cleared. The non-short-circuit | evaluates
            // every comparison but gives the same result as ||.
            if ((PropertyName == "KingWebserviceLocation" | PropertyName == "KingWebservicePort" | PropertyName == "PasswordOsp" | PropertyName == "PasswordTest" | PropertyName == "PasswordRemoveInvoice") && !ConfigValidation.Instance.AllowBlockInvoices)
            {
                RemoveError(PropertyName, "Veld moet een waarde bevatten.");
                return true;
            }

            // For the three password fields, a value equal to ValueShouldBe is accepted outright
            // and skips every later check, including the required-value rule.
            if (ValueShouldBe != null)
            {
                if ((PropertyName == "PasswordOsp" | PropertyName == "PasswordTest" | PropertyName == "PasswordRemoveInvoice"))
                {
                    if (value == ValueShouldBe)
                    {
                        RemoveError(PropertyName, "Veld moet een waarde bevatten.");
                        return true;
                    }
                }
            }

            // SkipInvoice clears every message this class can produce for PropertyName and returns
            // true without looking at the value. The removals with fixed key names (WorkflowUser,
            // PortalCustomer, LedgerNumber, JournalrowReferenceNumber, AzureADAccount,
            // RowBookingDate) act on those keys whatever PropertyName is, so one skipped call can
            // also lift errors from other fields.
            if (SkipInvoice)
            {
                RemoveError(PropertyName, "Veld moet een waarde bevatten.");
                RemoveError(PropertyName, "Factuurnummer mag niet langer zijn dan 40 tekens.");
                RemoveError(PropertyName, "Betalingskenmerk mag niet langer zijn dan 24 tekens.");
                RemoveError(PropertyName, "Factuur/referentienummer mag niet langer zijn dan 40 tekens.");
                RemoveError(PropertyName, "Dit factuurnummer is al ingevoerd in King voor deze crediteur en dit boekjaar.");
                RemoveError(PropertyName, "Dit factuurnummer is al ingevoerd in de huidige factuurbatch.");
                RemoveError(PropertyName, "De achterliggende grootboekrekening van de crediteur is geblokkeerd voor boeken in King.");
                RemoveError(PropertyName, "BTW/IBAN/kvk mag niet langer zijn dan 40 tekens.");
                RemoveError(PropertyName, "NAW nummer mag niet langer zijn dan 20 tekens.");
                RemoveError(PropertyName, "Klantnaam mag niet langer zijn dan 100 tekens.");
                RemoveError(PropertyName, "Klantnummer mag niet langer zijn dan 28 tekens.");
                RemoveError(PropertyName, "Factuurtotaal mag niet langer zijn dan 17 tekens.");
                RemoveError(PropertyName, "Btw totaal mag niet langer zijn dan 17 tekens.");
                RemoveError(PropertyName, "King Btw code mag niet langer zijn dan 8 tekens.");
                RemoveError(PropertyName, "Tegenrekening nummer mag niet langer zijn dan 20 tekens.");
                RemoveError(PropertyName, "Omschrijving mag niet langer zijn dan 40 tekens.");
                RemoveError(PropertyName, "Gebruikersnaam mag niet langer zijn dan 100 tekens.");
                RemoveError(PropertyName, "E-mail adres mag niet langer zijn dan 100 tekens.");
                RemoveError(PropertyName, "Kenmerk is verplicht voor fiattering gebruikers.");
                RemoveError(PropertyName, "Stuknummer mag niet langer zijn dan 10 tekens.");
                RemoveError(PropertyName, "Dit stuknummer is al ingevoerd in King voor dit dagboek en dit boekjaar.");
                RemoveError(PropertyName, "Stuknummer mag alleen bestaan uit cijfers.");
                RemoveError(PropertyName, "Dit stuknummer is al ingevoerd in de huidige factuurbatch.");
                RemoveError(PropertyName, "Factuurportal account mag niet langer zijn dan 100 tekens.");
                RemoveError(PropertyName, "Factuurportal account kan maar aan één gebruiker worden toegewezen.");
                RemoveError(PropertyName, "go2UBL account kan maar aan één administratie worden toegewezen.");
                RemoveError(PropertyName, "InvoiceSharing account kan maar aan één administratie worden toegewezen.");
                RemoveError("WorkflowUser", "Gebruiker kan niet zowel fiatteur als klant zijn.");
                RemoveError("PortalCustomer", "Gebruiker kan niet zowel fiatteur als klant zijn.");
                RemoveError(PropertyName, "Administratie is verplicht voor uploadportal klant.");
                // These two removals only match a ledger message that was formatted with one of
                // the two configured matching ledger numbers; a message built from any other
                // ValueShouldBe stays in place.
                RemoveError("LedgerNumber", string.Format("Tegenrekening moet {0} zijn om te koppelen op basis van referentienummer.", KingConfigSingleton.Instance.LedgerMatchingLedgernumber));
                RemoveError("LedgerNumber", string.Format("Tegenrekening moet {0} zijn om te koppelen op basis van referentienummer.", KingConfigSingleton.Instance.LedgerMatchingLedgernumberSalesInvoice));
                RemoveError("JournalrowReferenceNumber", "Dit referentienummer is al ingevoerd in de huidige factuurbatch.");
                RemoveError("AzureADAccount", "Factuurportal account moet eindigen op @portal.example.");
                RemoveError(PropertyName, "Sleutelwoord/-zin mag niet langer zijn dan 4000 tekens.");

                RemoveError("RowBookingDate", "De factuurdatum en de boekdatum van de regel moeten in hetzelfde boekjaar zijn.");
                return true;
            }

            var result = true;

            // Every rule below sees the cleaned text, so lengths are measured after
            // XmlCleanUpHelper.CleanUpXML has run, not on the raw argument.
            value = XmlCleanUpHelper.CleanUpXML(value);

            // In split-row mode the header VAT code is not required and its stale messages are
            // cleared. The KingVATCode branch further down still runs its own length and existence
            // checks on the same value.
            if (SplitRows && PropertyName == "KingVATCode")
            {
                RemoveError("KingVATCode", "Veld moet een waarde bevatten.");
                RemoveError("KingVATCode", "Factuurnummer mag niet langer zijn dan 40 tekens.");
                RemoveError("KingVATCode", "Betalingskenmerk mag niet langer zijn dan 24 tekens.");
                RemoveError("KingVATCode", "Tegenrekening nummer mag niet langer zijn dan 20 tekens.");
            }
            else if (SplitRows && (PropertyName == "UserEmail" | PropertyName == "AzureADAccount"))
            {
                // With SplitRows, a blank UserEmail or AzureADAccount gets the Kenmerk message as
                // a hard error instead of the generic required-value message, from which these two
                // properties are exempt below.
                if (String.IsNullOrWhiteSpace(value))
                {
                    AddError(PropertyName, "Kenmerk is verplicht voor fiattering gebruikers.", false);
                    result = false;
                }
                else
                {
                    RemoveError(PropertyName, "Kenmerk is verplicht voor fiattering gebruikers.");
                }
            }
            else if (SplitRows && PropertyName == "PortalCustomerKingAdministratieCode")
            {
                // With SplitRows, PortalCustomerKingAdministratieCode must be filled; a blank
                // value adds its own message and returns false.
                if (String.IsNullOrWhiteSpace(value))
                {
                    AddError(PropertyName, "Administratie is verplicht voor uploadportal klant.", false);
                    result = false;
                }
                else
                {
                    RemoveError(PropertyName, "Administratie is verplicht voor uploadportal klant.");
                }
            }
            else if (SplitRows && PropertyName == "Password")
            {
                // With SplitRows the Password field is not required, so only its required-value
                // message is cleared and nothing is added.
                RemoveError("Password", "Veld moet een waarde bevatten.");
            }
            else
            {
                // Precedence decides this test: & binds tighter than |, so it reads (blank OR
                // (value is "0" AND property not in the first list of amount and description
                // fields)) AND property not in the second, exempt list. Examples: CreditorNumber
                // "0" adds the error; InvoiceTotal "0" does not; a blank VATNumber does not,
                // because it is exempt; ItemNumber is exempt here, so "0" is accepted and only a
                // blank one is caught by the next branch.
                if (((String.IsNullOrWhiteSpace(value) | value == "0" & !(PropertyName == "RowDescription") & !(PropertyName == "InvoiceVATTarriff") & !(PropertyName == "InvoiceTotal") & !(PropertyName == "InvoiceVATTotal") & !(PropertyName == "LineVATTarriff") & !(PropertyName == "LineVATTotal") & !(PropertyName == "LineTotal")) & !(PropertyName == "ItemNumber") & !(PropertyName == "VATNumber") & !(PropertyName == "ExternalCustomerID") & !(PropertyName == "UserEmail") & !(PropertyName == "AzureADAccount") & !(PropertyName == "PortalCustomerKingAdministratieCode") & !(PropertyName == "Go2UBLAccount") & !(PropertyName == "InvoiceSharingUser")))
                {
                    AddError(PropertyName, "Veld moet een waarde bevatten.", false);
                    result = false;
                }
                else if (String.IsNullOrWhiteSpace(value) & PropertyName == "ItemNumber")
                {
                    // Only a blank ItemNumber is required; "0" passes because ItemNumber sits in
                    // the exempt list above.
                    AddError(PropertyName, "Veld moet een waarde bevatten.", false);
                    result = false;
                }
                else
                {
                    // Reached for filled or exempt values. It clears the required-value message
                    // together with the two SplitRows-only messages, so a later call without
                    // SplitRows also drops them.
                    RemoveError(PropertyName, "Veld moet een waarde bevatten.");
                    RemoveError(PropertyName, "Kenmerk is verplicht voor fiattering gebruikers.");
                    RemoveError(PropertyName, "Administratie is verplicht voor uploadportal klant.");
                }
            }

            // Only one of the following branches runs, chosen by PropertyName. Length limits are
            // inclusive: exactly 40 characters passes, while 41 adds the warning and makes the
            // result false.
            if (PropertyName == "ExternalInvoiceID")
            {
                if (value != null)
                {
                    if (value.Length > 40)
                    {
                        AddError(PropertyName, "Factuurnummer mag niet langer zijn dan 40 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 40)
                    {
                        RemoveError(PropertyName, "Factuurnummer mag niet langer zijn dan 40 tekens.");
                    }
                }

                try
                {
                    // Emptying the invoice number drops both duplicate-number messages. Otherwise
                    // they are set and cleared only by the isInvoiceAlreadyUsed flag calls further
                    // down, which file them under ExternalInvoiceID.
                    if (String.IsNullOrWhiteSpace(value))
                    {
                        RemoveError(PropertyName, "Dit factuurnummer is al ingevoerd in King voor deze crediteur en dit boekjaar.");
                        RemoveError(PropertyName, "Dit factuurnummer is al ingevoerd in de huidige factuurbatch.");
                    }
                }
                catch (Exception)
                {
                }
            }
            else if (PropertyName == "LineInvoiceReference")
            {
                // A null line reference skips the length rule, and any earlier length message is
                // left as it was.
                if (value != null)
                {
                    if (value.Length > 40)
                    {
                        AddError(PropertyName, "Factuur-/referentienummer mag niet langer zijn dan 40 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 40)
                    {
                        RemoveError(PropertyName, "Factuur-/referentienummer mag niet langer zijn dan 40 tekens.");
                    }
                }
            }
            else if (PropertyName == "VATNumber")
            {
                if (value != null)
                {
                    if (value.Length > 40)
                    {
                        AddError(PropertyName, "BTW/IBAN/kvk mag niet langer zijn dan 40 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 40)
                    {
                        RemoveError(PropertyName, "BTW/IBAN/kvk mag niet langer zijn dan 40 tekens.");
                    }
                }
            }
            else if (PropertyName == "CreditorNumber")
            {
                // A null creditor number skips both the length check and the existence lookup.
                if (value != null)
                {
                    if (value.Length > 20)
                    {
                        AddError(PropertyName, "NAW nummer mag niet langer zijn dan 20 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 20)
                    {
                        RemoveError(PropertyName, "NAW nummer mag niet langer zijn dan 20 tekens.");
                    }

                    // The lookup failure is reported with the required-value text and does not
                    // change the return value. ALLCREDITORS and ALLDEBTORS are exempt from both
                    // the numeric test and the existence lookup.
                    if (value != "ALLCREDITORS" && value != "ALLDEBTORS" && (!value.IsLong() || !KingDatabase.CheckCreditorExists(value)))
                    {
                        AddError(PropertyName, "Veld moet een waarde bevatten.", false);
                    }
                    else
                    {
                        RemoveError(PropertyName, "Veld moet een waarde bevatten.");
                    }
                }
            }
            else if (PropertyName == "CustomerName")
            {
                if (value != null)
                {
                    // Customer names are limited to 100 characters after cleanup.
                    if (value.Length > 100)
                    {
                        AddError(PropertyName, "Klantnaam mag niet langer zijn dan 100 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 100)
                    {
                        RemoveError(PropertyName, "Klantnaam mag niet langer zijn dan 100 tekens.");
                    }
                }
            }
            else if (PropertyName == "ExternalCustomerID")
            {
                if (value != null)
                {
                    // The customer ID is exempt from the required rule, so only its 28-character
                    // limit applies.
                    if (value.Length > 28)
                    {
                        AddError(PropertyName, "Klantnummer mag niet langer zijn dan 28 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 28)
                    {
                        RemoveError(PropertyName, "Klantnummer mag niet langer zijn dan 28 tekens.");
                    }
                }
            }
            else if (PropertyName == "InvoiceTotal")
            {
                if (value != null)
                {
                    // Totals are checked by text length, so the 17-character limit counts digits,
                    // separators and sign alike.
                    if (value.Length > 17)
                    {
                        AddError(PropertyName, "Factuurtotaal mag niet langer zijn dan 17 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 17)
                    {
                        RemoveError(PropertyName, "Factuurtotaal mag niet langer zijn dan 17 tekens.");
                    }
                }
            }
            else if (PropertyName == "LineTotal")
            {
                if (value != null)
                {
                    // LineTotal uses the invoice-total message text but files it under LineTotal,
                    // which isInvoiceValidForSplitCost checks.
                    if (value.Length > 17)
                    {
                        AddError(PropertyName, "Factuurtotaal mag niet langer zijn dan 17 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 17)
                    {
                        RemoveError(PropertyName, "Factuurtotaal mag niet langer zijn dan 17 tekens.");
                    }
                }
            }
            else if (PropertyName == "InvoiceVATTotal")
            {
                if (value != null)
                {
                    if (value.Length > 17)
                    {
                        AddError(PropertyName, "Btw totaal mag niet langer zijn dan 17 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 17)
                    {
                        RemoveError(PropertyName, "Btw totaal mag niet langer zijn dan 17 tekens.");
                    }
                }
            }
            else if (PropertyName == "LineVATTotal")
            {
                if (value != null)
                {
                    // LineVATTotal shares the VAT-total text and limit but files it under its own
                    // key.
                    if (value.Length > 17)
                    {
                        AddError(PropertyName, "Btw totaal mag niet langer zijn dan 17 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 17)
                    {
                        RemoveError(PropertyName, "Btw totaal mag niet langer zijn dan 17 tekens.");
                    }
                }
            }
            else if (PropertyName == "KingVATCode")
            {
                if (value != null)
                {
                    // The header VAT code has an 8-character limit, and its existence is checked
                    // regardless of the length result.
                    if (value.Length > 8)
                    {
                        AddError(PropertyName, "King Btw code mag niet langer zijn dan 8 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 8)
                    {
                        RemoveError(PropertyName, "King Btw code mag niet langer zijn dan 8 tekens.");
                    }                    

                    // An unknown VAT code is reported with the required-value message and, unlike
                    // the length rule, leaves the result unchanged, so only the errors dictionary
                    // and the validity properties reflect it.
                    if (!KingDatabase.CheckKingVATCodeExists(value))
                    {
                        AddError(PropertyName, "Veld moet een waarde bevatten.", false);
                    }
                    else
                    {
                        RemoveError(PropertyName, "Veld moet een waarde bevatten.");
                    }
                }
            }
            else if (PropertyName == "LineKingVATCode")
            {
                if (value != null)
                {
                    // Line-level VAT codes have no length limit here, only the existence lookup.
                    if (!KingDatabase.CheckKingVATCodeExists(value))
                    {
                        AddError(PropertyName, "Veld moet een waarde bevatten.", false);
                    }
                    else
                    {
                        RemoveError(PropertyName, "Veld moet een waarde bevatten.");
                    }
                }
            }
            else if (PropertyName == "LedgerNumber")
            {
                if (value != null)
                {
                    // The ledger length rule runs before the numeric and existence checks; all
                    // three can apply at once.
                    if (value.Length > 20)
                    {
                        AddError(PropertyName, "Tegenrekening nummer mag niet langer zijn dan 20 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 20)
                    {
                        RemoveError(PropertyName, "Tegenrekening nummer mag niet langer zijn dan 20 tekens.");
                    }

                    // Dots are stripped only for the numeric test; the lookup receives the
                    // original text. Example: "1600.10" becomes "160010" and passes IsLong, and
                    // then CheckLedgerNumberExists is asked about "1600.10".
                    if (!(value.Replace(".", "").IsLong()) || !KingDatabase.CheckLedgerNumberExists(value))
                    {
                        AddError(PropertyName, "Veld moet een waarde bevatten.", false);
                    }
                    else
                    {
                        RemoveError(PropertyName, "Veld moet een waarde bevatten.");
                    }                    

                    // With ledger matching enabled, a non-blank ValueShouldBe is the ledger that
                    // this row must use. Example: ValueShouldBe "1600" and value "1610" add the
                    // "Tegenrekening moet 1600 zijn" message; a later value of "1600" removes that
                    // exact text. Without ValueShouldBe, only the messages built from the two
                    // configured matching ledgers are cleared.
                    if (KingConfigSingleton.Instance.EnableLedgerMatching == true)
                    {
                        if (!string.IsNullOrWhiteSpace(ValueShouldBe))
                        {
                            if (value != ValueShouldBe)
                            {
                                AddError(PropertyName, string.Format("Tegenrekening moet {0} zijn om te koppelen op basis van referentienummer.", ValueShouldBe), false);
                            }
                            else
                            {
                                RemoveError(PropertyName, string.Format("Tegenrekening moet {0} zijn om te koppelen op basis van referentienummer.", ValueShouldBe));
                            }
                        }
                        else
                        {
                            RemoveError(PropertyName, string.Format("Tegenrekening moet {0} zijn om te koppelen op basis van referentienummer.", KingConfigSingleton.Instance.LedgerMatchingLedgernumber));
                            RemoveError(PropertyName, string.Format("Tegenrekening moet {0} zijn om te koppelen op basis van referentienummer.", KingConfigSingleton.Instance.LedgerMatchingLedgernumberSalesInvoice));
                        }                        
                    }
                }
            }
            else if (PropertyName == "LineLedgerNumber")
            {
                if (value != null)
                {
                    // The line ledger number has the same 20-character limit and message as the
                    // header ledger number.
                    if (value.Length > 20)
                    {
                        AddError(PropertyName, "Tegenrekening nummer mag niet langer zijn dan 20 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 20)
                    {
                        RemoveError(PropertyName, "Tegenrekening nummer mag niet langer zijn dan 20 tekens.");
                    }

                    // The placeholder XXXX skips the numeric and existence checks, and leaves any
                    // required-value message the row already had as it was.
                    if (value != "XXXX")
                    {
                        if (!(value.Replace(".", "").IsLong()) || !KingDatabase.CheckLedgerNumberExists(value))
                        {                            
                            AddError(PropertyName, "Veld moet een waarde bevatten.", false);
                        }
                        else
                        {
                            RemoveError(PropertyName, "Veld moet een waarde bevatten.");
                        }
                    }

                    // Same ledger-matching rule as for LedgerNumber, filed under LineLedgerNumber.
                    if (KingConfigSingleton.Instance.EnableLedgerMatching == true)
                    {
                        if (!string.IsNullOrWhiteSpace(ValueShouldBe))
                        {
                            if (value != ValueShouldBe)
                            {
                                AddError(PropertyName, string.Format("Tegenrekening moet {0} zijn om te koppelen op basis van referentienummer.", ValueShouldBe), false);
                            }
                            else
                            {
                                RemoveError(PropertyName, string.Format("Tegenrekening moet {0} zijn om te koppelen op basis van referentienummer.", ValueShouldBe));
                            }
                        }
                        else
                        {
                            RemoveError(PropertyName, string.Format("Tegenrekening moet {0} zijn om te koppelen op basis van referentienummer.", KingConfigSingleton.Instance.LedgerMatchingLedgernumber));
                            RemoveError(PropertyName, string.Format("Tegenrekening moet {0} zijn om te koppelen op basis van referentienummer.", KingConfigSingleton.Instance.LedgerMatchingLedgernumberSalesInvoice));
                        }
                    }
                }
            }
            else if (PropertyName == "CurrencyCode" | PropertyName == "LineCurrencyCode")
            {
                // The currency lookup runs for whatever value is passed in. A failed lookup adds
                // the required-value message without changing the result.
                if (!KingDatabase.CheckCurrencyExists(value))
                {
                    AddError(PropertyName, "Veld moet een waarde bevatten.", false);
                }
                else
                {
                    RemoveError(PropertyName, "Veld moet een waarde bevatten.");
                }
            }
            else if (PropertyName == "InvoiceDescription" | PropertyName == "JournalRowDescription" | PropertyName == "RowDescription")
            {
                // The three description properties share one 40-character limit and one message
                // text.
                if (value != null)
                {
                    if (value.Length > 40)
                    {
                        AddError(PropertyName, "Omschrijving mag niet langer zijn dan 40 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 40)
                    {
                        RemoveError(PropertyName, "Omschrijving mag niet langer zijn dan 40 tekens.");
                    }
                }
            }
            else if (PropertyName == "PaymentDescription")
            {
                if (value != null)
                {
                    // The payment reference is limited to 24 characters.
                    if (value.Length > 24)
                    {
                        AddError(PropertyName, "Betalingskenmerk mag niet langer zijn dan 24 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 24)
                    {
                        RemoveError(PropertyName, "Betalingskenmerk mag niet langer zijn dan 24 tekens.");
                    }
                }
            }
            else if (PropertyName == "ItemNumber")
            {
                if (value != null)
                {
                    // Length is checked first. An over-long item number does not get the
                    // digits-only test, so any digits-only message it had before stays unchanged.
                    if (value.Length > 10)
                    {
                        AddError(PropertyName, "Stuknummer mag niet langer zijn dan 10 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 10)
                    {
                        RemoveError(PropertyName, "Stuknummer mag niet langer zijn dan 10 tekens.");

                        // Digits and spaces are accepted: "12 34" passes and "12A" fails. This
                        // message is a warning and does not change the result.
                        if (!Regex.IsMatch(value, "^[0-9 ]+$"))
                        {
                            AddError(PropertyName, "Stuknummer mag alleen bestaan uit cijfers.", true);
                        }
                        else
                        {
                            RemoveError(PropertyName, "Stuknummer mag alleen bestaan uit cijfers.");
                        }
                    }
                }

                try
                {
                    // Blanking the item number drops both duplicate-item messages, which the
                    // isItemNumberAlreadyUsed flags otherwise file under ItemNumber.
                    if (String.IsNullOrWhiteSpace(value))
                    {
                        RemoveError(PropertyName, "Dit stuknummer is al ingevoerd in King voor dit dagboek en dit boekjaar.");
                        RemoveError(PropertyName, "Dit stuknummer is al ingevoerd in de huidige factuurbatch.");
                    }
                }
                catch (Exception)
                {
                }
            }
            else if (PropertyName == "Keyword")
            {
                if (value != null)
                {
                    // Keywords may be up to 4000 characters.
                    if (value.Length > 4000)
                    {
                        AddError(PropertyName, "Sleutelwoord/-zin mag niet langer zijn dan 4000 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 4000)
                    {
                        RemoveError(PropertyName, "Sleutelwoord/-zin mag niet langer zijn dan 4000 tekens.");
                    }
                }
            }
            else if (PropertyName == "UserName")
            {
                if (value != null)
                {
                    // User names are limited to 100 characters.
                    if (value.Length > 100)
                    {
                        AddError(PropertyName, "Gebruikersnaam mag niet langer zijn dan 100 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 100)
                    {
                        RemoveError(PropertyName, "Gebruikersnaam mag niet langer zijn dan 100 tekens.");
                    }
                }
            }
            else if (PropertyName == "UserEmail")
            {
                if (value != null)
                {
                    if (value.Length > 100)
                    {
                        AddError(PropertyName, "Gebruikersnaam mag niet langer zijn dan 100 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 100)
                    {
                        RemoveError(PropertyName, "Gebruikersnaam mag niet langer zijn dan 100 tekens.");
                    }
                }
            }
            else if ((PropertyName == "AzureADAccount"))
            {
                // Only a non-blank account is checked. A blank one is either exempt or, with
                // SplitRows, already caught by the Kenmerk rule above.
                if (!string.IsNullOrWhiteSpace(value))
                {
                    if (value.Length > 100)
                    {
                        AddError(PropertyName, "Factuurportal account mag niet langer zijn dan 100 tekens.", true);
                        result = false;
                    }
                    else if (value.Length <= 100)
                    {
                        RemoveError(PropertyName, "Factuurportal account mag niet langer zijn dan 100 tekens.");
                    }

                    // The account must end with one of the two accepted domain suffixes, compared
                    // case-sensitively. The message names only the first suffix, and a failure
                    // also makes the result false.
                    if ((!value.EndsWith("@portal.example") && !value.EndsWith("@partner.example")))
                    {
                        AddError(PropertyName, "Factuurportal account moet eindigen op @portal.example.", true);
                        result = false;
                    }
                    else if (value.EndsWith("@portal.example") || value.EndsWith("@partner.example"))
                    {
                        RemoveError(PropertyName, "Factuurportal account moet eindigen op @portal.example.");
                    }
                }
            }
            else if (PropertyName == "WorkflowApproverApproverGroup")
            {
                if (value != null)
                {
                    // The value is converted to a number. A value equal to 0 adds the Kenmerk
                    // message and returns false; any other number clears it.
                    if (Convert.ToDouble(value) == 0)
                    {
                        AddError(PropertyName, "Kenmerk is verplicht voor fiattering gebruikers.", true);
                        result = false;
                    }
                    else
                    {
                        RemoveError(PropertyName, "Kenmerk is verplicht voor fiattering gebruikers.");
                    }
                }
            }
            else if (PropertyName == "isInvoiceAlreadyUsed")
            {
                // Flag call: the value is the text of a bool, so only the exact string "True"
                // raises the duplicate-invoice message. It is filed under ExternalInvoiceID, which
                // isInvoiceValid and isInvoiceValidForSplitCost test.
                if (value == "True")
                {
                    AddError("ExternalInvoiceID", "Dit factuurnummer is al ingevoerd in King voor deze crediteur en dit boekjaar.", true);
                    result = false;
                }
                else
                {
                    RemoveError("ExternalInvoiceID", "Dit factuurnummer is al ingevoerd in King voor deze crediteur en dit boekjaar.");
                }
            }
            else if (PropertyName == "isItemNumberAlreadyUsed")
            {
                // Same flag pattern for duplicate item numbers, filed under ItemNumber.
                if (value == "True")
                {
                    AddError("ItemNumber", "Dit stuknummer is al ingevoerd in King voor dit dagboek en dit boekjaar.", true);
                    result = false;
                }
                else
                {
                    RemoveError("ItemNumber", "Dit stuknummer is al ingevoerd in King voor dit dagboek en dit boekjaar.");
                }
            }
            else if (PropertyName == "isItemNumberAlreadyUsedCurrentBatch")
            {
                // This flag files its message under ItemNumber but leaves the result true, so it
                // shows up only through the errors dictionary and the ItemNumber rule of the
                // invoice validity properties.
                if (value == "True")
                {
                    AddError("ItemNumber", "Dit stuknummer is al ingevoerd in de huidige factuurbatch.", true);
                }
                else
                {
                    RemoveError("ItemNumber", "Dit stuknummer is al ingevoerd in de huidige factuurbatch.");
                }
            }
            else if (PropertyName == "isInvoiceAlreadyUsedCurrentBatch")
            {
                // Duplicates within the current batch are filed under ExternalInvoiceID and make
                // the result false.
                if (value == "True")
                {
                    AddError("ExternalInvoiceID", "Dit factuurnummer is al ingevoerd in de huidige factuurbatch.", true);
                    result = false;
                }
                else
                {
                    RemoveError("ExternalInvoiceID", "Dit factuurnummer is al ingevoerd in de huidige factuurbatch.");
                }
            }
            else if (PropertyName == "IsCreditorLedgerBlocked")
            {
                // A blocked creditor ledger is filed under CreditorNumber, so it appears on the
                // creditor field and fails isInvoiceValid.
                if (value == "True")
                {
                    AddError("CreditorNumber", "De achterliggende grootboekrekening van de crediteur is geblokkeerd voor boeken in King.", true);
                    result = false;
                }
                else
                {
                    RemoveError("CreditorNumber", "De achterliggende grootboekrekening van de crediteur is geblokkeerd voor boeken in King.");
                }
            }
            else if (PropertyName == "isJournalRowReferenceAlreadyUsedCurrentBatch")
            {
                // Filed under JournalrowReferenceNumber, the same key that the SkipInvoice branch
                // clears.
                if (value == "True")
                {
                    AddError("JournalrowReferenceNumber", "Dit referentienummer is al ingevoerd in de huidige factuurbatch.", true);
                    result = false;
                }
                else
                {
                    RemoveError("JournalrowReferenceNumber", "Dit referentienummer is al ingevoerd in de huidige factuurbatch.");
                }
            }
            // False only when a rule that sets the result failed. Lookup failures and some
            // warnings appear in the errors dictionary without affecting it, so overall validity
            // should be read from the validity properties.
            return result;
        }

        /// <summary>
        /// Validates a date field. SkipInvoice clears all date messages and returns true. Otherwise
        /// an unset date fails the required check, the booking-related fields are checked against
        /// KingDatabase for blocked and unavailable periods, and a due date must not be earlier
        /// than InvoiceDate, which is passed in as text.
        /// </summary>
        public bool IsDateValid(string PropertyName, DateTime value, bool SkipInvoice, string InvoiceDate = null)
        {
            if (SkipInvoice)
            {
                RemoveError(PropertyName, "Datumveld moet een datum bevatten.");
                RemoveError(PropertyName, "Er mag niet worden geboekt in deze maand, deze is geblokkeerd in King.");
                RemoveError(PropertyName, "Er mag niet worden geboekt op deze datum, deze is geblokkeerd in King.");
                RemoveError(PropertyName, "Er mag niet worden geboekt in dit boekjaar, deze is geblokkeerd in King.");
                RemoveError(PropertyName, "De vervaldatum mag niet eerder zijn dan de factuurdatum.");
                RemoveError(PropertyName, "Er kan niet worden geboekt op deze datum, deze periode komt niet voor in King.");
                return true;
            }

            var result = true;
            // value is a non-nullable DateTime, so its text is never blank; an unset date shows up
            // as DateTime.MinValue, which this test rejects.
            if ((String.IsNullOrWhiteSpace(value.ToString()) | (Information.IsDate(value) == false) | (value == DateTime.MinValue)))
            {
                AddError(PropertyName, "Datumveld moet een datum bevatten.", false);
                result = false;
            }
            else
            {
                RemoveError(PropertyName, "Datumveld moet een datum bevatten.");
            }

            if (Information.IsDate(value))
            {
                // The invoice date is checked for blocked periods only when one of the two
                // hide-booking-date settings converts to true; the three booking-date fields are
                // always checked.
                if (((PropertyName == "InvoiceDate" && (Convert.ToBoolean(KingConfigSingleton.Instance.HideInvoiceBookingDateField) || Convert.ToBoolean(KingConfigSingleton.Instance.HideInvoiceCostBookingDateField))) | PropertyName == "InvoiceBookingDate" | PropertyName == "RowBookingDate" | PropertyName == "InvoiceCostBookingDate"))
                {
                    #region Customer DateIsBlocked
                    // DateIsBlocked returns the message to show, or a null or empty string when
                    // the date is open; the returned text itself becomes the error.
                    string blocked = KingDatabase.DateIsBlocked(value);                    
                    #endregion                    
                    if (!string.IsNullOrEmpty(blocked))
                    {
                        AddError(PropertyName, blocked, false);
                        result = false;
                    }
                    else
                    {
                        // Only these three texts are cleared, so a blocking message is removed
                        // later only if DateIsBlocked returned one of them.
                        RemoveError(PropertyName, "Er mag niet worden geboekt op deze datum, deze is geblokkeerd in King.");
                        RemoveError(PropertyName, "Er mag niet worden geboekt in deze maand, deze is geblokkeerd in King.");
                        RemoveError(PropertyName, "Er mag niet worden geboekt in dit boekjaar, deze is geblokkeerd in King.");
                    }
                }

                if (((PropertyName == "InvoiceDate" && (Convert.ToBoolean(KingConfigSingleton.Instance.HideInvoiceBookingDateField) || Convert.ToBoolean(KingConfigSingleton.Instance.HideInvoiceCostBookingDateField))) | PropertyName == "InvoiceBookingDate" | PropertyName == "RowBookingDate" | PropertyName == "InvoiceCostBookingDate"))
                {
                    #region Customer DateIsAvailable
                    // Uses the same field selection as the blocked check; a date for which
                    // DateIsAvailable returns false gets the period message and makes the result
                    // false.
                    bool available = KingDatabase.DateIsAvailable(value);
                    #endregion
                    if (!available)
                    {
                        AddError(PropertyName, "Er kan niet worden geboekt op deze datum, deze periode komt niet voor in King.", false);
                        result = false;
                    }
                    else
                    {
                        RemoveError(PropertyName, "Er kan niet worden geboekt op deze datum, deze periode komt niet voor in King.");
                    }
                }

                if (PropertyName == "InvoiceDueDate")
                {
                    // The comparison needs a parseable invoice date that is not the minimum value.
                    // Otherwise the due-date message is neither added nor cleared and keeps its
                    // previous state.
                    if (!string.IsNullOrWhiteSpace(InvoiceDate) && Information.IsDate(InvoiceDate) && Convert.ToDateTime(InvoiceDate) != DateTime.MinValue)
                    {
                        // Equal dates pass; only a due date strictly before the invoice date
                        // fails.
                        if (value < Convert.ToDateTime(InvoiceDate))
                        {
                            AddError(PropertyName, "De vervaldatum mag niet eerder zijn dan de factuurdatum.", false);
                            result = false;
                        }
                        else
                        {
                            RemoveError(PropertyName, "De vervaldatum mag niet eerder zijn dan de factuurdatum.");
                        }
                    }
                }
            }

            return result;
        }

        #endregion

        #region Props

        #region isConfigurationValid

        /// <summary>
        /// Result pair returned by the configuration properties: the flag, plus the sorted field
        /// list from GetErrorString when invalid, or an empty string when valid.
        /// </summary>
        public class ConfigurationValid
        {
            public bool isConfigurationValid { get; set; }
            public string ConfigurationErrors { get; set; }
        }

        /// <summary>
        /// Validity of the general configuration. With no errors at all it is valid, and an error
        /// on any core setting key makes it invalid. Otherwise the feature keys count only when
        /// their feature is enabled in ConfigValidation.Instance, and errors under any other key
        /// are ignored. The error text lists every reportable key, not only the one that decided
        /// the result.
        /// </summary>
        public ConfigurationValid isConfigurationValid
        {
            get
            {
                if (errors.Count > 0)
                {
                    if (!errors.ContainsKey("AdministratieCode") & !errors.ContainsKey("KingDagboekCode") & !errors.ContainsKey("JournalJobFilename") & !errors.ContainsKey("LocatiePDFScanBestanden") & !errors.ContainsKey("ArchiveJobNumber") & !errors.ContainsKey("JournalJobNumber") & !errors.ContainsKey("OwnVATID")
                        & !errors.ContainsKey("CustomDescription") & !errors.ContainsKey("CustomJournalRowDescription") & !errors.ContainsKey("CustomPaymentDescription") & !errors.ContainsKey("CustomBoekingsgangDescription") & !errors.ContainsKey("ArchiveJobFilename") & !errors.ContainsKey("ArchiefstukOpmerkingveld") & !errors.ContainsKey("KingDigitaalArchiefCode"))
                    {
                        // The G-account keys count only while G-account processing is on.
                        if (ConfigValidation.Instance.ProcessGAccount)
                        {
                            if (errors.ContainsKey("GAccountVRName"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors) };
                            }

                            if (errors.ContainsKey("GAccountPercentageVRName"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors) };
                            }
                        }

                        // With block-invoice support on, the webservice location and port and all
                        // three password fields become required settings.
                        if (ConfigValidation.Instance.AllowBlockInvoices)
                        {
                            if (errors.ContainsKey("KingWebserviceLocation"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors) };
                            }

                            if (errors.ContainsKey("KingWebservicePort"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors) };
                            }

                            if (errors.ContainsKey("PasswordOsp"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors) };
                            }

                            if (errors.ContainsKey("PasswordRemoveInvoice"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors) };
                            }

                            if (errors.ContainsKey("PasswordTest"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors) };
                            }
                        }

                        // The UBL account keys count only while UBL invoice processing is on, and
                        // pick up the one-administration rule from the AlreadySet methods.
                        if (ConfigValidation.Instance.ProcessUBLInvoices)
                        {
                            if (errors.ContainsKey("Go2UBLAccount"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors) };
                            }

                            if (errors.ContainsKey("InvoiceSharingUser"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors) };
                            }
                        }


                        // Reached when errors exist only under keys that this screen does not
                        // check.
                        return new ConfigurationValid() { isConfigurationValid = true, ConfigurationErrors = "" };
                    }
                    else
                        return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors) };
                }
                else
                    return new ConfigurationValid() { isConfigurationValid = true, ConfigurationErrors = "" };
            }
        }

        /// <summary>
        /// Same scheme for sales invoices: three sales-invoice keys join the core list and the
        /// password keys are not checked. GetErrorString is called with IgnoreSalesInvoicesFields
        /// false, so the sales-invoice keys appear in the text, except in the UBL checks, which
        /// pass true.
        /// </summary>
        public ConfigurationValid isConfigurationSalesInvoicesValid
        {
            get
            {
                if (errors.Count > 0)
                {
                    if (!errors.ContainsKey("AdministratieCode") & !errors.ContainsKey("KingDagboekCode") & !errors.ContainsKey("JournalJobFilename") & !errors.ContainsKey("LocatiePDFScanBestanden") & !errors.ContainsKey("ArchiveJobNumber") & !errors.ContainsKey("JournalJobNumber") & !errors.ContainsKey("OwnVATID")
                        & !errors.ContainsKey("CustomDescription") & !errors.ContainsKey("CustomJournalRowDescription") & !errors.ContainsKey("CustomPaymentDescription") & !errors.ContainsKey("CustomBoekingsgangDescription") & !errors.ContainsKey("ArchiveJobFilename") & !errors.ContainsKey("ArchiefstukOpmerkingveld") & !errors.ContainsKey("KingDigitaalArchiefCode")
                        & !errors.ContainsKey("KingDagboekCodeVerkoopfacturen") & !errors.ContainsKey("KingDigitaalArchiefsoortCodeSalesInvoice") & !errors.ContainsKey("LocatiePDFScanBestandenVerkoopfacturen"))
                    {
                        if (ConfigValidation.Instance.ProcessGAccount)
                        {
                            if (errors.ContainsKey("GAccountVRName"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors, false) };
                            }

                            if (errors.ContainsKey("GAccountPercentageVRName"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors, false) };
                            }
                        }
                        if (ConfigValidation.Instance.AllowBlockInvoices)
                        {
                            if (errors.ContainsKey("KingWebserviceLocation"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors, false) };
                            }

                            if (errors.ContainsKey("KingWebservicePort"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors, false) };
                            }
                        }

                        if (ConfigValidation.Instance.ProcessUBLInvoices)
                        {
                            if (errors.ContainsKey("Go2UBLAccount"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors, true) };
                            }

                            if (errors.ContainsKey("InvoiceSharingUser"))
                            {
                                return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors, true) };
                            }
                        }

                        return new ConfigurationValid() { isConfigurationValid = true, ConfigurationErrors = "" };
                    }
                    else
                        return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors, false) };
                }
                else
                    return new ConfigurationValid() { isConfigurationValid = true, ConfigurationErrors = "" };
            }
        }

        /// <summary>
        /// Validating-invoices configuration: the core keys plus the two custom-development
        /// locations. No feature flags are consulted.
        /// </summary>
        public ConfigurationValid isConfigurationValidatingInvoicesValid
        {
            get
            {
                if (errors.Count > 0)
                {
                    if (!errors.ContainsKey("AdministratieCode") & !errors.ContainsKey("KingDagboekCode") & !errors.ContainsKey("JournalJobFilename") & !errors.ContainsKey("LocatiePDFScanBestanden") & !errors.ContainsKey("ArchiveJobNumber") & !errors.ContainsKey("JournalJobNumber") & !errors.ContainsKey("OwnVATID")
                        & !errors.ContainsKey("CustomDescription") & !errors.ContainsKey("CustomJournalRowDescription") & !errors.ContainsKey("CustomPaymentDescription") & !errors.ContainsKey("CustomBoekingsgangDescription") & !errors.ContainsKey("ArchiveJobFilename") & !errors.ContainsKey("ArchiefstukOpmerkingveld") & !errors.ContainsKey("KingDigitaalArchiefCode") & !errors.ContainsKey("CustomDev_PDFLocation1") & !errors.ContainsKey("CustomDev_XMLLocation1"))
                        return new ConfigurationValid() { isConfigurationValid = true, ConfigurationErrors = "" };
                    else
                        return new ConfigurationValid() { isConfigurationValid = false, ConfigurationErrors = GetErrorString(errors) };
                }
                else
                    return new ConfigurationValid() { isConfigurationValid = true, ConfigurationErrors = "" };
            }
        }

        /// <summary>
        /// Invoice screen validity: true with no errors, and false if any header field key has
        /// errors. An ItemNumber error counts only when the current import process type goes with
        /// its manual item-number setting. Example: ImportUBLInvoice with ManualItemNumber true and
        /// an ItemNumber error gives false; the same error with ManualItemNumber false gives true.
        /// </summary>
        public bool isInvoiceValid
        {
            get
            {
                if (errors.Count <= 0)
                {
                    return true;
                }
                else
                    if (!errors.ContainsKey("CreditorNumber") & !errors.ContainsKey("ExternalInvoiceID") & !errors.ContainsKey("ExternalCustomerID") & !errors.ContainsKey("InvoiceDate") & !errors.ContainsKey("InvoiceBookingDate") & !errors.ContainsKey("InvoiceCostBookingDate") & !errors.ContainsKey("InvoiceDueDate") & !errors.ContainsKey("InvoiceDescription") & !errors.ContainsKey("InvoiceTotal") & !errors.ContainsKey("InvoiceVATTotal") & !errors.ContainsKey("JournalRowDescription") & !errors.ContainsKey("KingVATCode") & !errors.ContainsKey("LedgerNumber") & !errors.ContainsKey("PaymentDescription") & !errors.ContainsKey("VATNumber") & !errors.ContainsKey("CurrencyCode"))
                    {
                        // The UBLToKing and ImportUBLSalesInvoice types use
                        // ManualItemNumberSalesInvoices, and the next check covers the
                        // purchase-side types with ManualItemNumber.
                        if ((ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.UBLToKing || ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.ImportUBLSalesInvoice) && KingConfigSingleton.Instance.ManualItemNumberSalesInvoices == true)
                        {
                            if (errors.ContainsKey("ItemNumber"))
                            {
                                return false;
                            }
                        }
                        if ((ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.ImportUBLInvoice || ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.UBLToKingCombined) && KingConfigSingleton.Instance.ManualItemNumber == true)
                        {
                            if (errors.ContainsKey("ItemNumber"))
                            {
                                return false;
                            }
                        }
                        return true;
                    }
                    else
                        return false;
            }
        }

        /// <summary>
        /// Split-cost variant. It checks the line-level keys (LineKingVATCode, LineLedgerNumber,
        /// the line totals, RowDescription, LineInvoiceReference, RowBookingDate and others)
        /// instead of the header VAT code, ledger, customer ID and VAT total, and keeps the same
        /// ItemNumber rule.
        /// </summary>
        public bool isInvoiceValidForSplitCost
        {
            get
            {
                if (errors.Count <= 0)
                {
                    return true;
                }
                else
                    if (!errors.ContainsKey("CreditorNumber") & !errors.ContainsKey("ExternalInvoiceID") & !errors.ContainsKey("InvoiceDate") & !errors.ContainsKey("InvoiceBookingDate") & !errors.ContainsKey("InvoiceCostBookingDate") & !errors.ContainsKey("InvoiceDueDate") & !errors.ContainsKey("InvoiceDescription") & !errors.ContainsKey("InvoiceTotal") & !errors.ContainsKey("JournalRowDescription") & !errors.ContainsKey("PaymentDescription") & !errors.ContainsKey("VATNumber") & !errors.ContainsKey("LineKingVATCode") & !errors.ContainsKey("LineLedgerNumber") & !errors.ContainsKey("LineTotal") & !errors.ContainsKey("LineVATTarriff") & !errors.ContainsKey("LineVATTotal") & !errors.ContainsKey("RowDescription") & !errors.ContainsKey("LineInvoiceReference") & !errors.ContainsKey("LineCurrencyCode") & !errors.ContainsKey("CurrencyCode") & !errors.ContainsKey("RowBookingDate"))
                    {
                        if ((ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.UBLToKing || ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.ImportUBLSalesInvoice) && KingConfigSingleton.Instance.ManualItemNumberSalesInvoices == true)
                        {
                            if (errors.ContainsKey("ItemNumber"))
                            {
                                return false;
                            }
                        }
                        if ((ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.ImportUBLInvoice || ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.UBLToKingCombined) && KingConfigSingleton.Instance.ManualItemNumber == true)
                        {
                            if (errors.ContainsKey("ItemNumber"))
                            {
                                return false;
                            }
                        }
                        return true;
                    }
                    else
                        return false;
            }
        }

        /// <summary>
        /// Approver form validity depends only on the three approver keys.
        /// </summary>
        public bool IsWorkflowApproverValid
        {
            get
            {
                if (errors.Count <= 0)
                {
                    return true;
                }
                else
                    if (!errors.ContainsKey("WorkflowApproverName") & !errors.ContainsKey("WorkflowApproverEmail") & !errors.ContainsKey("WorkflowApproverApproverGroup"))
                    return true;
                else
                    return false;
            }
        }

        /// <summary>
        /// User-right validity depends on the approver group key alone.
        /// </summary>
        public bool IsKingConfigUserRightValid
        {
            get
            {
                if (errors.Count <= 0)
                {
                    return true;
                }
                else
                    if (!errors.ContainsKey("WorkflowApproverApproverGroup"))
                    return true;
                else
                    return false;
            }
        }

        /// <summary>
        /// User form validity across its seven keys. WorkflowUser and PortalCustomer are also
        /// cleared by any SkipInvoice call to IsNameValid.
        /// </summary>
        public bool IsUserValid
        {
            get
            {
                if (errors.Count <= 0)
                {
                    return true;
                }
                else
                    if (!errors.ContainsKey("UserName") & !errors.ContainsKey("Password") & !errors.ContainsKey("UserEmail") & !errors.ContainsKey("AzureADAccount") & !errors.ContainsKey("WorkflowUser") & !errors.ContainsKey("PortalCustomer") & !errors.ContainsKey("PortalCustomerKingAdministratieCode"))
                    return true;
                else
                    return false;
            }
        }

        /// <summary>
        /// Keyword form validity; the short-circuit &amp;&amp; gives the same result as the &amp;
        /// used in the other properties.
        /// </summary>
        public bool IsKeywordValid
        {
            get
            {
                if (errors.Count <= 0)
                {
                    return true;
                }
                else
                    if (!errors.ContainsKey("Keyword") && !errors.ContainsKey("CreditorNumber") && !errors.ContainsKey("ExtraCreditorNumber") && !errors.ContainsKey("LedgerNumber") && !errors.ContainsKey("Word"))
                    return true;
                else
                    return false;
            }
        }

        /// <summary>
        /// Builds the readable list of configuration errors. It drops keys whose feature is off
        /// and, when IgnoreSalesInvoicesFields is true, the sales-invoice keys; it maps the rest
        /// through GetStringNames, sorts the labels alphabetically and joins them with a comma and
        /// a newline. Example: errors on OwnVATID and AdministratieCode give the AdministratieCode
        /// label, a comma and newline, then the OwnVATID label. With no remaining keys the result
        /// is an empty string.
        /// </summary>
        private string GetErrorString(Dictionary<string, List<string>> errorlist, bool IgnoreSalesInvoicesFields = true)
        {
            string stringsketch = "";
            List<ErrorFieldDescription> ErrorField = new List<ErrorFieldDescription>();

            //Create list from Dictionary
            foreach (var row in errorlist)
            {
                // JournalJobFilename and ArchiveJobFilename are hidden while their job-number key
                // is also in error, so each pair is listed only once.
                if (((row.Key == "GAccountVRName" & !ConfigValidation.Instance.ProcessGAccount) | (row.Key == "GAccountPercentageVRName" & !ConfigValidation.Instance.ProcessGAccount) | (row.Key == "KingWebserviceLocation" & !ConfigValidation.Instance.AllowBlockInvoices) | (row.Key == "KingWebservicePort" & !ConfigValidation.Instance.AllowBlockInvoices) | (row.Key == "JournalJobFilename" & errorlist.ContainsKey("JournalJobNumber")) | (row.Key == "ArchiveJobFilename" & errorlist.ContainsKey("ArchiveJobNumber")) | (row.Key == "KingDagboekCodeVerkoopfacturen" && IgnoreSalesInvoicesFields) | (row.Key == "KingDigitaalArchiefsoortCodeSalesInvoice" && IgnoreSalesInvoicesFields) | (row.Key == "LocatiePDFScanBestandenVerkoopfacturen" && IgnoreSalesInvoicesFields)))
                {
                    //Don't add
                }
                else
                    ErrorField.Add(new ErrorFieldDescription() { Description = GetStringNames(row.Key) });
            }

            //Order list
            List<string> str = new List<string>();
            if (ErrorField.Count > 0)
            {
                foreach (ErrorFieldDescription val in ErrorField.OrderBy(x => x.Description))
                {
                    str.Add(val.Description);
                }
            }

            //Build up a string
            if (str.Count > 0)
            {
                stringsketch = stringsketch + string.Join("," + Environment.NewLine, str);
            }

            return stringsketch;
        }

        /// <summary>
        /// Maps an error key to the label shown to the user, and returns unknown keys unchanged.
        /// The G-account and webservice labels are used only while their feature is on; otherwise
        /// the raw key is returned.
        /// </summary>
        private string GetStringNames(string field)
        {
            if (field == "AdministratieCode")
            {
                return "Administratie - Administratie Code";
            }
            else if (field == "KingDagboekCode")
            {
                return "Inkoopfacturen - King dagboekcode voor inkoopfacturen";
            }
            else if (field == "LocatieKingjobexe")
            {
                return "Kingjob.exe locatie";
            }
            else if (field == "JournalJobFilename")
            {
                return "King Job Journaal bestandsnaam (instellen in King)";
            }
            else if (field == "LocatiePDFScanBestanden")
            {
                return "Inkoopfacturen - Locatie PDF scanbestanden inkoopfacturen";
            }
            else if (field == "ArchiveJobNumber")
            {
                return "Digitaal Archief importbestand - King Job nummer";
            }
            else if (field == "JournalJobNumber")
            {
                return "Journaalpost importbestand - King Job nummer";
            }
            else if (field == "OwnVATID")
            {
                return "BTW nummer van de administratie (instellen in King)";
            }
            else if (field == "CustomDescription")
            {
                return "Journaalpost importbestand - Standaard boekstuk omschrijving";
            }
            else if (field == "CustomJournalRowDescription")
            {
                return "Journaalpost importbestand - Standaard factuur omschrijving";
            }
            else if (field == "CustomPaymentDescription")
            {
                return "Journaalpost importbestand - Standaard betalingskenmerk indeling";
            }
            else if (field == "CustomBoekingsgangDescription")
            {
                return "Journaalpost importbestand - Boekingsgang omschrijving";
            }
            else if (field == "ArchiveJobFilename")
            {
                return "King Job Archiefstukken bestandsnaam (instellen in King)";
            }
            else if (field == "ArchiefstukOpmerkingveld")
            {
                return "Digitaal Archief importbestand - Vul archiefstuk opmerking met";
            }
            else if (field == "KingDigitaalArchiefCode")
            {
                return "Inkoopfacturen - King Digitaal-archiefsoort code";
            }
            else if (field == "KingDagboekCodeVerkoopfacturen")
            {
                return "Verkoopfacturen - King dagboekcode voor verkoopfacturen";
            }
            else if (field == "KingDigitaalArchiefsoortCodeSalesInvoice")
            {
                return "Verkoopfacturen - King Digitaal-archiefsoort code";
            }
            else if (field == "LocatiePDFScanBestandenVerkoopfacturen")
            {
                return "Verkoopfacturen - Locatie PDF scanbestanden verkoopfacturen";
            }
            else if (field == "CustomDev_PDFLocation1")
            {
                return "Maatwerk - Locatie Maatwerk PDF scanbestanden";
            }
            else if (field == "CustomDev_XMLLocation1")
            {
                return "Maatwerk - Locatie Maatwerk XML exportbestanden";
            }
            else if (field == "Go2UBLAccount")
            {
                return "UBL Facturen - go2UBL API gebruikersnaam";
            }
            else if (field == "InvoiceSharingUser")
            {
                return "UBL Facturen - InvoiceSharing API gebruikersnaam";
            }
            else if (field == "PasswordOsp")
            {
                return "Inkoopfacturen - Wachtwoord OpenstaandePost_wijzigen";
            }
            else if (field == "PasswordRemoveInvoice")
            {
                return "Inkoopfacturen - Wachtwoord Boekingsgang_Journaalpost_Verwijderen";
            }
            else if (field == "PasswordTest")
            {
                return "Inkoopfacturen - Wachtwoord Webservice_Test";
            }
            else
            {
                // Reached only for keys without a fixed label above.
                if (ConfigValidation.Instance.ProcessGAccount)
                {
                    if (field == "GAccountVRName")
                    {
                        return "G-Rekening - G-Rekening crediteur vrije rubriek";
                    }
                    else if (field == "GAccountPercentageVRName")
                    {
                        return "G-Rekening - G-Rekening percentage vrije rubriek";
                    }
                }

                if (ConfigValidation.Instance.AllowBlockInvoices)
                {
                    if (field == "KingWebserviceLocation")
                    {
                        return "Inkoopfacturen - King Webservice locatie";
                    }
                    else if (field == "KingWebservicePort")
                    {
                        return "Inkoopfacturen - King Webservice poort";
                    }
                }

                return field;
            }
        }

        #endregion //isConfigurationValid

        #region IDataErrorInfo Members

        /// <summary>
        /// Shared state: a property or flag key mapped to its messages. A key is present only while
        /// its list is non-empty, which the validity properties rely on through ContainsKey and
        /// Count.
        /// </summary>
        private Dictionary<string, List<string>> errors = new Dictionary<string, List<string>>();

        /// <summary>
        /// Ignores a message that is already present for the key. Hard errors go to the front and
        /// warnings to the back, so the indexer shows errors first. Example: warning W, then error
        /// E, yields E, then W.
        /// </summary>
        public void AddError(string propertyName, string error, bool isWarning)
        {
            if (!errors.ContainsKey(propertyName)) errors[propertyName] = new List<string>();
            if (!errors[propertyName].Contains(error))
            {
                if (isWarning) errors[propertyName].Add(error); else errors[propertyName].Insert(0, error);
            }
        }

        /// <summary>
        /// Removing a message that is not present does nothing. Removing the last one deletes the
        /// key, so the field no longer counts as being in error.
        /// </summary>
        public void RemoveError(string propertyName, string error)
        {
            if (errors.ContainsKey(propertyName) &&
                errors[propertyName].Contains(error))
            {
                errors[propertyName].Remove(error);
                if (errors[propertyName].Count == 0) errors.Remove(propertyName);
            }
        }

        /// <summary>
        /// Holder that GetErrorString uses to sort the labels.
        /// </summary>
        public class ErrorFieldDescription
        {
            public string Description { get; set; }
        }

        /// <summary>
        /// The object-level error is always empty; all errors are reported per property.
        /// </summary>
        public string Error
        {
            get { return ""; }
        }

        /// <summary>
        /// IDataErrorInfo lookup used by bindings: null when the property has no messages,
        /// otherwise all of its messages joined by newlines.
        /// </summary>
        public string this[string propertyName]
        {
            get { return (!errors.ContainsKey(propertyName) ? null : String.Join(Environment.NewLine, errors[propertyName])); }
        }

        #endregion //IDataErrorInfo Members

        #endregion //Props

        #endregion //Methods
    }
}
