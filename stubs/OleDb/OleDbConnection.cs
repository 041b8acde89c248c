// Stand-in for the Jet OLE DB provider behind System.Data.OleDb, written for this project: a
// connection to one Jet database file, which is an SQLite file at the same path, opened through the
// DAO stand-in's Database (so that both see the same tables, types and Jet SQL). Only Jet
// ("Data Source=<file>") is served; the schema rowsets the parts ask for are read from SQLite.
using System.Collections.Generic;
using System.Data.Common;
using System.IO;

namespace System.Data.OleDb
{
    public sealed class OleDbConnection : DbConnection
    {
        string connectionString = "";
        internal dao.Database Db;
        OleDbTransaction transaction;
        internal string LastInsertTable;

        public OleDbConnection() { }
        public OleDbConnection(string connectionString) { ConnectionString = connectionString; }

        public override string ConnectionString
        {
            get { return connectionString; }
            set
            {
                if (Db != null) throw new InvalidOperationException("The connection string can be changed only while the connection is closed.");
                connectionString = value ?? "";
            }
        }

        string Key(string key)
        {
            var b = new OleDbConnectionStringBuilder(connectionString);
            object v;
            return b.TryGetValue(key, out v) ? Convert.ToString(v) : "";
        }

        public string Provider { get { return Key("Provider"); } }
        public override string DataSource { get { return Key("Data Source"); } }
        public override string Database { get { return DataSource; } }
        public override string ServerVersion { get { return "04.00.0000"; } }
        public override ConnectionState State { get { return Db == null ? ConnectionState.Closed : ConnectionState.Open; } }

        public override void Open()
        {
            if (Db != null) throw new InvalidOperationException("The connection is already open.");
            if (Provider.IndexOf("Jet.OLEDB", StringComparison.OrdinalIgnoreCase) < 0)
                throw new OleDbException("The '" + Provider + "' provider is not served here: only Jet database files are.", 0);
            string path = dao.Jet.NormalizePath(DataSource);
            if (string.IsNullOrEmpty(path) || !File.Exists(path))
                throw new OleDbException("Could not find file '" + DataSource + "'.", 3024);
            try { Db = new dao.Database(DataSource, path, Key("Mode").Trim().Equals("Read", StringComparison.OrdinalIgnoreCase)); }
            catch (Runtime.InteropServices.COMException e) { throw OleDbException.From(e); }
        }

        public override void Close()
        {
            if (Db == null) return;
            transaction = null;
            LastInsertTable = null;
            Db.Close();
            Db = null;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Close();
            base.Dispose(disposing);
        }

        public override void ChangeDatabase(string databaseName) { throw new NotSupportedException("A Jet connection has one database: its file."); }

        public new OleDbTransaction BeginTransaction() { return (OleDbTransaction)BeginDbTransaction(IsolationLevel.Unspecified); }
        public new OleDbTransaction BeginTransaction(IsolationLevel isolationLevel) { return (OleDbTransaction)BeginDbTransaction(isolationLevel); }

        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel)
        {
            if (Db == null) throw new InvalidOperationException("BeginTransaction requires an open connection.");
            if (transaction != null && transaction.Open) throw new InvalidOperationException("The connection already has a transaction.");
            transaction = new OleDbTransaction(this, Db.Conn.BeginTransaction(), isolationLevel);
            return transaction;
        }

        public new OleDbCommand CreateCommand() { return new OleDbCommand("", this); }
        protected override DbCommand CreateDbCommand() { return CreateCommand(); }

        internal void CheckOpen(string what)
        {
            if (Db == null) throw new InvalidOperationException(what + " requires an open connection; the connection's state is Closed.");
        }

        // ---- schema rowsets -----------------------------------------------------------------

        // Restrictions as in OLE DB: catalog, schema, table name, then the table type (Tables)
        // or the column name (Columns); null leaves a column free. Names match without case.
        public DataTable GetOleDbSchemaTable(Guid schema, object[] restrictions)
        {
            CheckOpen("GetOleDbSchemaTable");
            string table = Restriction(restrictions, 2), fourth = Restriction(restrictions, 3);
            DataTable dt;
            if (schema == OleDbSchemaGuid.Tables)
            {
                dt = NewTable("Tables", "TABLE_NAME", typeof(string), "TABLE_TYPE", typeof(string));
                foreach (var r in Db.Rows("SELECT name, type FROM sqlite_master WHERE type IN ('table','view') ORDER BY name"))
                {
                    string name = (string)r[0], type = (string)r[1] == "view" ? "VIEW" : "TABLE";
                    if (dao.Database.Hidden(name) || !Match(table, name) || !Match(fourth, type)) continue;
                    dt.Rows.Add(null, null, name, type);
                }
            }
            else if (schema == OleDbSchemaGuid.Columns)
            {
                dt = NewTable("Columns", "TABLE_NAME", typeof(string), "COLUMN_NAME", typeof(string), "ORDINAL_POSITION", typeof(long),
                              "COLUMN_HASDEFAULT", typeof(bool), "COLUMN_DEFAULT", typeof(string), "IS_NULLABLE", typeof(bool),
                              "DATA_TYPE", typeof(int), "CHARACTER_MAXIMUM_LENGTH", typeof(long));
                foreach (string t in Tables(table))
                    foreach (var c in Db.Rows("PRAGMA table_info(" + Lit(t) + ")"))
                    {
                        string col = Convert.ToString(c[1]);
                        if (!Match(fourth, col)) continue;
                        int size;
                        var jt = dao.Jet.TypeFromDecl(Convert.ToString(c[2]), out size) ?? dao.DataTypeEnum.dbText;
                        bool text = jt == dao.DataTypeEnum.dbText || jt == dao.DataTypeEnum.dbChar;
                        object dflt = c[4] is DBNull ? null : (object)Unquote(Convert.ToString(c[4]));
                        // A Yes/No column of Jet holds no Null.
                        bool nullable = Convert.ToInt64(c[3]) == 0 && jt != dao.DataTypeEnum.dbBoolean;
                        dt.Rows.Add(null, null, t, col, Convert.ToInt64(c[0]) + 1, dflt != null, dflt, nullable,
                                    (int)OleDbTypes.FromJet(jt), text ? (object)(long)size : jt == dao.DataTypeEnum.dbMemo ? (object)0L : DBNull.Value);
                    }
            }
            else if (schema == OleDbSchemaGuid.Primary_Keys)
            {
                dt = NewTable("Primary_Keys", "TABLE_NAME", typeof(string), "COLUMN_NAME", typeof(string), "ORDINAL", typeof(long), "PK_NAME", typeof(string));
                foreach (string t in Tables(table))
                {
                    var cols = Db.IndexColumns(t, "PrimaryKey");
                    if (cols == null) continue;
                    for (int i = 0; i < cols.Count; i++) dt.Rows.Add(null, null, t, cols[i], (long)(i + 1), "PrimaryKey");
                }
            }
            else throw new ArgumentException("The schema rowset " + schema + " is not served here.", "schema");
            dt.AcceptChanges();
            return dt;
        }

        static string Restriction(object[] r, int i)
        {
            return r != null && r.Length > i && r[i] != null && !(r[i] is DBNull) ? Convert.ToString(r[i]) : null;
        }

        static bool Match(string restriction, string value)
        {
            return restriction == null || string.Equals(restriction, value, StringComparison.OrdinalIgnoreCase);
        }

        List<string> Tables(string restriction)
        {
            var l = new List<string>();
            foreach (var r in Db.Rows("SELECT name FROM sqlite_master WHERE type='table' ORDER BY name"))
                if (!dao.Database.Hidden((string)r[0]) && Match(restriction, (string)r[0])) l.Add((string)r[0]);
            return l;
        }

        static DataTable NewTable(string name, params object[] cols)
        {
            var dt = new DataTable(name) { Locale = Globalization.CultureInfo.InvariantCulture };
            dt.Columns.Add("TABLE_CATALOG", typeof(string));
            dt.Columns.Add("TABLE_SCHEMA", typeof(string));
            for (int i = 0; i < cols.Length; i += 2) dt.Columns.Add((string)cols[i], (Type)cols[i + 1]);
            return dt;
        }

        static string Lit(string s) { return "'" + s.Replace("'", "''") + "'"; }

        static string Unquote(string s)
        {
            return s.Length >= 2 && s[0] == '\'' && s[s.Length - 1] == '\'' ? s.Substring(1, s.Length - 2).Replace("''", "'") : s;
        }
    }

    public sealed class OleDbTransaction : DbTransaction
    {
        readonly OleDbConnection connection;
        readonly IsolationLevel isolation;
        internal readonly Mono.Data.Sqlite.SqliteTransaction Inner;
        internal bool Open = true;

        internal OleDbTransaction(OleDbConnection connection, Mono.Data.Sqlite.SqliteTransaction inner, IsolationLevel isolation)
        {
            this.connection = connection;
            Inner = inner;
            this.isolation = isolation;
        }

        public new OleDbConnection Connection { get { return Open ? connection : null; } }
        protected override DbConnection DbConnection { get { return Connection; } }
        public override IsolationLevel IsolationLevel { get { return isolation == IsolationLevel.Unspecified ? IsolationLevel.ReadCommitted : isolation; } }
        public override void Commit() { Inner.Commit(); Open = false; }
        public override void Rollback() { Inner.Rollback(); Open = false; }
    }

    public sealed class OleDbConnectionStringBuilder : DbConnectionStringBuilder
    {
        public OleDbConnectionStringBuilder() { }
        public OleDbConnectionStringBuilder(string connectionString) { ConnectionString = connectionString; }
    }

    // The schema rowsets the parts ask GetOleDbSchemaTable for (OLE DB's DBSCHEMA_ identifiers).
    public static class OleDbSchemaGuid
    {
        public static readonly Guid Tables = new Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d");
        public static readonly Guid Columns = new Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d");
        public static readonly Guid Primary_Keys = new Guid("c8b5224c-5cf3-11ce-ade5-00aa0044773d");
    }
}
