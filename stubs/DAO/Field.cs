// Stand-in for Microsoft DAO, written for this project: Field and Fields (of a Recordset, whose
// values SQLite gave, or of a TableDef, whose columns SQLite describes), and the Property list
// that a Field carries. The work is handed on to SQLite (see Recordset.cs and TableDef.cs).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;

namespace dao
{
    public interface _Field
    {
        string Name { get; set; }
        short Type { get; set; }
        int Size { get; set; }
        object Value { get; set; }
        int FieldSize();
        object GetChunk(int Offset, int Bytes);
        void AppendChunk(object Val);
    }

    public class Field : _Field
    {
        internal Recordset Rs;
        internal int Ordinal;
        DataTypeEnum? type;
        DataTypeEnum inferred = DataTypeEnum.dbText;
        Properties properties;

        internal Field(string name, DataTypeEnum? type, int size)
        {
            Name = name;
            this.type = type;
            Size = size > 0 ? size : type.HasValue ? Jet.DefaultSize(type.Value) : 0;
        }

        public string Name { get; set; }
        public short Type { get { return (short)(type ?? inferred); } set { type = (DataTypeEnum)value; if (Size == 0) Size = Jet.DefaultSize(type.Value); } }
        public int Size { get; set; }
        public bool Required { get; set; }
        public bool AllowZeroLength { get; set; }
        public object DefaultValue { get; set; }
        public int Attributes { get; set; }
        public short OrdinalPosition { get { return (short)Ordinal; } set { Ordinal = value; } }
        public Properties Properties { get { return properties ?? (properties = new Properties()); } }

        public object Value
        {
            get { if (Rs == null) throw Jet.Error(3219, "Invalid operation: this Field belongs to no Recordset."); return Rs.GetValue(Ordinal); }
            set { if (Rs == null) throw Jet.Error(3219, "Invalid operation: this Field belongs to no Recordset."); Rs.SetValue(Ordinal, value); }
        }

        public Property CreateProperty(object Name = null, object Type = null, object Value = null, object DDL = null)
        {
            return new Property { Name = Name == null ? "" : Convert.ToString(Name), Type = (short)Jet.OptInt(Type), Value = Value };
        }

        // Memo and binary data in pieces.
        public int FieldSize()
        {
            var v = Value;
            if (v is byte[]) return ((byte[])v).Length;
            if (v is string) return ((string)v).Length;
            return 0;
        }

        public object GetChunk(int Offset, int Bytes)
        {
            var v = Value;
            if (v is DBNull) return v;
            if (v is string)
            {
                var s = (string)v;
                if (Offset >= s.Length) return "";
                return s.Substring(Offset, Math.Min(Bytes, s.Length - Offset));
            }
            var b = (byte[])v;
            int n = Math.Max(0, Math.Min(Bytes, b.Length - Offset));
            var r = new byte[n];
            if (n > 0) Array.Copy(b, Offset, r, 0, n);
            return r;
        }

        // As in DAO, the first AppendChunk after Edit or AddNew replaces the field's data; later ones
        // in the same edit add to it.
        public void AppendChunk(object Val)
        {
            var cur = Rs != null && !Rs.Dirty(Ordinal) ? DBNull.Value : Value;
            if (cur is string || (cur is DBNull && Val is string)) { Value = (cur is DBNull ? "" : (string)cur) + Convert.ToString(Val); return; }
            var add = Val is byte[] ? (byte[])Val : Val is string ? Encoding.Unicode.GetBytes((string)Val) : new byte[0];
            var old = cur is byte[] ? (byte[])cur : new byte[0];
            var all = new byte[old.Length + add.Length];
            Array.Copy(old, all, old.Length);
            Array.Copy(add, 0, all, old.Length, add.Length);
            Value = all;
        }

        internal bool TypeKnown { get { return type.HasValue; } }
        internal DataTypeEnum DaoType { get { return type ?? inferred; } }
        internal void Infer(object v) { inferred = Jet.TypeOfValue(v); }
        internal object FromDb(object raw) { return type.HasValue ? Jet.Coerce(type.Value, raw) : Jet.Infer(raw); }
        internal object Coerce(object v) { return type.HasValue ? Jet.Coerce(type.Value, v) : (v ?? DBNull.Value); }

        // The column as Jet DDL, for CREATE TABLE and ALTER TABLE ADD.
        internal string Ddl()
        {
            var t = DaoType;
            string d = Jet.Q(Name) + " " + Jet.JetTypeName(t, Size, (Attributes & 16) != 0);
            if (Required) d += " NOT NULL";
            string dv = Jet.DefaultLiteral(DefaultValue, t);
            if (dv != null) d += " DEFAULT " + dv;
            return d;
        }
    }

    public class Fields : IEnumerable
    {
        List<Field> list;
        readonly TableDef owner;

        internal Fields(List<Field> list, TableDef owner) { this.list = list; this.owner = owner; }

        internal Field At(int i) { return list[i]; }

        internal int IndexOf(string name)
        {
            name = Jet.Unbracket(name);
            for (int i = 0; i < list.Count; i++) if (string.Equals(list[i].Name, name, StringComparison.OrdinalIgnoreCase)) return i;
            return -1;
        }

        public int Count { get { Load(); return list.Count; } }

        public Field this[object Item]
        {
            get
            {
                Load();
                if (Item is string)
                {
                    int i = IndexOf((string)Item);
                    if (i < 0) throw Jet.NotFound(Item);
                    return list[i];
                }
                int n = Jet.OptInt(Item);
                if (n < 0 || n >= list.Count) throw Jet.NotFound(Item);
                return list[n];
            }
        }

        // On a TableDef already in the database this adds (or drops) the column at once.
        public void Append(object Object)
        {
            var f = (Field)Object;
            if (owner != null && owner.Exists) { owner.AddColumn(f); list = null; return; }
            Load();
            f.Ordinal = list.Count;
            list.Add(f);
        }

        public void Delete(string Name)
        {
            if (owner != null && owner.Exists) { owner.DropColumn(Name); list = null; return; }
            int i = IndexOf(Name);
            if (i < 0) throw Jet.NotFound(Name);
            list.RemoveAt(i);
        }

        public void Refresh() { if (owner != null && owner.Exists) list = null; }

        public IEnumerator GetEnumerator() { Load(); return new List<Field>(list).GetEnumerator(); }

        void Load() { if (list == null) list = owner.ReadColumns(); }
    }

    public class Property
    {
        public string Name { get; set; }
        public short Type { get; set; }
        public object Value { get; set; }
    }

    // Properties added to a Field are kept with the object only; SQLite has no place for them.
    public class Properties : IEnumerable
    {
        readonly List<Property> list = new List<Property>();

        public int Count { get { return list.Count; } }

        public Property this[object Item]
        {
            get
            {
                if (Item is string)
                {
                    foreach (var p in list) if (string.Equals(p.Name, (string)Item, StringComparison.OrdinalIgnoreCase)) return p;
                    throw Jet.NotFound(Item);
                }
                int n = Jet.OptInt(Item);
                if (n < 0 || n >= list.Count) throw Jet.NotFound(Item);
                return list[n];
            }
        }

        public void Append(object Object) { list.Add((Property)Object); }
        public void Delete(string Name) { list.Remove(this[Name]); }
        public void Refresh() { }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }
}
