/*
 * Code-behind for a view with two DevExpress grids, a list of warehouse receipt results and their
 * working rows, and a panel for matching receipts against an Excel sheet. On Loaded it hooks the
 * panel, the grid group text and the view model's result collection, and it shows or hides columns
 * by configuration. Ticking WorkWithThisReceipt so that the selected count changes makes it
 * rebuild the view model's collections. Hiding the Excel panel, when a sheet location is set,
 * saves split settings, reloads the sheet, reruns the load command and rebinds both grids. Each
 * group row gets header text from the view model, and the numeric column masks are updated from
 * the configured decimals.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using SELVINIA.Enums;
using SELVINIA.Helpers;
using SELVINIA.MatchWarehouse;
using SELVINIA.ViewModel;
using DevExpress.Xpf.Editors.Settings;
using DevExpress.Xpf.Grid;
using SELVINIA.Common;
using System.Linq;

namespace SELVINIA.Views
{
    public partial class WarehouseReceiptMatching : UserControl
    {
        /// <summary>
        /// Reset to an empty list on each Loaded event.
        /// </summary>
        List<WarehouseReceipt> receiptlist { get; set; }
        /// <summary>
        /// Number of results with WorkWithThisReceipt set, as counted after the last change to that
        /// property; used to tell whether the count moved.
        /// </summary>
        private Int32 previouscount = 0;
        public WarehouseReceiptMatching()
        {
            SizeChanged += WarehouseReceiptMatching_SizeChanged;
            // Wiring of child controls and the view model waits for Loaded, which casts
            // DataContext to WarehouseReceiptMatchingViewModel.
            Loaded += WarehouseReceiptMatching_Loaded;
            InitializeComponent();
        }

        private void WarehouseReceiptMatching_Loaded(object sender, EventArgs e)
        {
            this.ExcelMatchingPanel.IsVisibleChanged += ExcelMatchingPanel_IsVisibleChanged;
            this.WarehouseReceiptGrid.CustomGroupDisplayText += WarehouseReceiptGrid_CustomGroupDisplayText;
            ((WarehouseReceiptMatchingViewModel)this.DataContext).ReceiptResultCollection.ItemPropertyChanged += ReceiptResultCollection_ItemPropertyChanged;

            // The VVP columns are hidden only when settings exist and UseVVP is off. Null settings
            // leave them as the XAML defines them.
            if ((KingConfigSingleton.Instance.WarehouseReceiptSettings != null) && !KingConfigSingleton.Instance.WarehouseReceiptSettings.UseVVP)
            {
                VVP1.Visible = false;
                VVP2.Visible = false;
            }

            if (CustomDevSingleton.Instance.IsPrideVikCustomDevActive())
            {
                PurchaseLedgerNumber.Visible = true;
                PurchaseComment.Visible = true;
            }

            // Without an Excel step, the whole Excel matching group is collapsed.
            if (ProcessType.Instance.ImportProcessType == SELVINIA.Enums.Enums.ImportProcessType.MatchWithoutExcel)
            {
                this.ExcelMatchingGroup.Visibility = Visibility.Collapsed;
            }

            receiptlist = new List<WarehouseReceipt>();
        }

        /// <summary>
        /// Only changes to WorkWithThisReceipt count. Example: 3 receipts selected, one more ticked
        /// gives 4, which differs from 3, so ManageCollections runs and previouscount becomes 4. A
        /// property event that leaves the count at 4 does nothing.
        /// </summary>
        private void ReceiptResultCollection_ItemPropertyChanged(object sender, ItemPropertyChangedEventArgs e)
        {
            if(e.PropertyName == "WorkWithThisReceipt")
            {
                Int32 countSelectedWarehouseReceipts = ((FullyObservableCollection<WarehouseReceiptResult>)sender).Where(x => x.WorkWithThisReceipt == true).Count();

                if(countSelectedWarehouseReceipts != previouscount)
                {
                    MatchWarehouseReceipt.ManageCollections(ref ((WarehouseReceiptMatchingViewModel)this.DataContext).WarehouseReceiptResultCollection, ref ((WarehouseReceiptMatchingViewModel)this.DataContext).WarehouseReceiptWorkingCollection, ((WarehouseReceiptMatchingViewModel)this.DataContext).Enabled);
                }
                // Recounted after ManageCollections, so the stored value matches the collection as
                // it is once any rebuild is done.
                previouscount = ((FullyObservableCollection<WarehouseReceiptResult>)sender).Where(x => x.WorkWithThisReceipt == true).Count();
            }
        }

        /// <summary>
        /// Showing the panel picks between the no-sheet message and the header matching UI. Hiding
        /// it acts as a commit: settings are saved first, then the sheet is reloaded and matched,
        /// then the grids are rebound to the refreshed collections.
        /// </summary>
        private void ExcelMatchingPanel_IsVisibleChanged(object sender,DependencyPropertyChangedEventArgs e)
        {
            if ((bool)e.NewValue)
            {
                if (string.IsNullOrWhiteSpace(ProcessWarehouseReceipt.Instance.ExcelLocation))
                {
                    SetNoExcelFound();
                }
                else
                {
                    ShowExcelHeaders();
                }
            }
            else
            {
                if (!string.IsNullOrWhiteSpace(ProcessWarehouseReceipt.Instance.ExcelLocation))
                {
                    SaveSplitRowConfigSettings();

                    MatchWarehouseReceiptsWithExcel();

                    RefreshItemSources();
                }
            }
        }

        #region ExcelMatchlingSettingsPanel

        /// <summary>
        /// This and ShowExcelHeaders keep exactly one of the two sections visible.
        /// </summary>
        private void SetNoExcelFound()
        {
            this.NoExcelFound.Visibility = Visibility.Visible;
            this.MatchExcelHeaders.Visibility = Visibility.Collapsed;
        }

        private void ShowExcelHeaders()
        {
            this.NoExcelFound.Visibility = Visibility.Collapsed;
            this.MatchExcelHeaders.Visibility = Visibility.Visible;
        }

        private void SaveSplitRowConfigSettings()
        {
            ((WarehouseReceiptMatchingViewModel)this.DataContext).SaveSplitRowConfigCommand_Execute();
        }

        private void MatchWarehouseReceiptsWithExcel()
        {
            ((WarehouseReceiptMatchingViewModel)this.DataContext).LoadExcelSheetData();
            ((WarehouseReceiptMatchingViewModel)this.DataContext).LoadedCommand_Execute();
        }

        /// <summary>
        /// ItemsSource is cleared first so that the grid rebinds even when the same collection
        /// instance is assigned again. The selection is then set again from the view model.
        /// </summary>
        private void RefreshItemSources()
        {
            this.WarehouseReceiptListGrid.ItemsSource = null;
            this.WarehouseReceiptListGrid.ItemsSource = ((WarehouseReceiptMatchingViewModel)this.DataContext).ReceiptResultCollection;

            this.WarehouseReceiptGrid.ItemsSource = ((WarehouseReceiptMatchingViewModel)this.DataContext).ReceiptWorkingCollection;
            this.WarehouseReceiptListGrid.SelectedItem = ((WarehouseReceiptMatchingViewModel)this.DataContext).SelectedWarehouseReceipt;
        }
        #endregion

        #region UsercontrolEvents

        /// <summary>
        /// Called for each group row. Only non-null group values get header text, which the view
        /// model builds from the value's string form. The column masks are rechecked each time.
        /// </summary>
        private void WarehouseReceiptGrid_CustomGroupDisplayText(object sender, CustomGroupDisplayTextEventArgs e)
        {
            if(e.Value != null)
            {
                e.DisplayText = ((WarehouseReceiptMatchingViewModel)this.DataContext).GenerateWarehouseReceiptHeader(e.Value.ToString());

                // Any exception from the mask updates is caught and discarded, so the header text
                // set above stays.
                try
                {
                    //Fix stock decimals
                    CheckThreeDecimalsUsedInColumnValues(txtReceivedStock,ProcessWarehouseReceipt.Instance.StockDecimals);
                    CheckThreeDecimalsUsedInColumnValues(txtInvoicedStock, ProcessWarehouseReceipt.Instance.StockDecimals);
                    CheckThreeDecimalsUsedInColumnValues(txtProcessedStock, ProcessWarehouseReceipt.Instance.StockDecimals);
                    CheckThreeDecimalsUsedInColumnValues(txtStockDifference, ProcessWarehouseReceipt.Instance.StockDecimals);

                    //Fix pricedecimals
                    CheckThreeDecimalsUsedInColumnValues(txtBuyingPrice,ProcessWarehouseReceipt.Instance.PriceDecimals);
                    CheckThreeDecimalsUsedInColumnValues(txtInvoicedPrice,ProcessWarehouseReceipt.Instance.PriceDecimals);
                    CheckThreeDecimalsUsedInColumnValues(txtItemBuyingPricePer,ProcessWarehouseReceipt.Instance.StockDecimals);
                    CheckThreeDecimalsUsedInColumnValues(txtPriceDifference,ProcessWarehouseReceipt.Instance.PriceDecimals);
                    CheckThreeDecimalsUsedInColumnValues(VVP1,ProcessWarehouseReceipt.Instance.PriceDecimals);
                    CheckThreeDecimalsUsedInColumnValues(VVP2,ProcessWarehouseReceipt.Instance.PriceDecimals);
                    CheckThreeDecimalsUsedInColumnValues(txtRowTotalWarehouseReceipt,ProcessWarehouseReceipt.Instance.PriceDecimals);
                    CheckThreeDecimalsUsedInColumnValues(txtRowTotalInvoice,ProcessWarehouseReceipt.Instance.PriceDecimals);
                    CheckThreeDecimalsUsedInColumnValues(txtProcessedPricesTotal,ProcessWarehouseReceipt.Instance.PriceDecimals);
                    CheckThreeDecimalsUsedInColumnValues(txtAllPricesTotal,ProcessWarehouseReceipt.Instance.PriceDecimals);
                    CheckThreeDecimalsUsedInColumnValues(txtRowVATTotal,ProcessWarehouseReceipt.Instance.PriceDecimals);

                    //Fixe VAT decimals
                    CheckThreeDecimalsUsedInColumnValues(txtVATPercentage,ProcessWarehouseReceipt.Instance.PriceDecimals);
                }
                catch (Exception)
                {
                }
            }          
        }

        /// <summary>
        /// Maps 0 to 3 decimals to masks n0 to n3. Any other value keeps the default n2, so 3 gives
        /// n3 while 4 or -1 gives n2. The column is changed only when its mask differs, so repeated
        /// group rows do not rebuild the settings each time.
        /// </summary>
        private void CheckThreeDecimalsUsedInColumnValues(GridColumn ToMaskColumn, Int32 NumberOfDecimals)
        {
            String mask = @"n2";
            switch (NumberOfDecimals)
            {
                case 0:
                    mask = @"n0";
                    break;

                case 1:
                    mask = @"n1";
                    break;

                case 2:
                    mask = @"n2";
                    break;

                case 3:
                    mask = @"n3";
                    break;
            }

            // A column whose EditSettings is not a TextEditSettings throws here. The try block in
            // the group text handler catches it.
            if (((TextEditSettings)ToMaskColumn.EditSettings).Mask != mask)
            {
                SetMaskTo(ToMaskColumn, mask);
            }
        }

        private void SetMaskTo(GridColumn ToMaskColumn, String MaskValue)
        {
            // A new TextEditSettings replaces the old one. The numeric mask is also used for
            // display, with Dutch culture formatting, so with n2 the value 1234.5 shows as
            // 1.234,50.
            ToMaskColumn.EditSettings = new TextEditSettings()
            {
                MaskType = DevExpress.Xpf.Editors.MaskType.Numeric,
                Mask = MaskValue,
                MaskUseAsDisplayFormat = true,
                MaskCulture = new System.Globalization.CultureInfo("nl-NL")
            };
        }

        /// <summary>
        /// The content grid takes the window height minus 55 when maximized and minus 38 otherwise.
        /// The receipt grid gets the window height less the list grid and 50, so an 800-high window
        /// with a 300-high list leaves 450.
        /// </summary>
        private void WarehouseReceiptMatching_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            if (Window.GetWindow(this).WindowState == WindowState.Maximized)
            {
                contentgrid.Height = Window.GetWindow(this).ActualHeight - 55;
            }
            else
            {
                contentgrid.Height = Window.GetWindow(this).ActualHeight - 38;
            }

            WarehouseReceiptGrid.Height = Window.GetWindow(this).ActualHeight - WarehouseReceiptListGrid.Height - 50;
        }

        /// <summary>
        /// PostEditor commits the value being edited to the row's data before editing ends.
        /// RefreshRow then redraws that row so it shows current values.
        /// </summary>
        private void TableView_CellValueChanging(object sender , CellValueChangedEventArgs e)
        {
            (sender as DevExpress.Xpf.Grid.TableView).PostEditor();
            this.WarehouseReceiptGrid.RefreshRow(e.RowHandle);
        }

        #endregion
    }
}
