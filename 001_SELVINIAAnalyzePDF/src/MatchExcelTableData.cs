/*
 * Reads the first table of an Excel workbook, finds the block of rows that looks like an invoice
 * item table, and turns those rows into invoice item lines. OpenExcelFile loads the sheet with no
 * header row. FindExcelTable walks the rows and keeps a run of similarly shaped rows, and the
 * first row it keeps later serves as the header. CreateInvoiceRowList types the columns from a
 * stored mapping for the creditor, or guesses the types from header words and saves that guess as
 * a new mapping. UpdateColumnType is the shared step that stamps a column type onto the same
 * column position in every kept row.
 */
using DevExpress.Mvvm;
using SELVINIA.Common.Model;
using SELVINIA.Common.Singletons;
using SELVINIA.Helpers;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace SELVINIA.AnalyzePDF
{
    /// <summary>
    /// Holds no state, so each public reader opens and scans the workbook again on its own.
    /// </summary>
    public static class MatchExcelTableData
    {
        /// <summary>
        /// This method will retreive the inside lines of an excel based on the name of an excel given as the first parameter
        /// </summary>
        /// <param name="excelFilename"> the path of the excel file to read</param>
        /// <param name="CreditorNumber"> the creditor whose column settings are used or stored</param>
        /// <param name="MatchType"> the match type whose column settings are used or stored</param>
        /// <returns> A list with invoice items</returns>

        public static List<InvoiceItemLine> GetItemLinesfromExcel(string excelFilename, string CreditorNumber, string MatchType)
        {
            // An empty list comes back when the first sheet has no rows or no table row is kept;
            // errors from opening or scanning are not caught here.
            List<InvoiceItemLine> invoice = new List<InvoiceItemLine>();
            DataSet excelFile = OpenExcelFile(excelFilename);
            if (excelFile.Tables[0].Rows.Count > 0) {
                List<SplitRowConfigSettings> results = FindExcelTable(excelFile);
                if (results.Any()) {
                    // "EXL" is the file type used both to look up and to save the column mapping,
                    // so mappings are keyed by it as well as by creditor and match type.
                    invoice = CreateInvoiceRowList(results, CreditorNumber, MatchType, "EXL");
                }
            }
            return invoice;
        }

        /// <summary>
        /// Returns the first kept row of the detected table, which this class treats as the header
        /// row; when the first sheet has no rows it returns a new, unfilled SplitRowConfigSettings.
        /// </summary>
        public static SplitRowConfigSettings GetColumnNamesfromExcel(string excelFilename)
        {
            SplitRowConfigSettings results = new SplitRowConfigSettings();
            DataSet excelFile = OpenExcelFile(excelFilename);
            if (excelFile.Tables[0].Rows.Count > 0 && excelFile.Tables.Count > 0) {
                try {
                    // Indexing [0] throws when no row was kept; that error, like an
                    // InvalidDataException raised inside FindExcelTable, is turned into one
                    // InvalidDataException with the same message.
                    results = FindExcelTable(excelFile)[0];
                }
                catch (Exception) {
                    throw new System.IO.InvalidDataException("Geen tabel met meerdere kolommen gevonden in de Excel sheet.");
                }
            }
            return results;
        }

        /// <summary>
        /// Reads the first table named in the workbook's schema into a new DataSet; callers in this
        /// class only read Tables[0].
        /// </summary>
        public static DataSet OpenExcelFile(string excelFilename)
        {
            // The extension without its dot becomes the Format value, e.g. "report.xlsx" gives
            // Format=xlsx.
            string fileType = System.IO.Path.GetExtension(excelFilename).Replace(".", "");
            // HDR=false keeps the first sheet row as data, so FindExcelTable is the place where
            // header text is recognised.
            string connectionstring = "Data Source=" + excelFilename + ";Format=" + fileType + ";HDR=false";
            Exception ex = null;
            using (VM.xPort.ExcelClient.ExcelConnection cn = new VM.xPort.ExcelClient.ExcelConnection(connectionstring)) {
                try {
                    try {
                        // Any failure to open is replaced by an InvalidDataException with a Dutch
                        // message, and the original exception is not passed on.
                        cn.Open();
                    }
                    catch {
                        ex = new System.IO.InvalidDataException("Het excelbestand bevat niet de benodigde gegevens of is onleesbaar.");
                    }
                    if (ex != null) {
                        throw ex;
                    }
                    // Rows[0][0] of the tables schema is used as the name of the first table, and
                    // TableDirect reads that table by name.
                    VM.xPort.ExcelClient.ExcelDataAdapter da = new VM.xPort.ExcelClient.ExcelDataAdapter(new VM.xPort.ExcelClient.ExcelCommand(cn.GetExcelSchemaTable(VM.xPort.ExcelClient.ExcelConnection.ExcelClientSchemaType.Tables).Rows[0][0].ToString(), cn) { CommandType = CommandType.TableDirect });
                    DataSet excelDataSet = new DataSet();
                    da.Fill(excelDataSet);
                    return excelDataSet;
                }
                catch (Exception) {
                    throw;
                }
                finally {
                    // Close and Dispose run on success and on failure, before the using block
                    // disposes the connection once more.
                    cn.Close();
                    cn.Dispose();
                }
            }
        }

        /// <summary>
        /// Scans the first table from top to bottom and collects the first run of rows that look
        /// like item lines. Rows are passed over, dropped, or end the scan depending on column
        /// counts and on keyword matches for invoice header text.
        /// </summary>
        private static List<SplitRowConfigSettings> FindExcelTable(DataSet excelDataSet)
        {
            // maxColumns starts at the sheet width and is shared by all rows: each row whose cell
            // at the current last position is blank lowers it by one for every later row, so two
            // such rows in a 6-column sheet leave 4.
            int maxColumns = excelDataSet.Tables[0].Columns.Count;
            // maxRows is a column index, not a row count: it names the cell that must be filled
            // for a row to be examined, and after a row is read it holds the index of that row's
            // last kept cell.
            int maxRows = 1;
            List<SplitRowConfigSettings> results = new List<SplitRowConfigSettings>();
            // hasColumnNames marks that the previous examined row hit a keyword;
            // columnNamesChecked turns true once the first row is kept and switches off most
            // keyword tests.
            bool hasColumnNames = false, columnNamesChecked = false;
            try {
                for (int index = 0; index < excelDataSet.Tables[0].Rows.Count; index++) {
                    // Rows with a blank cell at index maxRows are passed over without ending the
                    // scan; on a one-column sheet this index is out of range and the scan ends in
                    // the InvalidDataException below.
                    if (!string.IsNullOrWhiteSpace(excelDataSet.Tables[0].Rows[index][maxRows].ToString())) {
                        SplitRowConfigSettings RowAttributes = new SplitRowConfigSettings();
                        RowAttributes.Columns = new FullyObservableCollection<SplitRowColumn>();
                        int currentColumn = 0;
                        bool splitNumbers = false;
                        for (int columnNumber = 0; columnNumber < maxColumns; columnNumber++) {
                            var tmpValue = excelDataSet.Tables[0].Rows[index][columnNumber].ToString();
                            if (hasColumnNames) {
                                // After a keyword row, the next examined row goes on only if its
                                // first cell contains omschrijving, artikel or aantal; otherwise
                                // the column loop stops with no cells, which ends the scan below
                                // once rows are kept.
                                if (!tmpValue.ToLower().Contains("omschrijving") && !tmpValue.ToLower().Contains("artikel") && !tmpValue.ToLower().Contains("aantal")) {
                                    hasColumnNames = false;
                                    break;
                                }
                                hasColumnNames = false;
                            }
                            // The Dutch and English header words are tested only until the first
                            // table row is accepted, but "factuurtotaal" is tested on every row,
                            // so a matching item value also drops that row.
                            if ((!columnNamesChecked && (tmpValue.ToLower().Contains("factuur") || tmpValue.ToLower().Contains("uw referentie") || tmpValue.ToLower().Contains("contactpersoon") || tmpValue.ToLower().Contains("klantnummer") ||
                            tmpValue.ToLower().Contains("factuurdatum") || tmpValue.ToLower().Contains("besteldatum") || tmpValue.ToLower().Contains("pagina") || tmpValue.ToLower().Contains("klant") ||
                            tmpValue.ToLower().Contains("valuta") || tmpValue.ToLower().Contains("betalingsvoorwaarde") || tmpValue.ToLower().Contains("adres") || tmpValue.ToLower().Contains("bank") || tmpValue.ToLower().Contains("rekening") ||
                            tmpValue.ToLower().Contains("iban") || tmpValue.ToLower().Contains("verzend") || tmpValue.ToLower().Contains("blz"))) ||
                            (tmpValue.ToLower().Contains("factuurtotaal") || (!columnNamesChecked && (tmpValue.ToLower().Contains("amount") || tmpValue.ToLower().Contains("invoice") || tmpValue.ToLower().Contains("contact") || tmpValue.ToLower().Contains("terms"))))) {
                                // A keyword match drops the row, because splitNumbers blocks
                                // adding it, and resets maxRows to 1; a match in the first cell
                                // leaves the row empty, which ends the scan once rows are kept.
                                splitNumbers = true;
                                hasColumnNames = true;
                                maxRows = 1;
                                break;
                            }
                            // Only a blank cell at the current last position is left out; blank
                            // cells elsewhere are kept, so each Id stays equal to the cell's
                            // column position.
                            if (currentColumn + 1 == maxColumns && string.IsNullOrWhiteSpace(tmpValue)) {
                                maxColumns--;
                            }
                            else {
                                RowAttributes.Columns.Add(new SplitRowColumn {
                                    Id = currentColumn.ToString(),
                                    Type = ColumnType.Unknown,
                                    Value = tmpValue
                                });
                                currentColumn++;
                                maxRows = columnNumber;
                            }
                        }
                        // Once rows are kept, a row with fewer cells than maxRows ends the table
                        // and the rows gathered so far are returned.
                        if (results.Count > 0 && RowAttributes.Columns.Count < maxRows) {
                            return results;
                        }
                        // A row is kept only if no keyword matched, it has at least maxRows cells,
                        // and it holds both the first cell (Id "0") and the cell at the current
                        // last position.
                        if (!splitNumbers && RowAttributes.Columns.Count >= maxRows && RowAttributes.Columns.FirstOrDefault(x => x.Id == "0") != null && RowAttributes.Columns.FirstOrDefault(x => x.Id == Convert.ToString(maxColumns - 1)) != null) {
                            results.Add(RowAttributes);
                            if (results.Count > 0) {
                                if (!columnNamesChecked) {
                                    // Lowering maxRows once after the first kept row makes the
                                    // next row's gate test one column further left, e.g. a
                                    // four-column header leaves 3, and then 2 for the next row.
                                    maxRows--;
                                }
                                columnNamesChecked = true;
                            }
                        }
                    }
                }
            }
            catch (Exception) {
                // Any exception in the scan, index errors included, becomes this one
                // InvalidDataException.
                throw new System.IO.InvalidDataException("Geen tabel met meerdere kolommen gevonden in de Excel sheet.");
            }
            return results;
        }

        /// <summary>
        /// Types the columns of the kept rows and builds one InvoiceItemLine for each accepted data
        /// row. results must hold at least one row, because results[0] is read as the header on
        /// every path; GetItemLinesfromExcel only calls this when that holds.
        /// </summary>
        private static List<InvoiceItemLine> CreateInvoiceRowList(List<SplitRowConfigSettings> results, string CreditorNumber,
            string MatchType, string FileType)
        {
            int LineCounter = 0;
            List<InvoiceItemLine> invoice = new List<InvoiceItemLine>();
            // Set to true as soon as any column gets a type, which makes the first row a header
            // that is skipped when lines are built.
            bool dontCountFirstRow = false;

            // The mapping is looked up by the AdministratieCode from KingConfigSingleton together
            // with creditor, match type and file type.
            SplitRowConfig splitrowconfig = SplitRowConfig.GetSplitRowConfigByCreditorAndAdministratieCode(KingConfigSingleton.Instance.AdministratieCode, CreditorNumber, MatchType, FileType);
            if (splitrowconfig != null) {
                // With UseColumnId the stored fields hold column Ids; each Id is turned into that
                // header cell's text, and UpdateColumnType finds the column again by that text, so
                // if two header cells share a text the first of them gets the type.
                if (splitrowconfig.UseColumnId) {
                    if (!string.IsNullOrWhiteSpace(splitrowconfig.SupplierArticleNumber)) {
                        // An Id or text with no matching header cell gives null, and
                        // UpdateColumnType then leaves the types unchanged.
                        results = UpdateColumnType(results, results[0].Columns.FirstOrDefault(x => x.Id == splitrowconfig.SupplierArticleNumber)?.Value, ColumnType.SellersItemIdentification);
                        dontCountFirstRow = true;
                    }
                    if (!string.IsNullOrWhiteSpace(splitrowconfig.InvoiceCost)) {
                        results = UpdateColumnType(results, results[0].Columns.FirstOrDefault(x => x.Id == splitrowconfig.InvoiceCost)?.Value, ColumnType.PriceAmount);
                        dontCountFirstRow = true;
                    }
                    if (!string.IsNullOrWhiteSpace(splitrowconfig.InvoiceQuantity)) {
                        results = UpdateColumnType(results, results[0].Columns.FirstOrDefault(x => x.Id == splitrowconfig.InvoiceQuantity)?.Value, ColumnType.InvoicedQuantity);
                        dontCountFirstRow = true;
                    }
                    if (!string.IsNullOrWhiteSpace(splitrowconfig.VATPercentage)) {
                        results = UpdateColumnType(results, results[0].Columns.FirstOrDefault(x => x.Id == splitrowconfig.VATPercentage)?.Value, ColumnType.ItemTaxPercentage);
                        dontCountFirstRow = true;
                    }
                    if (!string.IsNullOrWhiteSpace(splitrowconfig.LineDescription)) {
                        results = UpdateColumnType(results, results[0].Columns.FirstOrDefault(x => x.Id == splitrowconfig.LineDescription)?.Value, ColumnType.SellersItemDescription);
                        dontCountFirstRow = true;
                    }
                    if (!string.IsNullOrWhiteSpace(splitrowconfig.LineAmount)) {
                        results = UpdateColumnType(results, results[0].Columns.FirstOrDefault(x => x.Id == splitrowconfig.LineAmount)?.Value, ColumnType.LineExtensionAmount);
                        dontCountFirstRow = true;
                    }
                    if (!string.IsNullOrWhiteSpace(splitrowconfig.VATTotal)) {
                        results = UpdateColumnType(results, results[0].Columns.FirstOrDefault(x => x.Id == splitrowconfig.VATTotal)?.Value, ColumnType.TaxAmount);
                        dontCountFirstRow = true;
                    }
                }
                else {
                    // Without UseColumnId the stored fields hold header texts, compared exactly
                    // and case-sensitively with the first row.
                    if (!string.IsNullOrWhiteSpace(splitrowconfig.SupplierArticleNumber)) {
                        results = UpdateColumnType(results, results[0].Columns.FirstOrDefault(x => x.Value == splitrowconfig.SupplierArticleNumber)?.Value, ColumnType.SellersItemIdentification);
                        dontCountFirstRow = true;
                    }
                    if (!string.IsNullOrWhiteSpace(splitrowconfig.InvoiceCost)) {
                        results = UpdateColumnType(results, results[0].Columns.FirstOrDefault(x => x.Value == splitrowconfig.InvoiceCost)?.Value, ColumnType.PriceAmount);
                        dontCountFirstRow = true;
                    }
                    if (!string.IsNullOrWhiteSpace(splitrowconfig.InvoiceQuantity)) {
                        results = UpdateColumnType(results, results[0].Columns.FirstOrDefault(x => x.Value == splitrowconfig.InvoiceQuantity)?.Value, ColumnType.InvoicedQuantity);
                        dontCountFirstRow = true;
                    }
                    if (!string.IsNullOrWhiteSpace(splitrowconfig.VATPercentage)) {
                        results = UpdateColumnType(results, results[0].Columns.FirstOrDefault(x => x.Value == splitrowconfig.VATPercentage)?.Value, ColumnType.ItemTaxPercentage);
                        dontCountFirstRow = true;
                    }
                    if (!string.IsNullOrWhiteSpace(splitrowconfig.LineDescription)) {
                        results = UpdateColumnType(results, results[0].Columns.FirstOrDefault(x => x.Value == splitrowconfig.LineDescription)?.Value, ColumnType.SellersItemDescription);
                        dontCountFirstRow = true;
                    }
                    if (!string.IsNullOrWhiteSpace(splitrowconfig.LineAmount)) {
                        results = UpdateColumnType(results, results[0].Columns.FirstOrDefault(x => x.Value == splitrowconfig.LineAmount)?.Value, ColumnType.LineExtensionAmount);
                        dontCountFirstRow = true;
                    }
                    if (!string.IsNullOrWhiteSpace(splitrowconfig.VATTotal)) {
                        results = UpdateColumnType(results, results[0].Columns.FirstOrDefault(x => x.Value == splitrowconfig.VATTotal)?.Value, ColumnType.TaxAmount);
                        dontCountFirstRow = true;
                    }
                }
            }
            else {
                //Create Splitrow config when non does exists. 
                SplitRowConfig splitrow = new SplitRowConfig();
                // Header guessing: each test runs in turn, so a header that matches several words
                // gets the type of the last test that matches it, e.g. "totaal prijs" ends as
                // LineExtensionAmount. The stored mapping is taken from the types kept below, so a
                // column fills only the field of its type, the one this read uses.
                foreach (SplitRowColumn column in results[0].Columns) {
                    if (column.Value.ToLower().Contains("code") || column.Value.ToLower().Contains("artikel") || column.Value.ToLower().Contains("artikelnummer") || column.Value.ToLower().Contains("onderdeel") || column.Value.ToLower().Contains("tariefcode") || column.Value.ToLower().Contains("artcode") || column.Value.ToLower().Contains("artikelnr") || column.Value.ToLower().Contains("part number")) {
                        results = UpdateColumnType(results, column.Value, ColumnType.SellersItemIdentification);
                        dontCountFirstRow = true;
                    }
                    if (column.Value.ToLower().Contains("aantal") || column.Value.ToLower().Contains("aan-tal") || column.Value.ToLower().Contains("aan- tal") || column.Value.ToLower().Contains("uren") || column.Value.ToLower().Contains("quantity")) {
                        results = UpdateColumnType(results, column.Value, ColumnType.InvoicedQuantity);
                        dontCountFirstRow = true;
                    }
                    if (column.Value.ToLower().Contains("prijs") || column.Value.ToLower().Contains("eenheidsprijs") || column.Value.ToLower().Contains("artikel bedrag") || column.Value.ToLower().Contains("tarief") || column.Value.ToLower().Contains("unit price") || column.Value.ToLower().Contains("price")) {
                        results = UpdateColumnType(results, column.Value, ColumnType.PriceAmount);
                        dontCountFirstRow = true;
                    }
                    if (column.Value.ToLower().Contains("totaal") || column.Value.ToLower().Contains("subtotaal") || column.Value.ToLower().Contains("totaal bedrag") || column.Value.ToLower().Contains("netto-bedrag") || column.Value.ToLower().Contains("bedrag") || column.Value.ToLower().Contains("nettobedrag") || column.Value.ToLower().Contains("extended price") || column.Value.ToLower().Contains("waarde") || column.Value.ToLower().Contains("total")) {
                        results = UpdateColumnType(results, column.Value, ColumnType.LineExtensionAmount);
                        dontCountFirstRow = true;
                    }
                    // Any header containing "btw" gets ItemTaxPercentage here, and only the next
                    // test moves "btw-bedrag", "btw bedrag" and "btw-totaal" on to TaxAmount.
                    if (column.Value.ToLower().Contains("btw") || column.Value.ToLower().Contains("vat")) {
                        results = UpdateColumnType(results, column.Value, ColumnType.ItemTaxPercentage);
                        dontCountFirstRow = true;
                    }
                    if (column.Value.ToLower().Contains("omschrijving")) {
                        results = UpdateColumnType(results, column.Value, ColumnType.SellersItemDescription);
                        dontCountFirstRow = true;
                    }
                    if (column.Value.ToLower().Contains("btw-bedrag") || column.Value.ToLower().Contains("btw bedrag") || column.Value.ToLower().Contains("btw-totaal")) {
                        results = UpdateColumnType(results, column.Value, ColumnType.TaxAmount);
                        dontCountFirstRow = true;
                    }
                }
                // Each stored field takes the Id of the first column with that type, or null when
                // no column got that type.
                splitrow.SupplierArticleNumber = results[0].Columns.FirstOrDefault(x => x.Type == ColumnType.SellersItemIdentification)?.Id;
                splitrow.InvoiceQuantity = results[0].Columns.FirstOrDefault(x => x.Type == ColumnType.InvoicedQuantity)?.Id;
                splitrow.InvoiceCost = results[0].Columns.FirstOrDefault(x => x.Type == ColumnType.PriceAmount)?.Id;
                splitrow.LineAmount = results[0].Columns.FirstOrDefault(x => x.Type == ColumnType.LineExtensionAmount)?.Id;
                splitrow.VATPercentage = results[0].Columns.FirstOrDefault(x => x.Type == ColumnType.ItemTaxPercentage)?.Id;
                splitrow.LineDescription = results[0].Columns.FirstOrDefault(x => x.Type == ColumnType.SellersItemDescription)?.Id;
                splitrow.VATTotal = results[0].Columns.FirstOrDefault(x => x.Type == ColumnType.TaxAmount)?.Id;
                if (splitrowconfig == null) {
                    //save splitrow config Only on the first time not need to generate a config  
                    splitrow.AdministratieCode = KingConfigSingleton.Instance.AdministratieCode;
                    splitrow.CreditorNumber = CreditorNumber;
                    splitrow.MatchType = MatchType;
                    splitrow.FileType = FileType;
                    splitrow.Enabled = true;
                    // The header cells are saved along with the mapping; this is the only place in
                    // this file that stores a mapping, and an existing one is never updated here.
                    SplitRowConfig.SaveSplitRowConfig(splitrow, results[0].Columns);
                }
            }

            #region Controle over Eerste regel is regel of header

            // FirstLineAreValues overrides the header assumption, so the first row also becomes a
            // line, even though its texts may have been used to find the columns.
            if (splitrowconfig != null && splitrowconfig.FirstLineAreValues) {
                dontCountFirstRow = false;
            }
            #endregion

            // maxColumns holds the widest row seen so far; a narrower row is skipped, but rows
            // added before a wider one appeared stay in the list, e.g. widths 4, 5, 4 keep the
            // first two rows.
            int maxColumns = 0;
            foreach (SplitRowConfigSettings SplitRowLines in results) {
                // The header row is skipped before it can set maxColumns.
                if (dontCountFirstRow) dontCountFirstRow = false;
                else {
                    if (maxColumns < SplitRowLines.Columns.Count) {
                        maxColumns = SplitRowLines.Columns.Count;
                    }
                    //Om regel's te onderdrukken met soortgelijk lay-out voet en kopteksten.
                    if (SplitRowLines.Columns.Count == maxColumns) {
                        // LineCounter rises before conversion, so a row whose conversion throws is
                        // dropped but still uses up its LineID number, which leaves a gap.
                        LineCounter++;
                        try {
                            InvoiceItemLine invoiceColumn = new InvoiceItemLine();
                            // No path in this file gives a column the BuyersItemIdentification or
                            // TaxableAmount type, so these two lookups find no column and pass
                            // null on.
                            invoiceColumn.BuyersItemIdentification = SplitRowLines.Columns.FirstOrDefault(x => x.Type == ColumnType.BuyersItemIdentification)?.Value;
                            // Only the text before the first space is converted, e.g. "3 st"
                            // becomes "3".
                            invoiceColumn.InvoicedQuantity = CleanUp.ConvertToCurrency(SplitRowLines.Columns.FirstOrDefault(x => x.Type == ColumnType.InvoicedQuantity)?.Value?.Split(Convert.ToChar(" "))[0]);
                            invoiceColumn.LineExtensionAmount = CleanUp.ConvertToCurrency(SplitRowLines.Columns.FirstOrDefault(x => x.Type == ColumnType.LineExtensionAmount)?.Value);
                            // The percent sign is removed first, so "21%" is converted as "21".
                            invoiceColumn.ItemTaxPercentage = CleanUp.ConvertToCurrency(SplitRowLines.Columns.FirstOrDefault(x => x.Type == ColumnType.ItemTaxPercentage)?.Value?.Replace("%", ""));
                            invoiceColumn.LineID = LineCounter;
                            invoiceColumn.PriceAmount = CleanUp.ConvertToCurrency(SplitRowLines.Columns.FirstOrDefault(x => x.Type == ColumnType.PriceAmount)?.Value);
                            invoiceColumn.SellersItemDescription = SplitRowLines.Columns.FirstOrDefault(x => x.Type == ColumnType.SellersItemDescription)?.Value;
                            invoiceColumn.SellersItemIdentification = SplitRowLines.Columns.FirstOrDefault(x => x.Type == ColumnType.SellersItemIdentification)?.Value;
                            invoiceColumn.TaxableAmount = CleanUp.ConvertToCurrency(SplitRowLines.Columns.FirstOrDefault(x => x.Type == ColumnType.TaxableAmount)?.Value);
                            invoiceColumn.TaxAmount = CleanUp.ConvertToCurrency(SplitRowLines.Columns.FirstOrDefault(x => x.Type == ColumnType.TaxAmount)?.Value);
                            invoice.Add(invoiceColumn);
                        }
                        catch (Exception) {
                        }
                    }
                }
            }
            return invoice;
        }

        /// <summary>
        /// Stamps a type on the cell at the same position in every row. The position is the Id of
        /// the first header cell whose text equals Value, and because FindExcelTable numbers cells
        /// by position, equal Ids mean the same column. The list is changed in place and returned,
        /// and a null Value changes nothing.
        /// </summary>
        private static List<SplitRowConfigSettings> UpdateColumnType(List<SplitRowConfigSettings> results, string Value, ColumnType type)
        {
            if (Value != null) {
                // Callers pass texts taken from results[0], so a header cell with this value is
                // found.
                string columnid = results[0].Columns.FirstOrDefault(x => x.Value == Value).Id;
                foreach (var result in results) {
                    // ToList forces the lazy Select to run, which is what sets each Type; the list
                    // it builds is thrown away.
                    result.Columns.Where(x => x.Id == columnid).Select(c => { c.Type = type; return c; }).ToList(); ;
                }
            }
            return results;
        }
    }
}
