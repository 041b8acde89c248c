// Stand-in for Microsoft DAO, written for this project: TableDefs, TableDef, Indexes and Index
// over the tables of the SQLite file. A new TableDef becomes a CREATE TABLE when appended; one
// with Connect ";DATABASE=path" becomes a linked table (see Database.CreateLink).
using System;
using System.Collections;
using System.Collections.Generic;

namespace dao
{
    public class TableDef
    {
        readonly Database db;
        internal bool Exists;
        Fields fields;
        Indexes indexes;

        internal TableDef(Database db, string name, bool exists)
        {
            this.db = db;
            Name = name;
            Exists = exists;
        }

        public string Name { get; set; }
        public string Connect { get; set; }
        public string SourceTableName { get; set; }
        public int Attributes { get; set; }
        public DateTime LastUpdated { get { return db.TableDate(Name, false); } }
        public DateTime DateCreated { get { return db.TableDate(Name, true); } }
        public bool Updatable { get { return db.Updatable && !db.Links.ContainsKey(Name); } }

        public int RecordCount
        {
            get { return Exists ? Convert.ToInt32(db.Scalar("SELECT count(*) FROM " + Jet.Q(Name))) : 0; }
        }

        public Fields Fields
        {
            get { return fields ?? (fields = new Fields(Exists ? null : new List<Field>(), this)); }
        }

        public Indexes Indexes { get { return indexes ?? (indexes = new Indexes(db, this)); } }

        public Field CreateField(object Name = null, object Type = null, object Size = null)
        {
            var f = new Field(Name == null ? "" : Convert.ToString(Name), Type == null ? (DataTypeEnum?)null : (DataTypeEnum)Jet.OptInt(Type), Jet.OptInt(Size));
            if (Type == null) f.Type = (short)DataTypeEnum.dbText;
            return f;
        }

        public Recordset OpenRecordset(object Type = null, object Options = null)
        {
            return db.OpenRecordset(Name, Type, Options);
        }

        internal List<Field> ReadColumns()
        {
            var list = new List<Field>();
            foreach (var r in db.Rows("PRAGMA table_info('" + Name.Replace("'", "''") + "')"))
            {
                int size;
                string decl = Convert.ToString(r[2]);
                var f = new Field(Convert.ToString(r[1]), Jet.TypeFromDecl(decl, out size) ?? DataTypeEnum.dbText, size);
                f.Ordinal = list.Count;
                f.Required = Convert.ToInt64(r[3]) != 0;
                f.DefaultValue = r[4] is DBNull ? "" : Convert.ToString(r[4]);
                if (decl.Trim().Equals("COUNTER", StringComparison.OrdinalIgnoreCase)) f.Attributes = 16 | 1; // dbAutoIncrField | dbFixedField
                list.Add(f);
            }
            return list;
        }

        internal void AddColumn(Field f)
        {
            db.Execute("ALTER TABLE " + Jet.Q(Name) + " ADD COLUMN " + f.Ddl(), RecordsetOptionEnum.dbFailOnError);
        }

        internal void DropColumn(string name)
        {
            db.Execute("ALTER TABLE " + Jet.Q(Name) + " DROP COLUMN " + Jet.Q(name), RecordsetOptionEnum.dbFailOnError);
        }

        internal void Create()
        {
            if (!string.IsNullOrEmpty(Connect)) { db.CreateLink(Name, Connect, SourceTableName); Exists = true; return; }
            var defs = new List<string>();
            foreach (Field f in Fields) defs.Add(f.Ddl());
            if (defs.Count == 0) throw Jet.Error(3264, "No field defined--cannot append TableDef or Index.");
            db.Execute("CREATE TABLE " + Jet.Q(Name) + " (" + string.Join(", ", defs) + ")", RecordsetOptionEnum.dbFailOnError);
            Exists = true;
            fields = null;
        }
    }

    public class TableDefs : IEnumerable
    {
        readonly Database db;
        List<TableDef> list;
        int version = -1;

        internal TableDefs(Database db) { this.db = db; }

        List<TableDef> Items()
        {
            if (list == null || version != db.SchemaVersion)
            {
                version = db.SchemaVersion;
                list = new List<TableDef>();
                foreach (var n in db.TableNames())
                {
                    var t = new TableDef(db, n, true);
                    Database.Link l;
                    if (db.Links.TryGetValue(n, out l)) { t.Connect = l.Connect; t.SourceTableName = l.Source; }
                    list.Add(t);
                }
            }
            return list;
        }

        public int Count { get { return Items().Count; } }

        public TableDef this[object Item]
        {
            get
            {
                var l = Items();
                if (Item is string)
                {
                    string n = Jet.Unbracket((string)Item);
                    foreach (var t in l) if (string.Equals(t.Name, n, StringComparison.OrdinalIgnoreCase)) return t;
                    throw Jet.NotFound(Item);
                }
                int i = Jet.OptInt(Item);
                if (i < 0 || i >= l.Count) throw Jet.NotFound(Item);
                return l[i];
            }
        }

        public void Append(object Object)
        {
            var t = (TableDef)Object;
            foreach (var x in Items())
                if (string.Equals(x.Name, t.Name, StringComparison.OrdinalIgnoreCase)) throw Jet.Error(3010, "Table '" + t.Name + "' already exists.");
            t.Create();
            list = null;
        }

        public void Delete(string Name)
        {
            string n = Jet.Unbracket(Name);
            if (db.Links.ContainsKey(n)) db.Run(db.DropLinkStatements(n), null);
            else db.Execute("DROP TABLE " + Jet.Q(n), RecordsetOptionEnum.dbFailOnError);
            list = null;
        }

        public void Refresh() { list = null; }

        public IEnumerator GetEnumerator() { return new List<TableDef>(Items()).GetEnumerator(); }
    }

    public class Index
    {
        public string Name { get; set; }
        public bool Primary { get; set; }
        public bool Unique { get; set; }
    }

    // The indexes of a table as SQLite lists them; the primary key shows as "PrimaryKey".
    public class Indexes : IEnumerable
    {
        readonly Database db;
        readonly TableDef table;
        List<Index> list;

        internal Indexes(Database db, TableDef table) { this.db = db; this.table = table; }

        List<Index> Items()
        {
            if (list != null) return list;
            list = new List<Index>();
            if (!table.Exists || db.Links.ContainsKey(table.Name)) return list;
            foreach (var r in db.IndexList(table.Name))
            {
                bool pk = Convert.ToString(r[3]) == "pk";
                list.Add(new Index { Name = pk ? "PrimaryKey" : Convert.ToString(r[1]), Primary = pk, Unique = Convert.ToInt64(r[2]) != 0 });
            }
            return list;
        }

        public int Count { get { return Items().Count; } }

        public Index this[object Item]
        {
            get
            {
                var l = Items();
                if (Item is string)
                {
                    foreach (var x in l) if (string.Equals(x.Name, (string)Item, StringComparison.OrdinalIgnoreCase)) return x;
                    throw Jet.NotFound(Item);
                }
                int i = Jet.OptInt(Item);
                if (i < 0 || i >= l.Count) throw Jet.NotFound(Item);
                return l[i];
            }
        }

        public void Refresh() { list = null; }

        public IEnumerator GetEnumerator() { return new List<Index>(Items()).GetEnumerator(); }
    }
}
