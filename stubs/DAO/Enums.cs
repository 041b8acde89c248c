// Stand-in for Microsoft DAO, written for this project: the DAO enumerations its callers use,
// with DAO's values. The work is handed on to SQLite (see Database.cs).
namespace dao
{
    public enum DataTypeEnum
    {
        dbBoolean = 1, dbByte = 2, dbInteger = 3, dbLong = 4, dbCurrency = 5, dbSingle = 6,
        dbDouble = 7, dbDate = 8, dbBinary = 9, dbText = 10, dbLongBinary = 11, dbMemo = 12,
        dbGUID = 15, dbBigInt = 16, dbVarBinary = 17, dbChar = 18, dbNumeric = 19,
        dbDecimal = 20, dbFloat = 21, dbTime = 22, dbTimeStamp = 23
    }

    public enum RecordsetTypeEnum
    {
        dbOpenTable = 1, dbOpenDynaset = 2, dbOpenSnapshot = 4, dbOpenForwardOnly = 8, dbOpenDynamic = 16
    }

    public enum RecordsetOptionEnum
    {
        dbDenyWrite = 1, dbDenyRead = 2, dbReadOnly = 4, dbAppendOnly = 8, dbInconsistent = 16,
        dbConsistent = 32, dbSQLPassThrough = 64, dbFailOnError = 128, dbForwardOnly = 256,
        dbSeeChanges = 512, dbRunAsync = 1024, dbExecDirect = 2048
    }

    public enum UpdateTypeEnum
    {
        dbUpdateRegular = 1, dbUpdateCurrentRecord = 2, dbUpdateBatch = 4
    }

    public enum UpdateCriteriaEnum
    {
        // dbUpdateRegular is here because callers pass UpdateCriteriaEnum.dbUpdateRegular to Update.
        dbUpdateRegular = 1,
        dbCriteriaKey = 1, dbCriteriaModValues = 2, dbCriteriaAllCols = 4, dbCriteriaTimestamp = 8,
        dbCriteriaDeleteInsert = 16, dbCriteriaUpdate = 32
    }

    public enum EditModeEnum
    {
        dbEditNone = 0, dbEditInProgress = 1, dbEditAdd = 2
    }

    public enum DatabaseTypeEnum
    {
        dbVersion10 = 1, dbEncrypt = 2, dbDecrypt = 4, dbVersion11 = 8, dbVersion20 = 16,
        dbVersion30 = 32, dbVersion40 = 64, dbVersion120 = 128
    }

    public enum IdleEnum
    {
        dbFreeLocks = 1, dbRefreshCache = 8
    }
}
