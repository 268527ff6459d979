// Stand-in for the System.Data.OleDb provider and the Microsoft Access (ACE) engine behind it.
// The real provider runs on Windows only; this one holds just the members that GarneTo and Croupier
// call and hands every statement to SQLite (Microsoft.Data.Sqlite). The connection string's
// "Data Source" names the SQLite file that stands in for the .accdb file; the other keys are ignored.
// SQL goes to SQLite as written, but for what SQLite cannot run the Access way (see SqlDialect).
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace System.Data.OleDb
{
    public enum OleDbType
    {
        Double = 5,
        Date = 7,
        VarWChar = 202
    }

    public sealed class OleDbConnection : IDisposable
    {
        internal SqliteConnection Inner;

        public OleDbConnection() { }

        public OleDbConnection(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public string ConnectionString { get; set; }

        public ConnectionState State => Inner?.State ?? ConnectionState.Closed;

        public void Open()
        {
            string dataSource = null;
            foreach (var part in (ConnectionString ?? "").Split(';'))
            {
                var pair = part.Split('=', 2);
                if (pair.Length == 2 && pair[0].Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase))
                    dataSource = pair[1].Trim();
            }
            if (string.IsNullOrEmpty(dataSource))
                throw new InvalidOperationException("The ConnectionString property has not been initialized.");
            // ReadWrite: like Access, a missing database file is an error, not a new empty file.
            Inner = new SqliteConnection(new SqliteConnectionStringBuilder
            {
                DataSource = dataSource,
                Mode = SqliteOpenMode.ReadWrite,
                Pooling = false
            }.ToString());
            Inner.Open();
            // Access's Format(number, format) gives text; SQLite's own format() is printf.
            Inner.CreateFunction("Format", (double? value, string format) =>
                value?.ToString(format, CultureInfo.CurrentCulture));
            using var pragma = Inner.CreateCommand();
            pragma.CommandText = "PRAGMA journal_mode=WAL; PRAGMA busy_timeout=5000;";
            pragma.ExecuteNonQuery();
        }

        public void Close() => Inner?.Close();

        public OleDbTransaction BeginTransaction() => new OleDbTransaction(Inner.BeginTransaction());

        public void Dispose()
        {
            Inner?.Dispose();
            Inner = null;
        }
    }

    public sealed class OleDbTransaction : IDisposable
    {
        internal readonly SqliteTransaction Inner;

        internal OleDbTransaction(SqliteTransaction inner) => Inner = inner;

        public void Commit() => Inner.Commit();

        public void Rollback() => Inner.Rollback();

        public void Dispose() => Inner.Dispose();
    }

    public sealed class OleDbCommand : IDisposable
    {
        private readonly List<SqliteCommand> executed = new List<SqliteCommand>();

        public OleDbCommand() { }

        public OleDbCommand(string commandText, OleDbConnection connection)
        {
            CommandText = commandText;
            Connection = connection;
        }

        public string CommandText { get; set; }

        public CommandType CommandType { get; set; } = CommandType.Text;

        public OleDbConnection Connection { get; set; }

        public OleDbTransaction Transaction { get; set; }

        public OleDbParameterCollection Parameters { get; } = new OleDbParameterCollection();

        public OleDbDataReader ExecuteReader() => new OleDbDataReader(Prepare().ExecuteReader());

        public int ExecuteNonQuery() => Prepare().ExecuteNonQuery();

        private SqliteCommand Prepare()
        {
            var command = Connection.Inner.CreateCommand();
            command.Transaction = Transaction?.Inner;
            command.CommandText = SqlDialect.ToSqlite(CommandText, out int markers);
            for (int i = 0; i < markers && i < Parameters.Count; i++)
                command.Parameters.AddWithValue("?" + (i + 1), Parameters[i].SqliteValue());
            executed.Add(command);
            return command;
        }

        public void Dispose()
        {
            foreach (var command in executed)
                command.Dispose();
            executed.Clear();
        }
    }

    public sealed class OleDbDataReader : IDisposable
    {
        private readonly SqliteDataReader inner;

        internal OleDbDataReader(SqliteDataReader inner) => this.inner = inner;

        public bool HasRows => inner.HasRows;

        public bool Read() => inner.Read();

        public void Close() => inner.Close();

        public void Dispose() => inner.Dispose();

        /// <summary>A column by name, whatever its case: DBNull for NULL, a Boolean for a BIT
        /// column, a DateTime for a DATETIME column, else SQLite's own value.</summary>
        public object this[string name]
        {
            get
            {
                int i = inner.GetOrdinal(name);
                if (inner.IsDBNull(i))
                    return DBNull.Value;
                switch (inner.GetDataTypeName(i).ToUpperInvariant())
                {
                    case "BIT":
                        return Convert.ToInt64(inner.GetValue(i), CultureInfo.InvariantCulture) != 0;
                    case "DATETIME":
                        return inner.GetDateTime(i);
                    default:
                        return inner.GetValue(i);
                }
            }
        }
    }

    public sealed class OleDbParameter
    {
        public OleDbParameter(string name, object value)
        {
            ParameterName = name;
            Value = value;
        }

        /// <summary>SQLite takes each value by its own type, so the OleDb type is not kept.</summary>
        public OleDbParameter(string name, OleDbType type)
        {
            ParameterName = name;
        }

        public string ParameterName { get; set; }

        public object Value { get; set; }

        internal object SqliteValue() => Value ?? DBNull.Value;
    }

    public sealed class OleDbParameterCollection : List<OleDbParameter>
    {
        public OleDbParameter AddWithValue(string name, object value)
        {
            var parameter = new OleDbParameter(name, value);
            Add(parameter);
            return parameter;
        }

        public OleDbParameter Add(string name, OleDbType type)
        {
            var parameter = new OleDbParameter(name, type);
            Add(parameter);
            return parameter;
        }
    }

    /// <summary>Turns the Access SQL that the code writes into SQLite SQL.</summary>
    internal static class SqlDialect
    {
        // UPDATE tbl AS x SET x.[col] = ... : SQLite takes the alias but not a qualified SET target.
        private static readonly Regex AliasedUpdate = new Regex(
            @"^(\s*UPDATE\s+\w+\s+AS\s+(\w+)\s+SET\s+)(.*?)(\s+WHERE\s)",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);

        // Access's isnull(x) function; ISNULL is a postfix operator in SQLite.
        private static readonly Regex IsNullCall = new Regex(@"\bisnull\s*\(", RegexOptions.IgnoreCase);

        public static string ToSqlite(string sql, out int markers)
        {
            sql = AliasedUpdate.Replace(sql, m =>
                m.Groups[1].Value
                + Regex.Replace(m.Groups[3].Value, @"\b" + m.Groups[2].Value + @"\.", "", RegexOptions.IgnoreCase)
                + m.Groups[4].Value);
            sql = RewriteIsNull(sql);

            var output = new StringBuilder(sql.Length + 16);
            markers = 0;
            for (int i = 0; i < sql.Length; i++)
            {
                char c = sql[i];
                if (c == '\'' || c == '"' || c == '[')
                {
                    // A literal or a bracketed name, copied whole; "text" becomes 'text'.
                    char close = c == '[' ? ']' : c;
                    int end = i + 1;
                    while (end < sql.Length && (sql[end] != close || (close != ']' && end + 1 < sql.Length && sql[end + 1] == close)))
                        end += sql[end] == close ? 2 : 1;
                    string body = sql.Substring(i + 1, Math.Min(end, sql.Length) - i - 1);
                    if (c == '"')
                        output.Append('\'').Append(body.Replace("\"\"", "\"").Replace("'", "''")).Append('\'');
                    else
                        output.Append(c).Append(body).Append(close);
                    i = end;
                }
                else if (c == '?')
                {
                    output.Append('?').Append(++markers);
                }
                else if (c == '+' && (LastNonSpace(output) == '\'' || NextNonSpace(sql, i + 1) == '\''))
                {
                    // Access joins text with +; SQLite adds numbers with it.
                    output.Append("||");
                }
                else
                {
                    output.Append(c);
                }
            }
            return output.ToString();
        }

        private static string RewriteIsNull(string sql)
        {
            Match m;
            while ((m = IsNullCall.Match(sql)).Success)
            {
                int depth = 1, end = m.Index + m.Length;
                while (end < sql.Length && depth > 0)
                {
                    if (sql[end] == '(') depth++;
                    else if (sql[end] == ')') depth--;
                    end++;
                }
                string operand = sql.Substring(m.Index + m.Length, end - 1 - m.Index - m.Length);
                sql = sql.Substring(0, m.Index) + "((" + operand + ") IS NULL)" + sql.Substring(end);
            }
            return sql;
        }

        private static char LastNonSpace(StringBuilder text)
        {
            for (int i = text.Length - 1; i >= 0; i--)
                if (!char.IsWhiteSpace(text[i])) return text[i];
            return '\0';
        }

        private static char NextNonSpace(string text, int from)
        {
            for (int i = from; i < text.Length; i++)
                if (!char.IsWhiteSpace(text[i])) return text[i];
            return '\0';
        }
    }
}
