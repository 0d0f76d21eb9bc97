/*
 * Holds one relation's company, address, tax, bank and ledger details as string and boolean
 * properties on an ObjectBase. Every setter writes its backing field and then calls
 * OnPropertyChanged with that property's own name, so whatever the base does with that call runs
 * on each assignment. No setter validates, trims or compares values, so nulls, empty strings and
 * repeated values are stored and reported exactly as given.
 */
namespace SELVINIA.Common.Model
{
    /// <summary>
    /// Pure data holder with no constructor or methods, so a new instance has every string at null
    /// and both flags at false until something assigns them.
    /// </summary>
    public class Relation : ObjectBase
    {
        #region properties

        /// <summary>
        /// Backing fields are written only by the matching property setters below; assigning a
        /// field directly would skip the OnPropertyChanged call.
        /// </summary>
        private string _CreditorNumber;
        private string _CompanyName;
        private string _CompanyName2;
        private string _StreetName;
        private string _HouseNumber;
        private string _PostalCode;
        private string _City;
        private string _CountryCode;
        private string _KingZoekcode;
        private string _VATNumber;
        private string _KingVATCode;
        private string _KingPaymentCondition;
        private string _LedgerNumber;
        private string _IBANNumber;
        private string _KvKNumber;
        /// <summary>
        /// The two flags are independent of each other and of _IBANNumber: clearing or changing the
        /// IBAN leaves them as they were.
        /// </summary>
        private bool _IBANNumberIsDefault;
        private bool _IBANNumberIsDefaultForPayment;

        public string CreditorNumber
        {
            get
            {
                return _CreditorNumber;
            }
            set
            {
                // The field is written before the notification, so a handler that reads
                // CreditorNumber during the call already sees the new value.
                _CreditorNumber = value;
                // The name is a literal string that must match the property name exactly; renaming
                // the property without this string would report a name that no longer exists.
                OnPropertyChanged("CreditorNumber");
            }
        }
        public string CompanyName
        {
            get
            {
                return _CompanyName;
            }
            set
            {
                _CompanyName = value;
                OnPropertyChanged("CompanyName");
            }
        }

        public string CompanyName2
        {
            get
            {
                return _CompanyName2;
            }
            set
            {
                _CompanyName2 = value;
                OnPropertyChanged("CompanyName2");
            }
        }
        public string StreetName
        {
            get
            {
                return _StreetName;
            }
            set
            {
                _StreetName = value;
                OnPropertyChanged("StreetName");
            }
        }
        /// <summary>
        /// Kept as text, so any characters after the digits are stored as given and no numeric
        /// parsing or range check applies.
        /// </summary>
        public string HouseNumber
        {
            get
            {
                return _HouseNumber;
            }
            set
            {
                _HouseNumber = value;
                OnPropertyChanged("HouseNumber");
            }
        }
        public string PostalCode
        {
            get
            {
                return _PostalCode;
            }
            set
            {
                // Stored as given with no format check, so spacing and case depend entirely on the
                // caller.
                _PostalCode = value;
                OnPropertyChanged("PostalCode");
            }
        }
        public string City
        {
            get
            {
                return _City;
            }
            set
            {
                _City = value;
                OnPropertyChanged("City");
            }
        }
        public string CountryCode
        {
            get
            {
                return _CountryCode;
            }
            set
            {
                // Not checked against any list of codes; any string, including null, is accepted.
                _CountryCode = value;
                OnPropertyChanged("CountryCode");
            }
        }
        public string KingZoekcode
        {
            get
            {
                return _KingZoekcode;
            }
            set
            {
                _KingZoekcode = value;
                OnPropertyChanged("KingZoekcode");
            }
        }
        public string VATNumber
        {
            get
            {
                return _VATNumber;
            }
            set
            {
                _VATNumber = value;
                OnPropertyChanged("VATNumber");
            }
        }
        public string KingVATCode
        {
            get
            {
                return _KingVATCode;
            }
            set
            {
                _KingVATCode = value;
                OnPropertyChanged("KingVATCode");
            }
        }
        public string KingPaymentCondition
        {
            get
            {
                return _KingPaymentCondition;
            }
            set
            {
                _KingPaymentCondition = value;
                OnPropertyChanged("KingPaymentCondition");
            }
        }
        public string LedgerNumber
        {
            get
            {
                return _LedgerNumber;
            }
            set
            {
                _LedgerNumber = value;
                OnPropertyChanged("LedgerNumber");
            }
        }
        public string IBANNumber
        {
            get
            {
                return _IBANNumber;
            }
            set
            {
                // No checksum or length check happens here, and neither default flag is touched
                // when the number changes.
                _IBANNumber = value;
                OnPropertyChanged("IBANNumber");
            }
        }
        public string KvKNumber
        {
            get
            {
                return _KvKNumber;
            }
            set
            {
                _KvKNumber = value;
                OnPropertyChanged("KvKNumber");
            }
        }
        public bool IBANNumberIsDefault
        {
            get
            {
                return _IBANNumberIsDefault;
            }
            set
            {
                _IBANNumberIsDefault = value;
                // Raised even when the same value is assigned again, because the setter never
                // compares old and new.
                OnPropertyChanged("IBANNumberIsDefault");
            }
        }
        public bool IBANNumberIsDefaultForPayment
        {
            get
            {
                return _IBANNumberIsDefaultForPayment;
            }
            set
            {
                _IBANNumberIsDefaultForPayment = value;
                // Setting this does not change IBANNumberIsDefault, so both flags can be true,
                // both false, or either one alone.
                OnPropertyChanged("IBANNumberIsDefaultForPayment");
            }
        }

        #endregion
    }
}
