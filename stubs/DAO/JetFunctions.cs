// Stand-in for Microsoft DAO, written for this project: Jet SQL functions that SQLite lacks
// (Left and Right as JetLeft and JetRight, Mid, Len, UCase, LCase, Nz, Int, Val, CStr, CLng, CInt, CDbl, CSng, Year, Month,
// Day, Now, Date), registered with SQLite through Mono.Data.Sqlite so Jet SQL runs unchanged.
using System;
using System.Globalization;
using Mono.Data.Sqlite;

namespace dao
{
    internal static class JetFunctions
    {
        static bool done;
        internal static void Register()
        {
            if (done) return;
            done = true;
            foreach (var t in typeof(JetFunctions).GetNestedTypes(System.Reflection.BindingFlags.NonPublic))
                if (typeof(SqliteFunction).IsAssignableFrom(t)) SqliteFunction.RegisterFunction(t);
        }

        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        static bool Null(object o) { return o == null || o is DBNull; }
        static string S(object o) { return Convert.ToString(o, Inv); }
        static int I(object o) { return Convert.ToInt32(o, Inv); }
        static double D(object o) { return Convert.ToDouble(o, Inv); }
        static object Date(object o)
        {
            if (Null(o)) return null;
            if (o is string) { DateTime d; if (Jet.TryParseDate((string)o, out d)) return d; return null; }
            return DateTime.FromOADate(D(o));
        }

        [SqliteFunction(Name = "JETLEFT", Arguments = 2, FuncType = FunctionType.Scalar)]
        sealed class FLeft : SqliteFunction { public override object Invoke(object[] a) { if (Null(a[0])) return DBNull.Value; var s = S(a[0]); int n = Math.Max(0, I(a[1])); return n >= s.Length ? s : s.Substring(0, n); } }

        [SqliteFunction(Name = "JETRIGHT", Arguments = 2, FuncType = FunctionType.Scalar)]
        sealed class FRight : SqliteFunction { public override object Invoke(object[] a) { if (Null(a[0])) return DBNull.Value; var s = S(a[0]); int n = Math.Max(0, I(a[1])); return n >= s.Length ? s : s.Substring(s.Length - n); } }

        [SqliteFunction(Name = "MID", Arguments = -1, FuncType = FunctionType.Scalar)]
        sealed class FMid : SqliteFunction
        {
            public override object Invoke(object[] a)
            {
                if (Null(a[0])) return DBNull.Value;
                var s = S(a[0]); int st = Math.Max(1, I(a[1])) - 1;
                if (st >= s.Length) return "";
                int len = a.Length > 2 && !Null(a[2]) ? Math.Min(I(a[2]), s.Length - st) : s.Length - st;
                return s.Substring(st, Math.Max(0, len));
            }
        }

        [SqliteFunction(Name = "LEN", Arguments = 1, FuncType = FunctionType.Scalar)]
        sealed class FLen : SqliteFunction { public override object Invoke(object[] a) { if (Null(a[0])) return DBNull.Value; return (long)S(a[0]).Length; } }

        [SqliteFunction(Name = "UCASE", Arguments = 1, FuncType = FunctionType.Scalar)]
        sealed class FUCase : SqliteFunction { public override object Invoke(object[] a) { return Null(a[0]) ? (object)DBNull.Value : S(a[0]).ToUpper(); } }

        [SqliteFunction(Name = "LCASE", Arguments = 1, FuncType = FunctionType.Scalar)]
        sealed class FLCase : SqliteFunction { public override object Invoke(object[] a) { return Null(a[0]) ? (object)DBNull.Value : S(a[0]).ToLower(); } }

        [SqliteFunction(Name = "NZ", Arguments = -1, FuncType = FunctionType.Scalar)]
        sealed class FNz : SqliteFunction { public override object Invoke(object[] a) { if (!Null(a[0])) return a[0]; return a.Length > 1 ? a[1] : (object)0L; } }

        [SqliteFunction(Name = "INT", Arguments = 1, FuncType = FunctionType.Scalar)]
        sealed class FInt : SqliteFunction { public override object Invoke(object[] a) { return Null(a[0]) ? (object)DBNull.Value : (long)Math.Floor(D(a[0])); } }

        [SqliteFunction(Name = "VAL", Arguments = 1, FuncType = FunctionType.Scalar)]
        sealed class FVal : SqliteFunction
        {
            public override object Invoke(object[] a)
            {
                if (Null(a[0])) return DBNull.Value;
                var s = S(a[0]).Trim(); int n = 0;
                while (n < s.Length && (char.IsDigit(s[n]) || s[n] == '.' || (n == 0 && (s[n] == '-' || s[n] == '+')))) n++;
                double d; return double.TryParse(s.Substring(0, n), NumberStyles.Float, Inv, out d) ? d : 0.0;
            }
        }

        [SqliteFunction(Name = "CSTR", Arguments = 1, FuncType = FunctionType.Scalar)]
        sealed class FCStr : SqliteFunction { public override object Invoke(object[] a) { return Null(a[0]) ? (object)DBNull.Value : S(a[0]); } }

        [SqliteFunction(Name = "CLNG", Arguments = 1, FuncType = FunctionType.Scalar)]
        sealed class FCLng : SqliteFunction { public override object Invoke(object[] a) { return Null(a[0]) ? (object)DBNull.Value : (long)Math.Round(D(a[0])); } }

        [SqliteFunction(Name = "CINT", Arguments = 1, FuncType = FunctionType.Scalar)]
        sealed class FCInt : SqliteFunction { public override object Invoke(object[] a) { return Null(a[0]) ? (object)DBNull.Value : (long)Math.Round(D(a[0])); } }

        [SqliteFunction(Name = "CDBL", Arguments = 1, FuncType = FunctionType.Scalar)]
        sealed class FCDbl : SqliteFunction { public override object Invoke(object[] a) { return Null(a[0]) ? (object)DBNull.Value : D(a[0]); } }

        [SqliteFunction(Name = "CSNG", Arguments = 1, FuncType = FunctionType.Scalar)]
        sealed class FCSng : SqliteFunction { public override object Invoke(object[] a) { return Null(a[0]) ? (object)DBNull.Value : (double)(float)D(a[0]); } }

        [SqliteFunction(Name = "YEAR", Arguments = 1, FuncType = FunctionType.Scalar)]
        sealed class FYear : SqliteFunction { public override object Invoke(object[] a) { var d = Date(a[0]); return d == null ? (object)DBNull.Value : (long)((DateTime)d).Year; } }

        [SqliteFunction(Name = "MONTH", Arguments = 1, FuncType = FunctionType.Scalar)]
        sealed class FMonth : SqliteFunction { public override object Invoke(object[] a) { var d = Date(a[0]); return d == null ? (object)DBNull.Value : (long)((DateTime)d).Month; } }

        [SqliteFunction(Name = "DAY", Arguments = 1, FuncType = FunctionType.Scalar)]
        sealed class FDay : SqliteFunction { public override object Invoke(object[] a) { var d = Date(a[0]); return d == null ? (object)DBNull.Value : (long)((DateTime)d).Day; } }

        [SqliteFunction(Name = "NOW", Arguments = 0, FuncType = FunctionType.Scalar)]
        sealed class FNow : SqliteFunction { public override object Invoke(object[] a) { var n = DateTime.Now; return Jet.FormatDate(n.AddTicks(-(n.Ticks % TimeSpan.TicksPerSecond))); } }

        [SqliteFunction(Name = "DATE", Arguments = 0, FuncType = FunctionType.Scalar)]
        sealed class FDate : SqliteFunction { public override object Invoke(object[] a) { return Jet.FormatDate(DateTime.Today); } }
    }
}
