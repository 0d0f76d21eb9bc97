/*
 * Models warehouse receipt rows that set receipt-side quantities and prices beside invoiced ones,
 * plus a per-creditor cache of such rows. Changing an input quantity or price reassigns derived
 * properties such as StockDifference, PriceDifference and AllPricesTotal. Their setters ignore the
 * given value, recompute from the inputs and raise PropertyChanged. Row totals are computed on
 * every read and divide prices by the supplier's ItemBuyingPricePer when that is non-zero.
 * Rounding decimals and the booking date that turns on currency conversion come from the
 * ProcessWarehouseReceipt singleton. Exchange-rate lookups go through a KingDatabase instance
 * shared by all rows.
 */
using SELVINIA.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.SqlClient;
using SELVINIA.Enums;
using SELVINIA.DAL;
using SELVINIA.Common.Singletons;

namespace SELVINIA.Common.Model
{
    /// <summary>
    /// Groups the WarehouseReceipt rows that belong to one creditor number; it holds no logic.
    /// </summary>
    public class WarehouseReceiptCache : ObjectBase
    {

        /// <summary>
        /// Creditor number
        /// </summary>
        public string CreditorNumber { get; set; }

        /// <summary>
        /// List with all WarehouseReceipts for the current creditor
        /// </summary>
        public List<WarehouseReceipt> WarehouseReceiptList { get; set; }
    }

    public class WarehouseReceipt : ObjectBase
    {
        #region KING INFORMATION
        private string _wareHouseReceiptID;
        public string WareHouseReceiptID
        {
            get { return _wareHouseReceiptID; }
            set
            {
                _wareHouseReceiptID = value;
                // try to set 
                try
                {
                    // The string "GEENMATCH" skips conversion and leaves the ordering key
                    // unchanged. Otherwise "00123", for example, sets the key to 123, and a null
                    // ID sets it to 0.
                    if (value != "GEENMATCH")
                    {
                        // Non-numeric or out-of-range text makes Convert.ToInt64 throw. The empty
                        // catch keeps the previous ordering value, so this setter does not throw
                        // for such IDs.
                        WareHouseReceiptIDForOrdering = Convert.ToInt64(value);
                    }
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Numeric copy of WareHouseReceiptID, written by that property's setter; it stays at its
        /// default of 0 until a numeric ID is assigned.
        /// </summary>
        public Int64 WareHouseReceiptIDForOrdering { get; set; }
        public string WareHouseReceiptType { get; set; }

        public string RowNumber { get; set; } //SELVINIA internal row number, used for filtering purposes

        /// <summary>
        /// ROW TYPE
        /// 0=default, 1=addition, 2=Description, 3=discount, 4=Deposit, 5=Memo
        /// </summary>
        public string RowType { get; set; }
        public string ItemCode { get; set; }
        public string ItemDescription { get; set; }

        private decimal _ReceivedStock;
        public decimal ReceivedStock {
            get { return _ReceivedStock; }
            set { _ReceivedStock = value;
                OnPropertyChanged("ReceivedStock");
                // Self-assignment is how derived values refresh: StockDifference and
                // AllPricesTotal recompute from the current fields, so the backing field must be
                // written first.
                StockDifference = StockDifference;
                AllPricesTotal = AllPricesTotal;

            }
        }

        private decimal _BuyingPrice;
        
        public decimal BuyingPrice
        {
            get { return _BuyingPrice; }
            set
            {
                _BuyingPrice = value;
                OnPropertyChanged("BuyingPrice");
                // Refreshes the unit price difference, which in turn refreshes PriceDifferenceVVP,
                // and then the row total.
                PriceDifference = PriceDifference;
                AllPricesTotal = AllPricesTotal;
            }
        }
        public string DeliveryNoteNumber { get; set; } //Just passed on
        public string InvoiceReferenceNumber { get; set; }
        public Int64 OrderNumber { get; set; }
        public string OrderReference { get; set; }
        private string itemCodeWithSupplier;

        public string ItemCodeWithSupplier
        {
            get { return itemCodeWithSupplier; }
            set
            {
                itemCodeWithSupplier = value;
                OnPropertyChanged("itemCodeWithSupplier");
            }
        }
        public bool ProcessedWarehouseReceipt { get; set; } //used for showing "Verwerkte mutatie" in the grid
        public string CreditorNumber { get; set; }
        public string CreditorName { get; set; }
        public ItemSupplierInformation SupplierInformation { get; set; }

        #endregion

        #region Booking information
        public string BuyingledgerNumber { get; set; }
        public string BuyingledgerName { get; set; }

        public string CurrencyCode { get; set; }

        public string KingVATCode { get; set; }

        private decimal kingTarriff;

        public decimal KingTarriff
        {
            get { return kingTarriff; }
            set { kingTarriff = value; OnPropertyChanged("kingTarriff"); }
        }

        #endregion

        /// <summary>
        /// Stock still to process
        /// </summary>
        public decimal StillToProcess { get; set; }

        public bool AlreadyBooked { get; set; }
        public decimal RowValue { get; set; }

        public bool FoundOnInvoice { get; set; }
        public bool AskedKingForItemCode { get; set; }
        #region USERCHANGARABLE INFORMATION
        /// <summary>
        /// QUANTITY ON INVOICE
        /// if this matches the StillToProcess it is a automatic match
        /// the user can press a button to auto fill the invoice stock to stilltoprocess
        /// </summary>
        private decimal _InvoicedStock;
        public decimal InvoicedStock
        {
            get { return _InvoicedStock; }
            set
            {
                _InvoicedStock = value;
                OnPropertyChanged("InvoicedStock");
                StockDifference = StockDifference;
                AllPricesTotal = AllPricesTotal;
            }
        }

        private decimal _ProcessedStock;
        public decimal ProcessedStock
        {
            get { return _ProcessedStock; }
            set
            {
                _ProcessedStock = value;
                // Processed quantity is added in StockDifference; for example 10 invoiced, 12
                // received and 2 processed gives 0.
                StockDifference = StockDifference;
                AllPricesTotal = AllPricesTotal;
            }
        }

        private decimal _InvoicedPrice;
        public decimal InvoicedPrice
        {
            get { return _InvoicedPrice; }
            set
            {
                _InvoicedPrice = value;
                OnPropertyChanged("InvoicedPrice");
                PriceDifference = PriceDifference;
                AllPricesTotal = AllPricesTotal;
            }
        }

        private decimal _ProcessedPricesTotal;
        /// <summary>
        /// calculation column sum
        /// </summary>
        public decimal ProcessedPricesTotal
        {
            get { return _ProcessedPricesTotal; }
            set
            {
                _ProcessedPricesTotal = value;
                AllPricesTotal = AllPricesTotal;
            }
        }

        private decimal _AllPricesTotal;

        /// <summary>
        /// calculation column sum
        /// </summary>
        public decimal AllPricesTotal
        {
            get { return _AllPricesTotal; }
            set
            {
                // The value is ignored. With no price unit, 10 invoiced at 4.50 gives
                // RowTotalInvoice 45.00, and adding 5.00 processed gives 50.00.
                _AllPricesTotal = RowTotalInvoice + ProcessedPricesTotal;
                OnPropertyChanged("AllPricesTotal");
            }
        }

        public bool MissingOnReceipt { get; set; }
        public DateTime ReceivedDate { get; set; }

        private decimal _StockDifference;
        public decimal StockDifference
        {
            get { return _StockDifference; }
            set
            {
                // The value is ignored; for example 10 invoiced, 8 received and 0 processed gives
                // 2, and the result is 0 when invoice and receipt agree.
                _StockDifference = InvoicedStock - ReceivedStock + ProcessedStock;
                OnPropertyChanged("StockDifference");
            }
        }

        /// <summary>
        /// Static, so one KingDatabase instance serves currency conversion for every row.
        /// </summary>
        private static KingDatabase _kingdatabase = new KingDatabase();

        private decimal _VVP;
        public decimal VVP
        {
            get
            {
                decimal value = _VVP;
                // Conversion happens only when a booking date is set and the currency is not EUR,
                // compared case-insensitively; a null CurrencyCode also counts as non-EUR.
                if (Common.Singletons.ProcessWarehouseReceipt.Instance.InvoiceCostBookingDate != DateTime.MinValue && CurrencyCode?.ToLower() != "eur")
                {
                    try
                    {
                        // Converted with the last argument false and rounded away from zero to
                        // PriceDecimals; reading does not change the stored _VVP.
                        value = decimal.Round(_kingdatabase.CalculateCurrencyValue(_VVP, CurrencyCode, Common.Singletons.ProcessWarehouseReceipt.Instance.InvoiceCostBookingDate, false), Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                    }
                    catch (ArgumentException)
                    {

                    }

                }
                // An ArgumentException from the conversion falls back to the unconverted value;
                // other exceptions pass to the caller.
                return value;
            }
            // Setting VVP does not recompute PriceDifferenceVVP. That happens only when
            // PriceDifference is assigned, so set VVP before the prices or reassign
            // PriceDifference afterwards.
            set { _VVP = value; }
        }

        private decimal _PriceDifference;
        public decimal PriceDifference
        {
            get { return _PriceDifference; }
            set
            {
                // The value is ignored; rounding is away from zero, so 12.345 invoiced minus 10.00
                // buying at 2 decimals gives 2.35.
                _PriceDifference = decimal.Round(InvoicedPrice - BuyingPrice, Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                OnPropertyChanged("PriceDifference");
                PriceDifferenceVVP = PriceDifferenceVVP;
                AllPricesTotal = AllPricesTotal;
            }
        }

        private decimal _PriceDifferenceVVP;
        public decimal PriceDifferenceVVP
        {
            get { return _PriceDifferenceVVP; }
            set
            {
                // (Price-COST)*VVP OR Converted if currency is given above
                decimal NewInvoicePrice = InvoicedPrice;
                // Uses the same condition as the VVP getter, but converts the invoice price with
                // the last argument true and subtracts the stored, unconverted _VVP.
                if (Common.Singletons.ProcessWarehouseReceipt.Instance.InvoiceCostBookingDate != DateTime.MinValue && CurrencyCode?.ToLower() != "eur")
                {
                    //we have to change the invoiceprice to the exchange_rate
                    //e.g. invoice price USD 1409 / 1,1784 = EUR 1226,32                    
                    try
                    {
                        NewInvoicePrice = _kingdatabase.CalculateCurrencyValue(InvoicedPrice, CurrencyCode, Common.Singletons.ProcessWarehouseReceipt.Instance.InvoiceCostBookingDate, true);
                        _PriceDifferenceVVP = decimal.Round(NewInvoicePrice - _VVP, Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                    }
                    catch (Exception)
                    {
                        // Conversion errors are rethrown from whichever InvoicedPrice or
                        // BuyingPrice setter started the chain, leaving _PriceDifferenceVVP at its
                        // old value with no notification.
                        throw;
                    }
                }
                else
                {
                    // Without conversion, for example, invoiced 12.00 and VVP 10.50 gives 1.50.
                    _PriceDifferenceVVP = decimal.Round(NewInvoicePrice - _VVP, Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                }
                OnPropertyChanged("PriceDifferenceVVP");
            }
        }

        #endregion

        /// <summary>
        /// CALCULATIONS FOR DISPLAYING & Booking VALUES
        /// </summary>
        #region Calculation

        /// <summary>
        /// Position total on warehousereceipt
        /// </summary>
        public decimal RowTotalWarehouseReceipt
        {
            get
            {
                // When ItemBuyingPricePer is set and non-zero, prices are per that many units: 50
                // received at 20.00 per 100 gives 50 x 0.20 = 10.00. Otherwise prices are per
                // single unit, and zero is never used as a divisor.
                if (SupplierInformation?.ItemBuyingPricePer != null && SupplierInformation.ItemBuyingPricePer != 0)
                {
                    return decimal.Round(ReceivedStock * (BuyingPrice / SupplierInformation.ItemBuyingPricePer), Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                }
                else
                {
                    return decimal.Round(ReceivedStock * BuyingPrice, Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                }
            }
        }

        //Position total on invoice
        public decimal RowTotalInvoice
        {
            get
            {

                // Applies the same price-unit rule with the invoiced quantity and price; this
                // value feeds AllPricesTotal.
                if (SupplierInformation?.ItemBuyingPricePer != null && SupplierInformation.ItemBuyingPricePer != 0)
                {
                    return decimal.Round(InvoicedStock * (InvoicedPrice / SupplierInformation.ItemBuyingPricePer), Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                }
                else
                {
                    return decimal.Round(InvoicedStock * InvoicedPrice, Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                }
            }
        }

        public decimal RowTotalDifference
        {
            get
            {
                if (SupplierInformation?.ItemBuyingPricePer != null && SupplierInformation.ItemBuyingPricePer != 0)
                {
                    // Uses the unrounded price gap rather than the stored PriceDifference; with no
                    // price unit, 10 invoiced at 12.345 against 10.00 gives 23.45.
                    return decimal.Round((InvoicedStock / SupplierInformation.ItemBuyingPricePer) * (InvoicedPrice - BuyingPrice), Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                }
                else
                {
                    return decimal.Round(InvoicedStock * (InvoicedPrice - BuyingPrice), Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);

                }
            }
        }

        public decimal RowTotalDifferenceVVP
        {
            get
            {
                if (SupplierInformation?.ItemBuyingPricePer != null && SupplierInformation.ItemBuyingPricePer != 0)
                {
                    // Uses the stored PriceDifferenceVVP, which reflects its state at the last
                    // price change.
                    return decimal.Round((InvoicedStock / SupplierInformation.ItemBuyingPricePer) * PriceDifferenceVVP, Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                }
                else
                {
                    return decimal.Round(InvoicedStock * (PriceDifferenceVVP), Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);

                }
            }
        }

        public decimal RowVVPTotal
        {
            get
            {
                if (SupplierInformation?.ItemBuyingPricePer != null && SupplierInformation.ItemBuyingPricePer != 0)
                {
                    // Reads the VVP getter, so this total is in converted currency when the
                    // booking-date condition holds.
                    return decimal.Round(InvoicedStock * (VVP / SupplierInformation.ItemBuyingPricePer), Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                }
                else
                {
                    return decimal.Round(InvoicedStock * VVP, Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);

                }
            }
        }



        //Voorraad
        public decimal RowTotalStock
        {
            get
            {
                if (SupplierInformation?.ItemBuyingPricePer != null && SupplierInformation.ItemBuyingPricePer != 0)
                {
                    // Values the invoiced quantity at the receipt buying price, not at the
                    // invoiced price.
                    return decimal.Round(InvoicedStock * (BuyingPrice / SupplierInformation.ItemBuyingPricePer), Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                }
                else
                {
                    return decimal.Round(InvoicedStock * BuyingPrice, Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                }
            }
        }

        //BTW
        public decimal RowVATTotal
        {
            get
            {
                if (SupplierInformation?.ItemBuyingPricePer != null && SupplierInformation.ItemBuyingPricePer != 0)
                {
                    // KingTarriff is treated as a percentage: with no price unit, 10 invoiced at
                    // 5.00 with 21 gives 10 x 0.05 x 21 = 10.50.
                    return decimal.Round(InvoicedStock * ((InvoicedPrice / SupplierInformation.ItemBuyingPricePer) / 100 * KingTarriff), Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                }
                else
                {
                    return decimal.Round(InvoicedStock * ((InvoicedPrice / 100) * KingTarriff), Common.Singletons.ProcessWarehouseReceipt.Instance.PriceDecimals, MidpointRounding.AwayFromZero);
                }
            }

        }

        /// grootboeknummer, used for booking
        public string PurchaseLedgerNumber { get; set; }
        public string PurchaseComment { get; set; }

        #endregion
    }
}
