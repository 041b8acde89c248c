// Stand-in for the Jet OLE DB provider behind System.Data.OleDb, written for this project: a
// command runs its Jet SQL on the connection's SQLite file. The Jet dialect is rewritten for SQLite
// by the DAO stand-in (dao.Jet, dao.Database.Translate); the OLE DB parts are done here: parameters
// are bound by position to the ? and @name markers, and @@IDENTITY reads the counter that the
// connection's last INSERT gave.
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
    public sealed class OleDbCommand : DbCommand, ICloneable
    {
        string commandText = "";
        OleDbConnection connection;
        OleDbTransaction transaction;
        readonly OleDbParameterCollection parameters = new OleDbParameterCollection();

        public OleDbCommand() { }
        public OleDbCommand(string cmdText) { CommandText = cmdText; }
        public OleDbCommand(string cmdText, OleDbConnection connection) { CommandText = cmdText; this.connection = connection; }
        public OleDbCommand(string cmdText, OleDbConnection connection, OleDbTransaction transaction) : this(cmdText, connection) { this.transaction = transaction; }

        public override string CommandText { get { return commandText; } set { commandText = value ?? ""; } }
        public override int CommandTimeout { get; set; } = 30;
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public override bool DesignTimeVisible { get; set; } = true;
        public override UpdateRowSource UpdatedRowSource { get; set; } = UpdateRowSource.Both;
        public new OleDbConnection Connection { get { return connection; } set { connection = value; } }
        protected override DbConnection DbConnection { get { return connection; } set { connection = (OleDbConnection)value; } }
        public new OleDbTransaction Transaction { get { return transaction; } set { transaction = value; } }
        protected override DbTransaction DbTransaction { get { return transaction; } set { transaction = (OleDbTransaction)value; } }
        public new OleDbParameterCollection Parameters { get { return parameters; } }
        protected override DbParameterCollection DbParameterCollection { get { return parameters; } }

        public new OleDbParameter CreateParameter() { return new OleDbParameter(); }
        protected override DbParameter CreateDbParameter() { return CreateParameter(); }
        public override void Cancel() { }
        public override void Prepare() { }

        public object Clone()
        {
            var c = new OleDbCommand(commandText, connection, transaction) { CommandTimeout = CommandTimeout, CommandType = CommandType, UpdatedRowSource = UpdatedRowSource };
            foreach (OleDbParameter p in parameters) c.parameters.Add((OleDbParameter)p.Clone());
            return c;
        }

        dao.Database Db(string what)
        {
            if (connection == null) throw new InvalidOperationException(what + ": Connection property has not been initialized.");
            connection.CheckOpen(what);
            return connection.Db;
        }

        // The command's SQL with its markers numbered @p0, @p1 ... and the values bound to them.
        string Bound(dao.Database db, out object[] args)
        {
            string sql = CommandType == CommandType.TableDirect ? "SELECT * FROM [" + commandText.Trim('[', ']') + "]" : commandText;
            var t = dao.Jet.Tokenize(sql);
            var vals = new List<object>();
            for (int i = 0; i < t.Count; i++)
            {
                bool at = t[i].T == "@" && i + 1 < t.Count;
                if (at && t[i + 1].T == "@" && i + 2 < t.Count && t[i + 2].Is("IDENTITY"))
                {
                    t[i] = new dao.Jet.Tok(dao.Jet.TK.Word, Identity(db)); t[i + 1] = t[i + 2] = new dao.Jet.Tok(dao.Jet.TK.Space, "");
                    continue;
                }
                if (t[i].T != "?" && !(at && t[i + 1].K == dao.Jet.TK.Word)) continue;
                if (vals.Count >= parameters.Count) throw new OleDbException("No value given for one or more required parameters.", 3061);
                var p = parameters[vals.Count];
                vals.Add(p.Value);
                t[i] = new dao.Jet.Tok(dao.Jet.TK.Word, "@p" + (vals.Count - 1));
                if (at) t[i + 1] = new dao.Jet.Tok(dao.Jet.TK.Space, "");
            }
            args = vals.ToArray();
            return dao.Jet.Join(t);
        }

        // The counter column of the row that the connection's last INSERT added (its rowid).
        string Identity(dao.Database db)
        {
            string table = connection.LastInsertTable;
            if (table != null)
                foreach (var c in db.Rows("PRAGMA table_info('" + table.Replace("'", "''") + "')"))
                {
                    string type = Convert.ToString(c[2]).Trim().ToUpperInvariant();
                    if (type == "COUNTER" || type == "AUTOINCREMENT" || type == "IDENTITY")
                        return "(SELECT [" + c[1] + "] FROM [" + table + "] WHERE rowid = last_insert_rowid())";
                }
            return "last_insert_rowid()";
        }

        public override int ExecuteNonQuery()
        {
            var db = Db("ExecuteNonQuery");
            object[] args;
            string sql = Bound(db, out args);
            try
            {
                int n = db.Run(db.Translate(sql, true), args);
                db.AfterDdl(sql);
                var m = Regex.Match(sql, @"^\s*INSERT\s+INTO\s+(\[[^\]]+\]|[A-Za-z_][\w$]*)\s*(\(|SELECT\b|VALUES\b)", RegexOptions.IgnoreCase);
                if (m.Success) connection.LastInsertTable = dao.Jet.Unbracket(m.Groups[1].Value);
                return n;
            }
            catch (COMException e) { throw OleDbException.From(e); }
        }

        public override object ExecuteScalar()
        {
            using (var r = ExecuteReader())
                return r.Read() && r.FieldCount > 0 ? r.GetValue(0) : null;
        }

        public new OleDbDataReader ExecuteReader() { return ExecuteReader(CommandBehavior.Default); }
        public new OleDbDataReader ExecuteReader(CommandBehavior behavior) { return (OleDbDataReader)ExecuteDbDataReader(behavior); }

        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior)
        {
            var db = Db("ExecuteReader");
            object[] args;
            string sql = dao.Jet.TranslateExpr(Bound(db, out args));
            for (;;)
            {
                var c = db.Cmd(sql, args);
                try { return new OleDbDataReader(c.ExecuteReader(), connection, behavior); }
                catch (SqliteException e)
                {
                    c.Dispose();
                    // Jet takes a name that is no field for a parameter, and describes the columns
                    // without its value: a schema is read with the name as an unset parameter (NULL)
                    Match m = Regex.Match(e.Message, @"no such column: ([\w$]+)");
                    string unset = m.Success ? Regex.Replace(sql, @"(?<![\w\[.])" + Regex.Escape(m.Groups[1].Value) + @"(?![\w\]])", "NULL") : sql;
                    if ((behavior & CommandBehavior.SchemaOnly) == 0 || unset == sql) throw OleDbException.From(dao.Jet.FromSqlite(e, sql));
                    sql = unset;
                }
            }
        }
    }

    public sealed class OleDbParameter : DbParameter, ICloneable
    {
        OleDbType oleDbType = OleDbType.VarWChar;
        bool typeSet;

        public OleDbParameter() { }
        public OleDbParameter(string name, object value) { ParameterName = name; Value = value; }
        public OleDbParameter(string name, OleDbType dataType) { ParameterName = name; OleDbType = dataType; }
        public OleDbParameter(string name, OleDbType dataType, int size) : this(name, dataType) { Size = size; }
        public OleDbParameter(string name, OleDbType dataType, int size, string srcColumn) : this(name, dataType, size) { SourceColumn = srcColumn; }

        public OleDbType OleDbType
        {
            get { return typeSet || Value == null || Value is DBNull ? oleDbType : OleDbTypes.FromJet(dao.Jet.TypeOfValue(Value)); }
            set { oleDbType = value; typeSet = true; }
        }
        public override DbType DbType { get; set; } = DbType.String;
        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public override bool IsNullable { get; set; }
        public override string ParameterName { get; set; } = "";
        public override int Size { get; set; }
        public override string SourceColumn { get; set; } = "";
        public override bool SourceColumnNullMapping { get; set; }
        public override DataRowVersion SourceVersion { get; set; } = DataRowVersion.Current;
        public override object Value { get; set; }
        public override void ResetDbType() { typeSet = false; DbType = DbType.String; }

        public object Clone() { return MemberwiseClone(); }
    }

    public sealed class OleDbParameterCollection : DbParameterCollection
    {
        readonly List<OleDbParameter> items = new List<OleDbParameter>();

        public new OleDbParameter this[int index] { get { return items[index]; } set { items[index] = value; } }
        public new OleDbParameter this[string parameterName] { get { return items[Find(parameterName)]; } set { items[Find(parameterName)] = value; } }

        public OleDbParameter Add(OleDbParameter value) { items.Add(value); return value; }
        public OleDbParameter Add(string name, OleDbType type) { return Add(new OleDbParameter(name, type)); }
        public OleDbParameter Add(string name, OleDbType type, int size) { return Add(new OleDbParameter(name, type, size)); }
        public OleDbParameter Add(string name, OleDbType type, int size, string sourceColumn) { return Add(new OleDbParameter(name, type, size, sourceColumn)); }
        public OleDbParameter AddWithValue(string name, object value) { return Add(new OleDbParameter(name, value)); }

        int Find(string name)
        {
            int i = IndexOf(name);
            if (i < 0) throw new IndexOutOfRangeException("An OleDbParameter with ParameterName '" + name + "' is not contained by this OleDbParameterCollection.");
            return i;
        }

        public override int Count { get { return items.Count; } }
        public override object SyncRoot { get { return ((ICollection)items).SyncRoot; } }
        public override bool IsFixedSize { get { return false; } }
        public override bool IsReadOnly { get { return false; } }
        public override bool IsSynchronized { get { return false; } }
        public override int Add(object value) { items.Add((OleDbParameter)value); return items.Count - 1; }
        public override void AddRange(Array values) { foreach (OleDbParameter p in values) items.Add(p); }
        public override void Clear() { items.Clear(); }
        public override bool Contains(object value) { return items.Contains(value as OleDbParameter); }
        public override bool Contains(string value) { return IndexOf(value) >= 0; }
        public override void CopyTo(Array array, int index) { ((ICollection)items).CopyTo(array, index); }
        public override IEnumerator GetEnumerator() { return items.GetEnumerator(); }
        protected override DbParameter GetParameter(int index) { return items[index]; }
        protected override DbParameter GetParameter(string parameterName) { return this[parameterName]; }
        public override int IndexOf(object value) { return items.IndexOf(value as OleDbParameter); }
        public override int IndexOf(string parameterName) { return items.FindIndex(p => string.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase)); }
        public override void Insert(int index, object value) { items.Insert(index, (OleDbParameter)value); }
        public override void Remove(object value) { items.Remove((OleDbParameter)value); }
        public override void RemoveAt(int index) { items.RemoveAt(index); }
        public override void RemoveAt(string parameterName) { items.RemoveAt(Find(parameterName)); }
        protected override void SetParameter(int index, DbParameter value) { items[index] = (OleDbParameter)value; }
        protected override void SetParameter(string parameterName, DbParameter value) { items[Find(parameterName)] = (OleDbParameter)value; }
    }

    // OLE DB's type codes (DBTYPE_) that the parts name, with the ones Jet's column types report.
    public enum OleDbType
    {
        SmallInt = 2, Integer = 3, Single = 4, Double = 5, Currency = 6, Date = 7, BSTR = 8, Boolean = 11,
        TinyInt = 16, UnsignedTinyInt = 17, UnsignedInt = 19, BigInt = 20, UnsignedBigInt = 21, Guid = 72,
        Binary = 128, Char = 129, WChar = 130, Numeric = 131, VarChar = 200, VarWChar = 202
    }

    static class OleDbTypes
    {
        // The OLE DB type of a Jet column type, as Jet reports it (text and memo as WChar).
        internal static OleDbType FromJet(dao.DataTypeEnum t)
        {
            switch (t)
            {
                case dao.DataTypeEnum.dbBoolean: return OleDbType.Boolean;
                case dao.DataTypeEnum.dbByte: return OleDbType.UnsignedTinyInt;
                case dao.DataTypeEnum.dbInteger: return OleDbType.SmallInt;
                case dao.DataTypeEnum.dbLong: return OleDbType.Integer;
                case dao.DataTypeEnum.dbBigInt: return OleDbType.BigInt;
                case dao.DataTypeEnum.dbSingle: return OleDbType.Single;
                case dao.DataTypeEnum.dbDouble: case dao.DataTypeEnum.dbFloat: return OleDbType.Double;
                case dao.DataTypeEnum.dbCurrency: return OleDbType.Currency;
                case dao.DataTypeEnum.dbDecimal: case dao.DataTypeEnum.dbNumeric: return OleDbType.Numeric;
                case dao.DataTypeEnum.dbDate: case dao.DataTypeEnum.dbTime: case dao.DataTypeEnum.dbTimeStamp: return OleDbType.Date;
                case dao.DataTypeEnum.dbGUID: return OleDbType.Guid;
                case dao.DataTypeEnum.dbBinary: case dao.DataTypeEnum.dbVarBinary: case dao.DataTypeEnum.dbLongBinary: return OleDbType.Binary;
            }
            return OleDbType.WChar;
        }

        // The .NET type of a Jet column's values.
        internal static Type ClrType(dao.DataTypeEnum t)
        {
            switch (t)
            {
                case dao.DataTypeEnum.dbBoolean: return typeof(bool);
                case dao.DataTypeEnum.dbByte: return typeof(byte);
                case dao.DataTypeEnum.dbInteger: return typeof(short);
                case dao.DataTypeEnum.dbLong: return typeof(int);
                case dao.DataTypeEnum.dbBigInt: return typeof(long);
                case dao.DataTypeEnum.dbSingle: return typeof(float);
                case dao.DataTypeEnum.dbDouble: case dao.DataTypeEnum.dbFloat: return typeof(double);
                case dao.DataTypeEnum.dbCurrency: case dao.DataTypeEnum.dbDecimal: case dao.DataTypeEnum.dbNumeric: return typeof(decimal);
                case dao.DataTypeEnum.dbDate: case dao.DataTypeEnum.dbTime: case dao.DataTypeEnum.dbTimeStamp: return typeof(DateTime);
                case dao.DataTypeEnum.dbGUID: return typeof(Guid);
                case dao.DataTypeEnum.dbBinary: case dao.DataTypeEnum.dbVarBinary: case dao.DataTypeEnum.dbLongBinary: return typeof(byte[]);
            }
            return typeof(string);
        }
    }
}
