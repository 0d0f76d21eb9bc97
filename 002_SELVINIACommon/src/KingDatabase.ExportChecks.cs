using DevExpress.Mvvm;
using SELVINIA.Common.Interfaces;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using SELVINIA.Enums;
using SELVINIA.Helpers;
using log4net;
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.Linq;

namespace SELVINIA.Common
{
  public partial class KingDatabase : IKingDatabase
  {
    #region Public Methods and Operators

    /// <summary>
    /// This function returns the King Job based on the description provided.
    /// </summary>
    /// <param name="JobNameContains">This is the job description to search for.</param>
    /// <param name="JobType">This is the type of job.</param>
    /// <param name="ConnectionString">ODBC connection string.</param>
    /// <returns>The first matching King job, or null when none is found.</returns>
    public static KingJob GetKingJobByNameContains(string JobNameContains, Enums.Enums.KingJobType JobType, string ConnectionString)
    {
      // Rows are gathered into a list, but only the first is returned. The query has no ORDER BY,
      // so with several matches the database decides which one that is.
      var kingJobs = new List<KingJob>();

      // A blank search text, or a job type with no description, skips the query and the method
      // returns null.
      if (!string.IsNullOrWhiteSpace(JobNameContains) && !string.IsNullOrWhiteSpace(JobType.GetDescription()))
      {
        using (var dbConnection = new OdbcConnection(ConnectionString))
        {
          try
          {
            using (OdbcCommand dbCommand = dbConnection.CreateCommand())
            {
              // The six OR'd names limit the import type to the known job kinds. The final
              // equality then narrows it to the requested JobType, so a type outside those six
              // never matches.
              dbCommand.CommandText = "SELECT KingSystem.tabJobKop.JobkNummer, KingSystem.tabJobKop.JobkLogAanmaken, KingSystem.tabJobKop.JobkLogBestandsnaam, KingSystem.tabImportExportLayout.IelBestandsnaam, KingSystem.tabImportExportLayout.IelBestandsnaamFouteRecords, KingSystem.tabImportExportLayout.IelOmschrijving, KingSystem.tabImportSoort.ImpSoortMenuScriptNaam FROM KingSystem.tabImportSoort, KingSystem.tabJobRegel, KingSystem.tabImportExportLayout, KingSystem.tabJobKop WHERE KingSystem.tabImportSoort.ImpSoortGid = KingSystem.tabJobRegel.jobrImpSoortGid AND KingSystem.tabJobRegel.jobrIelGid = KingSystem.tabImportExportLayout.IelGid AND KingSystem.tabJobRegel.jobrJobkGid = KingSystem.tabJobKop.JobkGid AND ((KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?) OR (KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?)) AND (KingSystem.tabJobKop.JobkNummer > 0) AND (tabJobKop.JobkOmschrijving LIKE ?) AND KingSystem.tabImportSoort.ImpSoortMenuScriptNaam = ?";
              // ODBC binds '?' placeholders by position, not by name. These AddWithValue calls
              // must stay in the same order as the placeholders in the SQL.
              dbCommand.Parameters.AddWithValue("Archive", Enums.Enums.KingJobType.Archive.GetDescription());
              dbCommand.Parameters.AddWithValue("Creditor", Enums.Enums.KingJobType.Creditor.GetDescription());
              dbCommand.Parameters.AddWithValue("Debtor", Enums.Enums.KingJobType.Debtor.GetDescription());
              dbCommand.Parameters.AddWithValue("Journal", Enums.Enums.KingJobType.Journal.GetDescription());
              dbCommand.Parameters.AddWithValue("Ledger", Enums.Enums.KingJobType.Ledger.GetDescription());
              dbCommand.Parameters.AddWithValue("ProjectMutation", Enums.Enums.KingJobType.ProjectMutation.GetDescription());
              // Wrapping the trimmed text in '%' makes the LIKE a "contains" match on the job
              // description.
              dbCommand.Parameters.AddWithValue("JobNameContains", string.Format("%{0}%", JobNameContains.Trim()));
              dbCommand.Parameters.AddWithValue("JobType", JobType.GetDescription());
              dbConnection.Open();
              using (System.Data.Common.DbDataReader dbReader = dbCommand.ExecuteReader())
              {
                while (dbReader.Read())
                {
                  var thisKingJob = new KingJob();
                  thisKingJob.Description = dbReader.GetValue(5).ToString();
                  thisKingJob.ErrorFilename = dbReader.GetValue(4).ToString();
                  thisKingJob.Filename = dbReader.GetValue(3).ToString();
                  thisKingJob.ImportType = dbReader.GetValue(6).ToString();
                  // The job number is zero-padded to three digits, so 7 becomes "007" and
                  // "combined" reads "007 - description". A non-numeric value throws here and is
                  // not caught, because only ODBC and invalid-operation errors are handled.
                  thisKingJob.Jobnumber = Convert.ToInt32(dbReader.GetValue(0)).ToString("D3");
                  thisKingJob.LogFilename = dbReader.GetValue(2).ToString();
                  // Only the stored value "3" turns the job log on; every other value, including
                  // an empty one, turns it off.
                  thisKingJob.MakeJoblog = (dbReader.GetValue(1).ToString() == "3") ? true : false;
                  thisKingJob.combined = string.Format("{0} - {1}", thisKingJob.Jobnumber, thisKingJob.Description);
                  kingJobs.Add(thisKingJob);
                }
              }
            }
          }
          catch (OdbcException ex)
          {
            // Database errors are only logged. The caller gets null, the same as when nothing
            // matched.
            if (Logging.IsErrorLoggingEnabled())
            {
              _logger.Error(nameof(GetKingJobByNameContains), ex);
            }
          }
          catch (InvalidOperationException ex)
          {
            if (Logging.IsErrorLoggingEnabled())
            {
              _logger.Error(nameof(GetKingJobByNameContains), ex);
            }
          }
        }
      }

      return kingJobs.FirstOrDefault();
    }

    /// <summary>
    /// This function returns the digital archive document that belongs to the external ID and relation number.
    /// </summary>
    /// <param name="GeneratedExternalID">The generated external ID of the archive document.</param>
    /// <param name="CreditorNumber">The number of the creditor or debtor.</param>
    /// <param name="PDFLocation">The location of the PDF file.</param>
    /// <returns>A DAIngelezenExport object with the number, file name and external ID of the archive document.</returns>
    public static DAIngelezenExport DoesArchiefstukExist(string GeneratedExternalID, string CreditorNumber, string PDFLocation)
    {
      // The returned object is never null. When nothing is found, its fields stay null unless the
      // marker below is set.
      var DAIngelezen = new DAIngelezenExport();

      // This uses the class-level ConnectionString, not a parameter like the job lookup does.
      using (var dbConnection = new OdbcConnection(ConnectionString))
      {
        try
        {
          using (OdbcCommand dbCommand = dbConnection.CreateCommand())
          {
            // Sales imports match against the debtor view; every other process type uses the
            // creditor view. Only archive entries created by Factuur2King are considered.
            if (ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.ImportSalesInvoice || ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.Rekendebiteuren)
            {
              // TOP 1 with DarNummer DESC picks the most recently numbered archive document when
              // the same external ID exists more than once.
              dbCommand.CommandText = "SELECT TOP 1 tabDigitaalArchief.DarNummer, tabDigitaalArchief.DarBestandsnaam, tabDigitaalArchief.DarExternID FROM KingSystem.tabDigitaalArchief, KingSystem.vwKMBDebStam WHERE tabDigitaalArchief.DarNawGid = vwKMBDebStam.NawGidje AND (tabDigitaalArchief.DarExternID = ?) AND (tabDigitaalArchief.DarAangemaaktDoor = 'Factuur2King') AND (vwKMBDebStam.NawFilNummer = ?) ORDER BY tabDigitaalArchief.DarNummer DESC";
              // A null ID or relation number makes Trim throw. The catch below turns that into an
              // empty result.
              dbCommand.Parameters.AddWithValue("GeneratedExternalID", GeneratedExternalID.Trim());
              dbCommand.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
            }
            else
            {
              dbCommand.CommandText = "SELECT TOP 1 tabDigitaalArchief.DarNummer, tabDigitaalArchief.DarBestandsnaam, tabDigitaalArchief.DarExternID FROM KingSystem.tabDigitaalArchief, KingSystem.vwKMBCredStam WHERE tabDigitaalArchief.DarNawGid = vwKMBCredStam.NawGidje AND (tabDigitaalArchief.DarExternID = ?) AND (tabDigitaalArchief.DarAangemaaktDoor = 'Factuur2King') AND (vwKMBCredStam.NawFilNummer = ?) ORDER BY tabDigitaalArchief.DarNummer DESC";
              dbCommand.Parameters.AddWithValue("GeneratedExternalID", GeneratedExternalID.Trim());
              dbCommand.Parameters.AddWithValue("CreditorNumber", CreditorNumber.Trim());
            }

            dbConnection.Open();

            using (System.Data.Common.DbDataReader dbReader = dbCommand.ExecuteReader())
            {
              while (dbReader.Read())
              {
                DAIngelezen.DAIngelezen = dbReader.GetValue(0).ToString();
                DAIngelezen.KingPDFLocation = dbReader.GetValue(1).ToString();
                DAIngelezen.DAExternID = dbReader.GetValue(2).ToString();

                // The method returns on the first row, so the marker check below only runs when no
                // archive document was found.
                return DAIngelezen;
              }
            }

            // For new sales imports with an unknown PDF location and no match, "---" is returned
            // instead of null so callers can tell this case apart.
            if (ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.Nieuwe_Verkoop &&
              PDFLocation == "Onbekend" && DAIngelezen.DAIngelezen == null)
            {
              // Marker for when the matching fails on the PDFLocation.
              DAIngelezen.DAIngelezen = "---";
              return DAIngelezen;
            }
          }
        }
        catch (Exception ex)
        {
          // Any failure, including null arguments, is logged and yields the partly or wholly empty
          // object.
          if (Logging.IsErrorLoggingEnabled())
          {
            _logger.Error(nameof(DoesArchiefstukExist), ex);
          }
          return DAIngelezen;
        }
      }
      return DAIngelezen;
    }

    /// <summary>
    /// This function returns the boekstukkcode of the previous journal job.
    /// </summary>
    /// <param name="invoice">Invoice object containing the generatedexternalid</param>
    /// <param name="KingConfiguration">KingConfiguration object containing the KingDagboekCode, KingjournaalrekeningCrediteuren, Streamserveadapterversion and UitwijkJournaalrekeningCrediteuren</param>
    /// <param name="KingExportJobStartDate">The creation time to check if the boekstukkcode was created after the job was started.</param>
    /// <returns>String with the boekstukkcode of the previous journal job</returns>
    public static string DoesJournaalpostExist(Invoice invoice, KingConfig KingConfiguration, string KingExportJobStartDate)
    {
      var returnString = string.Empty;

      using (var dbConnection = new OdbcConnection(ConnectionString))
      {
        try
        {
          using (OdbcCommand dbCommand = dbConnection.CreateCommand())
          {
            // The journal code is picked in a fixed order. Warehouse lines replace the configured
            // code, project lines replace that, and sales process types replace everything.
            // Reordering these blocks changes which code wins.
            string kingDagboekCode = KingConfiguration.KingDagboekCode;

            if (invoice.SplitCollection != null && invoice.SplitCollection.Any(x => x.LineType == "MAGFAC" || x.LineType == "MAGTUS" || x.LineType == "MAGGRP"))
            {
              // A separate warehouse journal code takes priority. Without one, the purchase
              // journal from the warehouse receipt settings is used.
              if (!string.IsNullOrWhiteSpace(KingConfigSingleton.Instance.WarehouseKingDagboekCode))
              {
                kingDagboekCode = KingConfigSingleton.Instance.WarehouseKingDagboekCode;
              }
              else
              {
                kingDagboekCode = KingConfigSingleton.Instance.WarehouseReceiptSettings.KingPurchaseDagboek;
              }
            }

            if (invoice.SplitCollection != null && invoice.SplitCollection.Any(x => x.ProjectConnected == true))
            {
              // A project journal code is only applied when one is configured; otherwise the
              // earlier choice stays.
              if (!string.IsNullOrWhiteSpace(KingConfigSingleton.Instance.ProjectKingDagboekCode))
              {
                kingDagboekCode = KingConfigSingleton.Instance.ProjectKingDagboekCode;
              }
            }

            if (ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.ImportSalesInvoice || ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.Rekendebiteuren)
            {
              kingDagboekCode = KingConfiguration.KingDagboekCodeVerkoopfacturen;
            }

            // The result is "BoekGangNummer / BoekstukNummer" as text, so DESC sorts it as a
            // string, not numerically. Only lines stamped at or after the export job start are
            // considered.
            dbCommand.CommandText = "SELECT TOP 1 STRING(tabBoekingsGang.BoekGangNummer, ' / ', tabJournaalPost.BoekstukNummer) AS Journaalpost FROM KingSystem.tabJournaalPost, KingSystem.tabJournaalRegel, KingSystem.tabBoekingsGang WHERE KingSystem.tabJournaalPost.JpBoekGangGID = KingSystem.tabBoekingsGang.BoekGangGID AND KingSystem.tabJournaalPost.JpGID = KingSystem.tabJournaalRegel.JrJpGID AND (tabJournaalPost.JpDgbCode = ?) AND (tabJournaalRegel.JrRksInvoer = ?) AND (tabJournaalRegel.JrReferentie = ?) AND (\"DATETIME\"(tabJournaalRegel.JrTimeStamp) >= ?) ORDER BY Journaalpost DESC";
            dbCommand.Parameters.AddWithValue("KingDagboekCode", kingDagboekCode.Trim());
            dbCommand.Parameters.AddWithValue("CreditorNumber", invoice.CreditorNumber.Trim());
            dbCommand.Parameters.AddWithValue("ExternalInvoiceID", invoice.ExternalInvoiceID.Trim());
            // The start time is passed as a string and compared after the database converts it, so
            // its format must be one the database accepts as a DATETIME.
            dbCommand.Parameters.AddWithValue("KingExportJobStartTime", KingExportJobStartDate.Trim());
            dbConnection.Open();

            // When no row is found, ExecuteScalar gives null, which Convert.ToString turns into an
            // empty string, the same value returned on error.
            returnString = Convert.ToString(dbCommand.ExecuteScalar());
          }
        }
        catch (Exception ex)
        {
          if (Logging.IsErrorLoggingEnabled())
          {
            _logger.Error(nameof(DoesJournaalpostExist), ex);
          }
          return string.Empty;
        }
      }

      return returnString;
    }

    /// <summary>
    /// This function returns the journal number based on the BoekstukNummer and BoekGangNummer
    /// </summary>
    /// <param name="BoekGangNummer">Format 001</param>
    /// <param name="BoekstukNummer">Format 001</param>
    /// <returns>Journal number</returns>
    public static string GetJournaalpostNumber(string BoekGangNummer, string BoekstukNummer)
    {
      using (var dbConnection = new OdbcConnection(ConnectionString))
      {
        try
        {
          using (OdbcCommand dbCommand = dbConnection.CreateCommand())
          {
            // Without a match the result is an empty string. With several matches only the first
            // column of the first row is used.
            dbCommand.CommandText = "SELECT tabJournaalPost.JpNummer FROM KingSystem.tabJournaalPost, KingSystem.tabBoekingsGang WHERE KingSystem.tabJournaalPost.JpBoekGangGID = KingSystem.tabBoekingsGang.BoekGangGID AND KingSystem.tabBoekingsGang.BoekGangNummer = ? AND KingSystem.tabJournaalPost.BoekstukNummer = ?";
            dbCommand.Parameters.AddWithValue("BoekGangNummer", BoekGangNummer.Trim());
            dbCommand.Parameters.AddWithValue("BoekstukNummer", BoekstukNummer.Trim());
            dbConnection.Open();

            return Convert.ToString(dbCommand.ExecuteScalar());
          }
        }
        catch (Exception ex)
        {
          if (Logging.IsErrorLoggingEnabled())
          {
            _logger.Error(nameof(GetJournaalpostNumber), ex);
          }
          return string.Empty;
        }
      }
    }

    /// <summary>
    /// This function returns whether an invoice is blocked.
    /// </summary>
    /// <param name="invoice">Invoice object containing the creditor number, external invoice ID and invoice date</param>
    /// <param name="KingConfiguration">KingConfiguration object containing the KingDagboekCode, KingjournaalrekeningCrediteuren, Streamserveadapterversion and UitwijkJournaalrekeningCrediteuren</param>
    /// <param name="kingDagboekCode">Contains the Dagboekcode.</param>
    /// <returns>Boolean whether the invoice is blocked.</returns>
    public static bool ConfirmInvoiceBlocked(Invoice invoice, KingConfig KingConfiguration, string kingDagboekCode)
    {
      using (var dbConnection = new OdbcConnection(ConnectionString))
      {
        try
        {
          using (OdbcCommand dbCommand = dbConnection.CreateCommand())
          {
            // Both branches run the same query against the creditor view. Parameter names differ,
            // but ODBC binds by position, so the names have no effect.
            if (ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.ImportSalesInvoice || ProcessType.Instance.ImportProcessType == Enums.Enums.ImportProcessType.Rekendebiteuren)
            {
              dbCommand.CommandText = "SELECT TOP 1 vwKMBCredOsp.OspIsGeblokkeerd FROM KingSystem.vwKMBCredOsp WHERE (vwKMBCredOsp.DgbCode = ?) AND (vwKMBCredOsp.RksInvoer = ?) AND (vwKMBCredOsp.OspFactuurNummer = ?) AND (vwKMBCredOsp.OspFactuurDatum = ?) ORDER BY vwKMBCredOsp.LaatsteJpGid DESC";
              dbCommand.Parameters.AddWithValue("KingDagboekCodeVerkoopfacturen", kingDagboekCode);
              dbCommand.Parameters.AddWithValue("CreditorNumber", invoice.CreditorNumber.Trim());
              dbCommand.Parameters.AddWithValue("ExternalInvoiceID", invoice.ExternalInvoiceID.Trim());
              // The invoice date is sent as yyyy-MM-dd text to match OspFactuurDatum.
              dbCommand.Parameters.AddWithValue("InvoiceDate", invoice.InvoiceDate.ToString("yyyy-MM-dd"));
            }
            else
            {
              dbCommand.CommandText = "SELECT TOP 1 vwKMBCredOsp.OspIsGeblokkeerd FROM KingSystem.vwKMBCredOsp WHERE (vwKMBCredOsp.DgbCode = ?) AND (vwKMBCredOsp.RksInvoer = ?) AND (vwKMBCredOsp.OspFactuurNummer = ?) AND (vwKMBCredOsp.OspFactuurDatum = ?) ORDER BY vwKMBCredOsp.LaatsteJpGid DESC";
              dbCommand.Parameters.AddWithValue("KingDagboekCode", kingDagboekCode);
              dbCommand.Parameters.AddWithValue("CreditorNumber", invoice.CreditorNumber.Trim());
              dbCommand.Parameters.AddWithValue("ExternalInvoiceID", invoice.ExternalInvoiceID.Trim());
              dbCommand.Parameters.AddWithValue("InvoiceDate", invoice.InvoiceDate.ToString("yyyy-MM-dd"));
            }

            dbConnection.Open();

            var boolreturn = dbCommand.ExecuteScalar();

            // No row yields null, which converts to false. A database NULL makes Convert.ToBoolean
            // throw, and the catch also returns false, so "not blocked" is also the answer on any
            // failure.
            return Convert.ToBoolean(boolreturn);
          }
        }
        catch (Exception ex)
        {
          if (Logging.IsErrorLoggingEnabled())
          {
            _logger.Error(nameof(ConfirmInvoiceBlocked), ex);
          }
          return false;
        }
      }
    }

    #endregion Public Methods and Operators

    #region Private Methods and Operators

    /// <summary>
    /// This function returns the last day of the month of the given date.
    /// </summary>
    /// <param name="StartDate">The DateTime to start the calculation on.</param>
    /// <returns>A DateTime object with the last day of the current month.</returns>
    private static DateTime BeforeEndOfCurrentMonth(DateTime StartDate)
    {
      // Going through day 1 avoids AddMonths clamping the day. Any date in a 30-day month gives
      // day 30 of that month.
      var FirstDayCurrentMonth = new DateTime(StartDate.Year, StartDate.Month, 1);

      return FirstDayCurrentMonth.AddMonths(1).AddDays(-1);
    }

    /// <summary>
    /// This function returns the last day of the month a certain number of months away from the given date.
    /// </summary>
    /// <param name="StartDate">The DateTime to start the calculation on.</param>
    /// <param name="NumberOfMonths">An integer with the number of months away from the current month.</param>
    /// <returns>A DateTime object with the last day of the month a certain number of months away from the start date.</returns>
    private static DateTime MonthsAfterEndOfCurrentMonth(DateTime StartDate, int NumberOfMonths)
    {
      var FirstDayPaymentMonth = new DateTime(StartDate.Year, StartDate.Month, 1);

      // With NumberOfMonths 0 this equals BeforeEndOfCurrentMonth. With 2, a date in January gives
      // the last day of March. Negative values move backwards the same way.
      return FirstDayPaymentMonth.AddMonths(NumberOfMonths + 1).AddDays(-1);
    }

    /// <summary>
    /// This function returns the next business day from the current date a certain number of business days away. When days are Saturday or Sunday they are excluded.
    /// </summary>
    /// <param name="StartDate">The DateTime to start the calculation on.</param>
    /// <param name="NumberOfBusinessDays">An integer with the number of business days from the starting date.</param>
    /// <returns>A DateTime object with the the next business day a certain number of business days away from the the current date. When days are Saturday or Sunday they are excluded.</returns>
    private static DateTime CalculateBusinessDaysFromInputDate(DateTime StartDate, int NumberOfBusinessDays)
    {
      // A weekend start spends one day getting to Monday, so the count is reduced by one. For
      // example, Saturday plus 2 business days goes straight to Tuesday. The non-short-circuit '|'
      // evaluates both comparisons, which is harmless here.
      if (StartDate.DayOfWeek == DayOfWeek.Saturday | StartDate.DayOfWeek == DayOfWeek.Sunday)
      {
        NumberOfBusinessDays--;
      }
      // Zero or negative counts skip the loop, so only the weekend shift below applies. Saturday
      // plus 0 or 1 both return Monday.
      for (int i = 1; i <= NumberOfBusinessDays; i++)
      {
        switch (StartDate.DayOfWeek)
        {
          // Weekend steps jump to Tuesday, counting Monday as the business day just passed.
          case DayOfWeek.Sunday:
            StartDate = StartDate.AddDays(2);
            break;

          case DayOfWeek.Monday:
          case DayOfWeek.Tuesday:
          case DayOfWeek.Wednesday:
          case DayOfWeek.Thursday:
          case DayOfWeek.Friday:
            // Friday plus one lands on Saturday here. The next step, or the final adjustment,
            // moves it on. For example, Friday plus 1 gives Monday and Friday plus 2 gives
            // Tuesday.
            StartDate = StartDate.AddDays(1);
            break;

          case DayOfWeek.Saturday:
            StartDate = StartDate.AddDays(3);
            break;
        }
      }

      // The result is never a Saturday or Sunday; a weekend result is moved to the following
      // Monday.
      if (StartDate.DayOfWeek == DayOfWeek.Saturday)
      {
        StartDate = StartDate.AddDays(2);
      }
      else if (StartDate.DayOfWeek == DayOfWeek.Sunday)
      {
        StartDate = StartDate.AddDays(1);
      }

      return StartDate;
    }

    /// <summary>
    /// Returns the warehouse receipt settings.
    /// </summary>
    /// <param name="ConnectionString">The ODBC connection to the database.</param>
    /// <returns>A WarehouseReceiptSetting object containing the settings.</returns>
    public static WarehouseReceiptSetting GetWareHouseReceiptSettings(string ConnectionString)
    {
      // Column 2 (RksNaam) is selected but never read; the indexes below depend on this column
      // order.
      var sql = @"SELECT KingSystem.tabDagboek.DgbCode, KingSystem.tabRekeningSchema.RksNummer, KingSystem.tabRekeningSchema.RksNaam, Kingsystem.tabMagazijnOntvangstenVastegegevens.MagVastOntvBoekenTegen
                                                             FROM   KingSystem.tabMagazijnOntvangstenVastegegevens, KingSystem.tabDagboek, KingSystem.tabRekeningSchema
                                                             WHERE  KingSystem.tabMagazijnOntvangstenVastegegevens.MagVastInkDgbGid = KingSystem.tabDagboek.DgbGID AND
                                                                    KingSystem.tabMagazijnOntvangstenVastegegevens.MagVastInkRksGID = KingSystem.tabRekeningSchema.RksGID";
      var WHM = new WarehouseReceiptSetting();
      using (var dbConnection = new OdbcConnection(ConnectionString))
      {
        try
        {
          using (OdbcCommand dbCommand = dbConnection.CreateCommand())
          {
            dbCommand.CommandText = sql;
            dbConnection.Open();

            using (System.Data.Common.DbDataReader dbReader = dbCommand.ExecuteReader())
            {
              // Only the first row is used. With no rows, or on an ODBC or invalid-operation
              // error, a default setting object is returned. Other exceptions propagate to the
              // caller.
              while (dbReader.Read())
              {
                // UseCostPrice and UseVVP are always opposites. "0" means VVP, and any other
                // value, including empty, means cost price.
                WHM = new WarehouseReceiptSetting()
                {
                  KingPurchaseDagboek = dbReader.GetValue(0).ToString(),
                  PurchasesLedgerNumber = dbReader.GetValue(1).ToString(),
                  UseCostPrice = dbReader.GetValue(3).ToString() == "0" ? false : true,
                  UseVVP = dbReader.GetValue(3).ToString() == "0" ? true : false
                };

                return WHM;
              }
            }
          }
        }
        catch (OdbcException ex)
        {
          if (Logging.IsErrorLoggingEnabled())
          {
            _logger.Error(nameof(GetWareHouseReceiptSettings), ex);
          }

          return WHM;
        }
        catch (InvalidOperationException ex)
        {
          if (Logging.IsErrorLoggingEnabled())
          {
            _logger.Error(nameof(GetWareHouseReceiptSettings), ex);
          }
          return WHM;
        }
      }
      return WHM;
    }

    /// <summary>
    /// Returns the predefined settings for the Project Journal
    /// </summary>
    /// <param name="ConnectionString">The ODBC connection to the database.</param>
    /// <returns>The predefined settings for the Project Journal.</returns>
    public static string GetProjectSettings(string ConnectionString)
    {
      var sql = @"SELECT KingSystem.tabRekeningSchema.RksInvoer
                                                    FROM KingSystem.tabProjectVastegegevens, KingSystem.tabDagboek, KingSystem.tabRekeningSchema
                                                    WHERE KingSystem.tabProjectVastegegevens.ProjVastDgbGid = KingSystem.tabDagboek.DgbGID AND
                                                          KingSystem.tabProjectVastegegevens.ProjVastRksGid = KingSystem.tabRekeningSchema.RksGID";
      using (var dbConnection = new OdbcConnection(ConnectionString))
      {
        try
        {
          using (OdbcCommand dbCommand = dbConnection.CreateCommand())
          {
            dbCommand.CommandText = sql;
            dbConnection.Open();

            // ExecuteScalar reads the first column of the first row only.
            var thisDBReader = dbCommand.ExecuteScalar();

            // Both null (no row) and a database NULL fall through to an empty string, the same
            // value returned after a logged error.
            if (!Convert.IsDBNull(thisDBReader) && thisDBReader != null)
            {
              return Convert.ToString(thisDBReader);
            }
          }
        }
        catch (OdbcException ex)
        {
          if (Logging.IsErrorLoggingEnabled())
          {
            _logger.Error(nameof(GetProjectSettings), ex);
          }
        }
        catch (InvalidOperationException ex)
        {
          if (Logging.IsErrorLoggingEnabled())
          {
            _logger.Error(nameof(GetProjectSettings), ex);
          }
        }
      }
      return string.Empty;
    }

    #endregion Private Methods and Operators
  }
}
