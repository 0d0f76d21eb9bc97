/*
 * Holds one keyword rule for an administration: a word, plus a creditor, ledger number, VAT code
 * and journal row description, most of them paired with a Set toggle. Each setter stores the
 * value, reruns IsNameValid for the affected field with the matching toggle as the last argument,
 * and then raises OnPropertyChanged, so the check follows both the value and its toggle. Two pairs
 * of flags are linked through their setters so that a split row flag is only on while its Set flag
 * is on. Static methods copy data between this class and KeywordDAL rows to load, insert, update
 * and delete.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SELVINIA.DAL;
using SELVINIA.Helpers;

namespace SELVINIA.Common.Model
{
    public class Keyword : ObjectBase, IKeyword
    {
        /// <summary>
        /// Runs every field check once on the fresh object, where all strings are null and all
        /// toggles false, before any setter has run.
        /// </summary>
        public Keyword()
        {
            AreFieldsValid();
        }

        /// <summary>
        /// Database key. SaveKeyword does not send it, while UpdateKeyword and DeleteKeyword use it
        /// to find the row.
        /// </summary>
        public long ID { get; set; }
        public string FilterType { get; set; }
        public string CreditorType { get; set; }
        public string AdministratieCode { get; set; }
        public string KeywordType { get; set; }


        #region Silverlight properties
        private string _word;
        /// <summary>
        /// The setter checks the trimmed text but stores the value as given; SaveKeyword and
        /// UpdateKeyword trim it again before writing.
        /// </summary>
        public string Word
        {
            get { return _word; }
            set
            {
                if (_word != value)
                {
                    _word = value;
                    IsNameValid("Word", value?.Trim());
                    OnPropertyChanged("Word");
                }
            }
        }
        private string _creditorNumber;
        /// <summary>
        /// Checked with the last argument fixed at true, while the other fields pass their Set
        /// toggle there.
        /// </summary>
        public string CreditorNumber
        {
            get { return _creditorNumber; }
            set
            {
                if (_creditorNumber != value)
                {
                    _creditorNumber = value;
                    IsNameValid("CreditorNumber", value, false, false, null, true);
                    OnPropertyChanged("CreditorNumber");
                }
            }
        }
        private string _extraCreditorNumber;
        /// <summary>
        /// The setter checks this field with SetCreditor. The constructor's pass uses SetCreditor
        /// or SetWarehouseCreditor, and setting either toggle rechecks this field with that
        /// toggle's new value.
        /// </summary>
        public string ExtraCreditorNumber
        {
            get { return _extraCreditorNumber; }
            set
            {
                if (_extraCreditorNumber != value)
                {
                    _extraCreditorNumber = value;
                    IsNameValid("ExtraCreditorNumber", value, false, false, null, SetCreditor);
                    OnPropertyChanged("ExtraCreditorNumber");
                }
            }
        }
        private string _ledgerNumber;
        public string LedgerNumber
        {
            get { return _ledgerNumber; }
            set
            {
                if (_ledgerNumber != value)
                {
                    _ledgerNumber = value;
                    IsNameValid("LedgerNumber", value, false, false, null, SetLedger);
                    OnPropertyChanged("LedgerNumber");
                }
            }
        }
        private bool _setCreditor;
        /// <summary>
        /// Changing the toggle rechecks ExtraCreditorNumber with the new toggle value, so the
        /// field's check is refreshed without the field itself being assigned.
        /// </summary>
        public bool SetCreditor
        {
            get { return _setCreditor; }
            set
            {
                if (_setCreditor != value)
                {
                    _setCreditor = value;
                    IsNameValid("ExtraCreditorNumber", this.ExtraCreditorNumber, false, false, null, value);
                    OnPropertyChanged("SetCreditor");
                }
            }
        }
        private bool _SetWarehouseCreditor;
        /// <summary>
        /// Shares ExtraCreditorNumber with SetCreditor; its setter rechecks that field with its own
        /// new value only.
        /// </summary>
        public bool SetWarehouseCreditor
        {
            get { return _SetWarehouseCreditor; }
            set
            {
                if (_SetWarehouseCreditor != value)
                {
                    _SetWarehouseCreditor = value;
                    IsNameValid("ExtraCreditorNumber", this.ExtraCreditorNumber, false, false, null, value);
                    OnPropertyChanged("SetWarehouseCreditor");
                }
            }
        }
        private bool _setLedger;
        /// <summary>
        /// Turning this off also clears GenerateSplitRow. Together with the GenerateSplitRow
        /// setter, this keeps the rule that a split row flag is never left on while SetLedger is
        /// off.
        /// </summary>
        public bool SetLedger
        {
            get { return _setLedger; }
            set
            {
                if (_setLedger != value)
                {
                    _setLedger = value;
                    IsNameValid("LedgerNumber", this.LedgerNumber, false, false, null, value);
                    OnPropertyChanged("SetLedger");

                    // Example: setting SetLedger to false while GenerateSplitRow is true stores
                    // false, then sets GenerateSplitRow to false. That setter sees false and
                    // leaves SetLedger alone, so the pair settles in one round.
                    if (!value)
                    {
                        GenerateSplitRow = false;
                    }
                }
            }
        }
        private bool _generateSplitRow;
        /// <summary>
        /// Turning this on forces SetLedger on. LedgerNumber is rechecked first with this flag's
        /// value and then, through the SetLedger setter, with true.
        /// </summary>
        public bool GenerateSplitRow
        {
            get { return _generateSplitRow; }
            set
            {
                if (_generateSplitRow != value)
                {
                    _generateSplitRow = value;
                    IsNameValid("LedgerNumber", this.LedgerNumber, false, false, null, value);
                    OnPropertyChanged("GenerateSplitRow");

                    // The inequality guards in both setters stop them from calling each other
                    // endlessly; when SetLedger is already true this assignment changes nothing.
                    if (value)
                    {
                        SetLedger = true;
                    }
                }
            }
        }

        private bool _setVATCode;
        /// <summary>
        /// Same link as SetLedger, here between KingVATCode and GenerateSplitRowVAT: turning this
        /// off clears GenerateSplitRowVAT.
        /// </summary>
        public bool SetVATCode
        {
            get { return _setVATCode; }
            set
            {
                if (_setVATCode != value)
                {
                    _setVATCode = value;
                    IsNameValid("KingVATCode", this.KingVATCode, false, false, null, value);
                    OnPropertyChanged("SetVATCode");


                    if (!value)
                    {
                        GenerateSplitRowVAT = false;
                    }
                }
            }
        }

        private bool _generateSplitRowVAT;
        public bool GenerateSplitRowVAT
        {
            get { return _generateSplitRowVAT; }
            set
            {
                if (_generateSplitRowVAT != value)
                {
                    _generateSplitRowVAT = value;
                    IsNameValid("KingVATCode", this.KingVATCode, false, false, null, value);
                    OnPropertyChanged("GenerateSplitRowVAT");
                    // Turning the VAT split row on forces SetVATCode on. As with the ledger pair,
                    // the equality checks end the chain after one step.
                    if (value)
                    {
                        SetVATCode = true;
                    }                    
                }
            }
        }
        private string _KingVATCode;
        /// <summary>
        /// Checked with SetVATCode as the last argument, so the result depends on whether that
        /// toggle was set first.
        /// </summary>
        public string KingVATCode
        {
            get { return _KingVATCode; }
            set
            {
                if (_KingVATCode != value)
                {
                    _KingVATCode = value;
                    IsNameValid("KingVATCode", value, false, false, null, SetVATCode);
                    OnPropertyChanged("KingVATCode");
                }
            }
        }

        private bool _SetJournalRowDescription;
        /// <summary>
        /// Paired with JournalRowDescription: changing the toggle rechecks the current description
        /// with the new value.
        /// </summary>
        public bool SetJournalRowDescription
        {
            get { return _SetJournalRowDescription; }
            set
            {
                if (_SetJournalRowDescription!= value)
                {
                    _SetJournalRowDescription = value;
                    IsNameValid("SetJournalRowDescription", this.JournalRowDescription, false, false,null, value);
                    OnPropertyChanged("SetJournalRowDescription");
                }
            }
        }

        private string _JournalRowDescription;
        /// <summary>
        /// The check reads the property back after storing it, which at that point equals value,
        /// with SetJournalRowDescription as the toggle.
        /// </summary>
        public string JournalRowDescription
        {
            get { return _JournalRowDescription; }
            set
            {
                if (_JournalRowDescription != value)
                {
                    _JournalRowDescription = value;
                    IsNameValid("JournalRowDescription", this.JournalRowDescription, false, false, null, this.SetJournalRowDescription);
                    OnPropertyChanged("JournalRowDescription");
                }
            }
        }
        #endregion
 
        /// <summary>
        /// Loads rows from KeywordDAL for one administration, creditor type and keyword type, and
        /// copies each into a new Keyword. The object initializer goes through the setters, so
        /// every assignment reruns a check and raises PropertyChanged, and the order matters.
        /// Example: a row with SetLedger false and GenerateSplitrow true comes back with both true,
        /// because GenerateSplitRow is assigned after SetLedger and forces it on. KingVATCode is
        /// checked once with SetVATCode still false, then again when SetVATCode is assigned.
        /// </summary>
        public static List<Keyword> GetKeywordsByAdministratieCode(string AdministratieCode, string CreditorType, string KeywordType)
        {
            List<Keyword> keywordslist = new List<Keyword>();
            try
            {
                keywordslist = KeywordDAL.GetKeywordsByAdministratieCode(AdministratieCode, CreditorType, KeywordType)
                    .Select(keyword => keyword)
                    .Select(x => new Keyword()
                        {
                            ID = x.ID,
                            AdministratieCode = x.AdministratieCode,
                            CreditorNumber = x.CreditorNumber,
                            ExtraCreditorNumber = x.ExtraCreditorNumber,
                            FilterType = x.FilterType,
                            Word = x.Keyword,
                            LedgerNumber = x.LedgerNumber,
                            SetCreditor = x.SetCreditor,
                            SetLedger = x.SetLedger,
                            CreditorType = x.CreditorType,
                            JournalRowDescription = x.JournalRowDescription,
                            KingVATCode = x.KingVATCode,
                            SetJournalRowDescription = x.SetJournalRowDescription,
                            SetVATCode = x.SetVATCode,
                            GenerateSplitRow = x.GenerateSplitrow,
                            GenerateSplitRowVAT = x.GenerateSplitRowVAT,
                            SetWarehouseCreditor = x.SetWarehouseCreditor
                        }).ToList();

                return keywordslist;
            }
            catch (Exception)
            {
                // The bare throw passes DAL exceptions on with their original stack trace.
                throw;
            }
        }
        /// <summary>
        /// Same mapping and setter order as the static loader, narrowed to one creditor number. The
        /// result is a new list of new objects; this instance is left unchanged.
        /// </summary>
        public List<Keyword> GetKeywordsByAdministratieCodeAndCreditorNumber(string AdministratieCode, string CreditorNumber, string CreditorType, string KeywordType)
        {
            List<Keyword> keywordslist = new List<Keyword>();
            try
            {
                keywordslist = KeywordDAL.GetKeywordsByAdministratieCodeAndCreditorNumber(AdministratieCode, CreditorNumber, CreditorType, KeywordType)
                    .Select(keyword => keyword)
                    .Select(x => new Keyword()
                    {
                        ID = x.ID,
                        AdministratieCode = x.AdministratieCode,
                        CreditorNumber = x.CreditorNumber,
                        ExtraCreditorNumber = x.ExtraCreditorNumber,
                        FilterType = x.FilterType,
                        Word = x.Keyword,
                        LedgerNumber = x.LedgerNumber,
                        SetCreditor = x.SetCreditor,
                        SetLedger = x.SetLedger,
                        CreditorType = x.CreditorType,
                        JournalRowDescription = x.JournalRowDescription,
                        KingVATCode = x.KingVATCode,
                        SetJournalRowDescription = x.SetJournalRowDescription,
                        SetVATCode = x.SetVATCode,
                        GenerateSplitRow = x.GenerateSplitrow,
                        GenerateSplitRowVAT = x.GenerateSplitRowVAT,
                        SetWarehouseCreditor = x.SetWarehouseCreditor
                    }).ToList();

                return keywordslist;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Copies the fields into a new KeywordDAL row without an ID and returns the long that
        /// KeywordDAL.SaveKeyword gives back. A null keyword returns 0 and the DAL is not called.
        /// </summary>
        public static long SaveKeyword(Keyword keyword)
        {
            KeywordDAL DALKeyword = new KeywordDAL();
            if (keyword != null)
            {
                DALKeyword.AdministratieCode = keyword.AdministratieCode;
                DALKeyword.CreditorNumber = keyword.CreditorNumber;
                DALKeyword.ExtraCreditorNumber = keyword.ExtraCreditorNumber;
                // Text goes through Left with a limit per column: 20 for FilterType, 4000 for the
                // trimmed Word and 50 for JournalRowDescription. Word uses ?., so a null Word
                // stays null; FilterType and JournalRowDescription reach Left as they are, null
                // included.
                DALKeyword.FilterType = keyword.FilterType.Left(20);
                DALKeyword.Keyword = keyword.Word?.Trim().Left(4000);
                DALKeyword.LedgerNumber = keyword.LedgerNumber;
                DALKeyword.SetCreditor = keyword.SetCreditor;
                DALKeyword.SetLedger = keyword.SetLedger;
                DALKeyword.GenerateSplitrow = keyword.GenerateSplitRow;
                DALKeyword.CreditorType = keyword.CreditorType;
                DALKeyword.GenerateSplitRowVAT = keyword.GenerateSplitRowVAT;
                DALKeyword.JournalRowDescription = keyword.JournalRowDescription.Left(50);
                DALKeyword.KingVATCode = keyword.KingVATCode;
                DALKeyword.SetJournalRowDescription = keyword.SetJournalRowDescription;
                DALKeyword.SetVATCode = keyword.SetVATCode;
                DALKeyword.KeywordType = keyword.KeywordType;
                DALKeyword.SetWarehouseCreditor = keyword.SetWarehouseCreditor;
                
                return KeywordDAL.SaveKeyword(DALKeyword);
            }
            return 0;
        }
        /// <summary>
        /// Same copy as SaveKeyword plus ID, which selects the row to change; returns the DAL's
        /// result, or 0 for a null keyword.
        /// </summary>
        public static long UpdateKeyword(Keyword keyword)
        {
            KeywordDAL DALKeyword = new KeywordDAL();
            if (keyword != null)
            {
                DALKeyword.ID = keyword.ID;
                DALKeyword.AdministratieCode = keyword.AdministratieCode;
                DALKeyword.CreditorNumber = keyword.CreditorNumber;
                DALKeyword.ExtraCreditorNumber = keyword.ExtraCreditorNumber;
                DALKeyword.FilterType = keyword.FilterType.Left(20);
                DALKeyword.Keyword = keyword.Word?.Trim().Left(4000);
                DALKeyword.LedgerNumber = keyword.LedgerNumber;
                DALKeyword.SetCreditor = keyword.SetCreditor;
                DALKeyword.SetLedger = keyword.SetLedger;
                DALKeyword.GenerateSplitrow = keyword.GenerateSplitRow;
                DALKeyword.CreditorType = keyword.CreditorType;
                DALKeyword.GenerateSplitRowVAT = keyword.GenerateSplitRowVAT;
                DALKeyword.JournalRowDescription = keyword.JournalRowDescription.Left(50);
                DALKeyword.KingVATCode = keyword.KingVATCode;
                DALKeyword.SetJournalRowDescription = keyword.SetJournalRowDescription;
                DALKeyword.SetVATCode = keyword.SetVATCode;
                DALKeyword.KeywordType = keyword.KeywordType;
                DALKeyword.SetWarehouseCreditor = keyword.SetWarehouseCreditor;
                return KeywordDAL.UpdateKeyword(DALKeyword);
            }
            return 0;
        }

        /// <summary>
        /// A null keyword counts as done and returns true without a DAL call; otherwise the row is
        /// deleted by ID alone.
        /// </summary>
        public static bool DeleteKeyword(Keyword keyword)
        {
            if (keyword == null) return true;
            return KeywordDAL.DeleteKeyword(keyword.ID);
        }

        /// <summary>
        /// Runs all six field checks in one pass with the current toggles and returns true in every
        /// case, leaving the outcome of the checks to IsNameValid.
        /// </summary>
        private bool AreFieldsValid()
        {
            // Word and CreditorNumber are passed with only the name and value.
            IsNameValid("Word", this.Word);
            IsNameValid("CreditorNumber", this.CreditorNumber);
            bool validationFld = false;
            // ExtraCreditorNumber gets true when either creditor toggle is on; for example,
            // SetWarehouseCreditor true and SetCreditor false still gives true.
            if (this.SetWarehouseCreditor || this.SetCreditor)
            {
                validationFld = true;
            }
            IsNameValid("ExtraCreditorNumber", this.ExtraCreditorNumber, false, false, null, validationFld);
            IsNameValid("LedgerNumber", this.LedgerNumber, false, false, null, this.SetLedger);
            IsNameValid("KingVATCode", this.KingVATCode, false, false, null, this.SetVATCode);
            IsNameValid("JournalRowDescription", this.JournalRowDescription, false, false, null, this.SetJournalRowDescription);
            return true;
        }
    }

}
