// Stand-in for Microsoft DAO, written for this project: a Database is one SQLite file, opened
// through Mono.Data.Sqlite. Jet SQL sent to Execute and OpenRecordset is rewritten for SQLite
// (see Jet.cs and Translate below); stored queries and table dates that Jet keeps in the file are
// kept in two tables of the file, _DAO_QueryDefs and _DAO_TableInfo, that TableDefs does not list.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace dao
{
    public class Database : IDisposable
    {
        internal SqliteConnection Conn;
        readonly string name;
        internal readonly string FilePath;
        readonly bool readOnly;
        internal int SchemaVersion;
        TableDefs tableDefs;
        QueryDefs queryDefs;
        int linkCount;

        internal sealed class Link { public string Alias, Connect, Source; }
        internal readonly Dictionary<string, Link> Links = new Dictionary<string, Link>(StringComparer.OrdinalIgnoreCase);

        static Database() { JetFunctions.Register(); }

        internal Database(string name, string path, bool readOnly)
        {
            this.name = name;
            FilePath = path;
            this.readOnly = readOnly;
            var csb = new SqliteConnectionStringBuilder { DataSource = path, Version = 3 };
            if (readOnly) csb["Read Only"] = true;
            Conn = new SqliteConnection(csb.ConnectionString);
            try { Conn.Open(); }
            catch (SqliteException e) { throw Jet.FromSqlite(e, null); }
            Exec("PRAGMA busy_timeout=10000");
            Exec("PRAGMA synchronous=OFF");
        }

        public string Name { get { return name; } }
        public int RecordsAffected { get; private set; }
        public bool Updatable { get { return !readOnly; } }
        public TableDefs TableDefs { get { return tableDefs ?? (tableDefs = new TableDefs(this)); } }
        public QueryDefs QueryDefs { get { return queryDefs ?? (queryDefs = new QueryDefs(this)); } }

        // Options: RecordsetOptionEnum. Without dbFailOnError Jet skips the rows that break a key or
        // a NOT NULL rule and goes on without an error, so INSERT and UPDATE run as OR IGNORE.
        public void Execute(string Query, object Options = null)
        {
            bool fail = (Jet.OptInt(Options) & (int)RecordsetOptionEnum.dbFailOnError) != 0;
            RecordsAffected = Run(Translate(Query, fail), null);
            AfterDdl(Query);
        }

        public Recordset OpenRecordset(string Name, object Type = null, object Options = null, object LockEdit = null)
        {
            int type = Jet.OptInt(Type), opts = Jet.OptInt(Options);
            string n = (Name ?? "").Trim();
            if (!LooksLikeSql(n))
            {
                string t = Jet.Unbracket(n);
                if (IsTable(t)) return Recordset.ForTable(this, t, type == 0 ? (int)RecordsetTypeEnum.dbOpenTable : type, opts);
                if (Links.ContainsKey(t))
                    return Recordset.ForSql(this, "SELECT * FROM " + Jet.Q(t), null, type == 0 || type == (int)RecordsetTypeEnum.dbOpenTable ? (int)RecordsetTypeEnum.dbOpenDynaset : type, opts | (int)RecordsetOptionEnum.dbReadOnly);
                var q = QueryDefs.Find(t);
                if (q != null) return q.OpenRecordset(type == 0 ? null : (object)type, Options);
                throw Jet.Error(3078, "The database engine cannot find the input table or query '" + Name + "'.");
            }
            if (type == (int)RecordsetTypeEnum.dbOpenTable) throw Jet.Error(3219, "Invalid operation: a table-type Recordset needs a table name.");
            return Recordset.ForSql(this, n, null, type == 0 ? (int)RecordsetTypeEnum.dbOpenDynaset : type, opts);
        }

        public TableDef CreateTableDef(object Name = null, object Attributes = null, object SourceTableName = null, object Connect = null)
        {
            var t = new TableDef(this, Name == null ? "" : Convert.ToString(Name), false);
            if (SourceTableName != null && !(SourceTableName is System.Reflection.Missing)) t.SourceTableName = Convert.ToString(SourceTableName);
            if (Connect != null && !(Connect is System.Reflection.Missing)) t.Connect = Convert.ToString(Connect);
            return t;
        }

        // A named QueryDef is stored in the database at once, as in DAO.
        public QueryDef CreateQueryDef(object Name = null, object SQLText = null)
        {
            string n = Name == null || Name is System.Reflection.Missing ? "" : Convert.ToString(Name);
            var q = new QueryDef(this, n, SQLText == null || SQLText is System.Reflection.Missing ? "" : Convert.ToString(SQLText), false);
            if (n.Length > 0) QueryDefs.Append(q);
            return q;
        }

        public void Close()
        {
            if (Conn == null) return;
            Conn.Close();
            Conn.Dispose();
            Conn = null;
        }

        public void Dispose() { Close(); }

        // ---- running SQL --------------------------------------------------------------------

        internal SqliteCommand Cmd(string sql, IList<object> args)
        {
            if (Conn == null) throw Jet.Error(3420, "Object invalid or no longer set (the Database is closed).");
            var c = Conn.CreateCommand();
            c.CommandText = sql;
            if (args != null)
                for (int i = 0; i < args.Count; i++)
                    if (Regex.IsMatch(sql, "@p" + i + @"\b")) c.Parameters.AddWithValue("@p" + i, Jet.ToDb(args[i]));
            return c;
        }

        internal int Exec(string sql, params object[] args)
        {
            using (var c = Cmd(sql, args))
            {
                try { return c.ExecuteNonQuery(); }
                catch (SqliteException e) { throw Jet.FromSqlite(e, sql); }
            }
        }

        internal object Scalar(string sql, params object[] args)
        {
            using (var c = Cmd(sql, args))
            {
                try { var v = c.ExecuteScalar(); return v ?? DBNull.Value; }
                catch (SqliteException e) { throw Jet.FromSqlite(e, sql); }
            }
        }

        internal List<object[]> Rows(string sql, params object[] args)
        {
            var list = new List<object[]>();
            using (var c = Cmd(sql, args))
            {
                try
                {
                    using (var r = c.ExecuteReader())
                        while (r.Read())
                        {
                            var v = new object[r.FieldCount];
                            for (int i = 0; i < v.Length; i++) v[i] = Jet.ReadRaw(r, i);
                            list.Add(v);
                        }
                }
                catch (SqliteException e) { throw Jet.FromSqlite(e, sql); }
            }
            return list;
        }

        // Runs translated statements; returns the rows changed by the INSERT/UPDATE/DELETE among them.
        internal int Run(List<string> stmts, IList<object> args)
        {
            int affected = 0;
            for (int i = 0; i < stmts.Count; i++)
            {
                try
                {
                    int n;
                    using (var c = Cmd(stmts[i], args))
                    {
                        try { n = c.ExecuteNonQuery(); }
                        catch (SqliteException e) { throw Jet.FromSqlite(e, stmts[i]); }
                    }
                    if (Regex.IsMatch(stmts[i], @"^\s*(INSERT|UPDATE|DELETE|REPLACE)\b", RegexOptions.IgnoreCase)) affected = n;
                }
                catch
                {
                    for (int j = i + 1; j < stmts.Count; j++)
                        if (stmts[j].StartsWith("DETACH", StringComparison.OrdinalIgnoreCase)) try { Exec(stmts[j]); } catch (System.Runtime.InteropServices.COMException) { }
                    throw;
                }
            }
            return affected;
        }

        // ---- schema -------------------------------------------------------------------------

        internal static bool Hidden(string n)
        {
            return n.StartsWith("sqlite_", StringComparison.OrdinalIgnoreCase) || n.StartsWith("_DAO_", StringComparison.OrdinalIgnoreCase);
        }

        internal bool IsTable(string t)
        {
            return !Hidden(t) && Convert.ToInt64(Scalar("SELECT count(*) FROM sqlite_master WHERE type='table' AND name=@p0 COLLATE NOCASE", t)) > 0;
        }

        internal List<string> TableNames()
        {
            var l = new List<string>();
            foreach (var r in Rows("SELECT name FROM sqlite_master WHERE type='table' ORDER BY name"))
                if (!Hidden((string)r[0])) l.Add((string)r[0]);
            l.AddRange(Links.Keys);
            return l;
        }

        static string Lit(string s) { return "'" + s.Replace("'", "''") + "'"; }

        // Index rows of a table: name, unique, origin ("pk" for the primary key).
        internal List<object[]> IndexList(string table) { return Rows("PRAGMA index_list(" + Lit(table) + ")"); }

        internal List<string> IndexColumnsOf(string sqliteIndex)
        {
            var cols = new List<string>();
            foreach (var r in Rows("PRAGMA index_info(" + Lit(sqliteIndex) + ")")) cols.Add(Convert.ToString(r[2]));
            return cols;
        }

        internal List<string> PrimaryKeyColumns(string table)
        {
            var pk = new SortedList<long, string>();
            foreach (var r in Rows("PRAGMA table_info(" + Lit(table) + ")"))
                if (Convert.ToInt64(r[5]) > 0) pk.Add(Convert.ToInt64(r[5]), Convert.ToString(r[1]));
            return new List<string>(pk.Values);
        }

        // The SQLite index that Jet's index name stands for on this table ("PrimaryKey" is the
        // primary key); null when there is none.
        internal string ResolveIndex(string table, string index)
        {
            index = Jet.Unbracket(index);
            foreach (var r in IndexList(table))
            {
                string n = Convert.ToString(r[1]);
                if (n.Equals(index, StringComparison.OrdinalIgnoreCase) || n.Equals(table + "_" + index, StringComparison.OrdinalIgnoreCase)
                    || (index.Equals("PrimaryKey", StringComparison.OrdinalIgnoreCase) && Convert.ToString(r[3]) == "pk")) return n;
            }
            return null;
        }

        internal List<string> IndexColumns(string table, string index)
        {
            string n = ResolveIndex(table, index);
            if (n != null) return IndexColumnsOf(n);
            if (Jet.Unbracket(index).Equals("PrimaryKey", StringComparison.OrdinalIgnoreCase))
            {
                var pk = PrimaryKeyColumns(table);
                if (pk.Count > 0) return pk;
            }
            return null;
        }

        bool NameTaken(string n)
        {
            return Convert.ToInt64(Scalar("SELECT count(*) FROM sqlite_master WHERE name=@p0 COLLATE NOCASE", n)) > 0;
        }

        // Linked (attached) tables: Connect ";DATABASE=path" and SourceTableName. The file is
        // attached and the name becomes a temporary view on its table, for this session only.
        internal void CreateLink(string table, string connect, string source)
        {
            string path = null;
            foreach (var part in (connect ?? "").Split(';'))
            {
                int eq = part.IndexOf('=');
                if (eq > 0 && part.Substring(0, eq).Trim().Equals("DATABASE", StringComparison.OrdinalIgnoreCase)) path = part.Substring(eq + 1).Trim();
            }
            if (string.IsNullOrEmpty(path)) throw Jet.Error(3170, "Couldn't find installable ISAM for '" + connect + "'.");
            string file = Jet.NormalizePath(path);
            if (!File.Exists(file)) throw Jet.Error(3024, "Could not find file '" + path + "'.");
            string alias = "__dao_link" + (++linkCount);
            Exec("ATTACH DATABASE " + Lit(Path.GetFullPath(file)) + " AS [" + alias + "]");
            Exec("CREATE TEMP VIEW " + Jet.Q(table) + " AS SELECT * FROM [" + alias + "]." + Jet.Q(string.IsNullOrEmpty(source) ? table : source));
            Links[Jet.Unbracket(table)] = new Link { Alias = alias, Connect = connect, Source = source };
            SchemaVersion++;
        }

        internal List<string> DropLinkStatements(string table)
        {
            Link l = Links[table];
            Links.Remove(table);
            SchemaVersion++;
            return new List<string> { "DROP VIEW temp." + Jet.Q(table), "DETACH DATABASE [" + l.Alias + "]" };
        }

        // Jet keeps a date of creation and of the last change of design for each table.
        void TouchTable(string table, string what)
        {
            if (readOnly) return;
            try
            {
                Exec("CREATE TABLE IF NOT EXISTS [_DAO_TableInfo] ([Name] TEXT PRIMARY KEY COLLATE NOCASE, [DateCreated] DATETIME, [LastUpdated] DATETIME)");
                var now = DateTime.Now;
                now = now.AddTicks(-(now.Ticks % TimeSpan.TicksPerSecond));
                if (what == "CREATE") Exec("INSERT OR REPLACE INTO [_DAO_TableInfo] VALUES (@p0, @p1, @p1)", table, now);
                else if (what == "DROP") Exec("DELETE FROM [_DAO_TableInfo] WHERE [Name]=@p0", table);
                else
                {
                    Exec("INSERT OR IGNORE INTO [_DAO_TableInfo] VALUES (@p0, @p1, @p1)", table, now);
                    Exec("UPDATE [_DAO_TableInfo] SET [LastUpdated]=@p1 WHERE [Name]=@p0", table, now);
                }
            }
            catch (System.Runtime.InteropServices.COMException) { }
        }

        internal DateTime TableDate(string table, bool created)
        {
            if (Convert.ToInt64(Scalar("SELECT count(*) FROM sqlite_master WHERE name='_DAO_TableInfo'")) > 0)
            {
                var v = Scalar("SELECT " + (created ? "[DateCreated]" : "[LastUpdated]") + " FROM [_DAO_TableInfo] WHERE [Name]=@p0", table);
                if (!(v is DBNull)) return (DateTime)Jet.Coerce(DataTypeEnum.dbDate, v);
            }
            return created ? File.GetCreationTime(FilePath) : File.GetLastWriteTime(FilePath);
        }

        internal void AfterDdl(string jet)
        {
            var m = Regex.Match(jet, @"^\s*(CREATE|ALTER|DROP)\s+(?:UNIQUE\s+)?(TABLE|INDEX|VIEW)\s+" + NameRx, RxO);
            if (!m.Success) return;
            SchemaVersion++;
            if (m.Groups[2].Value.Equals("TABLE", StringComparison.OrdinalIgnoreCase))
                TouchTable(Jet.Unbracket(m.Groups[3].Value), m.Groups[1].Value.ToUpperInvariant());
        }

        // ---- Jet SQL to SQLite --------------------------------------------------------------

        const string NameRx = @"(\[[^\]]+\]|[A-Za-z_][\w$]*)";
        const RegexOptions RxO = RegexOptions.IgnoreCase | RegexOptions.Singleline;

        static bool LooksLikeSql(string s)
        {
            return s.StartsWith("(") || Regex.IsMatch(s, @"^(SELECT|TRANSFORM|PARAMETERS|WITH)\b", RegexOptions.IgnoreCase);
        }

        // One Jet statement as the SQLite statements that do its work.
        internal List<string> Translate(string jet, bool failOnError)
        {
            string s = Jet.TranslateExpr(jet);
            Match m;

            m = Regex.Match(s, @"^CREATE\s+TABLE\s+" + NameRx + @"\s*\((.*)\)$", RxO);
            if (m.Success)
            {
                string t = m.Groups[1].Value;
                var defs = new List<string>();
                var extra = new List<string>();
                foreach (var d in Jet.SplitTop(m.Groups[2].Value))
                {
                    if (Regex.IsMatch(d, @"^(CONSTRAINT|PRIMARY|UNIQUE|FOREIGN|CHECK)\b", RegexOptions.IgnoreCase)) { defs.Add(d); continue; }
                    string col; bool counter, yesNo;
                    defs.Add(ColumnDef(d, false, out col, out counter, out yesNo));
                    if (counter) extra.Add(CounterTrigger(t, col));
                    if (yesNo) extra.Add(YesNoTrigger(t, col));
                }
                var res = new List<string> { "CREATE TABLE " + t + " (" + string.Join(", ", defs) + ")" };
                res.AddRange(extra);
                return res;
            }

            m = Regex.Match(s, @"^ALTER\s+TABLE\s+" + NameRx + @"\s+(ADD|DROP|ALTER)\s+(?:COLUMN\s+)?(.*)$", RxO);
            if (m.Success)
            {
                string t = m.Groups[1].Value, tn = Jet.Unbracket(t), op = m.Groups[2].Value.ToUpperInvariant();
                var res = new List<string>();
                if (op == "ALTER") return res; // SQLite keeps any value in any column: a change of type is left out
                foreach (var d in Jet.SplitTop(m.Groups[3].Value))
                {
                    if (op == "ADD")
                    {
                        var c = Regex.Match(d, @"^(?:CONSTRAINT\s+" + NameRx + @"\s+)?(PRIMARY\s+KEY|UNIQUE)\s*\((.*)\)\s*" + NameRx + "?$", RxO);
                        if (c.Success)
                        {
                            bool pk = c.Groups[2].Value.StartsWith("P", StringComparison.OrdinalIgnoreCase);
                            string idx = Jet.Unbracket(c.Groups[1].Success ? c.Groups[1].Value : c.Groups[4].Success ? c.Groups[4].Value : pk ? "PrimaryKey" : tn + "_Unique");
                            if (NameTaken(idx)) idx = tn + "_" + idx;
                            res.Add("CREATE UNIQUE INDEX [" + idx + "] ON " + t + " (" + c.Groups[3].Value + ")");
                            continue;
                        }
                        if (Regex.IsMatch(d, @"^(CONSTRAINT|FOREIGN|CHECK)\b", RegexOptions.IgnoreCase)) continue;
                        string col; bool counter, yesNo;
                        string def = ColumnDef(d, true, out col, out counter, out yesNo);
                        res.Add("ALTER TABLE " + t + " ADD COLUMN " + def);
                        // Jet adds a Required column (the rows there hold Null until set); SQLite takes
                        // NOT NULL only with a default, so the rule goes into the table's schema after
                        if (!counter && !yesNo && Regex.IsMatch(d, @"\bNOT\s+NULL\b", RegexOptions.IgnoreCase) && !Regex.IsMatch(d, @"\bDEFAULT\b", RegexOptions.IgnoreCase))
                            res.AddRange(new[] { "PRAGMA writable_schema=ON", "UPDATE sqlite_master SET sql = replace(sql, " + Lit(def) + ", " + Lit(def + " NOT NULL") + ") WHERE type='table' AND name=" + Lit(tn) + " COLLATE NOCASE", "PRAGMA writable_schema=RESET" });
                        if (counter) { res.Add(CounterTrigger(t, col)); res.Add("UPDATE " + t + " SET " + Jet.Q(col) + " = rowid"); }
                        if (yesNo) { res.Add(YesNoTrigger(t, col)); res.Add("UPDATE " + t + " SET " + Jet.Q(col) + " = 0 WHERE " + Jet.Q(col) + " IS NULL"); }
                    }
                    else
                    {
                        var c = Regex.Match(d, @"^CONSTRAINT\s+" + NameRx + "$", RxO);
                        if (c.Success)
                        {
                            string idx = ResolveIndex(tn, c.Groups[1].Value);
                            if (idx != null && !idx.StartsWith("sqlite_autoindex", StringComparison.OrdinalIgnoreCase)) res.Add("DROP INDEX [" + idx + "]");
                            continue;
                        }
                        res.Add("ALTER TABLE " + t + " DROP COLUMN " + d);
                    }
                }
                return res;
            }

            m = Regex.Match(s, @"^CREATE\s+(UNIQUE\s+)?INDEX\s+" + NameRx + @"\s+ON\s+" + NameRx + @"\s*\((.*)\)\s*(?:WITH\s+(.*))?$", RxO);
            if (m.Success)
            {
                bool unique = m.Groups[1].Success || Regex.IsMatch(m.Groups[5].Value, @"\bPRIMARY\b", RegexOptions.IgnoreCase);
                string idx = Jet.Unbracket(m.Groups[2].Value);
                if (NameTaken(idx)) idx = Jet.Unbracket(m.Groups[3].Value) + "_" + idx;
                return new List<string> { "CREATE " + (unique ? "UNIQUE " : "") + "INDEX [" + idx + "] ON " + m.Groups[3].Value + " (" + m.Groups[4].Value + ")" };
            }

            m = Regex.Match(s, @"^DROP\s+INDEX\s+" + NameRx + @"\s+ON\s+" + NameRx + "$", RxO);
            if (m.Success)
            {
                string idx = ResolveIndex(Jet.Unbracket(m.Groups[2].Value), m.Groups[1].Value);
                if (idx == null) return new List<string> { "DROP INDEX " + m.Groups[1].Value };
                if (idx.StartsWith("sqlite_autoindex", StringComparison.OrdinalIgnoreCase)) return new List<string>(); // a key made with the table stays
                return new List<string> { "DROP INDEX [" + idx + "]" };
            }

            m = Regex.Match(s, @"^DROP\s+TABLE\s+" + NameRx + "$", RxO);
            if (m.Success && Links.ContainsKey(Jet.Unbracket(m.Groups[1].Value))) return DropLinkStatements(Jet.Unbracket(m.Groups[1].Value));

            // INSERT INTO t IN 'other file' SELECT ...
            m = Regex.Match(s, @"^INSERT\s+INTO\s+" + NameRx + @"\s*(\([^)]*\))?\s+IN\s+'((?:[^']|'')*)'\s*(.*)$", RxO);
            if (m.Success)
            {
                string file = Path.GetFullPath(Jet.NormalizePath(m.Groups[3].Value.Replace("''", "'")));
                string ins = (failOnError ? "INSERT INTO " : "INSERT OR IGNORE INTO ") + "[__dao_ext]." + Jet.Q(m.Groups[1].Value) + " " + m.Groups[2].Value + " " + m.Groups[4].Value;
                return new List<string> { "ATTACH DATABASE " + Lit(file) + " AS [__dao_ext]", ins, "DETACH DATABASE [__dao_ext]" };
            }

            // SELECT cols INTO t [IN 'other file'] FROM ...: a new table; SELECT * of one table keeps its column types
            m = Regex.Match(s, @"^SELECT\s+(.+?)\s+INTO\s+" + NameRx + @"(?:\s+IN\s+'((?:[^']|'')*)')?\s+FROM\s+(.*)$", RxO);
            if (m.Success)
            {
                string target = Jet.Q(m.Groups[2].Value), from = m.Groups[4].Value;
                var res = new List<string>();
                if (m.Groups[3].Success)
                {
                    res.Add("ATTACH DATABASE " + Lit(Path.GetFullPath(Jet.NormalizePath(m.Groups[3].Value.Replace("''", "'")))) + " AS [__dao_ext]");
                    target = "[__dao_ext]." + target;
                }
                var src = Regex.Match(from, "^" + NameRx + @"\s*$", RxO);
                object ddl = m.Groups[1].Value.Trim() == "*" && src.Success
                    ? Scalar("SELECT sql FROM sqlite_master WHERE type='table' AND name=@p0 COLLATE NOCASE", Jet.Unbracket(src.Groups[1].Value)) : null;
                if (ddl is string)
                {
                    res.Add(Regex.Replace((string)ddl, @"^CREATE\s+TABLE\s+(\[[^\]]+\]|""[^""]+""|\S+)", "CREATE TABLE " + target, RxO));
                    res.Add("INSERT INTO " + target + " SELECT * FROM " + from);
                }
                else res.Add("CREATE TABLE " + target + " AS SELECT " + m.Groups[1].Value + " FROM " + from);
                if (m.Groups[3].Success) res.Add("DETACH DATABASE [__dao_ext]");
                return res;
            }

            // UPDATE a INNER JOIN b ON cond SET a.x = b.y WHERE w
            m = Regex.Match(s, @"^UPDATE\s+" + NameRx + @"\s+INNER\s+JOIN\s+" + NameRx + @"\s+ON\s+(.*?)\s+SET\s+(.*?)(?:\s+WHERE\s+(.*))?$", RxO);
            if (m.Success)
            {
                var sets = new List<string>();
                foreach (var a in Jet.SplitTop(m.Groups[4].Value))
                {
                    int eq = a.IndexOf('=');
                    string lhs = a.Substring(0, eq).Trim();
                    int dot = lhs.LastIndexOf('.');
                    sets.Add((dot >= 0 ? lhs.Substring(dot + 1) : lhs) + " = " + a.Substring(eq + 1).Trim());
                }
                s = "UPDATE " + m.Groups[1].Value + " SET " + string.Join(", ", sets) + " FROM " + m.Groups[2].Value
                    + " WHERE (" + m.Groups[3].Value + ")" + (m.Groups[5].Success ? " AND (" + m.Groups[5].Value + ")" : "");
            }

            // UPDATE a, b SET a.x = b.y WHERE w (the tables joined by the WHERE)
            m = Regex.Match(s, @"^UPDATE\s+" + NameRx + @"\s*,\s*" + NameRx + @"\s+SET\s+(.*?)(?:\s+WHERE\s+(.*))?$", RxO);
            if (m.Success)
            {
                var sets = new List<string>();
                foreach (var a in Jet.SplitTop(m.Groups[3].Value))
                {
                    int eq = a.IndexOf('=');
                    string lhs = a.Substring(0, eq).Trim();
                    int dot = lhs.LastIndexOf('.');
                    sets.Add((dot >= 0 ? lhs.Substring(dot + 1) : lhs) + " = " + a.Substring(eq + 1).Trim());
                }
                s = "UPDATE " + m.Groups[1].Value + " SET " + string.Join(", ", sets) + " FROM " + m.Groups[2].Value
                    + (m.Groups[4].Success ? " WHERE " + m.Groups[4].Value : "");
            }

            // DELETE t.* FROM t LEFT JOIN u ON cond WHERE w: the rows of t that the join picks
            m = Regex.Match(s, @"^DELETE\s+FROM\s+" + NameRx + @"\s+((?:(?:LEFT|RIGHT|INNER)\s+(?:OUTER\s+)?)?JOIN\s+.*?)(\s+WHERE\s+.*)?$", RxO);
            if (m.Success)
                s = "DELETE FROM " + m.Groups[1].Value + " WHERE rowid IN (SELECT " + m.Groups[1].Value + ".rowid FROM " + m.Groups[1].Value
                    + " " + m.Groups[2].Value + m.Groups[3].Value + ")";

            // INSERT INTO t SELECT a AS x, u.b FROM ... with fewer values than t has columns: Jet fills
            // the columns the select names (the others take their defaults), SQLite none
            m = Regex.Match(s, @"^INSERT\s+INTO\s+" + NameRx + @"\s+SELECT\s+(?!\*)(.+?)\s+FROM\s+(.*)$", RxO);
            if (m.Success)
            {
                var cols = new List<string>();
                foreach (var c in Jet.SplitTop(m.Groups[2].Value)) cols.Add(Jet.Unbracket(Regex.Match(c.Trim(), NameRx + "$", RxO).Groups[1].Value));
                var have = new List<string>();
                foreach (var r in Rows("PRAGMA table_info(" + Lit(Jet.Unbracket(m.Groups[1].Value)) + ")")) have.Add(Convert.ToString(r[1]));
                if (cols.Count < have.Count && cols.TrueForAll(c => have.Exists(h => string.Equals(h, c, StringComparison.OrdinalIgnoreCase))))
                    s = "INSERT INTO " + m.Groups[1].Value + " ([" + string.Join("], [", cols) + "]) SELECT " + m.Groups[2].Value + " FROM " + m.Groups[3].Value;
            }

            if (!failOnError)
            {
                s = Regex.Replace(s, @"^INSERT\s+INTO\b", "INSERT OR IGNORE INTO", RegexOptions.IgnoreCase);
                s = Regex.Replace(s, @"^UPDATE\s+(?!OR\b)", "UPDATE OR IGNORE ", RegexOptions.IgnoreCase);
            }
            return new List<string> { s };
        }

        // One column of CREATE TABLE / ALTER TABLE ADD. Text columns compare without regard to
        // case, as in Jet; COUNTER columns are filled by a trigger (see CounterTrigger), and so are
        // Yes/No columns, which Jet never leaves Null (see YesNoTrigger).
        static string ColumnDef(string def, bool forAdd, out string col, out bool counter, out bool yesNo)
        {
            counter = false; yesNo = false;
            var t = Jet.Tokenize(def);
            var sig = new List<int>();
            for (int i = 0; i < t.Count; i++) if (t[i].K != Jet.TK.Space) sig.Add(i);
            col = sig.Count > 0 ? Jet.Unbracket(t[sig[0]].T) : def;
            if (sig.Count < 2 || t[sig[1]].K != Jet.TK.Word) return def;
            string type = t[sig[1]].T, size = null;
            int restStart = sig[1] + 1;
            if (sig.Count > 2 && t[sig[2]].T == "(")
            {
                int j = sig[2];
                while (j < t.Count && t[j].T != ")") j++;
                size = Jet.Join(t.GetRange(sig[2] + 1, Math.Max(0, j - sig[2] - 1)));
                restStart = j + 1;
            }
            string rest = restStart < t.Count ? Jet.Join(t.GetRange(restStart, t.Count - restStart)) : "";
            rest = Regex.Replace(rest, @"\bWITH\s+COMP(RESSION)?\b", "", RegexOptions.IgnoreCase);
            string u = type.ToUpperInvariant(), sqlType;
            string nocase = Regex.IsMatch(rest, @"\bCOLLATE\b", RegexOptions.IgnoreCase) ? "" : " COLLATE NOCASE";
            switch (u)
            {
                case "TEXT": case "VARCHAR": case "CHAR": case "CHARACTER": case "STRING": case "ALPHANUMERIC": case "NVARCHAR": case "NCHAR":
                    sqlType = type + "(" + (string.IsNullOrEmpty(size) ? "255" : size) + ")" + nocase; break;
                case "MEMO": case "LONGTEXT": case "LONGCHAR": case "NOTE": case "NTEXT":
                    sqlType = "LONGTEXT" + nocase; break;
                case "COUNTER": case "AUTOINCREMENT": case "IDENTITY":
                    sqlType = "COUNTER"; counter = true; break;
                default:
                    sqlType = type + (size == null ? "" : "(" + size + ")"); break;
            }
            yesNo = Jet.TypeFromDecl(type, out _) == DataTypeEnum.dbBoolean && !Regex.IsMatch(rest, @"\bDEFAULT\b", RegexOptions.IgnoreCase);
            if (counter || yesNo || (forAdd && !Regex.IsMatch(rest, @"\bDEFAULT\b", RegexOptions.IgnoreCase)))
                rest = Regex.Replace(rest, @"\bNOT\s+NULL\b", "", RegexOptions.IgnoreCase);
            return (Jet.Q(col) + " " + sqlType + " " + rest.Trim()).Trim();
        }

        // A row that leaves a Yes/No column out holds No (False), and one that gives it another
        // value than 0 holds Yes (-1), as in Jet
        static string YesNoTrigger(string table, string col)
        {
            string t = Jet.Q(table), c = Jet.Q(col);
            return "CREATE TRIGGER IF NOT EXISTS [__dao_yesno_" + Jet.Unbracket(table) + "_" + col + "] AFTER INSERT ON " + t
                 + " FOR EACH ROW WHEN NEW." + c + " IS NULL OR NEW." + c + " NOT IN (0, -1) BEGIN UPDATE " + t + " SET " + c + " = CASE WHEN " + c + " IS NULL OR " + c + " = 0 THEN 0 ELSE -1 END WHERE rowid = NEW.rowid; END";
        }

        static string CounterTrigger(string table, string col)
        {
            string t = Jet.Q(table), c = Jet.Q(col);
            return "CREATE TRIGGER IF NOT EXISTS [__dao_counter_" + Jet.Unbracket(table) + "_" + col + "] AFTER INSERT ON " + t
                 + " FOR EACH ROW WHEN NEW." + c + " IS NULL BEGIN UPDATE " + t + " SET " + c + " = (SELECT IFNULL(MAX(" + c + "), 0) + 1 FROM " + t
                 + ") WHERE rowid = NEW.rowid; END";
        }
    }
}
