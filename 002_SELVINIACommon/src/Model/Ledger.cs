/*
 * Describes a ledger account. The three lower-case properties at the top are plain and never
 * notify. Every property from LedgerNumber down stores into its backing field and then calls
 * OnPropertyChanged with its own name, so listeners hear of each set, even when the value is
 * unchanged. All values are strings, including the numbers, so leading zeros and non-numeric codes
 * survive as given.
 */
using System.ComponentModel;

namespace SELVINIA.Common.Model
{
    public class Ledger : ObjectBase
    {

        /// <summary>
        /// These are set without notification. combined is stored rather than computed from
        /// rksnummer and rksomschrijving, so it does not follow changes to either.
        /// </summary>
        public string rksnummer { get; set; }
        public string rksomschrijving { get; set; }
        public string combined { get; set; }


        private string _LedgerNumber;

        private string _KPNumber;

        private string _KDNumber;

        private string _KingZoekCode;

        private string _Description;

        private string _Type;

        private string _BookingSide;

        private string _PrintingSide;

        public string LedgerNumber
        {
            get { return _LedgerNumber; }
            set
            {
                _LedgerNumber = value;
                OnPropertyChanged("LedgerNumber");
            }
        }

        public string KPNumber
        {
            get { return _KPNumber; }
            set
            {
                _KPNumber = value;
                OnPropertyChanged("KPNumber");
            }
        }

        public string KDNumber
        {
            get { return _KDNumber; }
            set
            {
                _KDNumber = value;
                OnPropertyChanged("KDNumber");
            }
        }

        public string KingZoekCode
        {
            get { return _KingZoekCode; }
            set
            {
                _KingZoekCode = value;
                OnPropertyChanged("KingZoekCode");
            }
        }

        public string Description
        {
            get { return _Description; }
            set
            {
                _Description = value;
                OnPropertyChanged("Description");
            }
        }

        public string Type
        {
            get { return _Type; }
            set
            {
                _Type = value;
                OnPropertyChanged("Type");
            }
        }

        /// <summary>
        /// BookingSide and PrintingSide are free strings; nothing here restricts them to particular
        /// values.
        /// </summary>
        public string BookingSide
        {
            get { return _BookingSide; }
            set
            {
                _BookingSide = value;
                OnPropertyChanged("BookingSide");
            }
        }

        public string PrintingSide
        {
            get { return _PrintingSide; }
            set
            {
                _PrintingSide = value;
                OnPropertyChanged("PrintingSide");
            }
        }

    }
}
