// Stand-in for Microsoft DAO, written for this project: DBEngine opens, creates and compacts
// database files, each of which is an SQLite file at the same path (handed on to SQLite).
using System;
using System.IO;
using Mono.Data.Sqlite;

namespace dao
{
    public class DBEngine
    {
        // Options: exclusive (ignored); ReadOnly; Connect such as ";pwd=x" (SQLite files carry no password).
        public virtual Database OpenDatabase(string Name, object Options = null, object ReadOnly = null, object Connect = null)
        {
            string path = Jet.NormalizePath(Name);
            if (string.IsNullOrEmpty(path) || !File.Exists(path))
                throw Jet.Error(3024, "Could not find file '" + Name + "'.");
            bool ro = ReadOnly != null && !(ReadOnly is System.Reflection.Missing) && Convert.ToBoolean(ReadOnly);
            return new Database(Name, path, ro);
        }

        public virtual Database CreateDatabase(string Name, string Locale, object Option = null)
        {
            string path = Jet.NormalizePath(Name);
            if (File.Exists(path)) throw Jet.Error(3204, "Database already exists: '" + Name + "'.");
            string dir = Path.GetDirectoryName(Path.GetFullPath(path));
            if (!Directory.Exists(dir)) throw Jet.Error(3044, "'" + dir + "' isn't a valid path.");
            SqliteConnection.CreateFile(path);
            return new Database(Name, path, false);
        }

        // Copies SrcName into a new, compacted DstName (SQLite's VACUUM INTO).
        public virtual void CompactDatabase(string SrcName, string DstName, object DstLocale = null, object Options = null, object SrcLocale = null)
        {
            string src = Jet.NormalizePath(SrcName), dst = Jet.NormalizePath(DstName);
            if (!File.Exists(src)) throw Jet.Error(3024, "Could not find file '" + SrcName + "'.");
            if (File.Exists(dst)) throw Jet.Error(3204, "Database already exists: '" + DstName + "'.");
            var db = new Database(SrcName, src, false);
            try { db.Exec("VACUUM INTO '" + Path.GetFullPath(dst).Replace("'", "''") + "'"); }
            finally { db.Close(); }
        }

        // Jet's cache and lock housekeeping: nothing to do for SQLite.
        public virtual void Idle(object Action = null) { }
    }

    public class DBEngineClass : DBEngine { }
}
