// Stand-in for Microsoft ADO Extensions (ADOX), written for this project: the Catalog of an ADODB
// connection's database, its tables and their columns, and a new column appended to a table, as
// its callers use them (086's schema upgrade). The work is handed on to the DAO stand-in's
// TableDefs (SQLite).
using System;
using System.Collections.Generic;

namespace ADOX
{
    public enum DataTypeEnum { adSmallInt = 2, adInteger = 3, adSingle = 4, adDouble = 5, adDate = 7, adBoolean = 11, adVarWChar = 202, adLongVarWChar = 203, adLongVarBinary = 205 }

    public class Catalog
    {
        internal dao.Database Db;

        public void let_ActiveConnection(object pVal) { Db = ((ADODB.Connection)pVal).Db; }

        public Tables Tables { get { return new Tables(this); } }
    }

    public class Tables
    {
        readonly Catalog cat;
        internal Tables(Catalog cat) { this.cat = cat; }

        public int Count { get { return cat.Db.TableDefs.Count; } }
        public Table Item(object Item) { return new Table(cat.Db.TableDefs[Item]); }
    }

    public class Table
    {
        readonly dao.TableDef def;
        internal Table(dao.TableDef def) { this.def = def; }

        public string Name { get { return def.Name; } }
        public Columns Columns { get { return new Columns(def); } }
    }

    public class Columns
    {
        readonly dao.TableDef def;
        internal Columns(dao.TableDef def) { this.def = def; }

        public int Count { get { return def.Fields.Count; } }
        public Column Item(object Item) { return new Column { Name = def.Fields[Item].Name }; }

        // The column becomes a DAO field of its type, with its Default and Nullable properties
        public void Append(object Item, DataTypeEnum Type = DataTypeEnum.adVarWChar, int DefinedSize = 0)
        {
            var c = Item as Column ?? new Column { Name = Convert.ToString(Item), Type = Type };
            var f = def.CreateField(c.Name, DaoType(c.Type), DefinedSize);
            if (c.Properties.Has("Default")) f.DefaultValue = c.Properties["Default"].Value;
            if (c.Properties.Has("Nullable")) f.Required = !Convert.ToBoolean(c.Properties["Nullable"].Value);
            def.Fields.Append(f);
        }

        static dao.DataTypeEnum DaoType(DataTypeEnum t)
        {
            switch (t)
            {
                case DataTypeEnum.adSmallInt: return dao.DataTypeEnum.dbInteger;
                case DataTypeEnum.adInteger: return dao.DataTypeEnum.dbLong;
                case DataTypeEnum.adSingle: return dao.DataTypeEnum.dbSingle;
                case DataTypeEnum.adDouble: return dao.DataTypeEnum.dbDouble;
                case DataTypeEnum.adDate: return dao.DataTypeEnum.dbDate;
                case DataTypeEnum.adBoolean: return dao.DataTypeEnum.dbBoolean;
                case DataTypeEnum.adLongVarWChar: return dao.DataTypeEnum.dbMemo;
                case DataTypeEnum.adLongVarBinary: return dao.DataTypeEnum.dbLongBinary;
                default: return dao.DataTypeEnum.dbText;
            }
        }
    }

    public class Column
    {
        public string Name { get; set; }
        public DataTypeEnum Type { get; set; } = DataTypeEnum.adVarWChar;
        public Catalog ParentCatalog { get; set; }
        public Properties Properties { get; } = new Properties();
    }

    // Provider properties by name; a name set once is there from then on
    public class Properties
    {
        readonly Dictionary<string, Property> items = new Dictionary<string, Property>(StringComparer.OrdinalIgnoreCase);

        public Property this[object Item]
        {
            get
            {
                string n = Convert.ToString(Item);
                Property p;
                if (!items.TryGetValue(n, out p)) items[n] = p = new Property { Name = n };
                return p;
            }
        }

        internal bool Has(string name) { return items.ContainsKey(name); }
    }

    public class Property
    {
        public string Name { get; set; }
        public object Value { get; set; }
    }
}
