/*
 * Models one split line of a scanned invoice for data binding, and stores and loads such lines
 * through SplitInvoiceRowDAL. Property setters round amounts to two decimals, run the inherited
 * field validation and raise change notifications. While UserIsEditing is true, a change to the
 * total, the tariff or VATIncluded recomputes the VAT total through CalculateNewLineVATTotal. The
 * instance methods map every field between the two types, keep the booking date as text in the
 * DAL, and let AddNewSplitInvoiceRow derive a new row from the invoice and the rows already in the
 * collection, with one-cent rounding corrections. Ledger validation reads shared state from
 * CurrentInvoiceSingleton, ProcessType and KingConfigSingleton, and the order of assignments
 * matters, because DoNotPerformKingChecks and UserIsEditing change what later setters do.
 */
using System;
using System.Collections.Generic;
using System.Data.Linq.Mapping;
using System.Linq;
using SELVINIA.DAL;
using SELVINIA.Common;
using System.ComponentModel;
using SELVINIA.Enums;
using Newtonsoft.Json;
using SELVINIA.Helpers;
using SELVINIA.Common.Singletons;

namespace SELVINIA.Common.Model
{
    /// <summary>
    /// IsNameValid, IsDecimalValid, IsDateValid and OnPropertyChanged are not declared in this
    /// class and are called as inherited members. Each validation call passes the property name,
    /// its value and SkipInvoice.
    /// </summary>
    public class SplitInvoiceRow : ObjectBase, ISplitInvoiceRow
    {
        /// <summary>
        /// Written only by the constructor that takes an ISplitInvoiceRow.
        /// </summary>
        private ISplitInvoiceRow _splitinvoice;
        [DefaultValue(false)]
        private bool _SkipInvoice = false;
        [DefaultValue(false)]
        private bool _isDirty = false;
        [DefaultValue(false)]
        private bool _donotperformkingchecks = false;
        [DefaultValue(false)]
        private bool _UserIsEditing = false;
        private DateTime _RowBookingDate;

        /// <summary>
        /// Runs the full validation on fields that are all still unset. Every construction,
        /// including those inside the LINQ projections below, therefore reads
        /// CurrentInvoiceSingleton.Instance.
        /// </summary>
        public SplitInvoiceRow()
        {            
            AreFieldsValid();
        }

        public bool SkipInvoice
        {
            get { return _SkipInvoice; }
            set
            {
                // The new value must be stored before AreFieldsValid runs, because each check
                // inside it reads SkipInvoice.
                _SkipInvoice = value;
                AreFieldsValid();
                // String.Empty is the INotifyPropertyChanged convention for "all properties
                // changed", since the result of every check may have moved.
                OnPropertyChanged(String.Empty);
            }
        }

        /// <summary>
        /// Revalidates all checked fields in one pass, using the same calls their setters make, so
        /// results stay consistent after SkipInvoice changes. ExtraLineLedgerNumber is not part of
        /// this pass.
        /// </summary>
        private void AreFieldsValid()
        {
            IsNameValid("LineKingVATCode", LineKingVATCode, SkipInvoice);
            // Ledger matching is only considered when the current invoice has a journal row
            // reference number; otherwise the ledger number gets the plain name check.
            if(!String.IsNullOrWhiteSpace(CurrentInvoiceSingleton.Instance.JournalrowReferenceNumber))
            {
                //If User has choosen selection reason Sales to Stock Company, go on sales invoice ledgernumber matching. Else go on purchase invoice ledgernumber matching
                string LedgerMatching = "";

                if (ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.SalesInvoiceToStockCompanyAdditionalData || ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.SalesInvoiceProduction)
                {
                    LedgerMatching = KingConfigSingleton.Instance.LedgerMatchingLedgernumberSalesInvoice;
                }
                else
                {
                    LedgerMatching = KingConfigSingleton.Instance.LedgerMatchingLedgernumber;
                }

                // Here the matching check applies to FAC lines only. The LineLedgerNumber setter
                // also applies it to MAGFAC lines. In both places it is skipped once a warehouse
                // receipt has been matched.
                if (LineType == "FAC" && !CurrentInvoiceSingleton.Instance.WarehouseReceiptMatched)
                    {
                     IsNameValid("LineLedgerNumber", LineLedgerNumber, SkipInvoice, true, LedgerMatching);
                    }
                else
                {
                    IsNameValid("LineLedgerNumber", LineLedgerNumber, SkipInvoice);
                }                       
            }
            else
            {
                IsNameValid("LineLedgerNumber", LineLedgerNumber, SkipInvoice);
            }

            // The date check here runs even when DoNotPerformKingChecks is true; only the
            // RowBookingDate setter honours that flag.
            IsDecimalValid("LineTotal", LineTotal, SkipInvoice);
            IsNameValid("LineCurrencyCode", LineCurrencyCode, SkipInvoice);
            IsDecimalValid("LineVATTarriff", LineVATTarriff, SkipInvoice);
            IsDecimalValid("LineVATTotal", LineVATTotal, SkipInvoice);
            IsNameValid("LineInvoiceReference", LineInvoiceReference, SkipInvoice);
            IsNameValid("RowDescription", RowDescription, SkipInvoice);
            IsDateValid("RowBookingDate", RowBookingDate, SkipInvoice);
        }

        /// <summary>
        /// Unlike the parameterless constructor, this one runs no validation and leaves every field
        /// at its default.
        /// </summary>
        public SplitInvoiceRow(ISplitInvoiceRow splitinvoice)
        {            
            _splitinvoice = splitinvoice;
        }

        /// <summary>
        /// A plain flag: no setter in this class changes it.
        /// </summary>
        public bool isDirty
        {
            get { return _isDirty; }
            set { _isDirty = value; }
        }

        public bool DoNotPerformKingChecks
        {
            get { return _donotperformkingchecks; }
            set { _donotperformkingchecks = value; }
        }

        /// <summary>
        /// Loads the split rows of one scanned invoice. CheckForApproverEdited is passed straight
        /// to the DAL query, and the two flags are copied onto every row built.
        /// </summary>
        public List<SplitInvoiceRow> GetSplitInvoicesByInvoiceID(Int64 scannedinvoiceid, bool CheckForApproverEdited, bool UserIsEditing, bool DoNotPerformKingChecks)
        {
            SplitInvoiceRowDAL splitinvoicerowdal = new SplitInvoiceRowDAL();
            List<SplitInvoiceRow> splitrows = new List<SplitInvoiceRow>();
            // The initializer assigns DoNotPerformKingChecks and UserIsEditing first, so they
            // already govern the setters that follow. With UserIsEditing true, the later
            // assignments of LineTotal, LineVATTarriff and VATIncluded each recompute
            // LineVATTotal, and the value left is the one computed when VATIncluded is assigned.
            // With false, the stored amounts are kept as read. The booking date is stored as text
            // and parsed back with Convert.ToDateTime.
            try
            {
                /* Split invoice lines fields are setted manually because of SplitrowFields Collection is not initialized 
                 yet => Prevention of a stackoverflow exception if approver changes some of these values
                 */                        

                splitrows = splitinvoicerowdal.GetSplitInvoicesByInvoiceID(scannedinvoiceid, CheckForApproverEdited).Select(x => new SplitInvoiceRow
                {
                    DoNotPerformKingChecks = DoNotPerformKingChecks,
                    UserIsEditing = UserIsEditing,
                    ID = x.ID,
                    LineKingVATCode = x.KingVATCode,
                    LineLedgerNumber = x.LineLedgerNumber,
                    LineTotal = x.LineTotal,
                    LineCurrencyCode = x.LineCurrencyCode,
                    LineVATTarriff = x.LineVATTarriff,
                    LineVATTotal = x.LineVATTotal,
                    RowBookingDate = Convert.ToDateTime(x.RowBookingDate),
                    RowDescription = x.RowDescription,
                    ScannedInvoiceID = x.ScannedInvoiceID,
                    VATIncluded = x.VATIncluded,
                    RememberForThisCreditor = x.RememberForThisCreditor.GetValueOrDefault(),                    
                    LineType = x.LineType,
                    LineInvoiceReference = x.LineInvoiceReference,
                    ApproverEdited = x.ApproverEdited,
                    EditedSplitRowFields = x.EditedSplitRowFields,
                    EditedByApproverID = x.EditedByApproverID,
                    ProjectCode = x.ProjectCode,
                    SubProjectCode = x.SubProjectCode,
                    ProjectTariffCode = x.ProjectTariffCode,
                    ProjectDescription = x.ProjectDescription,
                    ProjectCategories = x.ProjectCategories,
                    ProjectMutationNumber = x.ProjectMutationNumber
                }).ToList();

                }
            catch (Exception ex)
            {
                // Any failure, in the query or in a setter, is only written to the console.
                // Because ToList throws before the assignment, the caller then receives an empty
                // list.
                Console.WriteLine(ex.Message);
            }
            return splitrows;
        }

        /// <summary>
        /// A reduced read-only load: King checks are off, no recalculation runs, and the VAT code,
        /// tariff, booking date, description, invoice id and creditor flag are left unset.
        /// </summary>
        public List<SplitInvoiceRow> GetSplitInvoicesByInvoiceID_History(Int32 scannedinvoiceid)
        {
            SplitInvoiceRowDAL splitinvoicerowdal = new SplitInvoiceRowDAL();
            List<SplitInvoiceRow> splitrows = new List<SplitInvoiceRow>();
            try
            {
                // CheckForApproverEdited is always false for this query.
                splitrows = splitinvoicerowdal.GetSplitInvoicesByInvoiceID(scannedinvoiceid, false).Select(x => new SplitInvoiceRow()
                {
                    DoNotPerformKingChecks = true,
                    UserIsEditing = false,
                    ID = x.ID,
                    LineLedgerNumber = x.LineLedgerNumber,
                    LineTotal = x.LineTotal,
                    LineCurrencyCode = x.LineCurrencyCode,
                    LineVATTotal = x.LineVATTotal,
                    VATIncluded = x.VATIncluded,
                    LineType = x.LineType,
                    LineInvoiceReference = x.LineInvoiceReference,
                    ProjectCode = x.ProjectCode,
                    SubProjectCode = x.SubProjectCode,
                    ProjectTariffCode = x.ProjectTariffCode,
                    ProjectDescription = x.ProjectDescription,
                    ProjectCategories = x.ProjectCategories,
                    ProjectMutationNumber = x.ProjectMutationNumber
                }).ToList();
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
            return splitrows;
        }      

        /// <summary>
        /// Loads the rows remembered for a creditor under one King configuration. Rows come back
        /// with checks and recalculation off, and without the approver tracking fields.
        /// </summary>
        public List<SplitInvoiceRow> GetSavedSplitInvoicesByCreditorID(int kingconfigid, string creditornumber)
        {
            SplitInvoiceRowDAL splitinvoicerowdal = new SplitInvoiceRowDAL();
            List<SplitInvoiceRow> splitrows = new List<SplitInvoiceRow>();
            try
            {
                splitrows = splitinvoicerowdal.GetSavedSplitInvoicesByCreditorID(kingconfigid, creditornumber).Select(x => new SplitInvoiceRow()
                {
                    DoNotPerformKingChecks = true,
                    UserIsEditing = false,
                    ID = x.ID,
                    LineKingVATCode = x.KingVATCode,
                    LineLedgerNumber = x.LineLedgerNumber,
                    LineTotal = x.LineTotal,
                    LineCurrencyCode = x.LineCurrencyCode,
                    LineVATTarriff = x.LineVATTarriff,
                    LineVATTotal = x.LineVATTotal,
                    RowBookingDate = Convert.ToDateTime(x.RowBookingDate),
                    RowDescription = x.RowDescription,
                    ScannedInvoiceID = x.ScannedInvoiceID,
                    VATIncluded = x.VATIncluded,
                    RememberForThisCreditor = x.RememberForThisCreditor.GetValueOrDefault(),                    
                    LineType = x.LineType,
                    LineInvoiceReference = x.LineInvoiceReference,
                    ProjectCode = x.ProjectCode,
                    SubProjectCode = x.SubProjectCode,
                    ProjectTariffCode = x.ProjectTariffCode,
                    ProjectDescription = x.ProjectDescription,
                    ProjectCategories = x.ProjectCategories,
                    ProjectMutationNumber = x.ProjectMutationNumber
                }).ToList();
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
            return splitrows;
        }

        /*
         * Track changes fields from approver + approverid
         */
        private bool TrackChangesByApprover(SplitInvoiceRowDAL changedrow, long EditedByApproverID)
        {
            // Must run before the row is saved, because it compares the incoming values against
            // the row still stored under the same ID.
            SplitInvoiceRowDAL splitdal = new SplitInvoiceRowDAL();
            //Database Value
            SplitInvoiceRowDAL DatabaseValue = splitdal.GetSplitrowByID(changedrow.ID);

            //Get Changed fields after update
            List<Changes> changelist = DatabaseValue.ComparePropertyValues(changedrow);

            // Starts empty and is replaced by the earlier change list when the stored row already
            // has one, so new entries are appended to the history.
            List<Changes> Changes = new List<Changes>();

            //Load previous Changes if exist
            if (DatabaseValue.EditedSplitRowFields != null)
            {
                // EditedSplitRowFields holds the JSON array written by an earlier call of this
                // method.
                Changes = JsonConvert.DeserializeObject<List<Changes>>(DatabaseValue.EditedSplitRowFields);
            }            

            //Append Changes
            foreach (var dr in changelist)
            {
                // The approver is looked up by ID once for each changed field, and the approver's
                // name is stamped on that entry.
                dr.ApproverName = WorkflowApprover.GetWorkflowApproverByID(EditedByApproverID).WorkflowApproverName;
                Changes.Add(dr);
            }

            //String of Changes as Json
            string str = JsonConvert.SerializeObject(Changes);

            //Update Splitrow
            if (str != "[]")
            {
                // Json.NET serializes an empty list as "[]", so this branch runs whenever the
                // combined list is non-empty. That includes the case where only earlier changes
                // exist and nothing changed now, in which case the method still returns true.
                splitdal.SetSplitrowEditByApprover(changedrow.ID, EditedByApproverID, str);
                return true;
            }
            else
                return false;            
        }

        /// <summary>
        /// Saves an existing or new row. A null row is returned as null and nothing is written. The
        /// returned object is the same instance, carrying the ID it came in with and, when tracking
        /// ran, an updated ApproverEdited.
        /// </summary>
        public SplitInvoiceRow UpdateOrCreateSplitInvoice(SplitInvoiceRow splitrow, bool TrackApproverChanges, long EditedByApproverID)
        {
            SplitInvoiceRowDAL splitinvoicerowdal = new SplitInvoiceRowDAL();
            if (splitrow != null)
            {
                // Blank VAT codes and ledger numbers are stored as empty strings. The text fields
                // pass through Left with the lengths 200, 40, 10, 20 and 4000. DirectCost is taken
                // from the computed property, so it is true exactly when a project tariff code is
                // set.
                SplitInvoiceRowDAL updatedrow = new SplitInvoiceRowDAL()
                {
                    ID = splitrow.ID,
                    KingVATCode = (String.IsNullOrWhiteSpace(splitrow.LineKingVATCode)) ? "" : splitrow.LineKingVATCode,
                    LineLedgerNumber = (String.IsNullOrWhiteSpace(splitrow.LineLedgerNumber)) ? "" : splitrow.LineLedgerNumber,
                    LineTotal = splitrow.LineTotal,
                    LineCurrencyCode = splitrow.LineCurrencyCode,
                    LineVATTarriff = splitrow.LineVATTarriff,
                    LineVATTotal = splitrow.LineVATTotal,
                    RowBookingDate = Convert.ToString(splitrow.RowBookingDate),
                    RowDescription = splitrow.RowDescription.Left(200),
                    ScannedInvoiceID = splitrow.ScannedInvoiceID,
                    VATIncluded = splitrow.VATIncluded,
                    RememberForThisCreditor = splitrow.RememberForThisCreditor,                    
                    LineType = splitrow.LineType,
                    LineInvoiceReference = splitrow.LineInvoiceReference.Left(40),
                    ProjectCode = splitrow.ProjectCode.Left(10),
                    SubProjectCode = splitrow.SubProjectCode.Left(40),
                    ProjectTariffCode = splitrow.ProjectTariffCode.Left(20),
                    ProjectDescription = splitrow.ProjectDescription.Left(4000),
                    ProjectCategories = splitrow.ProjectCategories.Left(4000),                    
                    DirectCost = splitrow.DirectCost,
                    ProjectMutationNumber = splitrow.ProjectMutationNumber.Left(10)
                };
                // Tracking needs both the request and a non-zero approver ID. The comparison uses
                // the normalized DAL values, not the raw row.
                if (TrackApproverChanges && EditedByApproverID != 0)
                {
                    splitrow.ApproverEdited = TrackChangesByApprover(updatedrow, EditedByApproverID);
                }

                // The ID this call returns is not read here.
                splitinvoicerowdal.UpdateOrCreateSplitInvoiceRow(updatedrow);
            }
            return splitrow;           
        }        

        /// <summary>
        /// Reports the DAL result, and false when the call throws.
        /// </summary>
        public bool SetProjectMutationNumber (long splitinvoicerowid, string ProjectMutationNumber)
        {
            try
            {
                SplitInvoiceRowDAL splitinvoiceDAL = new SplitInvoiceRowDAL();
                return splitinvoiceDAL.SetProjectMutationNumber(splitinvoicerowid, ProjectMutationNumber);
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Returns true when the DAL call completes, whether or not a row with that ID existed, and
        /// false only when it throws.
        /// </summary>
        public bool DeleteSplitInvoiceRow(long splitinvoicerowid)
        {
            try
            {
                SplitInvoiceRowDAL splitinvoicerowdal = new SplitInvoiceRowDAL();
                splitinvoicerowdal.DeleteSplitInvoiceRow(splitinvoicerowid);               
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Inserts or updates a row and returns a fresh copy built from what was written. Unlike
        /// UpdateOrCreateSplitInvoice, the ledger number is cut with Left to 20 and a blank VAT
        /// code is passed on unchanged.
        /// </summary>
        public SplitInvoiceRow CreateSplitInvoiceRow(SplitInvoiceRow splitrow)
        {
            SplitInvoiceRowDAL splitinvoicerowdal = new SplitInvoiceRowDAL()
            {
                LineType = splitrow.LineType,
                ID = splitrow.ID,
                KingVATCode = splitrow.LineKingVATCode,
                LineLedgerNumber = splitrow.LineLedgerNumber.Left(20),
                LineTotal = splitrow.LineTotal,
                LineCurrencyCode = splitrow.LineCurrencyCode,
                LineVATTarriff = splitrow.LineVATTarriff,
                LineVATTotal = splitrow.LineVATTotal,
                RowBookingDate = Convert.ToString(splitrow.RowBookingDate),
                RowDescription = splitrow.RowDescription.Left(200),
                LineInvoiceReference = splitrow.LineInvoiceReference.Left(40),
                ScannedInvoiceID = splitrow.ScannedInvoiceID,
                VATIncluded = splitrow.VATIncluded,
                RememberForThisCreditor = splitrow.RememberForThisCreditor,                
                ProjectCode = splitrow.ProjectCode.Left(10),
                SubProjectCode = splitrow.SubProjectCode.Left(40),
                ProjectTariffCode = splitrow.ProjectTariffCode.Left(20),
                ProjectDescription = splitrow.ProjectDescription.Left(4000),
                ProjectCategories = splitrow.ProjectCategories.Left(4000),
                DirectCost = splitrow.DirectCost,
                ProjectMutationNumber = splitrow.ProjectMutationNumber.Left(10)
            };
            // The DAL call returns the row's ID, which is written back before the copy below is
            // built.
            splitinvoicerowdal.ID = splitinvoicerowdal.UpdateOrCreateSplitInvoiceRow(splitinvoicerowdal);

            // UserIsEditing is false while the initializer runs, so the copied amounts are stored
            // as saved and no VAT total is recomputed.
            SplitInvoiceRow newsplitrow = new SplitInvoiceRow()
            {
                LineType = splitinvoicerowdal.LineType,
                UserIsEditing = false,
                ID = splitinvoicerowdal.ID,
                LineKingVATCode = splitinvoicerowdal.KingVATCode,
                LineLedgerNumber = splitinvoicerowdal.LineLedgerNumber,
                LineTotal = splitinvoicerowdal.LineTotal,
                LineCurrencyCode = splitinvoicerowdal.LineCurrencyCode,
                LineVATTarriff = splitinvoicerowdal.LineVATTarriff,
                LineVATTotal = splitinvoicerowdal.LineVATTotal,
                RowBookingDate = Convert.ToDateTime(splitinvoicerowdal.RowBookingDate),
                RowDescription = splitinvoicerowdal.RowDescription,
                LineInvoiceReference = splitinvoicerowdal.LineInvoiceReference,
                ScannedInvoiceID = splitinvoicerowdal.ScannedInvoiceID,
                VATIncluded = splitinvoicerowdal.VATIncluded,
                RememberForThisCreditor = splitinvoicerowdal.RememberForThisCreditor.GetValueOrDefault(),
                ProjectCode = splitinvoicerowdal.ProjectCode,
                SubProjectCode = splitinvoicerowdal.SubProjectCode,
                ProjectTariffCode = splitinvoicerowdal.ProjectTariffCode,
                ProjectDescription = splitinvoicerowdal.ProjectDescription,
                ProjectCategories = splitinvoicerowdal.ProjectCategories,
                ProjectMutationNumber = splitinvoicerowdal.ProjectMutationNumber
            };
            // Switched on only after all fields are set, so later edits by the user recompute the
            // VAT total.
            newsplitrow.UserIsEditing = true;
            return newsplitrow;
        }

        /// <summary>
        /// Builds one new row from the invoice and the rows already in the collection, saves it and
        /// returns it with its new ID. The collection is only read; the caller decides whether to
        /// add the row. InvoiceRowSum counts each row gross: LineTotal when VAT is included,
        /// LineTotal plus LineVATTotal when it is not. Example: a VAT-included FAC row of 60.50, a
        /// VAT-excluded FAC row of 50.00 + 10.50 and a GREK row of 5 give 121.00.
        /// </summary>
        public SplitInvoiceRow AddNewSplitInvoiceRow(Invoice invoice, ref FullyObservableCollection<SplitInvoiceRow> splitinvoicecollection, bool SavedInvoiceRow, bool VATIncluded, 
                    string LineType, bool? SetRememberForThisCreditor = null, Int64 InvoiceID = 0, bool CalculateWithoutVAT = false, bool KeywordMatched = false)
        {
            #region Rounding Issues
            //Prevent problem with Rounding Note: Line type not in row types to be splitted, fixed amouts on order to export to king or codepointement invoice!

            decimal InvoiceRowSum = splitinvoicecollection.Where(x => x.LineType != "GREK" && x.LineType != "MAGGRP" && x.LineType != "MAGTUS").Sum(splitinvoice => (splitinvoice.VATIncluded) ? splitinvoice.LineTotal : splitinvoice.LineTotal + splitinvoice.LineVATTotal).Value;
            // Enumerable.Sum skips null terms and returns 0 for an empty collection, so .Value
            // does not throw when there are no rows yet.
            decimal InvoiceVATSum = splitinvoicecollection.Where(x => x.LineType != "GREK" && x.LineType != "MAGGRP" && x.LineType != "MAGTUS").Sum(splitinvoice => splitinvoice.LineVATTotal).Value;

            //Round TotalSum to 2 decimals
            InvoiceRowSum = decimal.Round(InvoiceRowSum, 2, MidpointRounding.AwayFromZero);
            // Both sums are rounded to cents the same way as the row setters, so the later
            // equality checks compare cent values.
            InvoiceVATSum = decimal.Round(InvoiceVATSum, 2, MidpointRounding.AwayFromZero);

            #endregion

            SplitInvoiceRow splitrow = new SplitInvoiceRow();
            // Set before any field, so each amount assignment below recomputes LineVATTotal unless
            // a later assignment overwrites it.
            splitrow.UserIsEditing = true;

            // Credit (KOR, KRD) and the GREK, MAGGRP and MAGTUS lines go to the last branch. Every
            // other line type is built either as a copy of the invoice or as the remainder row.
            if (LineType != "KOR" && LineType != "KRD" && LineType != "GREK" &&
            LineType != "MAGGRP" && LineType != "MAGTUS")
            {
                // The first row (no FAC or MAGFAC row yet), a row restored for a saved creditor
                // setup, or the row of an item line (SavedInvoiceRow) copies the invoice given;
                // every later row takes the remainder of the total and inherits its settings from
                // the last FAC or MAGFAC row.
                if (!splitinvoicecollection.Any(x => x.LineType == "FAC" || x.LineType == "MAGFAC") || SavedInvoiceRow)
                {
                    // Assigning the VAT code also sets LineVATTarriff through
                    // KingDatabase.GetPercentage. With LineTotal still null, the recalculation
                    // yields 0.
                    splitrow.LineType = LineType;
                    splitrow.LineCurrencyCode = invoice.CurrencyCode;
                    splitrow.LineKingVATCode = (invoice.KingVATCode == null) ? "" : invoice.KingVATCode;
                    splitrow.LineLedgerNumber = (invoice.LedgerNumber == null) ? "" : invoice.LedgerNumber;
                    splitrow.VATIncluded = VATIncluded;

                    // This writes 0 into the caller's invoice, so the invoice total is no longer
                    // null after this call.
                    if (invoice.InvoiceTotal == null) {
                        invoice.InvoiceTotal = 0;
                    }               

                    //if VATIncluded then LineTotal should be the same as InvoiceTotal else InvoiceTotal - InvoiceVATTotal
                    if (splitrow.VATIncluded == false && CalculateWithoutVAT)
                    {
                        // Net amount: invoice total minus invoice VAT total. In every other case
                        // the row takes the invoice total as it stands.
                        splitrow.LineTotal = invoice.InvoiceTotal - invoice.InvoiceVATTotal;
                    }
                    else
                    {
                        splitrow.LineTotal = invoice.InvoiceTotal;
                    }

                    //Calculate with VAT                    
                    if (invoice.InvoiceVATTarriff != null)
                    {
                        // Assigning the tariff after LineTotal recomputes the VAT total once more,
                        // but the assignment below then replaces it.
                        splitrow.LineVATTarriff = invoice.InvoiceVATTarriff;
                    }
                    else
                    {
                        splitrow.LineVATTarriff = 0;
                    }

                    if (invoice.InvoiceVATTotal != null)
                    {
                        // Assigned last among the amounts, so the VAT total of the invoice itself
                        // wins over any value recomputed from the tariff.
                        splitrow.LineVATTotal = invoice.InvoiceVATTotal;
                    }
                    else
                    {
                        splitrow.LineVATTotal = 0;
                    }
                    splitrow.RowBookingDate = invoice.InvoiceBookingDate;
                    splitrow.RowDescription = invoice.JournalRowDescription;
                    // The journal row reference number is preferred. The external invoice ID is
                    // the fallback when it is blank.
                    if (!String.IsNullOrWhiteSpace(invoice.JournalrowReferenceNumber))
                    {
                        splitrow.LineInvoiceReference = invoice.JournalrowReferenceNumber;
                    }
                    else
                    {
                        splitrow.LineInvoiceReference = invoice.ExternalInvoiceID;
                    }
                    // An explicit InvoiceID above 0 overrides the invoice's own ID.
                    if (InvoiceID > 0)
                    {
                        splitrow.ScannedInvoiceID = InvoiceID;
                    }
                    else
                    {
                        splitrow.ScannedInvoiceID = invoice.ID;
                    }
                    // Saved creditor rows default to remembered. A non-null
                    // SetRememberForThisCreditor then overrides that in either direction.
                    if (SavedInvoiceRow)
                        splitrow.RememberForThisCreditor = true;
                    if (SetRememberForThisCreditor != null)
                        splitrow.RememberForThisCreditor = SetRememberForThisCreditor.GetValueOrDefault();

                    //Fix Rounding Issues
                    if ((splitrow.LineTotal + splitrow.LineVATTotal + InvoiceRowSum - Convert.ToDecimal(0.01)) == invoice.InvoiceTotal.GetValueOrDefault(0))
                    {
                        // Example: total 121.00 and VAT 20.995 give a net of 100.005, stored as
                        // 100.01, while the VAT is stored as 21.00. With no other rows, 100.01 +
                        // 21.00 − 0.01 equals 121.00, so the line drops to 100.00. UserIsEditing
                        // is switched off so this cent change does not recompute the VAT total.
                        splitrow.UserIsEditing = false;
                        splitrow.LineTotal = splitrow.LineTotal - Convert.ToDecimal(0.01);
                        splitrow.UserIsEditing = true;
                    }
                    else if ((splitrow.LineTotal + splitrow.LineVATTotal + InvoiceRowSum + Convert.ToDecimal(0.01)) == invoice.InvoiceTotal.GetValueOrDefault(0))
                    {
                        // The mirror case: the row sums one cent short of the invoice total, so
                        // one cent is added to the line, again without recomputing the VAT total.
                        splitrow.UserIsEditing = false;
                        splitrow.LineTotal = splitrow.LineTotal + Convert.ToDecimal(0.01);
                        splitrow.UserIsEditing = true;
                    }
                }
                else //Add MAGFAC
                {
                    //Coupled to the last Invoice Item Row (FAC) Data.
                    splitrow.LineType = "FAC";
                    // This branch is reached only when the collection holds a FAC or MAGFAC row
                    // and SavedInvoiceRow is false.
                    SplitInvoiceRow lastfacrow = splitinvoicecollection.Last(x => x.LineType == "FAC" || x.LineType == "MAGFAC");

                    // A keyword match takes the VAT code from the invoice. Otherwise the code is
                    // inherited from the last FAC or MAGFAC row. Either way the setter also
                    // refreshes the tariff used below.
                    if(KeywordMatched)
                    {
                        splitrow.LineKingVATCode = invoice.KingVATCode;
                    }
                    else
                    {
                        splitrow.LineKingVATCode = lastfacrow.LineKingVATCode;
                    }

                    //Tricky part if column desplayvatcolumn==true and we are calculating Factura then take ledgernr of invoice else take splitcollections! which ddidnt has missing ledgernr
                    if (lastfacrow.LineType == "FAC")
                    {
                        // After a FAC row, the ledger number is taken from the invoice on a
                        // keyword match and from that row otherwise.
                        if(KeywordMatched)
                        {
                            splitrow.LineLedgerNumber = invoice.LedgerNumber;
                        }
                        else
                        {
                            splitrow.LineLedgerNumber = lastfacrow.LineLedgerNumber;
                        }                        
                    }
                    else
                    {
                        // After a MAGFAC row, the invoice ledger number is used, with null stored
                        // as an empty string.
                        splitrow.LineLedgerNumber = (invoice.LedgerNumber == null) ? "" : invoice.LedgerNumber; //Will be filled in last! Important when LedgerNr is empty
                    }

                    // The remainder is split according to the VAT mode of the last FAC or MAGFAC
                    // row, not the VATIncluded argument.
                    splitrow.VATIncluded = lastfacrow.VATIncluded;

                    if (splitrow.VATIncluded)
                    {
                        // Gross remainder = invoice total − InvoiceRowSum. The LineTotal setter
                        // then derives the VAT total from the tariff. Example: 121.00 − 60.50 =
                        // 60.50 at 21 % gives a VAT total of 60.50 / 121 × 21 = 10.50.
                        splitrow.LineTotal = decimal.Round(
                              Convert.ToDecimal(invoice.InvoiceTotal - InvoiceRowSum),
                              2, MidpointRounding.AwayFromZero); // No difference between Order and invoice
                    }
                    else
                    {
                        //In factura when invoice not vat included then round amount with decimals from wizard
                        decimal exactamountminusvat = (decimal)(invoice.InvoiceTotal - InvoiceRowSum);
                        // The gross remainder is split into net and VAT using the tariff set
                        // through the VAT code. Example: a remainder of 60.50 at 21 % gives 60.50
                        // / 121 = 0.50 per percent.
                        decimal divideamount = exactamountminusvat / (new decimal(100) + splitrow.LineVATTarriff.GetValueOrDefault(0));
                        // 0.50 × 21 = 10.50, rounded to cents before it is subtracted.
                        decimal vatamount = decimal.Round(divideamount * splitrow.LineVATTarriff.GetValueOrDefault(0), 2, MidpointRounding.AwayFromZero); //VAT should be rounded!
                        // The net amount is what stays after subtracting the rounded VAT: 60.50 −
                        // 10.50 = 50.00. This way net plus VAT equals the remainder exactly.
                        exactamountminusvat -= vatamount;

                        // Setting LineTotal recomputes LineVATTotal from the tariff. The
                        // assignment just after restores the VAT amount split off above.
                        splitrow.LineTotal = decimal.Round(exactamountminusvat, 2, MidpointRounding.AwayFromZero); //rounded exact amount
                        //vatamount didnt changed VAT should be rounded now!!!!
                        splitrow.LineVATTotal = vatamount;
                    }

                    // Currency and booking date always follow the last FAC or MAGFAC row.
                    splitrow.LineCurrencyCode = lastfacrow.LineCurrencyCode;
                    splitrow.RowBookingDate = lastfacrow.RowBookingDate;
                    // After a FAC row, the text and reference are inherited from that row. After a
                    // MAGFAC row, they come from the invoice's journal fields.
                    if (lastfacrow.LineType != "MAGFAC")
                    {
                        splitrow.RowDescription = lastfacrow.RowDescription;
                        splitrow.LineInvoiceReference = lastfacrow.LineInvoiceReference;
                    }
                    else //Magfactura last row should be the row where the row text of journal and journalreference numer is saved
                    {
                        splitrow.RowDescription = invoice.JournalRowDescription;
                        if (!String.IsNullOrWhiteSpace(invoice.JournalrowReferenceNumber))
                        {
                            splitrow.LineInvoiceReference = invoice.JournalrowReferenceNumber;
                        }
                        else
                        {
                            splitrow.LineInvoiceReference = invoice.ExternalInvoiceID;
                        }
                    }


                    //Final check for Mag Factura VAT/ExcVAT Match
                    if (splitinvoicecollection.Count == 0)
                    {
                        if(invoice.InvoiceVATTotal != null && splitrow.LineVATTarriff == invoice.InvoiceVATTarriff)
                        {
                            splitrow.LineVATTotal = decimal.Round(
                                (invoice.InvoiceVATTotal - InvoiceVATSum).GetValueOrDefault(),
                                2, MidpointRounding.AwayFromZero);
                        }
                    }

                    //Fix Rounding issue 2
                    if ((splitrow.LineTotal + splitrow.LineVATTotal + InvoiceRowSum - Convert.ToDecimal(0.01)) == invoice.InvoiceTotal.GetValueOrDefault(0))
                    {
                            // The same one-cent correction as for the first row: if the rows
                            // overshoot the invoice total by exactly 0.01, the line loses that
                            // cent without recomputing the VAT total.
                            splitrow.UserIsEditing = false;
                            splitrow.LineTotal = splitrow.LineTotal - Convert.ToDecimal(0.01);
                            splitrow.UserIsEditing = true;                                               
                    }
                    else if ((splitrow.LineTotal + splitrow.LineVATTotal + InvoiceRowSum + Convert.ToDecimal(0.01)) == invoice.InvoiceTotal.GetValueOrDefault(0))
                    {
                            // The mirror case: the rows fall short by exactly 0.01, so the line
                            // gains that cent.
                            splitrow.UserIsEditing = false;
                            splitrow.LineTotal = splitrow.LineTotal + Convert.ToDecimal(0.01);
                            splitrow.UserIsEditing = true;                        
                    }

                    // An explicit InvoiceID above 0 overrides the invoice's own ID, as in the
                    // first branch.
                    if (InvoiceID > 0)
                    {
                        splitrow.ScannedInvoiceID = InvoiceID;
                    }
                    else
                    {
                        splitrow.ScannedInvoiceID = invoice.ID;
                    }
                    // Without an explicit setting, the creditor flag is inherited from the last
                    // FAC or MAGFAC row.
                    if (SetRememberForThisCreditor != null)
                    {
                        splitrow.RememberForThisCreditor = SetRememberForThisCreditor.GetValueOrDefault();
                    }
                    else
                    {
                        splitrow.RememberForThisCreditor = lastfacrow.RememberForThisCreditor;
                    }

                    //Save Last Project! (Form last FAC or MAGFAC)
                    splitrow.ProjectCode = lastfacrow.ProjectCode;
                    // The project fields are copied from the same last row as the project code.
                    // ProjectMutationNumber is not among them.
                    splitrow.SubProjectCode = lastfacrow.SubProjectCode;
                    splitrow.ProjectTariffCode = lastfacrow.ProjectTariffCode;
                    splitrow.ProjectDescription = lastfacrow.ProjectDescription;
                    splitrow.ProjectCategories = lastfacrow.ProjectCategories;
                }
            }
            else //SELECT ALL Non Factura Social X
            {
                // Supplies the booking date and creditor flag: the last FAC row when there is one.
                // Otherwise a blank row gets the invoice booking date and a false flag. MAGFAC
                // rows are not considered here.
                SplitInvoiceRow facrow = new SplitInvoiceRow();
                if (splitinvoicecollection.Any(x => x.LineType == "FAC"))
                {
                    facrow = splitinvoicecollection.Last(x => x.LineType == "FAC");
                }
                else
                {
                    facrow.RowBookingDate = invoice.InvoiceBookingDate;
                    facrow.RememberForThisCreditor = false;
                }

                 splitrow.LineType = LineType;
                    splitrow.LineCurrencyCode = invoice.CurrencyCode;
                    // The invoice VAT code is assigned unchanged, including null. Its tariff
                    // lookup is replaced below for every line type in this branch except KRD and
                    // KOR when tax-included discount is configured.
                    splitrow.LineKingVATCode = invoice.KingVATCode;
                    splitrow.VATIncluded = VATIncluded;
                    //Calculate with VAT
                    if (LineType == "KRD" || LineType == "KOR")
                    {
                        //Check for diverging CalcPaymendDiscount value
                        if(KingConfigSingleton.Instance.CalcPaymentDiscountOnTaxIncluded == false)
                        {
                            // Payment discount not calculated on the tax-included amount is
                            // written with code "NVT", and zero tariff and VAT.
                            splitrow.LineKingVATCode = "NVT";
                            splitrow.LineVATTarriff = 0;
                            splitrow.LineVATTotal = 0;
                        }
                        else
                        {
                            // With tax-included discount configured, the tariff and VAT total are
                            // taken from the invoice, with null becoming 0.
                            if (invoice.InvoiceVATTarriff != null)
                            {
                                splitrow.LineVATTarriff = invoice.InvoiceVATTarriff;
                            }
                            else
                            {
                                splitrow.LineVATTarriff = 0;
                            }

                            if (invoice.InvoiceVATTotal != null)
                            {
                                splitrow.LineVATTotal = invoice.InvoiceVATTotal;
                            }
                            else
                            {
                                splitrow.LineVATTotal = 0;
                            }
                        }

                    }
                    else
                    {
                        // GREK, MAGGRP and MAGTUS lines carry no VAT.
                        splitrow.LineVATTarriff = 0;
                        splitrow.LineVATTotal = 0;
                    }

                    splitrow.LineLedgerNumber = (invoice.LedgerNumber == null) ? "" : invoice.LedgerNumber;
                    // LineTotal is assigned after the VAT fields while UserIsEditing is true, so
                    // the VAT total left is the one CalculateNewLineVATTotal derives from this
                    // total and the tariff. With tariff 0 it stays 0.
                    splitrow.LineTotal = invoice.InvoiceTotal;
                    splitrow.RowBookingDate = facrow.RowBookingDate;
                    // Unlike the other branches, the description comes from InvoiceDescription
                    // rather than JournalRowDescription.
                    splitrow.RowDescription = invoice.InvoiceDescription;
                    if (!String.IsNullOrWhiteSpace(invoice.JournalrowReferenceNumber))
                    {
                        splitrow.LineInvoiceReference = invoice.JournalrowReferenceNumber;
                    }
                    else
                    {
                        splitrow.LineInvoiceReference = invoice.ExternalInvoiceID;
                    }

                    if (InvoiceID > 0)
                    {
                        splitrow.ScannedInvoiceID = InvoiceID;
                    }
                    else
                    {
                        splitrow.ScannedInvoiceID = invoice.ID;
                    }
                    // The creditor flag follows the FAC row, or false when there is none.
                    // SetRememberForThisCreditor is not used in this branch.
                    splitrow.RememberForThisCreditor = facrow.RememberForThisCreditor;
            }

            // Values are passed as they are, without the Left length limits used by the other save
            // methods. The booking date becomes text through Convert.ToString.
            SplitInvoiceRowDAL splitinvoicerowdal = new SplitInvoiceRowDAL()
            {
                LineType = splitrow.LineType,
                ID = splitrow.ID,
                KingVATCode = splitrow.LineKingVATCode,
                LineLedgerNumber = splitrow.LineLedgerNumber,
                VATIncluded = splitrow.VATIncluded,
                LineTotal = splitrow.LineTotal,
                LineCurrencyCode = splitrow.LineCurrencyCode,
                LineVATTarriff = splitrow.LineVATTarriff,
                LineVATTotal = splitrow.LineVATTotal,
                RowBookingDate = Convert.ToString(splitrow.RowBookingDate),
                RowDescription = splitrow.RowDescription,
                LineInvoiceReference = splitrow.LineInvoiceReference,
                ScannedInvoiceID = splitrow.ScannedInvoiceID,
                RememberForThisCreditor = splitrow.RememberForThisCreditor,                
                ProjectCode = splitrow.ProjectCode,
                SubProjectCode = splitrow.SubProjectCode,
                ProjectTariffCode = splitrow.ProjectTariffCode,
                ProjectDescription = splitrow.ProjectDescription,
                ProjectCategories = splitrow.ProjectCategories,
                DirectCost = splitrow.DirectCost,
                ProjectMutationNumber = splitrow.ProjectMutationNumber
            };
            // The DAL returns the row's ID, so the returned row can later be updated instead of
            // inserted again.
            splitrow.ID = splitinvoicerowdal.UpdateOrCreateSplitInvoiceRow(splitinvoicerowdal);

            return splitrow;
        }        

        public Int64 ID
        {
            get;
            set;
        }

        /// <summary>
        /// Backing store for LineKingVATCode, declared as a private auto-property.
        /// </summary>
        private string _LineKingVATCode { get; set; }
        public string LineKingVATCode
        {
            get
            {
                return _LineKingVATCode;
            }
            set 
            { 
                _LineKingVATCode = value;
                // The tariff follows the VAT code through KingDatabase.GetPercentage. While
                // UserIsEditing is true, this also recomputes LineVATTotal through the tariff
                // setter.
                LineVATTarriff = KingDatabase.GetPercentage(LineKingVATCode);
                IsNameValid("LineKingVATCode", value, SkipInvoice);
                OnPropertyChanged("LineKingVATCode");
            }
        }

        private string _lineLedgerNumber { get; set; }
        public string LineLedgerNumber
        {
            get
            {
                return _lineLedgerNumber;
            }
            set
            {
                // The check below reads LineType as it stands when the ledger number is assigned,
                // so the order of assignment decides which check runs.
                _lineLedgerNumber = value;
                if (!String.IsNullOrWhiteSpace(CurrentInvoiceSingleton.Instance.JournalrowReferenceNumber))
                {
                    //If User has choosen selection reason Sales to Stock Company, go on sales invoice ledgernumber matching. Else go on purchase invoice ledgernumber matching
                    string LedgerMatching = "";

                    // Sales-invoice process types use the sales ledger matching setting; every
                    // other process type uses the purchase setting.
                    if (ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.SalesInvoiceToStockCompanyAdditionalData || ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.SalesInvoiceProduction)
                    {
                        LedgerMatching = KingConfigSingleton.Instance.LedgerMatchingLedgernumberSalesInvoice;
                    }
                    else
                    {
                        LedgerMatching = KingConfigSingleton.Instance.LedgerMatchingLedgernumber;
                    }

                    // && binds tighter than ||: the plain check runs for lines that are neither
                    // FAC nor MAGFAC, or whenever a warehouse receipt has been matched. Only
                    // unmatched FAC and MAGFAC lines are checked against LedgerMatching.
                    if (LineType != "FAC" && LineType != "MAGFAC" || CurrentInvoiceSingleton.Instance.WarehouseReceiptMatched)
                    {
                        IsNameValid("LineLedgerNumber", value, SkipInvoice);
                    }
                    else
                    {                       
                        IsNameValid("LineLedgerNumber", value, SkipInvoice, true, LedgerMatching);
                    }                    
                }
                else
                {
                    IsNameValid("LineLedgerNumber", value, SkipInvoice);
                }              
                
                OnPropertyChanged("LineLedgerNumber");
            }
        }
        private string _ExtraLineLedgerNumber { get; set; }
        /// <summary>
        /// Validated like the other text fields, but it is not included in AreFieldsValid or in any
        /// of the DAL mappings.
        /// </summary>
        public string ExtraLineLedgerNumber
        {
            get 
            { 
                return _ExtraLineLedgerNumber; 
            }
            set 
            { 
                _ExtraLineLedgerNumber = value;
                IsNameValid("ExtraLineLedgerNumber", value, SkipInvoice);
                OnPropertyChanged("ExtraLineLedgerNumber");
            }
        }

        /// <summary>
        /// Gates the automatic VAT recalculation in the amount setters. AddNewSplitInvoiceRow
        /// switches it off around its one-cent corrections.
        /// </summary>
        public bool UserIsEditing 
        {
            get { return _UserIsEditing; }
            set { _UserIsEditing = value; }
        }

        private decimal? _lineTotal { get; set; }
        /// <summary>
        /// Stored rounded to cents. When UserIsEditing is true, it also drives the VAT total.
        /// </summary>
        public decimal? LineTotal
        {
            get
            {
                return _lineTotal;
            }
            set
            {
                // The equality test compares the unrounded value. Setting 10.004 when 10.00 is
                // stored still passes, rounds to 10.00 and raises the notification. Assigning the
                // stored value again does nothing, and the VAT total is not recomputed.
                if (_lineTotal != value) 
                {
                    if (value != null)
                    {
                        // Rounding is half away from zero: 10.005 becomes 10.01 and −10.005
                        // becomes −10.01.
                        value = decimal.Round(value.GetValueOrDefault(0), 2, MidpointRounding.AwayFromZero);
                    }                    
                    _lineTotal = value;
                    IsDecimalValid("LineTotal", value, SkipInvoice);
                    if(UserIsEditing) //user is editing instead of binding issues
                    {                        
                        // Passes the current tariff and VAT mode. A null tariff or total makes the
                        // helper return 0.
                        LineVATTotal = CalculateNewLineVATTotal(LineVATTarriff, LineTotal, VATIncluded, UserIsEditing);
                    }
                    OnPropertyChanged("LineTotal");
                }
            }
        }

        private string _LineCurrencyCode { get; set; }
        public string LineCurrencyCode
        {
            get
            {
                return _LineCurrencyCode;
            }
            set 
            { 
                _LineCurrencyCode = value;
                IsNameValid("LineCurrencyCode", value, SkipInvoice);
                OnPropertyChanged("LineCurrencyCode");
            }
        }

        private decimal? _lineVATTarriff { get; set; }
        /// <summary>
        /// Rounded to two decimals. No equality guard, so every assignment recomputes the VAT total
        /// while UserIsEditing is true.
        /// </summary>
        public decimal? LineVATTarriff
        {
            get
            {
                return _lineVATTarriff;
            }
            set
            {
                if(value != null)
                {
                    value = decimal.Round(value.GetValueOrDefault(0), 2, MidpointRounding.AwayFromZero);
                }                
                _lineVATTarriff = value;
                // Recomputed before validation, so the notification for LineVATTotal is raised
                // before the one for the tariff.
                if(UserIsEditing)
                {
                    LineVATTotal = CalculateNewLineVATTotal(LineVATTarriff, LineTotal, VATIncluded, UserIsEditing);
                }
                IsDecimalValid("LineVATTarriff", value, SkipInvoice);
                OnPropertyChanged("LineVATTarriff");
            }
        }

        private decimal? _lineVATTotal { get; set; }
        /// <summary>
        /// Stored rounded to cents. Setting it never triggers a recalculation, so a direct
        /// assignment overrides any computed VAT total.
        /// </summary>
        public decimal? LineVATTotal
        {
            get
            {
                return _lineVATTotal;
            }
            set
            {
                if (value != null)
                {
                    value = decimal.Round(value.GetValueOrDefault(0), 2, MidpointRounding.AwayFromZero);
                }         
                _lineVATTotal = value;
                IsDecimalValid("LineVATTotal", value, SkipInvoice);
                OnPropertyChanged("LineVATTotal");
            }
        }

        /// <summary>
        /// Assigned as text to the DAL and parsed back with Convert.ToDateTime on load, so the
        /// value round-trips through the current culture's date format.
        /// </summary>
        public DateTime RowBookingDate
        {
            get
            {
                return _RowBookingDate;
            }
            set
            {
                _RowBookingDate = value;
                // Read at assignment time; DoNotPerformKingChecks set later does not undo a check
                // that has already run.
                if(!DoNotPerformKingChecks)
                {
                    IsDateValid("RowBookingDate", value, SkipInvoice);
                }              
                OnPropertyChanged("RowBookingDate");
            }
        }

        private string _rowDescription { get; set; }
        public string RowDescription
        {
            get
            {
                return _rowDescription;
            }
            set
            {
                _rowDescription = value;
                IsNameValid("RowDescription", value, SkipInvoice);
                OnPropertyChanged("RowDescription");
            }
        }

        private Int64 _ScannedInvoiceID { get; set; }
        public Int64 ScannedInvoiceID
        {
            get
            {
                return _ScannedInvoiceID;
            }
            set
            {
                _ScannedInvoiceID = value;
                OnPropertyChanged("ScannedInvoiceID");
            }
        }

        private bool _vATIncluded { get; set; }
        /// <summary>
        /// Changing the VAT mode recomputes the VAT total from the same LineTotal while
        /// UserIsEditing is true. At 21 %, a total of 121.00 gives 21.00 when VAT is included and
        /// 25.41 when it is not.
        /// </summary>
        public bool VATIncluded
        {
            get
            {
                return _vATIncluded;
            }
            set
            {
                _vATIncluded = value;
                OnPropertyChanged("VATIncluded");
                // Here the notification is raised before the recalculation, the reverse of the
                // LineTotal setter.
                if(UserIsEditing) //user is editing instead of binding issues
                {
                    LineVATTotal = CalculateNewLineVATTotal(LineVATTarriff, LineTotal, VATIncluded, UserIsEditing);
                }                
            }
        }

        private bool _RememberForThisCreditor { get; set; }

        public bool RememberForThisCreditor
        {
            get
            {
                return _RememberForThisCreditor;
            }
            set
            {
                _RememberForThisCreditor = value;
                OnPropertyChanged("RememberForThisCreditor");
            }
        }        

        private string _lineType { get; set; }
        /// <summary>
        /// Compared against FAC, MAGFAC, KOR, KRD, GREK, MAGGRP and MAGTUS in AddNewSplitInvoiceRow
        /// and in ledger validation. Setting it runs no validation.
        /// </summary>
        public string LineType
        {
            get
            {
                return _lineType;
            }
            set
            {
                _lineType = value;
                OnPropertyChanged("LineType");
            }
        }

        private string _LineInvoiceReference { get; set; }
        public string LineInvoiceReference
        {
            get
            {
                return _LineInvoiceReference;
            }
            set
            {
                //Trim LineInvoiceReference 
                if (!String.IsNullOrWhiteSpace(value))
                {
                    // Surrounding spaces are stripped from non-blank values. Null, empty and
                    // whitespace-only values are stored unchanged.
                    _LineInvoiceReference = value.Trim();
                }
                else
                {
                    _LineInvoiceReference = value; //null and empty string
                }
                    
                // The untrimmed value is validated, not the stored one.
                IsNameValid("LineInvoiceReference", value, SkipInvoice);
                OnPropertyChanged("LineInvoiceReference");
            }
        }

        //Extra Informationen For Approval Tracking
        public bool ApproverEdited
        {
            get;
            set;
        }

        /// <summary>
        /// JSON array of Changes entries that TrackChangesByApprover appends to and saves with the
        /// approver ID.
        /// </summary>
        public string EditedSplitRowFields
        {
            get;
            set;
        }

        /// <summary>
        /// Loaded from the DAL by GetSplitInvoicesByInvoiceID; TrackChangesByApprover takes the
        /// approver ID as a parameter instead of reading this property.
        /// </summary>
        public Int64 EditedByApproverID
        {
            get;
            set;
        }
        //Projekt
        string projectCode;
        public string ProjectCode
        {
            get
            {
                return projectCode;
            }
            set
            {
                projectCode = value;
                OnPropertyChanged("ProjectCode");
            }
        }
        string subProjectCode;
        public string SubProjectCode
        {
            get
            {
                return subProjectCode;
            }
            set
            {
                subProjectCode = value;
                OnPropertyChanged("SubProjectCode");
            }
        }
        string projectTariffCode;
        public string ProjectTariffCode
        {
            get
            {
                return projectTariffCode;
            }
            set
            {
                projectTariffCode = value;
                OnPropertyChanged("ProjectTariffCode");
                // ProjectConnected and DirectCost are derived from this code, so bindings to
                // ProjectConnected are notified here too.
                OnPropertyChanged("ProjectConnected");
            }
        }
        string projectDescription;
        public string ProjectDescription
        {
            get
            {
                return projectDescription;
            }
            set
            {
                projectDescription = value;
                OnPropertyChanged("ProjectDescription");
            }
        }
        string projectCategories;
        public string ProjectCategories
        {
            get
            {
                return projectCategories;
            }
            set
            {
                projectCategories = value;
                OnPropertyChanged("ProjectCategories");
            }
        }

        /// <summary>
        /// True when a non-blank project tariff code is set.
        /// </summary>
        public bool ProjectConnected
        {
            get
            {                
                return !string.IsNullOrWhiteSpace(ProjectTariffCode);
            }                                
        }

        /// <summary>
        /// Written to the DAL on every save. It is not read back on load, because it is recomputed
        /// from ProjectTariffCode.
        /// </summary>
        public bool DirectCost
        {
            get
            {
                return ProjectConnected;
            }
        }

        string projectMutationNumber;
        public string ProjectMutationNumber
        {
            get
            {
                return projectMutationNumber;
            }
            set
            {
                projectMutationNumber = value;
                OnPropertyChanged("ProjectMutationNumber");
            }
        }
        /// <summary>
        /// Shared by the amount setters. It returns 0 when the tariff or total is null, or when
        /// UserIsEditing is false, so callers that are not editing get a zero VAT total.
        /// </summary>
        public static decimal CalculateNewLineVATTotal(decimal? LineVATTarriff, decimal? LineTotal, bool VATIncluded, bool UserIsEditing)
        {
            if (LineVATTarriff != null && LineTotal != null && UserIsEditing)
            {
                if (VATIncluded)
                {
                    // VAT inside a gross amount: total / (100 + tariff) × tariff. Example: 121.00
                    // at 21 gives 121.00 / 121 × 21 = 21.00.
                    return decimal.Round((LineTotal.GetValueOrDefault(0) / (100 + LineVATTarriff.GetValueOrDefault(0))) * LineVATTarriff.GetValueOrDefault(0), 2, MidpointRounding.AwayFromZero);
                }
                else
                {
                    // VAT on top of a net amount: total × tariff / 100. Example: 100.00 at 21
                    // gives 21.00, and 50.05 at 21 gives 10.5105, which rounds to 10.51.
                    return decimal.Round(LineTotal.GetValueOrDefault(0) * (LineVATTarriff.GetValueOrDefault(0) / 100), 2, MidpointRounding.AwayFromZero);
                }
            }
            else
                return 0;
        }
    }
}
