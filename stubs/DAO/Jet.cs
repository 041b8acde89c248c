// Stand-in for Microsoft DAO, written for this project: helpers that hand DAO's work on to
// SQLite. Value conversion between DAO types and SQLite storage, DAO-style errors, file paths,
// and the rewriting of Jet SQL expressions into SQLite SQL.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using Mono.Data.Sqlite;

namespace dao
{
    internal static class Jet
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        // ---- errors -------------------------------------------------------------------------

        // DAO raises COM errors 0x800A0000 | number; VB's Err.Number then reads the number (VB
        // maps only a COMException itself, not a subclass, so the SQLite error goes in the text).
        internal static COMException Error(int number, string message)
        {
            var ex = new COMException(message, unchecked((int)0x800A0000) | number);
            ex.HelpLink = "jeterr40.chm#" + (5000000 + number).ToString(Inv);
            ex.Source = "DAO.Database";
            return ex;
        }

        internal static COMException FromSqlite(Exception e, string sql)
        {
            string m = e.Message ?? "";
            string l = m.ToLowerInvariant();
            int n = 3000;
            if (l.Contains("constraint")) n = 3022;
            else if (l.Contains("locked") || l.Contains("busy")) n = 3050;
            else if (l.Contains("no such table")) n = 3078;
            else if (l.Contains("no such column")) n = 3061;
            else if (l.Contains("syntax error")) n = 3075;
            else if (l.Contains("readonly") || l.Contains("read-only")) n = 3027;
            return Error(n, m + (sql == null ? "" : " [SQL: " + sql + "]"));
        }

        internal static COMException NoCurrentRecord() { return Error(3021, "No current record."); }
        internal static COMException NotFound(object item) { return Error(3265, "Item not found in this collection: " + item); }

        // ---- paths --------------------------------------------------------------------------

        // "C:\Dir\x.mdb" and "Profiles\Default.mdb" are opened as SQLite files at that path: the
        // drive letter is dropped and backslashes become slashes (as MONO_IOMAP=all does), and each
        // part of the path is matched without regard to case when the exact name is absent.
        internal static string NormalizePath(string path)
        {
            if (string.IsNullOrEmpty(path) || Path.DirectorySeparatorChar == '\\') return path;
            string p = path.Replace('\\', '/');
            if (p.Length >= 2 && p[1] == ':' && char.IsLetter(p[0])) p = p.Substring(2);
            if (File.Exists(p) || Directory.Exists(p)) return p;
            bool rooted = p.StartsWith("/");
            string cur = rooted ? "/" : ".";
            var parts = p.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < parts.Length; i++)
            {
                string next = Path.Combine(cur, parts[i]);
                if (!File.Exists(next) && !Directory.Exists(next) && Directory.Exists(cur))
                {
                    foreach (var e in Directory.GetFileSystemEntries(cur))
                        if (string.Equals(Path.GetFileName(e), parts[i], StringComparison.OrdinalIgnoreCase)) { next = e; break; }
                }
                cur = next;
            }
            if (!rooted && cur.StartsWith("./")) cur = cur.Substring(2);
            return cur;
        }

        // ---- names --------------------------------------------------------------------------

        internal static string Unbracket(string name)
        {
            if (name == null) return null;
            name = name.Trim();
            if (name.Length >= 2 && name[0] == '[' && name[name.Length - 1] == ']') return name.Substring(1, name.Length - 2);
            if (name.Length >= 2 && name[0] == '"' && name[name.Length - 1] == '"') return name.Substring(1, name.Length - 2);
            return name;
        }

        internal static string Q(string name) { return "[" + Unbracket(name) + "]"; }

        internal static int OptInt(object o)
        {
            if (o == null || o is DBNull || o is System.Reflection.Missing) return 0;
            return Convert.ToInt32(o, Inv);
        }

        // ---- types and values ---------------------------------------------------------------

        // Maps a declared column type (Jet's or SQLite's) to a DAO type; size comes from "(n)".
        internal static DataTypeEnum? TypeFromDecl(string decl, out int size)
        {
            size = 0;
            if (string.IsNullOrWhiteSpace(decl)) return null;
            string d = decl.Trim().ToUpperInvariant();
            int p = d.IndexOf('(');
            if (p >= 0)
            {
                int e = d.IndexOfAny(new[] { ')', ',' }, p);
                int.TryParse(e > p ? d.Substring(p + 1, e - p - 1).Trim() : "", out size);
                d = d.Substring(0, p).Trim();
            }
            int sp = d.IndexOf(' ');
            string w = sp > 0 ? d.Substring(0, sp) : d;
            switch (w)
            {
                case "TEXT": case "VARCHAR": case "CHAR": case "CHARACTER": case "STRING": case "ALPHANUMERIC":
                case "NVARCHAR": case "NCHAR": case "VARCHAR2":
                    if (size == 0) size = 255; return DataTypeEnum.dbText;
                case "LONGTEXT": case "MEMO": case "NOTE": case "LONGCHAR": case "NTEXT": case "CLOB":
                    return DataTypeEnum.dbMemo;
                case "BIT": case "YESNO": case "LOGICAL": case "LOGICAL1": case "BOOLEAN": case "BOOL":
                    size = 1; return DataTypeEnum.dbBoolean;
                case "BYTE": case "TINYINT": case "INTEGER1": size = 1; return DataTypeEnum.dbByte;
                case "SHORT": case "SMALLINT": case "INTEGER2": size = 2; return DataTypeEnum.dbInteger;
                case "LONG": case "INT": case "INTEGER": case "INTEGER4": case "COUNTER": case "AUTOINCREMENT": case "IDENTITY":
                    size = 4; return DataTypeEnum.dbLong;
                case "BIGINT": size = 8; return DataTypeEnum.dbBigInt;
                case "SINGLE": case "REAL": case "FLOAT4": case "IEEESINGLE": size = 4; return DataTypeEnum.dbSingle;
                case "DOUBLE": case "FLOAT": case "FLOAT8": case "IEEEDOUBLE": case "NUMBER": size = 8; return DataTypeEnum.dbDouble;
                case "CURRENCY": case "MONEY": size = 8; return DataTypeEnum.dbCurrency;
                case "DECIMAL": case "NUMERIC": case "DEC": size = 16; return DataTypeEnum.dbDecimal;
                case "DATETIME": case "DATE": case "TIME": case "TIMESTAMP": size = 8; return DataTypeEnum.dbDate;
                case "LONGBINARY": case "OLEOBJECT": case "GENERAL": case "IMAGE": case "BLOB": return DataTypeEnum.dbLongBinary;
                case "BINARY": case "VARBINARY": if (size == 0) size = 255; return DataTypeEnum.dbBinary;
                case "GUID": case "UNIQUEIDENTIFIER": size = 16; return DataTypeEnum.dbGUID;
            }
            return null;
        }

        internal static int DefaultSize(DataTypeEnum t)
        {
            switch (t)
            {
                case DataTypeEnum.dbBoolean: case DataTypeEnum.dbByte: return 1;
                case DataTypeEnum.dbInteger: return 2;
                case DataTypeEnum.dbLong: case DataTypeEnum.dbSingle: return 4;
                case DataTypeEnum.dbDouble: case DataTypeEnum.dbCurrency: case DataTypeEnum.dbDate: case DataTypeEnum.dbBigInt: return 8;
                case DataTypeEnum.dbText: case DataTypeEnum.dbChar: case DataTypeEnum.dbBinary: return 255;
                case DataTypeEnum.dbGUID: case DataTypeEnum.dbDecimal: return 16;
            }
            return 0;
        }

        // Jet type name for DDL made from a DAO Field (TableDefs.Append, Fields.Append).
        internal static string JetTypeName(DataTypeEnum t, int size, bool autoIncrement)
        {
            switch (t)
            {
                case DataTypeEnum.dbBoolean: return "BIT";
                case DataTypeEnum.dbByte: return "BYTE";
                case DataTypeEnum.dbInteger: return "SHORT";
                case DataTypeEnum.dbLong: return autoIncrement ? "COUNTER" : "LONG";
                case DataTypeEnum.dbBigInt: return "BIGINT";
                case DataTypeEnum.dbCurrency: return "CURRENCY";
                case DataTypeEnum.dbSingle: return "SINGLE";
                case DataTypeEnum.dbDouble: case DataTypeEnum.dbFloat: return "DOUBLE";
                case DataTypeEnum.dbDate: case DataTypeEnum.dbTime: case DataTypeEnum.dbTimeStamp: return "DATETIME";
                case DataTypeEnum.dbText: return "TEXT(" + (size > 0 ? size : 255).ToString(Inv) + ")";
                case DataTypeEnum.dbChar: return "CHAR(" + (size > 0 ? size : 255).ToString(Inv) + ")";
                case DataTypeEnum.dbMemo: return "MEMO";
                case DataTypeEnum.dbLongBinary: return "LONGBINARY";
                case DataTypeEnum.dbBinary: case DataTypeEnum.dbVarBinary: return "BINARY(" + (size > 0 ? size : 255).ToString(Inv) + ")";
                case DataTypeEnum.dbGUID: return "GUID";
                case DataTypeEnum.dbDecimal: case DataTypeEnum.dbNumeric: return "DECIMAL";
            }
            return "TEXT(255)";
        }

        internal static string FormatDate(DateTime d)
        {
            return d.ToString("yyyy-MM-dd HH:mm:ss.FFFFFFF", Inv);
        }

        internal static bool TryParseDate(string s, out DateTime d)
        {
            s = (s ?? "").Trim();
            if (DateTime.TryParseExact(s, new[] { "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF" },
                                       Inv, DateTimeStyles.None, out d)) return true;
            if (DateTime.TryParse(s, Inv, DateTimeStyles.AllowWhiteSpaces | DateTimeStyles.NoCurrentDateDefault, out d)
                || DateTime.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces | DateTimeStyles.NoCurrentDateDefault, out d))
            {
                if (d.Date == DateTime.MinValue.Date) d = new DateTime(1899, 12, 30) + d.TimeOfDay; // time only: Jet's day zero
                return true;
            }
            return false;
        }

        static bool LooksIsoDate(string s)
        {
            return s.Length >= 19 && s.Length <= 27 && s[4] == '-' && s[7] == '-' && s[10] == ' ' && s[13] == ':' && s[16] == ':'
                   && char.IsDigit(s[0]) && char.IsDigit(s[18]);
        }

        // A value going into SQLite: Jet's True is -1, dates are stored as sortable text.
        internal static object ToDb(object v)
        {
            if (v == null || v is DBNull || v is System.Reflection.Missing) return DBNull.Value;
            if (v is bool) return (bool)v ? -1L : 0L;
            if (v is DateTime) return FormatDate((DateTime)v);
            if (v is float) return double.Parse(((float)v).ToString("R", Inv), Inv);
            if (v is decimal) return (double)(decimal)v;
            if (v is Enum) return Convert.ToInt64(v, Inv);
            if (v is char) return v.ToString();
            if (v is Guid) return ((Guid)v).ToString("B");
            if (v is byte || v is sbyte || v is short || v is ushort || v is int || v is uint) return Convert.ToInt64(v, Inv);
            return v;
        }

        // A value read from SQLite or assigned by a caller, made into the .NET type DAO gives for t.
        internal static object Coerce(DataTypeEnum t, object v)
        {
            if (v == null || v is DBNull || v is System.Reflection.Missing) return DBNull.Value;
            switch (t)
            {
                case DataTypeEnum.dbBoolean:
                    if (v is string)
                    {
                        var s = ((string)v).Trim().ToLowerInvariant();
                        if (s == "true" || s == "yes") return true;
                        if (s == "false" || s == "no" || s.Length == 0) return false;
                    }
                    return Convert.ToDouble(Num(v), Inv) != 0;
                case DataTypeEnum.dbByte: return Convert.ToByte(Num(v), Inv);
                case DataTypeEnum.dbInteger: return Convert.ToInt16(Num(v), Inv);
                case DataTypeEnum.dbLong: return Convert.ToInt32(Num(v), Inv);
                case DataTypeEnum.dbBigInt: return Convert.ToInt64(Num(v), Inv);
                case DataTypeEnum.dbSingle: return Convert.ToSingle(Num(v), Inv);
                case DataTypeEnum.dbDouble: case DataTypeEnum.dbFloat: return Convert.ToDouble(Num(v), Inv);
                case DataTypeEnum.dbCurrency: case DataTypeEnum.dbDecimal: case DataTypeEnum.dbNumeric: return Convert.ToDecimal(Num(v), Inv);
                case DataTypeEnum.dbDate: case DataTypeEnum.dbTime: case DataTypeEnum.dbTimeStamp:
                    if (v is DateTime) return v;
                    if (v is string) { DateTime d; if (TryParseDate((string)v, out d)) return d; throw Error(3421, "Data type conversion error: '" + v + "' is not a date."); }
                    return DateTime.FromOADate(Convert.ToDouble(v, Inv));
                case DataTypeEnum.dbText: case DataTypeEnum.dbMemo: case DataTypeEnum.dbChar:
                    if (v is string) return v;
                    if (v is DateTime) return ((DateTime)v).ToString(CultureInfo.CurrentCulture);
                    if (v is bool) return (bool)v ? "True" : "False";
                    if (v is byte[]) return Encoding.Unicode.GetString((byte[])v);
                    return Convert.ToString(v, CultureInfo.CurrentCulture);
                case DataTypeEnum.dbLongBinary: case DataTypeEnum.dbBinary: case DataTypeEnum.dbVarBinary:
                    if (v is string) return Encoding.Unicode.GetBytes((string)v);
                    return v;
                case DataTypeEnum.dbGUID:
                    return v is string ? (object)new Guid((string)v) : v;
            }
            return v;
        }

        static object Num(object v)
        {
            if (v is bool) return (bool)v ? -1 : 0;
            if (v is Enum) return Convert.ToInt64(v, Inv);
            if (v is DateTime) return ((DateTime)v).ToOADate();
            if (v is string)
            {
                var s = ((string)v).Trim();
                double d;
                if (double.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, out d) || double.TryParse(s, NumberStyles.Any, Inv, out d)) return d;
                throw Error(3421, "Data type conversion error: '" + v + "' is not a number.");
            }
            return v;
        }

        // The value of a column with no declared type (an expression): whole numbers as Long,
        // text in the stored date format as Date.
        internal static object Infer(object v)
        {
            if (v is long) { long l = (long)v; return l >= int.MinValue && l <= int.MaxValue ? (object)(int)l : l; }
            if (v is string) { var s = (string)v; DateTime d; if (LooksIsoDate(s) && TryParseDate(s, out d)) return d; }
            return v;
        }

        internal static DataTypeEnum TypeOfValue(object v)
        {
            if (v is bool) return DataTypeEnum.dbBoolean;
            if (v is byte) return DataTypeEnum.dbByte;
            if (v is short) return DataTypeEnum.dbInteger;
            if (v is int) return DataTypeEnum.dbLong;
            if (v is long) return DataTypeEnum.dbBigInt;
            if (v is float) return DataTypeEnum.dbSingle;
            if (v is double) return DataTypeEnum.dbDouble;
            if (v is decimal) return DataTypeEnum.dbCurrency;
            if (v is DateTime) return DataTypeEnum.dbDate;
            if (v is byte[]) return DataTypeEnum.dbLongBinary;
            return DataTypeEnum.dbText;
        }

        // Reads a column without failing on text that Mono.Data.Sqlite cannot parse as the
        // declared type (e.g. a US date string in a DATETIME column).
        internal static object ReadRaw(SqliteDataReader r, int i)
        {
            if (r.IsDBNull(i)) return DBNull.Value;
            try { return r.GetValue(i); } catch (FormatException) { } catch (InvalidCastException) { } catch (OverflowException) { }
            try { return r.GetString(i); } catch (InvalidCastException) { }
            try { return r.GetDouble(i); } catch (InvalidCastException) { }
            return DBNull.Value;
        }

        // ---- Jet SQL ------------------------------------------------------------------------

        internal enum TK { Space, Str, Ident, Word, Num, Punct }

        internal sealed class Tok
        {
            public TK K; public string T;
            public Tok(TK k, string t) { K = k; T = t; }
            public override string ToString() { return T; }
            public bool Is(string w) { return (K == TK.Word || K == TK.Punct) && string.Equals(T, w, StringComparison.OrdinalIgnoreCase); }
        }

        // Splits Jet SQL into tokens; "text" strings become 'text' and #date# literals become
        // 'yyyy-MM-dd HH:mm:ss' strings on the way.
        internal static List<Tok> Tokenize(string s)
        {
            var list = new List<Tok>();
            int i = 0, n = s.Length;
            while (i < n)
            {
                char c = s[i];
                int st = i;
                if (char.IsWhiteSpace(c)) { while (i < n && char.IsWhiteSpace(s[i])) i++; list.Add(new Tok(TK.Space, " ")); continue; }
                if (c == '\'' || c == '"')
                {
                    var sb = new StringBuilder();
                    i++;
                    while (i < n)
                    {
                        if (s[i] == c) { if (i + 1 < n && s[i + 1] == c) { sb.Append(c); i += 2; continue; } i++; break; }
                        sb.Append(s[i]); i++;
                    }
                    list.Add(new Tok(TK.Str, "'" + sb.ToString().Replace("'", "''") + "'"));
                    continue;
                }
                if (c == '[')
                {
                    int e = s.IndexOf(']', i);
                    if (e < 0) e = n - 1;
                    list.Add(new Tok(TK.Ident, s.Substring(i, e - i + 1))); i = e + 1; continue;
                }
                if (c == '#')
                {
                    int e = s.IndexOf('#', i + 1);
                    DateTime d;
                    if (e > i && e - i < 40 && TryParseDate(s.Substring(i + 1, e - i - 1), out d))
                    {
                        list.Add(new Tok(TK.Str, "'" + FormatDate(d) + "'")); i = e + 1; continue;
                    }
                    list.Add(new Tok(TK.Punct, "#")); i++; continue;
                }
                if (char.IsLetter(c) || c == '_')
                {
                    while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '$')) i++;
                    list.Add(new Tok(TK.Word, s.Substring(st, i - st))); continue;
                }
                if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
                {
                    while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                    if (i < n && (s[i] == 'e' || s[i] == 'E') && i + 1 < n && (char.IsDigit(s[i + 1]) || ((s[i + 1] == '-' || s[i + 1] == '+') && i + 2 < n && char.IsDigit(s[i + 2]))))
                    { i += 2; while (i < n && char.IsDigit(s[i])) i++; }
                    list.Add(new Tok(TK.Num, s.Substring(st, i - st))); continue;
                }
                if (i + 1 < n)
                {
                    string two = s.Substring(i, 2);
                    if (two == "<>" || two == "<=" || two == ">=" || two == "!=" || two == "||") { list.Add(new Tok(TK.Punct, two)); i += 2; continue; }
                }
                list.Add(new Tok(TK.Punct, c.ToString())); i++;
            }
            return list;
        }

        internal static string Join(IEnumerable<Tok> toks)
        {
            var sb = new StringBuilder();
            foreach (var t in toks) sb.Append(t.T);
            return sb.ToString().Trim();
        }

        static int NextSig(List<Tok> t, int i) { for (int j = i + 1; j < t.Count; j++) if (t[j].K != TK.Space) return j; return -1; }
        static int PrevSig(List<Tok> t, int i) { for (int j = i - 1; j >= 0; j--) if (t[j].K != TK.Space) return j; return -1; }

        // Rewrites the Jet parts of an SQL statement or expression that SQLite reads otherwise:
        // True/False, & (joining text), MOD, Left( and Right(, LIKE's * and ? wildcards, DELETE * FROM, SELECT TOP n,
        // DISTINCTROW and the ! qualifier. Dates and "strings" were already made by Tokenize.
        internal static string TranslateExpr(string jet)
        {
            var t = Tokenize(jet);
            for (int i = 0; i < t.Count; i++)
            {
                var k = t[i];
                if (k.K == TK.Word)
                {
                    int nx = NextSig(t, i), pv = PrevSig(t, i);
                    bool call = nx >= 0 && t[nx].T == "(";
                    bool qualified = pv >= 0 && t[pv].T == ".";
                    if (!call && !qualified && k.Is("True")) t[i] = new Tok(TK.Num, "-1");
                    else if (!call && !qualified && k.Is("False")) t[i] = new Tok(TK.Num, "0");
                    else if (k.Is("MOD")) t[i] = new Tok(TK.Punct, "%");
                    else if (call && (k.Is("Left") || k.Is("Right"))) t[i] = new Tok(TK.Word, "Jet" + k.T); // LEFT and RIGHT are keywords in SQLite
                    else if (k.Is("DISTINCTROW")) t[i] = new Tok(TK.Word, "DISTINCT");
                    else if (k.Is("LIKE") && nx >= 0 && t[nx].K == TK.Str) t[nx] = new Tok(TK.Str, LikePattern(t[nx].T));
                    else if (k.Is("DELETE") && nx >= 0)
                    {
                        // DELETE * FROM t, DELETE t.* FROM t
                        int f = nx;
                        while (f >= 0 && !t[f].Is("FROM") && (t[f].T == "*" || t[f].T == "." || t[f].K == TK.Ident || (t[f].K == TK.Word && !t[f].Is("FROM")))) f = NextSig(t, f);
                        if (f > nx && t[f].Is("FROM")) for (int j = nx; j < f; j++) t[j] = new Tok(TK.Space, j == nx ? " " : "");
                    }
                    else if (k.Is("TOP") && pv >= 0 && (t[pv].Is("SELECT") || t[pv].Is("DISTINCT") || t[pv].Is("ALL")) && nx >= 0 && t[nx].K == TK.Num)
                    {
                        string count = t[nx].T;
                        t[i] = new Tok(TK.Space, ""); t[nx] = new Tok(TK.Space, "");
                        int pc = NextSig(t, nx);
                        if (pc >= 0 && t[pc].Is("PERCENT")) t[pc] = new Tok(TK.Space, "");
                        // LIMIT goes at the end of this SELECT: before the ")" that closes it, or at the end.
                        int depth = 0, end = t.Count;
                        for (int j = i; j < t.Count; j++)
                        {
                            if (t[j].T == "(") depth++;
                            else if (t[j].T == ")") { if (depth == 0) { end = j; break; } depth--; }
                            else if (t[j].T == ";" && depth == 0) { end = j; break; }
                        }
                        t.Insert(end, new Tok(TK.Word, " LIMIT " + count + " "));
                    }
                }
                else if (k.K == TK.Punct)
                {
                    if (k.T == "&") t[i] = new Tok(TK.Punct, "||");
                    else if (k.T == "!" )
                    {
                        int pv = PrevSig(t, i), nx = NextSig(t, i);
                        if (pv >= 0 && nx >= 0 && (t[pv].K == TK.Ident || t[pv].K == TK.Word) && (t[nx].K == TK.Ident || t[nx].K == TK.Word)) t[i] = new Tok(TK.Punct, ".");
                    }
                }
            }
            string r = Join(t);
            while (r.EndsWith(";")) r = r.Substring(0, r.Length - 1).TrimEnd();
            return r;
        }

        // Jet LIKE wildcards: * any run, ? one character, [*] [?] [#] the characters themselves.
        static string LikePattern(string quoted)
        {
            string s = quoted.Substring(1, quoted.Length - 2);
            var sb = new StringBuilder("'");
            for (int i = 0; i < s.Length; i++)
            {
                char c = s[i];
                if (c == '[' && i + 2 < s.Length && s[i + 2] == ']' && "*?#[".IndexOf(s[i + 1]) >= 0) { sb.Append(s[i + 1]); i += 2; }
                else if (c == '*') sb.Append('%');
                else if (c == '?') sb.Append('_');
                else sb.Append(c);
            }
            return sb.Append('\'').ToString();
        }

        // Splits at commas outside parentheses.
        internal static List<string> SplitTop(string s)
        {
            var parts = new List<string>();
            var cur = new List<Tok>();
            int depth = 0;
            foreach (var t in Tokenize(s))
            {
                if (t.T == "(") depth++;
                else if (t.T == ")") depth--;
                if (t.T == "," && depth == 0) { parts.Add(Join(cur)); cur.Clear(); continue; }
                cur.Add(t);
            }
            if (cur.Count > 0) parts.Add(Join(cur));
            return parts;
        }

        // A DAO DefaultValue as an SQLite DEFAULT literal.
        internal static string DefaultLiteral(object dv, DataTypeEnum t)
        {
            if (dv == null || dv is DBNull) return null;
            if (dv is bool) return (bool)dv ? "-1" : "0";
            if (dv is DateTime) return "'" + FormatDate((DateTime)dv) + "'";
            if (!(dv is string)) return Convert.ToString(ToDb(dv), Inv);
            string s = ((string)dv).Trim();
            if (s.StartsWith("=")) s = s.Substring(1).Trim();
            if (s.Length == 0) return null;
            double d;
            if (double.TryParse(s, NumberStyles.Float, Inv, out d) && t != DataTypeEnum.dbText && t != DataTypeEnum.dbMemo) return s;
            if (s[0] == '\'' || s[0] == '"' || s[0] == '#') { var tk = Tokenize(s); if (tk.Count == 1 && tk[0].K == TK.Str) return tk[0].T; }
            if (t == DataTypeEnum.dbBoolean)
            {
                if (s.Equals("True", StringComparison.OrdinalIgnoreCase) || s.Equals("Yes", StringComparison.OrdinalIgnoreCase)) return "-1";
                if (s.Equals("False", StringComparison.OrdinalIgnoreCase) || s.Equals("No", StringComparison.OrdinalIgnoreCase)) return "0";
            }
            if (t == DataTypeEnum.dbDate) { DateTime dt; if (TryParseDate(s, out dt)) return "'" + FormatDate(dt) + "'"; return null; }
            if (s.EndsWith(")")) return null; // a function such as Now(): no default here
            return "'" + s.Replace("'", "''") + "'";
        }
    }
}
