// Stands in for VM.xPort.ExcelClient: ExcelConnection, ExcelCommand and ExcelDataAdapter read the
// sheets of an .xlsx/.xls (or .csv) file through ExcelDataReader.
using System;
using System.Data;
using System.Data.Common;
using System.IO;
using ExcelDataReader;

namespace VM.xPort.ExcelClient
{
    public class ExcelConnection : IDisposable
    {
        public enum ExcelClientSchemaType { Tables }

        private readonly DbConnectionStringBuilder settings = new DbConnectionStringBuilder();
        private Stream stream;
        private IExcelDataReader reader;

        // "Data Source=<file>;Format=<xlsx|xls|csv>;HDR=<true|false>"; HDR=true takes the first
        // row as column names, otherwise it is data and the columns are Column1, Column2, ...
        // Cells keep the type ExcelDataReader gives (string, double, DateTime, bool); empty is DBNull.
        public ExcelConnection(string connectionString)
        {
            settings.ConnectionString = connectionString;
        }

        public void Open()
        {
            stream = File.OpenRead(Setting("Data Source"));
            reader = string.Equals(Setting("Format"), "csv", StringComparison.OrdinalIgnoreCase) ? ExcelReaderFactory.CreateCsvReader(stream) : ExcelReaderFactory.CreateReader(stream);
        }

        // One row per sheet, in workbook order; TABLE_NAME holds the sheet name.
        public DataTable GetExcelSchemaTable(ExcelClientSchemaType schemaType)
        {
            DataTable schema = new DataTable("Tables");
            schema.Columns.Add("TABLE_NAME");
            reader.Reset();
            do
            {
                schema.Rows.Add(reader.Name);
            } while (reader.NextResult());
            return schema;
        }

        internal DataTable ReadSheet(string sheetName)
        {
            reader.Reset();
            while (reader.Name != sheetName)
            {
                if (!reader.NextResult())
                {
                    throw new ArgumentException("Sheet '" + sheetName + "' not found.");
                }
            }
            DataTable table = new DataTable(sheetName);
            bool header = Setting("HDR") is string hdr && (hdr.Equals("true", StringComparison.OrdinalIgnoreCase) || hdr.Equals("yes", StringComparison.OrdinalIgnoreCase));
            if (header && reader.Read())
            {
                for (int i = 0; i < reader.FieldCount; i++) table.Columns.Add(Convert.ToString(reader.GetValue(i)), typeof(object));
            }
            while (table.Columns.Count < reader.FieldCount) table.Columns.Add(null, typeof(object));
            while (reader.Read())
            {
                object[] values = new object[reader.FieldCount];
                for (int i = 0; i < values.Length; i++) values[i] = reader.GetValue(i) ?? DBNull.Value;
                table.Rows.Add(values);
            }
            return table;
        }

        private string Setting(string key) => settings.TryGetValue(key, out object value) ? value.ToString() : null;

        public void Close()
        {
            reader?.Dispose();
            stream?.Dispose();
            reader = null;
            stream = null;
        }

        public void Dispose() => Close();
    }

    public class ExcelCommand
    {
        // CommandText is the sheet name; TableDirect is the only kind read.
        public ExcelCommand(string commandText, ExcelConnection connection)
        {
            CommandText = commandText;
            Connection = connection;
        }

        public string CommandText { get; set; }

        public ExcelConnection Connection { get; set; }

        public CommandType CommandType { get; set; } = CommandType.TableDirect;
    }

    public class ExcelDataAdapter
    {
        private readonly ExcelCommand selectCommand;

        public ExcelDataAdapter(ExcelCommand selectCommand)
        {
            this.selectCommand = selectCommand;
        }

        // Adds the sheet as a table named after it; returns the number of rows.
        public int Fill(DataSet dataSet)
        {
            DataTable table = selectCommand.Connection.ReadSheet(selectCommand.CommandText);
            dataSet.Tables.Add(table);
            return table.Rows.Count;
        }
    }
}
