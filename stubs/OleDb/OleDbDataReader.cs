// Stand-in for the Jet OLE DB provider behind System.Data.OleDb, written for this project: a reader
// over the rows SQLite returns, each value made into the .NET type of its Jet column type (as the DAO
// stand-in reads it: Yes/No as Boolean, dates as Date, Long as Int32 ...). The rows are read when
// the reader opens and SQLite's statement is closed then, so that, as under Jet, a connection may
// write to the file while another one still reads it.
using System.Collections;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
    public sealed class OleDbDataReader : DbDataReader
    {
        readonly Collections.Generic.List<object[]> rows = new Collections.Generic.List<object[]>();
        readonly string[] names;
        readonly DataTable schema;
        readonly int recordsAffected;
        int row = -1;
        readonly OleDbConnection connection;
        readonly CommandBehavior behavior;
        readonly dao.DataTypeEnum?[] types;
        readonly bool[] counters;
        bool closed;

        internal OleDbDataReader(SqliteDataReader r, OleDbConnection connection, CommandBehavior behavior)
        {
            this.connection = connection;
            this.behavior = behavior;
            types = new dao.DataTypeEnum?[r.FieldCount];
            counters = new bool[r.FieldCount];
            for (int i = 0; i < types.Length; i++)
            {
                int size;
                string decl = r.GetDataTypeName(i) ?? "";
                types[i] = dao.Jet.TypeFromDecl(decl, out size);
                counters[i] = Text.RegularExpressions.Regex.IsMatch(decl, @"^\s*(COUNTER|AUTOINCREMENT|IDENTITY)\b", Text.RegularExpressions.RegexOptions.IgnoreCase);
            }
            names = new string[types.Length];
            for (int i = 0; i < names.Length; i++) names[i] = r.GetName(i);
            schema = r.GetSchemaTable();
            while ((behavior & CommandBehavior.SchemaOnly) == 0 && r.Read())
            {
                var values = new object[types.Length];
                for (int i = 0; i < values.Length; i++) values[i] = dao.Jet.ReadRaw(r, i);
                rows.Add(values);
            }
            recordsAffected = r.RecordsAffected;
            r.Close();
        }

        public override int FieldCount { get { return types.Length; } }
        public override int Depth { get { return 0; } }
        public override bool HasRows { get { return rows.Count > 0; } }
        public override bool IsClosed { get { return closed; } }
        public override int RecordsAffected { get { return recordsAffected; } }

        public override bool Read() { return !closed && ++row < rows.Count; }
        public override bool NextResult() { return false; }

        public override void Close()
        {
            if (closed) return;
            closed = true;
            if ((behavior & CommandBehavior.CloseConnection) != 0) connection.Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Close();
            base.Dispose(disposing);
        }

        public override string GetName(int i) { return names[i]; }

        public override int GetOrdinal(string name)
        {
            for (int i = 0; i < types.Length; i++) if (names[i] == name) return i;
            for (int i = 0; i < types.Length; i++) if (string.Equals(names[i], name, StringComparison.OrdinalIgnoreCase)) return i;
            throw new IndexOutOfRangeException(name);
        }

        public override string GetDataTypeName(int i) { return OleDbTypes.FromJet(types[i] ?? dao.DataTypeEnum.dbText).ToString(); }

        // An expression column (no declared type) gives what its values are.
        public override Type GetFieldType(int i) { return types[i].HasValue ? OleDbTypes.ClrType(types[i].Value) : typeof(object); }

        public override object GetValue(int i)
        {
            if (row < 0 || row >= rows.Count) throw new InvalidOperationException("No current row");
            object v = rows[row][i];
            try { return types[i].HasValue ? dao.Jet.Coerce(types[i].Value, v) : dao.Jet.Infer(v); }
            catch (Runtime.InteropServices.COMException e) { throw new InvalidCastException(e.Message, e); }
        }

        public override int GetValues(object[] values)
        {
            int n = Math.Min(values.Length, types.Length);
            for (int i = 0; i < n; i++) values[i] = GetValue(i);
            return n;
        }

        public override object this[int i] { get { return GetValue(i); } }
        public override object this[string name] { get { return GetValue(GetOrdinal(name)); } }
        public override bool IsDBNull(int i) { return GetValue(i) is DBNull; }

        public override bool GetBoolean(int i) { return Convert.ToBoolean(GetValue(i)); }
        public override byte GetByte(int i) { return Convert.ToByte(GetValue(i)); }
        public override char GetChar(int i) { return Convert.ToChar(GetValue(i)); }
        public override DateTime GetDateTime(int i) { return Convert.ToDateTime(GetValue(i)); }
        public override decimal GetDecimal(int i) { return Convert.ToDecimal(GetValue(i)); }
        public override double GetDouble(int i) { return Convert.ToDouble(GetValue(i)); }
        public override float GetFloat(int i) { return Convert.ToSingle(GetValue(i)); }
        public override Guid GetGuid(int i) { var v = GetValue(i); return v is Guid ? (Guid)v : new Guid(Convert.ToString(v)); }
        public override short GetInt16(int i) { return Convert.ToInt16(GetValue(i)); }
        public override int GetInt32(int i) { return Convert.ToInt32(GetValue(i)); }
        public override long GetInt64(int i) { return Convert.ToInt64(GetValue(i)); }
        public override string GetString(int i) { return (string)GetValue(i); }

        public override long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferOffset, int length)
        {
            var b = (byte[])dao.Jet.Coerce(dao.DataTypeEnum.dbLongBinary, GetValue(i));
            if (buffer == null) return b.Length;
            int n = (int)Math.Max(0, Math.Min(length, b.Length - fieldOffset));
            if (n > 0) Array.Copy(b, fieldOffset, buffer, bufferOffset, n);
            return n;
        }

        public override long GetChars(int i, long fieldOffset, char[] buffer, int bufferOffset, int length)
        {
            string s = Convert.ToString(GetValue(i));
            if (buffer == null) return s.Length;
            int n = (int)Math.Max(0, Math.Min(length, s.Length - fieldOffset));
            if (n > 0) s.CopyTo((int)fieldOffset, buffer, bufferOffset, n);
            return n;
        }

        public override IEnumerator GetEnumerator() { return new DbEnumerator(this, (behavior & CommandBehavior.CloseConnection) != 0); }

        // SQLite's description of the columns, with the types, sizes and counters of Jet.
        public override DataTable GetSchemaTable()
        {
            var s = schema;
            for (int i = 0; i < s.Rows.Count && i < types.Length; i++)
            {
                var row = s.Rows[i];
                var t = types[i] ?? dao.DataTypeEnum.dbText;
                row[SchemaTableColumn.DataType] = GetFieldType(i);
                row[SchemaTableColumn.ProviderType] = (int)OleDbTypes.FromJet(t);
                row["IsLong"] = t == dao.DataTypeEnum.dbMemo || t == dao.DataTypeEnum.dbLongBinary;
                if (counters[i]) row["IsAutoIncrement"] = true;
            }
            s.AcceptChanges();
            return s;
        }
    }
}
