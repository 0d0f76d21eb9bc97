/*
 * Reads creditor, item and payment-condition data over ODBC for the partial KingDatabase class.
 * Free-field ("vrije rubriek") lookups take two steps: GetVrijerubriekFieldname maps a label to a
 * column name, and the text before "Veld" in that column name picks the table that the value query
 * joins. GetCreditorPaymentCondition reads a condition row and derives due dates through
 * CalculatePaymentDue. Some methods log ODBC and invalid-operation errors and return defaults,
 * while the label and value lookups log and rethrow any exception to their caller.
 */
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.Linq;
using SELVINIA.Common.Interfaces;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using SELVINIA.Enums;
using SELVINIA.Helpers;
using log4net;
using static SELVINIA.Enums.Enums;

namespace SELVINIA.Common
{
    public partial class KingDatabase : IKingDatabase
    {
        /// <summary>
        /// Looks up the FinGegOnsDebiteurNummer stored for a creditor whose NawFilNummer matches
        /// the trimmed input. Returns an empty string for blank input, for no matching row, for a
        /// database NULL, and after a logged OdbcException or InvalidOperationException, so callers
        /// cannot tell these cases apart.
        /// </summary>
        public static string GetExternalCustomerID( string CreditorNumber)
        {
            var Result = "";
            if (!string.IsNullOrWhiteSpace(CreditorNumber))
            {
               
                using (var conn = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                           
                                // ODBC binds "?" markers by position, not by the parameter name,
                                // so the single AddWithValue below fills this one marker.
                                cmd.CommandText = "SELECT vwKMBCredStam.FinGegNawOnsDebiteurNummer FROM KingSystem.vwKMBCredStam WHERE (vwKMBCredStam.NawFilNummer = ?)";
                           
                           
                            cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
                           
                            conn.Open();
                            // ExecuteScalar yields the first column of the first row, or null when
                            // no row matches; both null and DBNull are rejected below.
                            var reader = cmd.ExecuteScalar();
                            if(!Convert.IsDBNull(reader) && reader != null)
                            {
                                Result = Convert.ToString(reader);
                            }
                        }
                    }
                    catch (OdbcException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error(nameof(GetExternalCustomerID), ex);
                        }
                    }
                    catch (InvalidOperationException ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error(nameof(GetExternalCustomerID), ex);
                        }
                    }
                }
            }

            return Result;
        }

        /// <summary>
        /// This method retrieves the Vrijerubriek fieldnames from the Tabvrijerubriek table.
        /// </summary>
        public static List<KingVrijeRubriek> GetVrijerubriekFieldNames()
        {
            // Filled from the database, then always given an empty first entry, even when the
            // query failed.
            var Fields = new List<KingVrijeRubriek>();


            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        // DISTINCT keeps one entry per label for free fields defined on the NAW
                        // file, even if the same label appears more than once.
                        cmd.CommandText = "SELECT DISTINCT VrLabel FROM KingSystem.tabVrijeRubrieken WHERE (VrBestandOms = 'NAW')";
                        conn.Open();

                        using (var dr = cmd.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                // A NULL label becomes an empty name, because DBNull.ToString()
                                // returns an empty string.
                                Fields.Add(new KingVrijeRubriek() { Name = dr.GetValue(0).ToString() });
                            }
                        }
                    }
                }
                catch (OdbcException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error(nameof(GetVrijerubriekFieldNames), ex);
                    }
                }
                catch (InvalidOperationException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error(nameof(GetVrijerubriekFieldNames), ex);
                    }
                }
            }

            // Prepends an empty choice at index 0, so the list is never empty and real labels
            // start at index 1.
            Fields.Insert(0, new KingVrijeRubriek{ Name = ""});

            return Fields;
        }

        /// <summary>
        /// This method gets the vrijerubriek fieldname for any Vrijerubriek-
        /// </summary>
        public static string GetVrijerubriekFieldname(string VrijerubriekName,string ConnectionString)
        {
            // Uses the ConnectionString argument, which hides the class-level ConnectionString
            // within this method. Blank labels and labels with no stored column name both return
            // an empty string. Database errors are logged and rethrown, so callers see the
            // exception.
            if (!string.IsNullOrWhiteSpace(VrijerubriekName))
            {
                using (var conn = new OdbcConnection(ConnectionString))
                {
                    try
                    {
                        using (var cmd = conn.CreateCommand())
                        {
                            cmd.CommandText = "SELECT VrVeldnaam FROM KingSystem.tabVrijeRubrieken WHERE (VrLabel = ?)";
                            cmd.Parameters.AddWithValue("VrijerubriekName", VrijerubriekName);
                            conn.Open();
                            var reader = cmd.ExecuteScalar();


                            // Convert.ToString(null) returns an empty string, so a missing row
                            // fails the whitespace check and falls through to string.Empty.
                            if (!Convert.IsDBNull(reader) && !string.IsNullOrWhiteSpace(Convert.ToString(reader)))
                            {
                                return Convert.ToString(reader);
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        if (Logging.IsErrorLoggingEnabled())
                        {
                            _logger.Error(nameof(GetVrijerubriekFieldname), ex);
                        }
                        throw;
                    }
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// This method gets the Vrijerubriekvalue for a Creditor
        /// </summary>
        /// <param name="CreditorNumber">The 'ordernummer' from the Rubrieken.</param>
        /// <param name="VrijerubriekName">This is the label for the vrije rubriek.</param>
        public static string GetCreditorVrijerubriekValue(string CreditorNumber, string VrijerubriekName)
        {
            // Both inputs must be non-blank. The creditor number is passed as given, without
            // trimming, so callers that need trimming must do it first, as
            // IsGAccountSetupForThisCreditor does.
            if (!string.IsNullOrWhiteSpace(CreditorNumber) && !string.IsNullOrWhiteSpace(VrijerubriekName))
            {
                // Resolves the label to the physical column name with the class-level
                // ConnectionString. An exception thrown there propagates out of this method.
                var FieldName = GetVrijerubriekFieldname(VrijerubriekName, ConnectionString);

                if (!string.IsNullOrWhiteSpace(FieldName))
                {
                    var Fname = FieldName;
                    // The table name is the text before the first "Veld". For example, a column
                    // named "XyzVeld07" gives the table "Xyz", queried as tabXyz.XyzVeld07. A name
                    // without "Veld" uses the whole name as the table name, and a name starting
                    // with "Veld" gives an empty table name, which the next check turns into an
                    // empty result.
                    var TableName = Fname.Split(new[] {"Veld"}, StringSplitOptions.None)[0];
                    if (!string.IsNullOrWhiteSpace(TableName) && !string.IsNullOrWhiteSpace(Fname))
                    {
                        using (var conn = new OdbcConnection(ConnectionString))
                        {
                            try
                            {
                                using (var cmd = conn.CreateCommand())
                                {
                                    // Table and column names cannot be ODBC parameters, so they
                                    // are placed into the text, while the creditor number stays a
                                    // positional parameter. The join links the free-field row
                                    // through VrNAW002002RecordId to tabNaw.NawGid, then to the
                                    // creditor view through NawGidje.
                                    cmd.CommandText = $"SELECT tab{TableName}.{Fname} FROM(KingSystem.tab{TableName}, KingSystem.tabNaw, KingSystem.vwKMBCredStam) WHERE tab{TableName}.VrNAW002002RecordId = tabNaw.NawGid AND tabNaw.NawGid = vwKMBCredStam.NawGidje AND (vwKMBCredStam.NawFilNummer = ?)";
                                    cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber);
                                    conn.Open();
                                    // Only the first row's value is used if the join yields
                                    // several rows.
                                    var reader = cmd.ExecuteScalar();

                                    if (!Convert.IsDBNull(reader) && !string.IsNullOrWhiteSpace(Convert.ToString(reader)))
                                    {
                                        return Convert.ToString(reader);
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                if (Logging.IsErrorLoggingEnabled())
                                {
                                    _logger.Error(nameof(GetCreditorVrijerubriekValue), ex);
                                }
                                throw;
                            }
                        }
                    }
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// This method gets the Vrijerubriekvalue for an ItemCode
        /// </summary>
        public static string GetItemVrijerubriekValue(string ItemCode, string VrijerubriekName, string ConnectionString)
        {
            // Works like GetCreditorVrijerubriekValue, but for articles, and it uses the
            // ConnectionString argument for both the label lookup and the value query.
            if (!string.IsNullOrWhiteSpace(ItemCode) && !string.IsNullOrWhiteSpace(VrijerubriekName))
            {
                var FieldName = GetVrijerubriekFieldname(VrijerubriekName, ConnectionString);
               
                if (!string.IsNullOrWhiteSpace(FieldName))
                {
                    var Fname = FieldName;
                    // Derives the table name as the text before "Veld", as in the creditor lookup.
                    var TableName = Fname.Split(new[] { "Veld" }, StringSplitOptions.None)[0];
                    if (!string.IsNullOrWhiteSpace(TableName) && !string.IsNullOrWhiteSpace(Fname))
                    {
                        using (var conn = new OdbcConnection(ConnectionString))
                        {
                            try
                            {

                                using (var cmd = conn.CreateCommand())
                                {
                                    // The free-field row is linked through VrART000000RecordId to
                                    // tabArtikel.ArtGid and matched on ArtCode.
                                    cmd.CommandText = $"SELECT tab{TableName}.{Fname} FROM(KingSystem.tab{TableName}, KingSystem.tabArtikel) WHERE tab{TableName}.VrART000000RecordId = tabArtikel.ArtGid AND tabArtikel.ArtCode = ?"; 
                                    cmd.Parameters.AddWithValue("ItemCode", ItemCode);
                                    conn.Open();
                                    var reader = cmd.ExecuteScalar();

                                    if (!Convert.IsDBNull(reader) && !string.IsNullOrWhiteSpace(Convert.ToString(reader)))
                                    {
                                        return Convert.ToString(reader);
                                    }
                                }
                            }
                            catch (Exception ex)
                            {
                                if (Logging.IsErrorLoggingEnabled())
                                {
                                    _logger.Error(nameof(GetItemVrijerubriekValue), ex);
                                }
                                throw;
                            }
                        }
                    }
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// This method gets the Creditors' walletcode (or payment condition)
        /// </summary>
        public static PaymentCondition GetCreditorPaymentCondition(string CreditorNumber, DateTime InvoiceDate)
        {
            // PaymentDue starts as the invoice date exactly as passed in. If no row is read, or
            // the condition type is not 0 to 3, the result keeps this value and the default flags.
            var NewPaymentCondition = new PaymentCondition() { PaymentDue = InvoiceDate };
            try
            {
                // A blank creditor number returns the default condition without opening a
                // connection.
                if(string.IsNullOrWhiteSpace(CreditorNumber))
                {
                    return NewPaymentCondition;
                }

                // A DateTime.MinValue invoice date is replaced by the current time for the
                // due-date calculations below. PaymentDue already holds the original value at this
                // point.
                if(string.IsNullOrWhiteSpace(InvoiceDate.ToString()) || InvoiceDate == DateTime.MinValue)
                {
                    InvoiceDate = DateTime.Now;
                }

                
            }
            catch (Exception)
            {
                return NewPaymentCondition;
            }

            // The catch handlers inside this block cover only ODBC and invalid-operation errors.
            // After either one is logged, the partly filled condition is still returned.
            using (var conn = new OdbcConnection(ConnectionString))
            {
                try
                {

                    using (var cmd = conn.CreateCommand())
                    {
                        //Sales Invoices
                        if (ProcessType.Instance.ImportProcessType == ImportProcessType.SalesProcessFromCSV || 
                            ProcessType.Instance.ImportProcessType == ImportProcessType.SalesProcessFromFile)
                        {
                            // Sales process types read the condition from the debtor view
                            // vwKMBDebStam. Every other process type uses the creditor view in the
                            // else branch, so the same creditor-number parameter serves both.
                            cmd.CommandText = @"SELECT tabBetalingsConditie.BtcNummer, tabBetalingsConditie.BtcOms, tabBetalingsConditie.SoortFactuurBtc, tabBetalingsConditie.Percentage, tabRekeningSchema.RksNaam, tabRekeningSchema.RksNummer, tabBetalingsConditie.AantalDgnMnd, tabBetalingsConditie.DagenMaanden, tabBetalingsConditie.GeldigAantal, tabBetalingsConditie.GeldigDgMnd FROM (KingSystem.tabBetalingsConditie, KingSystem.vwKMBDebStam) LEFT JOIN KingSystem.tabRekeningSchema ON KingSystem.tabBetalingsConditie.BtcRksGID = KingSystem.tabRekeningSchema.RksGID WHERE (tabBetalingsConditie.BtcNummer = vwKMBDebStam.FinGegBtcNummer) AND (vwKMBDebStam.NawFilNummer = ?)";
                        }
                        //Purchase invoices
                        else
                        {
                            cmd.CommandText = @"SELECT tabBetalingsConditie.BtcNummer, tabBetalingsConditie.BtcOms, tabBetalingsConditie.SoortFactuurBtc, tabBetalingsConditie.Percentage, tabRekeningSchema.RksNaam, tabRekeningSchema.RksNummer, tabBetalingsConditie.AantalDgnMnd, tabBetalingsConditie.DagenMaanden, tabBetalingsConditie.GeldigAantal, tabBetalingsConditie.GeldigDgMnd FROM (KingSystem.tabBetalingsConditie, KingSystem.vwKMBCredStam) LEFT JOIN KingSystem.tabRekeningSchema ON KingSystem.tabBetalingsConditie.BtcRksGID = KingSystem.tabRekeningSchema.RksGID WHERE (tabBetalingsConditie.BtcNummer = vwKMBCredStam.FinGegBtcNummer) AND (vwKMBCredStam.NawFilNummer = ?)";
                        }
                        
                        cmd.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
                        conn.Open();

                        using (var dr = cmd.ExecuteReader())
                        {

                            // Each row overwrites every field, so if several rows match, the last
                            // one read determines the result.
                            while (dr.Read())
                            {
                                NewPaymentCondition.ID = Convert.ToString(dr.GetValue(0));
                                NewPaymentCondition.Description = Convert.ToString(dr.GetValue(1));                                
                                NewPaymentCondition.Combined = NewPaymentCondition.ID + " - " + NewPaymentCondition.Description;
                                // Type picks the case in the switch below.
                                NewPaymentCondition.Type = Convert.ToInt32(dr.GetValue(2));
                                // The column order is not the property order: index 7
                                // (DagenMaanden) holds the period code and index 6 (AantalDgnMnd)
                                // holds the count. The "Valid" pair likewise takes the code from
                                // index 9 and the count from index 8.
                                NewPaymentCondition.DaysOrMonths = Convert.ToInt32(dr.GetValue(7));
                                NewPaymentCondition.NumberOfDaysMonths = Convert.ToInt32(dr.GetValue(6));
                                NewPaymentCondition.LedgerNumber = Convert.ToString(dr.GetValue(5));
                                NewPaymentCondition.LedgerName = Convert.ToString(dr.GetValue(4));
                                // Percentage is the only column here that maps a database NULL to
                                // zero.
                                NewPaymentCondition.Percentage = Convert.IsDBNull(dr.GetValue(3)) ? 0 : Convert.ToDecimal(dr.GetValue(3));
                                NewPaymentCondition.ValidDaysOrMonths = Convert.ToInt32(dr.GetValue(9));
                                NewPaymentCondition.ValidNumberOfDaysMonths = Convert.ToInt32(dr.GetValue(8));


                                var DaysOrMonths = NewPaymentCondition.DaysOrMonths;
                                var NumberDaysMonths = NewPaymentCondition.NumberOfDaysMonths;

                                switch (NewPaymentCondition.Type)
                                {
                                    case 0: //Normal payment
                                        NewPaymentCondition.PaymentDue = CalculatePaymentDue(InvoiceDate, DaysOrMonths, NumberDaysMonths);
                                        break;
                                    // For type 1 the regular due date uses the "Valid" pair, and
                                    // the special date uses the normal pair.
                                    case 1: //Credit    
                                        NewPaymentCondition.PaymentCreditReductionSetup = true;
                                        NewPaymentCondition.PaymentDue = CalculatePaymentDue(InvoiceDate, NewPaymentCondition.ValidDaysOrMonths, NewPaymentCondition.ValidNumberOfDaysMonths);
                                        NewPaymentCondition.SpecialPaymentDue = CalculatePaymentDue(InvoiceDate, DaysOrMonths, NumberDaysMonths);
                                        break;
                                    // Type 2 reverses the type 1 pairing: the normal pair gives
                                    // the regular due date, and the "Valid" pair gives the special
                                    // date.
                                    case 2: //Debit
                                        NewPaymentCondition.PaymentDiscountSetup = true;
                                        NewPaymentCondition.PaymentDue = CalculatePaymentDue(InvoiceDate, DaysOrMonths, NumberDaysMonths);
                                        NewPaymentCondition.SpecialPaymentDue = CalculatePaymentDue(InvoiceDate, NewPaymentCondition.ValidDaysOrMonths, NewPaymentCondition.ValidNumberOfDaysMonths);
                                        break;
                                    case 3: //Direct debit
                                        NewPaymentCondition.PaymentDirectDebitSetup = true;
                                        NewPaymentCondition.PaymentDue = CalculatePaymentDue(InvoiceDate, DaysOrMonths, NumberDaysMonths);
                                        break;
                                }

                            }
                        }
                    }
                }
                catch (OdbcException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error(nameof(GetCreditorPaymentCondition), ex);
                    }
                }
                catch (InvalidOperationException ex)
                {
                    if (Logging.IsErrorLoggingEnabled())
                    {
                        _logger.Error(nameof(GetCreditorPaymentCondition), ex);
                    }
                }
            }

            return NewPaymentCondition;
        }

        /// <summary>
        /// Maps a period code to a due date. Code 0 keeps the invoice date, code 1 ignores the
        /// count, code 2 adds calendar days (a count of 30 gives the invoice date plus 30 days),
        /// code 3 counts months after the end of the current month, and code 4 counts business
        /// days. Any other code yields DateTime.MinValue.
        /// </summary>
        private static DateTime CalculatePaymentDue(DateTime InvoiceDate, int DaysOrMonths, int NumberOfDaysMonths)
        {
            DateTime CalcDate;

            switch (DaysOrMonths)
            {
                case 0:
                    CalcDate = InvoiceDate;
                    break;
                case 1:
                    CalcDate = BeforeEndOfCurrentMonth(InvoiceDate);
                    break;
                case 2:
                    CalcDate = InvoiceDate.AddDays(NumberOfDaysMonths);
                    break;
                case 3:
                    CalcDate = MonthsAfterEndOfCurrentMonth(InvoiceDate, NumberOfDaysMonths);
                    break;
                case 4:
                    CalcDate = CalculateBusinessDaysFromInputDate(InvoiceDate, NumberOfDaysMonths);
                    break;
                default:
                    CalcDate = DateTime.MinValue;
                    break;
            }

            return CalcDate;
        }

        /// <summary>
        /// This method is used to see if Account '0' has been setup for the Creditor or Debitor
        /// </summary>
        /// <param name="CreditorNumber">Number for Creditor or Debitor</param>
        /// <param name="GAccountVRName">The vrijerubriek name</param>
        public static string IsGAccountSetupForThisCreditor(string CreditorNumber, string GAccountVRName)
        {
            // Despite its name, this method returns the creditor's free-field value for the given
            // label, or an empty string when either input is blank or no value is stored.
            // Exceptions from the lookup propagate unchanged.
            if (!string.IsNullOrWhiteSpace(CreditorNumber) && !string.IsNullOrWhiteSpace(GAccountVRName))
            {
                // Trims the creditor number here, because GetCreditorVrijerubriekValue binds it
                // exactly as given.
                var CreditorGACCVRValue = GetCreditorVrijerubriekValue(CreditorNumber.Trim(), GAccountVRName);
               
                if (!string.IsNullOrWhiteSpace(CreditorGACCVRValue))
                {
                    return CreditorGACCVRValue;
                }
            }

            return "";
        }
    }
}
