// Stand-in for Microsoft ADO (ADODB), written for this project: the Connection and Recordset that
// its callers use on a Jet database file (086's schema upgrade of the symbol database). A
// connection opens the file through the DAO stand-in, so the file is the same SQLite file whichever
// of ADO, DAO or OleDb opens it, and DAO's rewriting of Jet SQL serves here too.
using System;
using System.Text.RegularExpressions;

namespace ADODB
{
    public enum CursorLocationEnum { adUseNone = 1, adUseServer = 2, adUseClient = 3 }
    public enum ObjectStateEnum { adStateClosed = 0, adStateOpen = 1 }
    public enum CursorTypeEnum { adOpenUnspecified = -1, adOpenForwardOnly = 0, adOpenKeyset = 1, adOpenDynamic = 2, adOpenStatic = 3 }
    public enum LockTypeEnum { adLockUnspecified = -1, adLockReadOnly = 1, adLockPessimistic = 2, adLockOptimistic = 3, adLockBatchOptimistic = 4 }
    public enum DataTypeEnum { adSmallInt = 2, adInteger = 3, adSingle = 4, adDouble = 5, adDate = 7, adBoolean = 11, adVarWChar = 202, adLongVarWChar = 203, adLongVarBinary = 205 }

    public class Connection
    {
        internal dao.Database Db;

        public CursorLocationEnum CursorLocation { get; set; } = CursorLocationEnum.adUseServer;
        public ObjectStateEnum State { get { return Db == null ? ObjectStateEnum.adStateClosed : ObjectStateEnum.adStateOpen; } }

        // "Provider=...;Data Source=<file>": the file of the Data Source
        public void Open(string ConnectionString = "", string UserID = "", string Password = "", int Options = -1)
        {
            var m = Regex.Match(ConnectionString ?? "", @"Data Source\s*=\s*""?([^;""]+)", RegexOptions.IgnoreCase);
            if (!m.Success) throw new ArgumentException("No Data Source in the connection string");
            Db = new dao.DBEngine().OpenDatabase(m.Groups[1].Value.Trim());
        }

        public Recordset Execute(string CommandText)
        {
            Db.Execute(CommandText, dao.RecordsetOptionEnum.dbFailOnError);
            return null;
        }

        public void Close()
        {
            if (Db != null) Db.Close();
            Db = null;
        }
    }

    public class Recordset
    {
        dao.Recordset rs;

        public void Open(object Source, object ActiveConnection, CursorTypeEnum CursorType = CursorTypeEnum.adOpenUnspecified, LockTypeEnum LockType = LockTypeEnum.adLockUnspecified, int Options = -1)
        {
            rs = ((Connection)ActiveConnection).Db.OpenRecordset(Convert.ToString(Source), dao.RecordsetTypeEnum.dbOpenDynaset);
        }

        public Field Fields(object Index) { return new Field(rs, rs.Fields[Index]); }

        // ADO edits the current row by setting a field; Update writes the change
        public void Update()
        {
            if (rs.EditMode != (short)dao.EditModeEnum.dbEditNone) rs.Update();
        }

        public void Close() { rs.Close(); }
    }

    public class Field
    {
        readonly dao.Recordset rs;
        readonly dao.Field fld;

        internal Field(dao.Recordset rs, dao.Field field) { this.rs = rs; fld = field; }

        public string Name { get { return fld.Name; } }

        public object Value
        {
            get { return fld.Value; }
            set
            {
                if (rs.EditMode == (short)dao.EditModeEnum.dbEditNone) rs.Edit();
                fld.Value = value;
            }
        }
    }
}
