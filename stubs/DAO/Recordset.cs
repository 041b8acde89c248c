// Stand-in for Microsoft DAO, written for this project: a Recordset over rows that SQLite
// returns. The rows are read when the Recordset opens (and again on Requery or when a Seek meets
// a row added since); AddNew/Edit/Update/Delete write through at once to the table, found by its
// SQLite rowid. A Recordset on one table (a table name, or SELECT ... FROM one table) can be
// updated; one over a join or an aggregate is read-only.
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace dao
{
    public class Recordset : IDisposable
    {
        internal sealed class Row { public long Id; public object[] V; public bool Deleted; }

        readonly Database db;
        string loadSql;
        object[] loadArgs;
        internal string BaseTable;
        bool hasRowid, tableType, readOnly, appendOnly;
        Fields fields;
        List<Row> rows = new List<Row>();
        readonly Dictionary<long, int> byId = new Dictionary<long, int>();
        int pos, visible;
        EditModeEnum editMode;
        object[] buf;
        bool[] dirty;
        string index;
        List<string> indexCols;
        object lastModified;

        Recordset(Database db) { this.db = db; }

        internal static Recordset ForTable(Database db, string table, int type, int opts)
        {
            var rs = new Recordset(db);
            rs.BaseTable = table;
            rs.hasRowid = true;
            rs.tableType = type == (int)RecordsetTypeEnum.dbOpenTable;
            rs.loadSql = "SELECT rowid AS [__dao_rowid], * FROM " + Jet.Q(table);
            rs.SetMode(type, opts);
            rs.Load();
            return rs;
        }

        // sql is Jet SQL; args are the values of @p0, @p1 ... (QueryDef parameters).
        internal static Recordset ForSql(Database db, string sql, object[] args, int type, int opts)
        {
            var rs = new Recordset(db);
            string s = Jet.TranslateExpr(sql);
            rs.loadArgs = args;
            rs.loadSql = s;
            var m = Regex.Match(s, @"^SELECT\s+(?!DISTINCT\b)(?<cols>.+?)\s+FROM\s+(?<t>\[[^\]]+\]|[A-Za-z_][\w$]*)(?:\s+(?:AS\s+)?(?<a>(?!WHERE\b|ORDER\b|LIMIT\b|GROUP\b|INNER\b|LEFT\b|RIGHT\b|JOIN\b|UNION\b)[A-Za-z_]\w*))?\s*(?<rest>(?:WHERE|ORDER|LIMIT)\b.*)?$",
                                RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (m.Success && !Regex.IsMatch(s, @"\b(JOIN|UNION|HAVING)\b|\bGROUP\s+BY\b", RegexOptions.IgnoreCase)
                && !Regex.IsMatch(m.Groups["cols"].Value, @"\b(COUNT|SUM|MAX|MIN|AVG|FIRST|LAST|STDEV|VAR)\s*\(", RegexOptions.IgnoreCase)
                && db.IsTable(Jet.Unbracket(m.Groups["t"].Value)))
            {
                rs.BaseTable = Jet.Unbracket(m.Groups["t"].Value);
                rs.hasRowid = true;
                string qual = m.Groups["a"].Success ? m.Groups["a"].Value : m.Groups["t"].Value;
                int at = m.Groups["cols"].Index;
                rs.loadSql = s.Substring(0, at) + qual + ".rowid AS [__dao_rowid], " + s.Substring(at);
            }
            rs.SetMode(type, opts);
            rs.Load();
            return rs;
        }

        void SetMode(int type, int opts)
        {
            readOnly = BaseTable == null || type == (int)RecordsetTypeEnum.dbOpenSnapshot || type == (int)RecordsetTypeEnum.dbOpenForwardOnly
                       || (opts & (int)RecordsetOptionEnum.dbReadOnly) != 0 || !db.Updatable;
            appendOnly = (opts & (int)RecordsetOptionEnum.dbAppendOnly) != 0;
        }

        void Load()
        {
            long? cur = pos >= 0 && pos < rows.Count ? (long?)rows[pos].Id : null;
            rows = new List<Row>();
            byId.Clear();
            string sql = loadSql;
            if (tableType) sql += indexCols == null ? " ORDER BY rowid" : " ORDER BY " + string.Join(", ", indexCols.ConvertAll(Jet.Q)) + ", rowid";
            using (var c = db.Cmd(sql, loadArgs))
            {
                try
                {
                    using (var r = c.ExecuteReader())
                    {
                        int off = hasRowid ? 1 : 0;
                        if (fields == null)
                        {
                            var list = new List<Field>();
                            for (int i = off; i < r.FieldCount; i++)
                            {
                                int size;
                                var t = Jet.TypeFromDecl(r.GetDataTypeName(i), out size);
                                list.Add(new Field(r.GetName(i), t, size) { Rs = this, Ordinal = i - off });
                            }
                            fields = new Fields(list, null);
                        }
                        while (!appendOnly && r.Read())
                        {
                            var v = new object[fields.Count];
                            for (int i = 0; i < v.Length; i++) v[i] = fields.At(i).FromDb(Jet.ReadRaw(r, i + off));
                            long id = hasRowid ? Convert.ToInt64(r.GetValue(0)) : rows.Count;
                            byId[id] = rows.Count;
                            rows.Add(new Row { Id = id, V = v });
                        }
                    }
                }
                catch (SqliteException e) { throw Jet.FromSqlite(e, sql); }
            }
            for (int i = 0; i < fields.Count; i++)
                if (!fields.At(i).TypeKnown)
                    foreach (var row in rows) if (!(row.V[i] is DBNull)) { fields.At(i).Infer(row.V[i]); break; }
            visible = rows.Count;
            int p;
            pos = cur.HasValue && byId.TryGetValue(cur.Value, out p) ? p : 0;
        }

        // ---- state --------------------------------------------------------------------------

        public Fields Fields { get { return fields; } }
        public Field this[object Item] { get { return fields[Item]; } }
        public bool EOF { get { return visible == 0 || pos >= rows.Count; } }
        public bool BOF { get { return visible == 0 || pos < 0; } }
        public bool NoMatch { get; private set; }
        public int RecordCount { get { return visible; } }
        public bool Updatable { get { return !readOnly; } }
        public short EditMode { get { return (short)editMode; } }
        public object LastModified { get { return lastModified; } }

        public int AbsolutePosition
        {
            get
            {
                if (EOF || BOF) return -1;
                int n = 0;
                for (int i = 0; i < pos; i++) if (!rows[i].Deleted) n++;
                return n;
            }
            set
            {
                int n = -1;
                for (int i = 0; i < rows.Count; i++)
                    if (!rows[i].Deleted && ++n == value) { pos = i; return; }
                throw Jet.Error(3001, "Invalid argument.");
            }
        }

        public object Bookmark
        {
            get { Cur(); return BitConverter.GetBytes(pos); }
            set
            {
                int p = BitConverter.ToInt32((byte[])value, 0);
                if (p < 0 || p >= rows.Count) throw Jet.Error(3159, "Not a valid bookmark.");
                if (rows[p].Deleted) throw Jet.Error(3167, "Record is deleted.");
                pos = p;
                CancelUpdate();
            }
        }

        Row Cur()
        {
            if (EOF || BOF) throw Jet.NoCurrentRecord();
            var r = rows[pos];
            if (r.Deleted) throw Jet.Error(3167, "Record is deleted.");
            return r;
        }

        internal object GetValue(int i) { return editMode != EditModeEnum.dbEditNone ? buf[i] : Cur().V[i]; }

        // Whether field i was set since AddNew or Edit (a first AppendChunk replaces, later ones append)
        internal bool Dirty(int i) { return editMode != EditModeEnum.dbEditNone && dirty[i]; }

        internal void SetValue(int i, object v)
        {
            if (editMode == EditModeEnum.dbEditNone) throw Jet.Error(3020, "Update or CancelUpdate without AddNew or Edit.");
            buf[i] = fields.At(i).Coerce(v);
            dirty[i] = true;
        }

        // ---- moving -------------------------------------------------------------------------

        int NextVisible(int from) { for (int i = Math.Max(0, from); i < rows.Count; i++) if (!rows[i].Deleted) return i; return rows.Count; }
        int PrevVisible(int from) { for (int i = Math.Min(rows.Count - 1, from); i >= 0; i--) if (!rows[i].Deleted) return i; return -1; }

        public void MoveFirst() { CancelUpdate(); if (visible == 0) throw Jet.NoCurrentRecord(); pos = NextVisible(0); }
        public void MoveLast(int Options = 0) { CancelUpdate(); if (visible == 0) throw Jet.NoCurrentRecord(); pos = PrevVisible(rows.Count - 1); }
        // From a record just deleted, the last one left, it moves on to EOF as DAO does
        public void MoveNext() { CancelUpdate(); if (pos >= rows.Count || (visible == 0 && pos < 0)) throw Jet.NoCurrentRecord(); pos = NextVisible(pos + 1); }
        public void MovePrevious() { CancelUpdate(); if (BOF) throw Jet.NoCurrentRecord(); pos = PrevVisible(pos - 1); }

        public void Move(int Rows, object StartBookmark = null)
        {
            if (StartBookmark != null) Bookmark = StartBookmark;
            for (int i = 0; i < Rows; i++) MoveNext();
            for (int i = 0; i > Rows; i--) MovePrevious();
        }

        public void Requery(object NewQueryDef = null)
        {
            CancelUpdate();
            pos = -1;
            Load();
            pos = NextVisible(0);
        }

        // ---- editing ------------------------------------------------------------------------

        void CheckUpdatable()
        {
            if (readOnly) throw Jet.Error(3027, "Cannot update. Database or object is read-only.");
        }

        public void AddNew()
        {
            CheckUpdatable();
            buf = new object[fields.Count];
            for (int i = 0; i < buf.Length; i++) buf[i] = DBNull.Value;
            dirty = new bool[fields.Count];
            editMode = EditModeEnum.dbEditAdd;
        }

        public void Edit()
        {
            CheckUpdatable();
            var r = Cur();
            buf = (object[])r.V.Clone();
            dirty = new bool[fields.Count];
            editMode = EditModeEnum.dbEditInProgress;
        }

        public void CancelUpdate()
        {
            editMode = EditModeEnum.dbEditNone;
            buf = null;
            dirty = null;
        }

        public void Update(int UpdateType = (int)UpdateTypeEnum.dbUpdateRegular, bool Force = false)
        {
            if (editMode == EditModeEnum.dbEditNone) throw Jet.Error(3020, "Update or CancelUpdate without AddNew or Edit.");
            var cols = new List<string>();
            var vals = new List<object>();
            for (int i = 0; i < buf.Length; i++)
                if (dirty[i]) { cols.Add(Jet.Q(fields.At(i).Name)); vals.Add(buf[i]); }
            string t = Jet.Q(BaseTable);
            if (editMode == EditModeEnum.dbEditAdd)
            {
                var ps = new List<string>();
                for (int i = 0; i < cols.Count; i++) ps.Add("@p" + i);
                db.Exec(cols.Count == 0 ? "INSERT INTO " + t + " DEFAULT VALUES"
                                        : "INSERT INTO " + t + " (" + string.Join(", ", cols) + ") VALUES (" + string.Join(", ", ps) + ")", vals.ToArray());
                long id = Convert.ToInt64(db.Scalar("SELECT last_insert_rowid()"));
                bool atEnd = pos >= rows.Count;
                byId[id] = rows.Count;
                rows.Add(new Row { Id = id, V = ReadBack(id) });
                visible++;
                if (atEnd) pos = rows.Count;
                lastModified = BitConverter.GetBytes(rows.Count - 1);
            }
            else
            {
                var r = Cur();
                if (cols.Count > 0)
                {
                    var sets = new List<string>();
                    for (int i = 0; i < cols.Count; i++) sets.Add(cols[i] + " = @p" + i);
                    vals.Add(r.Id);
                    db.Exec("UPDATE " + t + " SET " + string.Join(", ", sets) + " WHERE rowid = @p" + cols.Count, vals.ToArray());
                }
                r.V = buf;
                lastModified = BitConverter.GetBytes(pos);
            }
            CancelUpdate();
        }

        // The stored row, so defaults and COUNTER values show; fields that are no column of the
        // table keep what was set.
        object[] ReadBack(long id)
        {
            var v = (object[])buf.Clone();
            using (var c = db.Cmd("SELECT * FROM " + Jet.Q(BaseTable) + " WHERE rowid = @p0", new object[] { id }))
            using (var r = c.ExecuteReader())
                if (r.Read())
                    for (int j = 0; j < r.FieldCount; j++)
                    {
                        int i = fields.IndexOf(r.GetName(j));
                        if (i >= 0) v[i] = fields.At(i).FromDb(Jet.ReadRaw(r, j));
                    }
            return v;
        }

        public void Delete()
        {
            CheckUpdatable();
            var r = Cur();
            db.Exec("DELETE FROM " + Jet.Q(BaseTable) + " WHERE rowid = @p0", r.Id);
            r.Deleted = true;
            visible--;
            CancelUpdate();
        }

        // ---- Seek and Find ------------------------------------------------------------------

        public string Index
        {
            get { return index; }
            set
            {
                if (BaseTable == null) throw Jet.Error(3251, "Operation is not supported for this type of object.");
                var cols = db.IndexColumns(BaseTable, value);
                if (cols == null) throw Jet.Error(3800, "'" + value + "' is not an index in this table.");
                index = value;
                indexCols = cols;
                CancelUpdate();
                pos = -1;
                Load();
                pos = NextVisible(0);
            }
        }

        // Comparison is "=", ">=", ">", "<=" or "<"; the keys go with the columns of Index in turn.
        public void Seek(string Comparison, params object[] Keys)
        {
            if (BaseTable == null) throw Jet.Error(3251, "Operation is not supported for this type of object.");
            CancelUpdate();
            var cols = indexCols ?? db.PrimaryKeyColumns(BaseTable);
            if (cols.Count == 0) throw Jet.Error(3019, "Operation invalid without a current index.");
            int k = Math.Min(Keys.Length, cols.Count);
            string cmp = (Comparison ?? "=").Trim();
            bool down = cmp == "<" || cmp == "<=";
            var lhs = new List<string>();
            var rhs = new List<string>();
            var order = new List<string>();
            for (int i = 0; i < cols.Count; i++)
            {
                order.Add(Jet.Q(cols[i]) + (down ? " DESC" : ""));
                if (i < k) { lhs.Add(Jet.Q(cols[i])); rhs.Add("@p" + i); }
            }
            string where;
            if (cmp == "=")
            {
                var eq = new List<string>();
                for (int i = 0; i < k; i++) eq.Add(lhs[i] + " = " + rhs[i]);
                where = string.Join(" AND ", eq);
            }
            else if (k == 1) where = lhs[0] + " " + cmp + " " + rhs[0];
            else where = "(" + string.Join(", ", lhs) + ") " + cmp + " (" + string.Join(", ", rhs) + ")";
            var keys = new object[k];
            Array.Copy(Keys, keys, k);
            var id = db.Scalar("SELECT rowid FROM " + Jet.Q(BaseTable) + " WHERE " + where + " ORDER BY " + string.Join(", ", order)
                               + ", rowid" + (down ? " DESC" : "") + " LIMIT 1", keys);
            Locate(id is DBNull ? (long?)null : Convert.ToInt64(id));
        }

        void Locate(long? id)
        {
            int p;
            if (id.HasValue && !byId.ContainsKey(id.Value)) Load(); // a row added since the Recordset was read
            if (id.HasValue && byId.TryGetValue(id.Value, out p) && !rows[p].Deleted) { pos = p; NoMatch = false; }
            else NoMatch = true;
        }

        public void FindFirst(string Criteria) { Find(Criteria, 0, 1); }
        public void FindNext(string Criteria) { Find(Criteria, pos + 1, 1); }
        public void FindLast(string Criteria) { Find(Criteria, rows.Count - 1, -1); }
        public void FindPrevious(string Criteria) { Find(Criteria, pos - 1, -1); }

        // Criteria is a Jet WHERE clause without the WHERE. On no match the current record stays.
        void Find(string criteria, int from, int step)
        {
            CancelUpdate();
            string crit = Jet.TranslateExpr(criteria);
            HashSet<long> hits = null;
            if (BaseTable != null && hasRowid)
            {
                hits = new HashSet<long>();
                foreach (var r in db.Rows("SELECT rowid FROM " + Jet.Q(BaseTable) + " WHERE " + crit)) hits.Add(Convert.ToInt64(r[0]));
            }
            for (int i = from; i >= 0 && i < rows.Count; i += step)
            {
                if (rows[i].Deleted) continue;
                if (hits != null ? hits.Contains(rows[i].Id) : RowMatches(rows[i], crit)) { pos = i; NoMatch = false; return; }
            }
            NoMatch = true;
        }

        // For a read-only Recordset over a join or an expression: the criteria are tried on the
        // values of one row.
        bool RowMatches(Row row, string crit)
        {
            var cols = new List<string>();
            for (int i = 0; i < fields.Count; i++) cols.Add("@p" + i + " AS " + Jet.Q(fields.At(i).Name));
            var v = db.Scalar("SELECT count(*) FROM (SELECT " + string.Join(", ", cols) + ") WHERE " + crit, row.V);
            return Convert.ToInt64(v) > 0;
        }

        public void Close()
        {
            CancelUpdate();
            rows = new List<Row>();
            byId.Clear();
            visible = 0;
        }

        public void Dispose() { Close(); }
    }
}
