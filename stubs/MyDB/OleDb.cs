// Stand-in for the OLE DB provider (System.Data.OleDb with the Jet / ACE engines), which Mono does
// not implement. Compiled into MyDB, where it takes the place of System.Data.dll's classes. An
// Access database is an SQLite file here: the work goes to Mono.Data.Sqlite. It gives just the
// members MyDB calls, and translates only what MyDB's SQL needs: #date# literals, Jet type names
// and their OLE DB type codes, autonumber keys, and the Jet DDL that SQLite lacks (ALTER COLUMN, a
// primary key added to a table), done by rebuilding the table.
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
    public static class OleDbSchemaGuid
    {
        public static readonly Guid Tables = new Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d");
        public static readonly Guid Columns = new Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d");
        public static readonly Guid Primary_Keys = new Guid("c8b5222c-5cf3-11ce-ade5-00aa0044773d");
    }

    public sealed class OleDbConnection : IDisposable
    {
        internal readonly SqliteConnection Sqlite;

        public OleDbConnection(string connectionString)
        {
            Sqlite = new SqliteConnection("Data Source=" + DataSource(connectionString) + ";Version=3;FailIfMissing=True");
        }

        // "Provider=...;Data Source=<file>;" gives the file; the provider is not needed here.
        internal static string DataSource(string connectionString)
        {
            foreach (string part in connectionString.Split(';'))
            {
                int equals = part.IndexOf('=');
                if (equals > 0 && part.Substring(0, equals).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase))
                    return part.Substring(equals + 1).Trim();
            }
            throw new ArgumentException("No Data Source in the connection string.");
        }

        public void Open() { Sqlite.Open(); }
        public void Close() { Sqlite.Close(); }
        public void Dispose() { Sqlite.Dispose(); }

        // The schema rows MyDB reads: tables; a table's columns (DATA_TYPE as the OLE DB type
        // code, CHARACTER_MAXIMUM_LENGTH n for text, 0 for memo, DBNull otherwise); its primary key.
        public DataTable GetOleDbSchemaTable(Guid schema, object[] restrictions)
        {
            DataTable result = new DataTable();
            if (schema == OleDbSchemaGuid.Tables)
            {
                result.Columns.Add("TABLE_NAME", typeof(string));
                result.Columns.Add("TABLE_TYPE", typeof(string));
                foreach (object[] row in Query("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%' ORDER BY name"))
                    result.Rows.Add(row[0], "TABLE");
                return result;
            }
            string table = restrictions[2].ToString();
            result.Columns.Add("TABLE_NAME", typeof(string));
            result.Columns.Add("COLUMN_NAME", typeof(string));
            if (schema == OleDbSchemaGuid.Columns)
            {
                result.Columns.Add("ORDINAL_POSITION", typeof(long));
                result.Columns.Add("DATA_TYPE", typeof(int));
                result.Columns.Add("CHARACTER_MAXIMUM_LENGTH", typeof(long));
                foreach (object[] column in TableInfo(table))
                {
                    JetType type = JetType.Of(column[2].ToString());
                    result.Rows.Add(table, column[1], Convert.ToInt64(column[0]) + 1, type.Code, type.Length == null ? (object)DBNull.Value : type.Length);
                }
            }
            else
                foreach (object[] column in TableInfo(table).Where(c => Convert.ToInt64(c[5]) > 0))
                    result.Rows.Add(table, column[1]);
            return result;
        }

        // PRAGMA table_info: cid, name, declared type, notnull, default, pk.
        internal List<object[]> TableInfo(string table)
        {
            return Query("PRAGMA table_info(\"" + table.Replace("\"", "\"\"") + "\")");
        }

        internal List<object[]> Query(string sql)
        {
            List<object[]> rows = new List<object[]>();
            using (SqliteCommand command = new SqliteCommand(sql, Sqlite))
            using (SqliteDataReader reader = command.ExecuteReader())
                while (reader.Read())
                {
                    object[] row = new object[reader.FieldCount];
                    reader.GetValues(row);
                    rows.Add(row);
                }
            return rows;
        }
    }

    public sealed class OleDbParameterCollection
    {
        internal readonly List<SqliteParameter> Items = new List<SqliteParameter>();

        // Bound by position, as OLE DB binds "?" placeholders. Dates are stored as ISO text and
        // yes/no values as 1 and 0, so that #date# and true/false comparisons work.
        public SqliteParameter AddWithValue(string parameterName, object value)
        {
            if (value is DateTime date) value = date.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
            if (value is bool flag) value = flag ? 1 : 0;
            SqliteParameter parameter = new SqliteParameter(parameterName, value ?? DBNull.Value);
            Items.Add(parameter);
            return parameter;
        }
    }

    public sealed class OleDbCommand : IDisposable
    {
        public string CommandText;
        public OleDbConnection Connection;
        public readonly OleDbParameterCollection Parameters = new OleDbParameterCollection();

        public OleDbCommand() { }

        public OleDbCommand(string commandText, OleDbConnection connection)
        {
            CommandText = commandText;
            Connection = connection;
        }

        public int ExecuteNonQuery()
        {
            Match alter = Regex.Match(CommandText, @"^\s*ALTER\s+TABLE\s+\[([^\]]+)\]\s+(ALTER\s+COLUMN|ADD\s+COLUMN)\s+\[([^\]]+)\]\s+(.+?)\s*$", RegexOptions.IgnoreCase);
            if (alter.Success && (alter.Groups[2].Value.ToUpper().StartsWith("ALTER") || alter.Groups[4].Value.ToUpper().Contains("PRIMARY KEY")))
                return Rebuild(alter.Groups[1].Value, alter.Groups[3].Value, alter.Groups[4].Value);
            using (SqliteCommand command = Sqlite(Translate(CommandText)))
                return command.ExecuteNonQuery();
        }

        public object ExecuteScalar()
        {
            using (SqliteCommand command = Sqlite(Translate(CommandText)))
                return command.ExecuteScalar();
        }

        internal SqliteCommand Sqlite(string sql)
        {
            SqliteCommand command = new SqliteCommand(sql, Connection.Sqlite);
            foreach (SqliteParameter parameter in Parameters.Items) command.Parameters.Add(parameter);
            return command;
        }

        // Jet's #date# literals (read as Access reads them: month/day/year, or ISO) become ISO
        // text; a COUNTER (autonumber) key becomes SQLite's autonumbering key.
        internal static string Translate(string sql)
        {
            sql = Regex.Replace(sql, "#([^#']+)#", m => "'" + DateTime.Parse(m.Groups[1].Value, CultureInfo.GetCultureInfo("en-US")).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + "'");
            return Regex.Replace(sql, @"\bCOUNTER\s+PRIMARY\s+KEY\b", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase);
        }

        // SQLite cannot change a column's type or add a key column to a table: the table is made
        // again with the column changed (or added), its rows copied, and the old one dropped.
        int Rebuild(string table, string column, string type)
        {
            List<object[]> columns = Connection.TableInfo(table);
            bool primaryKey = Regex.IsMatch(type, @"\bPRIMARY\s+KEY\b", RegexOptions.IgnoreCase);
            string Definition(object[] c)
            {
                if (c[1].ToString() == column) return "[" + column + "] " + type;
                return "[" + c[1] + "] " + c[2] + (Convert.ToInt64(c[5]) > 0 && !primaryKey ? " PRIMARY KEY" : "");
            }
            List<string> definitions = columns.Select(Definition).ToList();
            string copied = string.Join(", ", columns.Select(c => "[" + c[1] + "]"));
            if (!columns.Any(c => c[1].ToString() == column)) definitions.Add("[" + column + "] " + type);
            string temporary = table + "_rebuilt";
            foreach (string step in new[]
            {
                "CREATE TABLE [" + temporary + "] (" + string.Join(", ", definitions) + ")",
                "INSERT INTO [" + temporary + "] (" + copied + ") SELECT " + copied + " FROM [" + table + "]",
                "DROP TABLE [" + table + "]",
                "ALTER TABLE [" + temporary + "] RENAME TO [" + table + "]",
            })
                using (SqliteCommand command = new SqliteCommand(Translate(step), Connection.Sqlite))
                    command.ExecuteNonQuery();
            return 0;
        }

        public void Dispose() { }
    }

    public sealed class OleDbDataAdapter
    {
        readonly string selectCommandText, connectionString;

        public OleDbDataAdapter(string selectCommandText, string selectConnectionString)
        {
            this.selectCommandText = selectCommandText;
            connectionString = selectConnectionString;
        }

        public int Fill(DataSet dataSet, string srcTable)
        {
            return Fill(dataSet, 0, 0, srcTable);
        }

        // Rows startRecord to startRecord + maxRecords - 1 (all when maxRecords is 0), with the
        // columns typed as Jet types them (Int32, Int16, Byte, Decimal, Double, Boolean, DateTime,
        // String) from the declared column types.
        public int Fill(DataSet dataSet, int startRecord, int maxRecords, string srcTable)
        {
            DataTable table = dataSet.Tables.Contains(srcTable) ? dataSet.Tables[srcTable] : dataSet.Tables.Add(srcTable);
            using (OleDbConnection connection = new OleDbConnection(connectionString))
            {
                connection.Open();
                using (SqliteCommand command = new SqliteCommand(OleDbCommand.Translate(selectCommandText), connection.Sqlite))
                using (SqliteDataReader reader = command.ExecuteReader())
                {
                    Type[] types = new Type[reader.FieldCount];
                    for (int i = 0; i < reader.FieldCount; i++)
                    {
                        string declared = reader.GetDataTypeName(i);
                        types[i] = string.IsNullOrEmpty(declared) ? typeof(object) : JetType.Of(declared).Type;
                        if (!table.Columns.Contains(reader.GetName(i))) table.Columns.Add(reader.GetName(i), types[i]);
                    }
                    int count = 0;
                    for (int index = 0; reader.Read(); index++)
                    {
                        if (index < startRecord) continue;
                        if (maxRecords > 0 && count == maxRecords) break;
                        object[] values = new object[reader.FieldCount];
                        for (int i = 0; i < values.Length; i++)
                            values[i] = JetType.Convert(reader.IsDBNull(i) ? DBNull.Value : reader.GetValue(i), types[i]);
                        table.Rows.Add(values);
                        count++;
                    }
                    table.AcceptChanges();
                    return count;
                }
            }
        }
    }

    // A Jet type name (as declared in the SQLite file: TEXT(50), MEMO, INTEGER, COUNTER, ...) with
    // its OLE DB type code, .NET type and character length.
    sealed class JetType
    {
        public int Code;
        public Type Type;
        public long? Length;

        public static JetType Of(string declared)
        {
            Match match = Regex.Match(declared.ToUpperInvariant(), @"^\s*([A-Z]+)\s*(?:\(\s*(\d+)[^)]*\))?");
            string name = match.Groups[1].Value;
            switch (name)
            {
                case "TEXT": case "VARCHAR": case "CHAR": case "STRING":
                    return new JetType { Code = 130, Type = typeof(string), Length = match.Groups[2].Success ? long.Parse(match.Groups[2].Value) : 255 };
                case "INTEGER": case "INT": case "LONG": case "COUNTER": case "AUTOINCREMENT":
                    return new JetType { Code = 3, Type = typeof(int) };
                case "SHORT": case "SMALLINT":
                    return new JetType { Code = 2, Type = typeof(short) };
                case "BYTE": case "TINYINT":
                    return new JetType { Code = 17, Type = typeof(byte) };
                case "SINGLE": case "REAL":
                    return new JetType { Code = 4, Type = typeof(float) };
                case "DOUBLE": case "FLOAT":
                    return new JetType { Code = 5, Type = typeof(double) };
                case "CURRENCY": case "MONEY":
                    return new JetType { Code = 6, Type = typeof(decimal) };
                case "DECIMAL": case "NUMERIC":
                    return new JetType { Code = 131, Type = typeof(decimal) };
                case "DATE": case "DATETIME": case "TIME":
                    return new JetType { Code = 7, Type = typeof(DateTime) };
                case "BIT": case "YESNO": case "LOGICAL": case "BOOLEAN":
                    return new JetType { Code = 11, Type = typeof(bool) };
                default:
                    // MEMO and anything else: long text.
                    return new JetType { Code = 130, Type = typeof(string), Length = 0 };
            }
        }

        public static object Convert(object value, Type type)
        {
            if (value is DBNull || type == typeof(object)) return value;
            if (type == typeof(DateTime) && value is string text) return DateTime.Parse(text, CultureInfo.GetCultureInfo("en-US"));
            if (type == typeof(bool) && value is string flag) return flag == "1" || flag.Equals("true", StringComparison.OrdinalIgnoreCase) || flag == "-1";
            if (type == typeof(string)) return System.Convert.ToString(value, CultureInfo.InvariantCulture);
            return System.Convert.ChangeType(value, type, CultureInfo.InvariantCulture);
        }
    }
}
