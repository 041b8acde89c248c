// Stand-in for Microsoft DAO, written for this project: QueryDefs, QueryDef, Parameters and
// Parameter. Stored queries are kept in the table _DAO_QueryDefs of the SQLite file. A query's
// "PARAMETERS [p1] Text, [p2] Long; ..." header declares parameters that its SQL names; they are
// bound as SQLite parameters when the query runs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace dao
{
    public class QueryDef
    {
        readonly Database db;
        internal bool Stored;
        string sql = "", body = "";
        string name;
        Parameters parameters = new Parameters();

        internal QueryDef(Database db, string name, string sql, bool stored)
        {
            this.db = db;
            this.name = name;
            Stored = stored;
            SetSql(sql);
        }

        public string Name
        {
            get { return name; }
            set
            {
                if (Stored) db.Exec("UPDATE [_DAO_QueryDefs] SET [Name]=@p0 WHERE [Name]=@p1", value, name);
                name = value;
            }
        }

        public string SQL
        {
            get { return sql; }
            set { SetSql(value); if (Stored) db.Exec("UPDATE [_DAO_QueryDefs] SET [SQL]=@p0 WHERE [Name]=@p1", sql, name); }
        }

        public Parameters Parameters { get { return parameters; } }
        public int RecordsAffected { get; private set; }

        void SetSql(string value)
        {
            sql = value ?? "";
            var list = new List<Parameter>();
            string b = sql;
            var m = Regex.Match(sql, @"^\s*PARAMETERS\s+(.*?);(.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (m.Success)
            {
                foreach (var decl in Jet.SplitTop(m.Groups[1].Value))
                {
                    var t = Jet.Tokenize(decl);
                    int first = t.FindIndex(x => x.K != Jet.TK.Space);
                    if (first < 0) continue;
                    int size;
                    string type = Jet.Join(t.GetRange(first + 1, t.Count - first - 1));
                    var dt = Jet.TypeFromDecl(type, out size) ?? DataTypeEnum.dbText;
                    list.Add(new Parameter { Name = Jet.Unbracket(t[first].T), Type = (short)dt });
                }
                b = m.Groups[2].Value;
            }
            // Each use of a parameter's name becomes @p<n>.
            var toks = Jet.Tokenize(b);
            for (int i = 0; i < toks.Count; i++)
            {
                if (toks[i].K != Jet.TK.Ident && toks[i].K != Jet.TK.Word) continue;
                if (i > 0 && toks[i - 1].T == ".") continue;
                int n = list.FindIndex(p => string.Equals(p.Name, Jet.Unbracket(toks[i].T), StringComparison.OrdinalIgnoreCase));
                if (n >= 0) toks[i] = new Jet.Tok(Jet.TK.Word, "@p" + n);
            }
            body = Jet.Join(toks);
            parameters = new Parameters(list);
        }

        object[] Args()
        {
            var a = new object[parameters.Count];
            for (int i = 0; i < a.Length; i++) a[i] = parameters[i].Bound();
            return a;
        }

        public void Execute(object Options = null)
        {
            bool fail = (Jet.OptInt(Options) & (int)RecordsetOptionEnum.dbFailOnError) != 0;
            RecordsAffected = db.Run(db.Translate(body, fail), Args());
            db.AfterDdl(body);
        }

        public Recordset OpenRecordset(object Type = null, object Options = null, object LockEdit = null)
        {
            int type = Jet.OptInt(Type);
            return Recordset.ForSql(db, body, Args(), type == 0 ? (int)RecordsetTypeEnum.dbOpenDynaset : type, Jet.OptInt(Options));
        }

        public void Close() { }
    }

    public class QueryDefs : IEnumerable
    {
        readonly Database db;

        internal QueryDefs(Database db) { this.db = db; }

        bool HasTable()
        {
            return Convert.ToInt64(db.Scalar("SELECT count(*) FROM sqlite_master WHERE name='_DAO_QueryDefs'")) > 0;
        }

        List<QueryDef> Items()
        {
            var l = new List<QueryDef>();
            if (!HasTable()) return l;
            foreach (var r in db.Rows("SELECT [Name], [SQL] FROM [_DAO_QueryDefs] ORDER BY [Name]"))
                l.Add(new QueryDef(db, Convert.ToString(r[0]), Convert.ToString(r[1]), true));
            return l;
        }

        internal QueryDef Find(string name)
        {
            if (!HasTable()) return null;
            var r = db.Rows("SELECT [Name], [SQL] FROM [_DAO_QueryDefs] WHERE [Name]=@p0", Jet.Unbracket(name));
            return r.Count == 0 ? null : new QueryDef(db, Convert.ToString(r[0][0]), Convert.ToString(r[0][1]), true);
        }

        public int Count { get { return Items().Count; } }

        public QueryDef this[object Item]
        {
            get
            {
                if (Item is string) { var q = Find((string)Item); if (q == null) throw Jet.NotFound(Item); return q; }
                var l = Items();
                int i = Jet.OptInt(Item);
                if (i < 0 || i >= l.Count) throw Jet.NotFound(Item);
                return l[i];
            }
        }

        public void Append(object Object)
        {
            var q = (QueryDef)Object;
            if (string.IsNullOrEmpty(q.Name)) throw Jet.Error(3125, "'' isn't a valid name.");
            if (Find(q.Name) != null) throw Jet.Error(3012, "Object '" + q.Name + "' already exists.");
            db.Exec("CREATE TABLE IF NOT EXISTS [_DAO_QueryDefs] ([Name] TEXT PRIMARY KEY COLLATE NOCASE, [SQL] TEXT)");
            db.Exec("INSERT INTO [_DAO_QueryDefs] ([Name], [SQL]) VALUES (@p0, @p1)", q.Name, q.SQL);
            q.Stored = true;
        }

        public void Delete(string Name)
        {
            if (Find(Name) == null) throw Jet.NotFound(Name);
            db.Exec("DELETE FROM [_DAO_QueryDefs] WHERE [Name]=@p0", Jet.Unbracket(Name));
        }

        public void Refresh() { }

        public IEnumerator GetEnumerator() { return Items().GetEnumerator(); }
    }

    public class Parameter
    {
        public string Name { get; set; }
        public short Type { get; set; }
        public object Value { get; set; }
        internal object Bound() { return Value == null ? DBNull.Value : Jet.Coerce((DataTypeEnum)Type, Value); }
    }

    public class Parameters : IEnumerable
    {
        readonly List<Parameter> list;

        internal Parameters() : this(new List<Parameter>()) { }
        internal Parameters(List<Parameter> list) { this.list = list; }

        public int Count { get { return list.Count; } }

        public Parameter this[object Item]
        {
            get
            {
                if (Item is string)
                {
                    foreach (var p in list) if (string.Equals(p.Name, Jet.Unbracket((string)Item), StringComparison.OrdinalIgnoreCase)) return p;
                    throw Jet.NotFound(Item);
                }
                int i = Jet.OptInt(Item);
                if (i < 0 || i >= list.Count) throw Jet.NotFound(Item);
                return list[i];
            }
        }

        public void Refresh() { }

        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }
}
