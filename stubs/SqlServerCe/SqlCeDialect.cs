// Stand-in for Microsoft SQL Server Compact (System.Data.SqlServerCe): rewrites the T-SQL forms that
// SQLite lacks, as the DAL's own statements and LINQ to SQL's SQL CE provider send them, before they
// are handed on to SQLite. Everything else SQLite takes as it is ([names], @p0 parameters, ...).
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    internal static class SqlCeDialect
    {
        private const RegexOptions Options = RegexOptions.IgnoreCase | RegexOptions.Singleline;
        private static readonly Regex AddForeignKeyRx = new Regex(@"^\s*ALTER\s+TABLE\s+(\S+)\s+ADD\s+(CONSTRAINT\s+(\S+)\s+FOREIGN\s+KEY\b[^;]*)", Options);
        private static readonly Regex AddKeyRx = new Regex(@"^\s*ALTER\s+TABLE\s+(\S+)\s+ADD\s+CONSTRAINT\s+(\S+)\s+(?:PRIMARY\s+KEY|UNIQUE)\s*(\([^)]*\))", Options);
        private static readonly Regex AlterColumnRx = new Regex(@"^\s*ALTER\s+TABLE\s+(\S+)\s+ALTER\s+COLUMN\s+(\S+)", Options);
        private static readonly Regex AddColumnDefaultRx = new Regex(@"^\s*ALTER\s+TABLE\s+(\S+)\s+ADD\s+(?!CONSTRAINT\s)(\S+)\s[^;]*\bDEFAULT\b", Options);
        private static readonly Regex TableDdlRx = new Regex(@"\b(CREATE|ALTER)\s+TABLE\b", Options);
        private static readonly Regex BracketTypeRx = new Regex(@"\[(bigint|int|bit|n?varchar|n?char|ntext|datetime|decimal|numeric|money|float|real|image|varbinary|uniqueidentifier)\]", Options);
        private static readonly Regex IdentityRx = new Regex(@"\b(?:big)?int\s+(NOT\s+NULL\s+)?IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", Options);
        private static readonly Regex TextTypeRx = new Regex(@"\b(n?varchar|n?char|ntext)\b(\s*\(\s*\d+\s*\))?", Options);
        private static readonly Regex ClusteredIndexRx = new Regex(@"^(\s*CREATE\s+(UNIQUE\s+)?)(NON)?CLUSTERED\s+", Options);
        private static readonly Regex TopRx = new Regex(@"\bSELECT\s+(DISTINCT\s+)?TOP\s*(?:\(\s*([^()\s]+)\s*\)|(\d+))\s*", Options);
        private static readonly Regex ConvertRx = new Regex(@"\bCONVERT\s*\(", Options);
        private static readonly Regex TablesRx = new Regex(@"\binformation_schema\.tables\b", Options);
        private static readonly Regex ApplyRx = new Regex(@"\s(?:OUTER|CROSS)\s+APPLY\s*\(", Options);

        internal static List<string> Translate(string sql, SqliteConnection connection)
        {
            // A script split at GO leaves blank pieces (after the last GO); they do nothing.
            if (string.IsNullOrWhiteSpace(sql))
                return new List<string> { "SELECT NULL WHERE 0" };
            Match m;
            if ((m = AddForeignKeyRx.Match(sql)).Success)
                return AddForeignKey(m, connection);
            // SQLite adds no key to a table after the fact; a unique index keeps the same rule. An
            // IDENTITY column already is the table's INTEGER PRIMARY KEY (see below).
            if ((m = AddKeyRx.Match(sql)).Success)
                return new List<string> { "CREATE UNIQUE INDEX " + m.Groups[2].Value + " ON " + m.Groups[1].Value + " " + m.Groups[3].Value };
            // SQLite keeps any value in any column and checks no length or precision, so a change of
            // type or length (nvarchar(10) to nvarchar(30), decimal(18,2) to decimal(19,3)) has
            // nothing to change. Only SQL CE's failure on a missing table or column is kept: this
            // SELECT fails the same way.
            if ((m = AlterColumnRx.Match(sql)).Success)
                return new List<string> { "SELECT " + m.Groups[2].Value + " FROM " + m.Groups[1].Value + " WHERE 0" };

            if (TableDdlRx.IsMatch(sql))
            {
                sql = BracketTypeRx.Replace(sql, "$1");
                // An IDENTITY column becomes SQLite's row id, numbered upward without reuse as in SQL CE.
                sql = IdentityRx.Replace(sql, "INTEGER $1PRIMARY KEY AUTOINCREMENT");
                // SQL CE compares and sorts text without regard to case.
                sql = TextTypeRx.Replace(sql, "$0 COLLATE NOCASE");
            }
            sql = ClusteredIndexRx.Replace(sql, "$1");
            sql = TablesRx.Replace(sql, "(SELECT name COLLATE NOCASE AS TABLE_NAME FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite~_%' ESCAPE '~')");
            sql = Apply(sql);
            sql = Top(sql);
            sql = Cast(sql);
            sql = sql.Replace("@@IDENTITY", "last_insert_rowid()");

            var statements = new List<string> { sql };
            // SQL CE, like SQL Server, gives a DEFAULT only to rows inserted later: the rows already
            // there keep NULL in a new nullable column, where SQLite would show them the default.
            if ((m = AddColumnDefaultRx.Match(sql)).Success && !Regex.IsMatch(sql, @"\bNOT\s+NULL\b", Options))
                statements.Add("UPDATE " + m.Groups[1].Value + " SET " + m.Groups[2].Value + " = NULL");
            return statements;
        }

        // SQLite adds no foreign key to an existing table. The key changes no stored data, so it is
        // written into the table's CREATE text in sqlite_master (SQLite's documented writable_schema
        // way); the schema version is raised so that every connection reads the new text.
        private static List<string> AddForeignKey(Match m, SqliteConnection connection)
        {
            string table = m.Groups[1].Value.Trim('[', ']'), create;
            long version;
            using (var command = new SqliteCommand("SELECT sql FROM sqlite_master WHERE type = 'table' AND name = @name COLLATE NOCASE", connection))
            {
                command.Parameters.Add(new SqliteParameter("@name", table));
                create = command.ExecuteScalar() as string;
                if (create == null)
                    throw new SqlCeException("The specified table does not exist. [ " + table + " ]", null);
                if (create.IndexOf(m.Groups[3].Value.Trim('[', ']'), StringComparison.OrdinalIgnoreCase) >= 0)
                    throw new SqlCeException("A constraint with this name already exists. [ " + m.Groups[3].Value + " ]", null);
                command.CommandText = "PRAGMA schema_version";
                version = (long)command.ExecuteScalar();
                command.CommandText = "PRAGMA writable_schema = ON";
                command.ExecuteNonQuery();
                command.CommandText = "UPDATE sqlite_master SET sql = @sql WHERE type = 'table' AND name = @name COLLATE NOCASE";
                command.Parameters.Add(new SqliteParameter("@sql", create.Substring(0, create.LastIndexOf(')')) + ", " + m.Groups[2].Value.Trim() + ")"));
                command.ExecuteNonQuery();
                command.CommandText = "PRAGMA schema_version = " + (version + 1);
                command.ExecuteNonQuery();
            }
            // The last step runs as the command itself.
            return new List<string> { "PRAGMA writable_schema = OFF" };
        }

        // SELECT TOP (n) ... becomes SELECT ... LIMIT n, the LIMIT closing that SELECT's own scope
        // (a subquery ends at its closing parenthesis).
        private static string Top(string sql)
        {
            for (Match m; (m = TopRx.Match(sql)).Success;)
            {
                int start = m.Index + m.Length, end = Find(sql, start, ");");
                sql = sql.Substring(0, m.Index) + "SELECT " + m.Groups[1].Value + sql.Substring(start, end - start).TrimEnd()
                    + " LIMIT " + m.Groups[2].Value + m.Groups[3].Value + sql.Substring(end);
            }
            return sql;
        }

        // LINQ sends counts and sums per group as OUTER APPLY (SELECT COUNT(*) AS [value] FROM ...) AS
        // [t3]; SQLite has no APPLY, so each [t3].[column] becomes the subquery for that column.
        // These subqueries give one row (an aggregate) or none (NULL), as the APPLY did.
        private static string Apply(string sql)
        {
            for (Match m; (m = ApplyRx.Match(sql)).Success;)
            {
                int open = m.Index + m.Length, close = Find(sql, open, ")");
                Match alias = Regex.Match(sql.Substring(close + 1), @"^\s*AS\s*(\[\w+\])", Options);
                string query = sql.Substring(open, close - open).Trim();
                int from = FindKeyword(query, "FROM");
                string rest = query.Substring(from);
                var replaced = sql.Substring(0, m.Index) + sql.Substring(close + 1 + alias.Length);
                for (int start = "SELECT".Length, end; start < from; start = end + 1)
                {
                    end = Math.Min(Find(query, start, ","), from);
                    Match column = Regex.Match(query.Substring(start, end - start), @"^\s*(.*?)\s+AS\s+(\[\w+\])\s*$", Options);
                    replaced = replaced.Replace(alias.Groups[1].Value + "." + column.Groups[2].Value, "(SELECT " + column.Groups[1].Value + " " + rest + ")");
                }
                sql = replaced;
            }
            return sql;
        }

        // The index of a keyword outside parentheses, quoted text and [names].
        private static int FindKeyword(string sql, string keyword)
        {
            var rx = new Regex(@"\G\b" + keyword + @"\b", Options);
            for (int i = 0, depth = 0; i < sql.Length; i++)
            {
                char c = sql[i];
                if (c == '\'' || c == '[')
                    i = sql.IndexOf(c == '[' ? ']' : c, i + 1);
                else if (c == '(' || c == ')')
                    depth += c == '(' ? 1 : -1;
                else if (depth == 0 && rx.IsMatch(sql, i))
                    return i;
                if (i < 0)
                    break;
            }
            return sql.Length;
        }

        // CONVERT(type, x[, style]) becomes CAST(x AS affinity) for text and numbers; a date keeps its
        // stored text, so x is left as it is.
        private static string Cast(string sql)
        {
            for (Match m; (m = ConvertRx.Match(sql)).Success;)
            {
                int typeStart = m.Index + m.Length, comma = Find(sql, typeStart, ",)");
                int exprEnd = Find(sql, comma + 1, ",)"), end = Find(sql, comma + 1, ")");
                string type = Regex.Match(sql.Substring(typeStart, comma - typeStart), @"\w+").Value.ToLowerInvariant();
                string expr = sql.Substring(comma + 1, exprEnd - comma - 1).Trim();
                string affinity = type.Contains("char") || type.Contains("text") ? "TEXT"
                    : type.EndsWith("int") || type == "bit" ? "INTEGER"
                    : type == "decimal" || type == "numeric" || type == "money" || type == "float" || type == "real" ? "REAL"
                    : null;
                sql = sql.Substring(0, m.Index) + (affinity == null ? "(" + expr + ")" : "CAST(" + expr + " AS " + affinity + ")") + sql.Substring(end + 1);
            }
            return sql;
        }

        // The index of the first of stops outside parentheses opened after start and outside quoted
        // text and [names]; an unmatched ')' counts when it is one of stops. The end if none.
        private static int Find(string sql, int start, string stops)
        {
            int depth = 0;
            for (int i = start; i < sql.Length; i++)
            {
                char c = sql[i];
                if (c == '\'' || c == '"' || c == '[')
                {
                    int close = sql.IndexOf(c == '[' ? ']' : c, i + 1);
                    i = close < 0 ? sql.Length : close;
                }
                else if (depth == 0 && stops.IndexOf(c) >= 0)
                    return i;
                else if (c == '(')
                    depth++;
                else if (c == ')')
                    depth--;
            }
            return sql.Length;
        }
    }
}
