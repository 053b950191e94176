// Stand-in for the Access database engine's OLE DB classes (System.Data.OleDb), which Mono lacks
// (its OleDbConnection throws "OleDb is not implemented"). It holds only the members the parts call,
// over SQLite through Mono's own Mono.Data.Sqlite: the connection string's Data Source is the
// library file, an SQLite database; other keys (Provider, OLE DB Services, ...) are read and left.
// The Access SQL the parts send runs as SQLite reads it: [brackets], "?" parameters bound by
// position (their names are ignored, as OLE DB does), True/False, @@identity (the last insert's
// key). SQLite errors come out as OleDbException, as the parts catch them.
//
// How the parts reach it: they are compiled against the real System.Data (their OleDb lines stay as
// written); the build step in OleDb.targets then points their compiled System.Data.OleDb type
// references at this assembly (Tool/Program.cs, with Mono.Cecil). Types of the same full names in
// a second referenced assembly would be ambiguous to the VB compiler, so this is done after it.
using System.Data.Common;
using System.IO;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
    public sealed class OleDbConnection : DbConnection
    {
        internal readonly SqliteConnection Inner = new SqliteConnection();
        private string connectionString = "", dataSource = "";

        public OleDbConnection(string connectionString) { ConnectionString = connectionString; }

        public override string ConnectionString
        {
            get { return connectionString; }
            set
            {
                var keys = new DbConnectionStringBuilder { ConnectionString = value };
                connectionString = value;
                dataSource = keys.ContainsKey("Data Source") ? (string)keys["Data Source"] : "";
                Inner.ConnectionString = "FailIfMissing=True;Data Source=" + dataSource.Replace('\\', Path.DirectorySeparatorChar);
            }
        }

        public override string Database { get { return ""; } }
        public override string DataSource { get { return dataSource; } }
        public override string ServerVersion { get { return Inner.ServerVersion; } }
        public override ConnectionState State { get { return Inner.State; } }
        public override void ChangeDatabase(string databaseName) { throw new NotSupportedException(); }

        // The engine opens only an existing file; SQLite would make a new empty one.
        public override void Open()
        {
            string file = dataSource.Replace('\\', Path.DirectorySeparatorChar);
            // Windows file names ignore case: the export's mmVESTMDToolsLibrary.mdb is the library's MMVESTMDToolsLibrary.mdb.
            if (!File.Exists(file) && file.Length > 0 && Directory.Exists(Path.GetDirectoryName(file)))
                file = Array.Find(Directory.GetFiles(Path.GetDirectoryName(file)), f => string.Equals(f, file, StringComparison.OrdinalIgnoreCase)) ?? file;
            if (!File.Exists(file)) throw new OleDbException("Could not find file '" + dataSource + "'.", null);
            Inner.ConnectionString = "FailIfMissing=True;Data Source=" + file;
            OleDbException.Run(() => { Inner.Open(); return 0; });
        }

        public override void Close() { Inner.Close(); }
        public new OleDbTransaction BeginTransaction() { return new OleDbTransaction(this); }
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) { return BeginTransaction(); }
        protected override DbCommand CreateDbCommand() { return new OleDbCommand(null, this); }
    }

    public sealed class OleDbTransaction : DbTransaction
    {
        private readonly OleDbConnection connection;
        internal readonly SqliteTransaction Inner;

        internal OleDbTransaction(OleDbConnection connection) { this.connection = connection; Inner = connection.Inner.BeginTransaction(); }

        protected override DbConnection DbConnection { get { return connection; } }
        public override IsolationLevel IsolationLevel { get { return Inner.IsolationLevel; } }
        public override void Commit() { Inner.Commit(); }
        public override void Rollback() { Inner.Rollback(); }
    }

    public sealed class OleDbCommand : DbCommand
    {
        internal readonly SqliteCommand Inner = new SqliteCommand();
        private OleDbConnection connection;
        private OleDbTransaction transaction;

        public OleDbCommand() { }
        public OleDbCommand(string cmdText, OleDbConnection connection) { CommandText = cmdText; Connection = connection; }

        public override string CommandText { get { return Inner.CommandText; } set { Inner.CommandText = value == null ? null : System.Text.RegularExpressions.Regex.Replace(value, "@@identity", "last_insert_rowid()", System.Text.RegularExpressions.RegexOptions.IgnoreCase); } }
        public override int CommandTimeout { get; set; }
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; }

        public new OleDbConnection Connection
        {
            get { return connection; }
            set { connection = value; Inner.Connection = value == null ? null : value.Inner; }
        }

        protected override DbConnection DbConnection { get { return Connection; } set { Connection = (OleDbConnection)value; } }

        public new OleDbTransaction Transaction
        {
            get { return transaction; }
            set { transaction = value; Inner.Transaction = value == null ? null : value.Inner; }
        }

        protected override DbTransaction DbTransaction { get { return Transaction; } set { Transaction = (OleDbTransaction)value; } }
        public new OleDbParameterCollection Parameters { get { return new OleDbParameterCollection(Inner.Parameters); } }
        protected override DbParameterCollection DbParameterCollection { get { return Inner.Parameters; } }
        protected override DbParameter CreateDbParameter() { return Inner.CreateParameter(); }
        public override void Cancel() { Inner.Cancel(); }
        public override void Prepare() { }

        public override int ExecuteNonQuery() { return OleDbException.Run(Inner.ExecuteNonQuery); }
        public override object ExecuteScalar() { return OleDbException.Run(Inner.ExecuteScalar); }
        public new OleDbDataReader ExecuteReader() { return new OleDbDataReader(ExecuteDbDataReader(CommandBehavior.Default)); }
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) { return OleDbException.Run(() => Inner.ExecuteReader(behavior)); }
    }

    public sealed class OleDbParameterCollection
    {
        private readonly SqliteParameterCollection inner;

        internal OleDbParameterCollection(SqliteParameterCollection inner) { this.inner = inner; }

        public OleDbParameter AddWithValue(string parameterName, object value)
        {
            // A repeated name, such as "?" for each marker, still adds a parameter of its own.
            if (inner.Contains(parameterName)) parameterName += ";" + inner.Count;
            return new OleDbParameter(inner[inner.Add(new SqliteParameter(parameterName, value))]);
        }

        public OleDbParameter this[string parameterName] { get { return new OleDbParameter(inner[parameterName]); } }
    }

    public sealed class OleDbParameter
    {
        private readonly SqliteParameter inner;

        internal OleDbParameter(SqliteParameter inner) { this.inner = inner; }

        public DbType DbType { get { return inner.DbType; } set { inner.DbType = value; } }
    }

    public sealed class OleDbDataReader
    {
        private readonly DbDataReader inner;

        internal OleDbDataReader(DbDataReader inner) { this.inner = inner; }

        public object this[string name] { get { return inner[name]; } }
        public bool Read() { return inner.Read(); }
        public void Close() { inner.Close(); }
    }

    public sealed class OleDbDataAdapter : DbDataAdapter
    {
        internal event EventHandler<RowUpdatingEventArgs> RowUpdating;

        public OleDbDataAdapter(string selectCommandText, OleDbConnection selectConnection)
        {
            SelectCommand = new OleDbCommand(selectCommandText, selectConnection);
        }

        public new OleDbCommand SelectCommand { get { return (OleDbCommand)base.SelectCommand; } set { base.SelectCommand = value; } }
        public new OleDbCommand UpdateCommand { get { return (OleDbCommand)base.UpdateCommand; } set { base.UpdateCommand = value; } }

        protected override void OnRowUpdating(RowUpdatingEventArgs value)
        {
            if (RowUpdating != null) RowUpdating(this, value);
        }
    }

    // Builds the INSERT, UPDATE and DELETE commands from the select command's key columns, as the
    // engine's builder does: [quoted] names and "?" markers.
    public sealed class OleDbCommandBuilder : DbCommandBuilder
    {
        public OleDbCommandBuilder(OleDbDataAdapter adapter)
        {
            QuotePrefix = "[";
            QuoteSuffix = "]";
            DataAdapter = adapter;
        }

        protected override void ApplyParameterInfo(DbParameter parameter, DataRow row, StatementType statementType, bool whereClause) { }
        protected override string GetParameterName(int parameterOrdinal) { return "p" + parameterOrdinal; }
        protected override string GetParameterName(string parameterName) { return parameterName; }
        protected override string GetParameterPlaceholder(int parameterOrdinal) { return "?"; }

        protected override void SetRowUpdatingHandler(DbDataAdapter adapter)
        {
            if (adapter == DataAdapter) ((OleDbDataAdapter)adapter).RowUpdating -= OnRowUpdating;
            else ((OleDbDataAdapter)adapter).RowUpdating += OnRowUpdating;
        }

        private void OnRowUpdating(object sender, RowUpdatingEventArgs e) { RowUpdatingHandler(e); }
    }

    public sealed class OleDbConnectionStringBuilder : DbConnectionStringBuilder
    {
        public string Provider { get { return (string)this["Provider"]; } set { this["Provider"] = value; } }
        public string DataSource { get { return (string)this["Data Source"]; } set { this["Data Source"] = value; } }
        public override object this[string keyword] { get { return base[keyword]; } set { base[keyword] = value; } }
    }

    public sealed class OleDbException : DbException
    {
        internal OleDbException(string message, Exception inner) : base(message, inner) { }

        internal static T Run<T>(Func<T> action)
        {
            try { return action(); }
            catch (SqliteException e) { throw new OleDbException(e.Message, e); }
        }
    }
}
