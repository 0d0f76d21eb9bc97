using DevExpress.Mvvm;
using log4net;
using SELVINIA.AnalyzePDF;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using SELVINIA.Helpers;
using SELVINIA.MatchWarehouse;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Input;
using ImportProcessType = SELVINIA.Enums.Enums.ImportProcessType;

namespace SELVINIA.ViewModel
{
    /// <summary>
    /// The warehouse receipt matching screen for the invoice that the invoice screen put in
    /// ProcessWarehouseReceipt: one result per receipt of its creditor, the rows of the receipts
    /// chosen with WorkWithThisReceipt, and the Excel column mapping ("WAR") that reads the invoiced
    /// quantities and prices from the invoice's Excel sheet.
    /// </summary>
    public class WarehouseReceiptMatchingViewModel : ViewModelBase
    {
        private static readonly ILog _logger = LogManager.GetLogger(typeof(WarehouseReceiptMatchingViewModel));

        // Fields, because the view passes them by ref to MatchWarehouseReceipt.ManageCollections. They
        // are filled in place, so the grids and the view's ItemPropertyChanged handler stay attached.
        public FullyObservableCollection<WarehouseReceiptResult> WarehouseReceiptResultCollection = new FullyObservableCollection<WarehouseReceiptResult>();
        public FullyObservableCollection<WarehouseReceipt> WarehouseReceiptWorkingCollection = new FullyObservableCollection<WarehouseReceipt>();

        // Null until the Excel sheet is read; its lines take precedence over the UBL invoice's, as
        // the matching takes the invoiced quantities from an Excel sheet only.
        private List<InvoiceItemLine> excelLines;
        private ICommand _LoadedCommand;
        private ICommand _SaveSplitRowConfigCommand;
        private bool closeWindow;

        public FullyObservableCollection<WarehouseReceiptResult> ReceiptResultCollection
        {
            get { return WarehouseReceiptResultCollection; }
        }

        public FullyObservableCollection<WarehouseReceipt> ReceiptWorkingCollection
        {
            get { return WarehouseReceiptWorkingCollection; }
        }

        public WarehouseReceiptResult SelectedWarehouseReceipt
        {
            get { return GetProperty(() => SelectedWarehouseReceipt); }
            set { SetProperty(() => SelectedWarehouseReceipt, value); }
        }

        /// <summary>
        /// False when a workflow invoice is shown or approved: the screen then only shows the
        /// receipts booked with it ("Toon" on the invoice screen instead of "Koppelen").
        /// </summary>
        public bool Enabled
        {
            get { return GetProperty(() => Enabled); }
            set { SetProperty(() => Enabled, value); }
        }

        /// <summary>
        /// The matching window closes when this turns true.
        /// </summary>
        public bool CloseWindow
        {
            get { return closeWindow; }
            set
            {
                closeWindow = value;
                RaisePropertyChanged("CloseWindow");
            }
        }

        /// <summary>
        /// The columns of the Excel sheet for the mapping boxes, after a blank entry with Id "-1" for
        /// "no column".
        /// </summary>
        public FullyObservableCollection<SplitRowColumn> SplitRowColumns { get; } = new FullyObservableCollection<SplitRowColumn>();

        public string SplitRowConfig_CreditorNumber
        {
            get { return GetProperty(() => SplitRowConfig_CreditorNumber); }
            set { SetProperty(() => SplitRowConfig_CreditorNumber, value); }
        }

        public string SplitRowConfig_SupplierArticleNumber
        {
            get { return GetProperty(() => SplitRowConfig_SupplierArticleNumber); }
            set { SetProperty(() => SplitRowConfig_SupplierArticleNumber, value); }
        }

        public string SplitRowConfig_VATPercentage
        {
            get { return GetProperty(() => SplitRowConfig_VATPercentage); }
            set { SetProperty(() => SplitRowConfig_VATPercentage, value); }
        }

        public string SplitRowConfig_InvoiceQuantity
        {
            get { return GetProperty(() => SplitRowConfig_InvoiceQuantity); }
            set { SetProperty(() => SplitRowConfig_InvoiceQuantity, value); }
        }

        public string SplitRowConfig_InvoiceCost
        {
            get { return GetProperty(() => SplitRowConfig_InvoiceCost); }
            set { SetProperty(() => SplitRowConfig_InvoiceCost, value); }
        }

        public WarehouseReceiptMatchingViewModel()
        {
            Enabled = ProcessType.Instance.ImportProcessType != ImportProcessType.ApproveInvoice &&
                      ProcessType.Instance.ImportProcessType != ImportProcessType.ShowWorkflowInvoice;
        }

        public ICommand LoadedCommand
        {
            get
            {
                if (_LoadedCommand == null)
                {
                    _LoadedCommand = new DelegateCommand(LoadedCommand_Execute);
                }
                return _LoadedCommand;
            }
        }

        public ICommand SaveSplitRowConfigCommand
        {
            get
            {
                if (_SaveSplitRowConfigCommand == null)
                {
                    _SaveSplitRowConfigCommand = new DelegateCommand(SaveSplitRowConfigCommand_Execute);
                }
                return _SaveSplitRowConfigCommand;
            }
        }

        /// <summary>
        /// The program's matching of the invoice (its PDF and item lines) with its creditor's receipts:
        /// one result per receipt, the best one chosen (MatchWarehouseReceipt.FindBestMatchingWarehouseReceipt,
        /// handed in by the program when it opens the matching screen).
        /// </summary>
        public static Func<string, List<WarehouseReceipt>, List<InvoiceItemLine>, List<WarehouseReceiptResult>> FindBestMatchingWarehouseReceipt;

        /// <summary>
        /// Matches the receipts in ProcessWarehouseReceipt with the invoice's UBL or Excel lines and
        /// works with the receipts chosen before in this screen, else those booked with this invoice,
        /// else the one the matching chose.
        /// </summary>
        public void LoadedCommand_Execute()
        {
            if (excelLines == null)
            {
                LoadExcelSheetData();
            }
            var lines = excelLines;
            if (!string.IsNullOrWhiteSpace(ProcessWarehouseReceipt.Instance.UBLLocation) && string.IsNullOrWhiteSpace(ProcessWarehouseReceipt.Instance.ExcelLocation))
            {
                try
                {
                    lines = Analyze.GetItemLinesFromUBL(ProcessWarehouseReceipt.Instance.UBLLocation);
                }
                catch (Exception ex)
                {
                    if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadedCommand_Execute - GetItemLinesFromUBL", ex);
                }
            }

            var chosen = WarehouseReceiptResultCollection.Where(x => x.WorkWithThisReceipt).Select(x => x.ReceiptNumber).ToList();
            if (!chosen.Any())
            {
                chosen = ProcessedWarehouseReceipt.GetProcessedWarehouseReceiptNumbersByScannedInvoiceID(ProcessWarehouseReceipt.Instance.ScannedInvoiceID);
            }

            WarehouseReceiptResultCollection.Clear();
            foreach (var result in FindBestMatchingWarehouseReceipt(ProcessWarehouseReceipt.Instance.PDFLocation, ProcessWarehouseReceipt.Instance.WarehouseReceipts ?? new List<WarehouseReceipt>(), lines ?? new List<InvoiceItemLine>()))
            {
                var first = result.WarehouseReceipt.FirstOrDefault();
                result.ReceiptType = first?.WareHouseReceiptType;
                result.OrderNumber = first?.OrderNumber.ToString();
                result.OrderReference = first?.OrderReference;
                result.CurrencyCode = first?.CurrencyCode;
                if (chosen.Any())
                {
                    result.WorkWithThisReceipt = chosen.Contains(result.ReceiptNumber);
                }
                WarehouseReceiptResultCollection.Add(result);
            }
            MatchWarehouseReceipt.ManageCollections(ref WarehouseReceiptResultCollection, ref WarehouseReceiptWorkingCollection, Enabled);
            SelectedWarehouseReceipt = WarehouseReceiptResultCollection.FirstOrDefault(x => x.WorkWithThisReceipt);
        }

        /// <summary>
        /// Reads the invoice's Excel sheet: its columns and the mapping saved for this creditor
        /// ("WAR", "EXL", stored as column ids) for the mapping panel, and its item lines for the
        /// matching. Without an Excel file there are no lines; an unreadable one is reported.
        /// </summary>
        public void LoadExcelSheetData()
        {
            excelLines = new List<InvoiceItemLine>();
            SplitRowColumns.Clear();
            SplitRowColumns.Add(new SplitRowColumn { Id = "-1", Type = ColumnType.Unknown, Value = "" });
            string excel = ProcessWarehouseReceipt.Instance.ExcelLocation;
            if (string.IsNullOrWhiteSpace(excel))
            {
                return;
            }
            SplitRowConfig_CreditorNumber = ProcessWarehouseReceipt.Instance.CreditorNumber;
            try
            {
                foreach (var column in MatchExcelTableData.GetColumnNamesfromExcel(excel).Columns ?? new FullyObservableCollection<SplitRowColumn>())
                {
                    SplitRowColumns.Add(column);
                }
                // Reading the lines stores a guessed mapping when the creditor has none yet, so the
                // saved mapping is read after it.
                excelLines = MatchExcelTableData.GetItemLinesfromExcel(excel, SplitRowConfig_CreditorNumber, "WAR");
                var saved = SplitRowConfig.GetSplitRowConfigByCreditorAndAdministratieCode(KingConfigSingleton.Instance.AdministratieCode, SplitRowConfig_CreditorNumber, "WAR", "EXL");
                SplitRowConfig_SupplierArticleNumber = saved?.SupplierArticleNumber;
                SplitRowConfig_VATPercentage = saved?.VATPercentage;
                SplitRowConfig_InvoiceQuantity = saved?.InvoiceQuantity;
                SplitRowConfig_InvoiceCost = saved?.InvoiceCost;
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled()) _logger.Error("LoadExcelSheetData", ex);
                GetService<IMessageBoxService>()?.ShowMessage($"Er was een probleem bij het uitlezen van het Excel bestand{Environment.NewLine}{excel}{Environment.NewLine}{Environment.NewLine}Foutmelding: {ex.Message}",
                                                              "Uitlezen Excel bestand mislukt", MessageButton.OK, MessageIcon.Error);
            }
        }

        /// <summary>
        /// Saves the column mapping of the panel for its creditor (a new one, or over the saved
        /// one); warehouse mappings are stored as the column ids.
        /// </summary>
        public void SaveSplitRowConfigCommand_Execute()
        {
            if (string.IsNullOrWhiteSpace(SplitRowConfig_CreditorNumber))
            {
                return;
            }
            try
            {
                var config = SplitRowConfig.GetSplitRowConfigByCreditorAndAdministratieCode(KingConfigSingleton.Instance.AdministratieCode, SplitRowConfig_CreditorNumber, "WAR", "EXL")
                             ?? new SplitRowConfig { AdministratieCode = KingConfigSingleton.Instance.AdministratieCode, CreditorNumber = SplitRowConfig_CreditorNumber, MatchType = "WAR", FileType = "EXL", Enabled = true };
                config.SupplierArticleNumber = SplitRowConfig_SupplierArticleNumber;
                config.VATPercentage = SplitRowConfig_VATPercentage;
                config.InvoiceQuantity = SplitRowConfig_InvoiceQuantity;
                config.InvoiceCost = SplitRowConfig_InvoiceCost;
                if (config.ID > 0)
                {
                    SplitRowConfig.UpdateSplitRowConfig(config, SplitRowColumns);
                }
                else
                {
                    SplitRowConfig.SaveSplitRowConfig(config, SplitRowColumns);
                }
            }
            catch (Exception ex)
            {
                if (Logging.IsErrorLoggingEnabled()) _logger.Error("SaveSplitRowConfigCommand_Execute", ex);
            }
        }

        /// <summary>
        /// Hands the match back to the invoice screen as its matching window closes
        /// (CreateNewMatchingScreen), which books it (ProcessWarehouseReceiptMatch): from the
        /// working rows of the chosen receipts one MAGFAC row of the invoiced total with the
        /// invoice's VAT;
        /// per receipt a MAGTUS row of the invoiced quantities at the received buying price on the
        /// purchases interim account, named and referenced as the receipt, as King finds the
        /// receipt's bookings; per revenue group a MAGGRP row of the price difference on its
        /// price-difference account. The rows are stored as processed with the invoice. A screen
        /// that may not change the match hands nothing back.
        /// </summary>
        public void HandBackMatch()
        {
            var chosen = WarehouseReceiptResultCollection.Where(x => x.WorkWithThisReceipt && x.ReceiptNumber != "GEENMATCH").Select(x => x.ReceiptNumber).ToList();
            var rows = WarehouseReceiptWorkingCollection.Where(x => chosen.Contains(x.WareHouseReceiptID)).ToList();
            if (!Enabled || !rows.Any())
            {
                return;
            }
            string interim = KingConfigSingleton.Instance.WarehouseReceiptSettings?.PurchasesLedgerNumber ?? "";
            var result = WarehouseReceiptMatchingResult.Instance.SplitInvoiceCollection;
            // The receipt rows have no King VAT code ("0"): the MAGFAC row takes the invoice's VAT,
            // the purchase VAT code of its VAT % (which sets that tariff) and its VAT total.
            var invoice = new Invoice().GetInvoiceByID(ProcessWarehouseReceipt.Instance.ScannedInvoiceID);
            string vatcode = new Common.KingDatabase().GetKingVATCodeRow(invoice?.InvoiceVATTarriff, invoice?.CreditorNumber, Convert.ToBoolean(KingConfigSingleton.Instance.NoneVATCompany));
            result.Add(new SplitInvoiceRow { LineType = "MAGFAC", LineLedgerNumber = interim, LineKingVATCode = vatcode, LineTotal = rows.Sum(x => x.RowTotalInvoice), LineVATTotal = invoice?.InvoiceVATTotal ?? 0, LineCurrencyCode = rows[0].CurrencyCode, VATIncluded = false });
            foreach (var receipt in rows.GroupBy(x => x.WareHouseReceiptID))
            {
                result.Add(BookingRow("MAGTUS", interim, receipt.Sum(x => x.RowTotalStock), GenerateWarehouseReceiptHeader(receipt.Key), receipt.First()));
                foreach (var group in receipt.GroupBy(x => x.BuyingledgerNumber).Where(g => g.Sum(x => x.RowTotalInvoice - x.RowTotalStock) != 0))
                {
                    result.Add(BookingRow("MAGGRP", group.Key, group.Sum(x => x.RowTotalInvoice - x.RowTotalStock), "Prijsverschil", receipt.First()));
                }
            }
            ProcessedWarehouseReceipt.DeleteProcessedWarehouseReceiptByScannedInvoiceID(ProcessWarehouseReceipt.Instance.ScannedInvoiceID);
            foreach (var row in rows)
            {
                ProcessedWarehouseReceipt.SaveProcessedWarehouseReceipt(new ProcessedWarehouseReceipt { ScannedInvoiceID = ProcessWarehouseReceipt.Instance.ScannedInvoiceID, ReceiptNumber = row.WareHouseReceiptID, ArticleNumber = row.ItemCode, RowNumber = row.RowNumber, InvoiceStock = row.InvoicedStock, InvoicePrice = row.InvoicedPrice });
            }
        }

        /// <summary>
        /// A row of the receipt without VAT, as the invoice screen's own price-difference row; a
        /// revenue group without a price-difference account gets an empty one, which the invoice
        /// screen reports.
        /// </summary>
        private static SplitInvoiceRow BookingRow(string LineType, string LedgerNumber, decimal Total, string Description, WarehouseReceipt Receipt)
        {
            return new SplitInvoiceRow { LineType = LineType, LineLedgerNumber = LedgerNumber ?? "", LineKingVATCode = "NVT", LineVATTarriff = 0, LineTotal = Total, LineVATTotal = 0, LineCurrencyCode = Receipt.CurrencyCode,
                                         RowDescription = Description, LineInvoiceReference = Receipt.InvoiceReferenceNumber, RowBookingDate = Receipt.ReceivedDate, VATIncluded = false };
        }

        /// <summary>
        /// The text of a receipt's group in the working grid, e.g. "Ontvangst 501 van 03-03-2026,
        /// pakbon P-77, referentie F501". A number that is no receipt here is shown as it is.
        /// </summary>
        public string GenerateWarehouseReceiptHeader(string ReceiptNumber)
        {
            if (ReceiptNumber == "GEENMATCH")
            {
                return "Geen ontvangst";
            }
            var result = WarehouseReceiptResultCollection.FirstOrDefault(x => x.ReceiptNumber == ReceiptNumber);
            if (result == null)
            {
                return ReceiptNumber;
            }
            return $"{(result.ReceiptType == "LEV" ? "Levering" : "Ontvangst")} {ReceiptNumber} van {result.Created:dd-MM-yyyy}, pakbon {result.ExternalWarehouseReceiptNumber}, referentie {result.InvoiceReferenceNumber}";
        }
    }
}
