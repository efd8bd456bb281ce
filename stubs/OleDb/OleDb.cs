// Stand-in for System.Data.OleDb (Mono's throws "OleDb is not implemented") with only the members
// the C# parts call, on ADO.NET's base classes, handing on to System.Data.SQLite. The database
// named in the connection string (Initial Catalog) is the same SQLite file the SQL Server
// stand-in uses: <Initial Catalog>.db beside the program, made from OfficeSchema.sql when it does
// not exist yet. Parameters bind by position, as OleDb does: each ? or @name in the text, in order
// of appearance, takes the next value in the order added.
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SQLite;
using System.IO;
using System.Text;

namespace System.Data.OleDb
{
    internal enum OleDbType
    {
        Date = 7
    }

    internal class OleDbConnection : DbConnection
    {
        internal readonly SQLiteConnection Inner;
        private readonly string given;

        /// <summary>
        /// Unlike System.Data.OleDb, whose constructor only keeps the string, this one reads
        /// Initial Catalog and points at a SQLite file beside the assembly. When that file does not
        /// exist yet, it creates it at once and runs OfficeSchema.sql on it.
        /// </summary>
        public OleDbConnection(string connectionString)
        {
            given = connectionString;
            DbConnectionStringBuilder cs = new DbConnectionStringBuilder { ConnectionString = connectionString };
            string dir = Path.GetDirectoryName(typeof(OleDbConnection).Assembly.Location);
            string file = Path.Combine(dir, cs["Initial Catalog"] + ".db");
            bool isNew = !File.Exists(file);
            Inner = new SQLiteConnection("Data Source=" + file);
            if (isNew)
            {
                Inner.Open();
                using (SQLiteCommand cmd = new SQLiteCommand(File.ReadAllText(Path.Combine(dir, "OfficeSchema.sql")), Inner))
                    cmd.ExecuteNonQuery();
                Inner.Close();
            }
        }

        /// <summary>
        /// Setting ConnectionString does nothing in this stub, while the public class takes a new
        /// string whenever the connection is closed.
        /// </summary>
        public override string ConnectionString { get { return given; } set { } }
        public override string Database { get { return Inner.Database; } }
        public override string DataSource { get { return Inner.DataSource; } }
        public override string ServerVersion { get { return Inner.ServerVersion; } }
        public override ConnectionState State { get { return Inner.State; } }
        public override void ChangeDatabase(string databaseName) { Inner.ChangeDatabase(databaseName); }
        public override void Close() { Inner.Close(); }
        public override void Open() { Inner.Open(); }
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) { return Inner.BeginTransaction(isolationLevel); }
        protected override DbCommand CreateDbCommand() { return new OleDbCommand(null, this); }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Inner.Dispose();
            base.Dispose(disposing);
        }
    }

    internal class OleDbCommand : DbCommand
    {
        private readonly OleDbParameterCollection parameters = new OleDbParameterCollection();
        private OleDbConnection connection;

        public OleDbCommand(string commandText, OleDbConnection connection)
        {
            CommandText = commandText;
            this.connection = connection;
        }

        public override string CommandText { get; set; }
        public override int CommandTimeout { get; set; }
        public override CommandType CommandType { get; set; }
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; }
        public new OleDbParameterCollection Parameters { get { return parameters; } }
        protected override DbParameterCollection DbParameterCollection { get { return parameters; } }
        protected override DbConnection DbConnection { get { return connection; } set { connection = (OleDbConnection)value; } }
        protected override DbTransaction DbTransaction { get; set; }
        /// <summary>
        /// Cancel and Prepare do nothing here; the public class tries to stop a running command and
        /// prepares it on the data source.
        /// </summary>
        public override void Cancel() { }
        public override void Prepare() { }
        protected override DbParameter CreateDbParameter() { return new OleDbParameter(); }

        public override int ExecuteNonQuery()
        {
            using (SQLiteCommand cmd = Bind()) return cmd.ExecuteNonQuery();
        }

        public override object ExecuteScalar()
        {
            using (SQLiteCommand cmd = Bind()) return cmd.ExecuteScalar();
        }

        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            return Bind().ExecuteReader(behavior);
        }

        /// <summary>
        /// Renames each ? or @name outside quotes to @p0, @p1, ... and binds the values in the
        /// order they were added.
        /// </summary>
        private SQLiteCommand Bind()
        {
            StringBuilder sql = new StringBuilder();
            string text = CommandText;
            int n = 0;
            bool quoted = false;
            for (int i = 0; i < text.Length; i++)
            {
                char ch = text[i];
                if (ch == '\'') quoted = !quoted;
                if (quoted || (ch != '?' && ch != '@'))
                {
                    sql.Append(ch);
                    continue;
                }
                if (ch == '@')
                    while (i + 1 < text.Length && (char.IsLetterOrDigit(text[i + 1]) || text[i + 1] == '_')) i++;
                sql.Append("@p" + n++);
            }
            SQLiteCommand cmd = new SQLiteCommand(sql.ToString(), connection.Inner, DbTransaction as SQLiteTransaction);
            for (int k = 0; k < n; k++)
                cmd.Parameters.AddWithValue("@p" + k, parameters[k].Value ?? DBNull.Value);
            return cmd;
        }
    }

    internal class OleDbParameter : DbParameter
    {
        public OleDbParameter()
        {
            Direction = ParameterDirection.Input;
            SourceVersion = DataRowVersion.Current;
        }

        public OleDbParameter(string name, object value) : this()
        {
            ParameterName = name;
            Value = value;
        }

        /// <summary>
        /// The type argument is ignored and DbType is always DateTime, while the public class sets
        /// the parameter's OleDbType from it.
        /// </summary>
        public OleDbParameter(string name, OleDbType type) : this()
        {
            ParameterName = name;
            DbType = DbType.DateTime;
        }

        public override DbType DbType { get; set; }
        public override ParameterDirection Direction { get; set; }
        public override bool IsNullable { get; set; }
        public override string ParameterName { get; set; }
        public override int Size { get; set; }
        public override string SourceColumn { get; set; }
        public override bool SourceColumnNullMapping { get; set; }
        public override DataRowVersion SourceVersion { get; set; }
        public override object Value { get; set; }
        /// <summary>
        /// ResetDbType does nothing in this stub; the public class resets the type to the one
        /// inferred from Value.
        /// </summary>
        public override void ResetDbType() { }
    }

    internal class OleDbParameterCollection : DbParameterCollection
    {
        private readonly List<DbParameter> items = new List<DbParameter>();

        public OleDbParameter AddWithValue(string name, object value)
        {
            OleDbParameter p = new OleDbParameter(name, value);
            items.Add(p);
            return p;
        }

        public override int Add(object value) { items.Add((DbParameter)value); return items.Count - 1; }
        public override void AddRange(Array values) { foreach (DbParameter p in values) items.Add(p); }
        public override void Clear() { items.Clear(); }
        public override bool Contains(object value) { return items.Contains((DbParameter)value); }
        public override bool Contains(string value) { return IndexOf(value) >= 0; }
        public override void CopyTo(Array array, int index) { ((ICollection)items).CopyTo(array, index); }
        public override int Count { get { return items.Count; } }
        public override IEnumerator GetEnumerator() { return items.GetEnumerator(); }
        protected override DbParameter GetParameter(int index) { return items[index]; }
        protected override DbParameter GetParameter(string parameterName) { return items[IndexOf(parameterName)]; }
        public override int IndexOf(object value) { return items.IndexOf((DbParameter)value); }
        public override int IndexOf(string parameterName) { return items.FindIndex(p => p.ParameterName == parameterName); }
        public override void Insert(int index, object value) { items.Insert(index, (DbParameter)value); }
        public override void Remove(object value) { items.Remove((DbParameter)value); }
        public override void RemoveAt(int index) { items.RemoveAt(index); }
        public override void RemoveAt(string parameterName) { items.RemoveAt(IndexOf(parameterName)); }
        protected override void SetParameter(int index, DbParameter value) { items[index] = value; }
        protected override void SetParameter(string parameterName, DbParameter value) { items[IndexOf(parameterName)] = value; }
        public override object SyncRoot { get { return items; } }
    }

    internal class OleDbDataAdapter : DbDataAdapter
    {
        public OleDbDataAdapter(string selectCommandText, string connectionString)
            : this(selectCommandText, new OleDbConnection(connectionString))
        {
        }

        public OleDbDataAdapter(string selectCommandText, OleDbConnection connection)
        {
            SelectCommand = new OleDbCommand(selectCommandText, connection);
        }
    }
}
