' Reads and writes the stored values of one result, identified by unique ID, symbol, country,
' exchange and symbol type, for code working through CallaRo.CVotingResultBase. Every Load and
' Save of booleans, dates, floats, float arrays and binary data works only on the cache held by
' CResultsMgr. Its key joins that identity with item, periodicity, compression and date. The
' delete methods run parameterized DAO query definitions, found by table name, against the
' database, and DeleteItem then drops the matching cache entry too.
Imports dao
Imports PelviLix.modDBUtils

' ****************************************************************
'   class used to read/write results from/to the DB or
'   from/to an in memory cache.
' ****************************************************************

Friend Class CResult
    Inherits CallaRo.CVotingResultBase

    ''' <summary>
    ''' These suffixes are appended to the table name to pick a stored query, e.g. table Results
    ''' with the delete-all suffix gives Results_DELETE_ALL_RESULTS.
    ''' </summary>
    Private Const QUERYDEF_INSERT_NAME As String = "_INSERT_RESULTS"
    Private Const QUERYDEF_UPDATE_NAME As String = "_UPDATE_RESULTS"
    Private Const QUERYDEF_DELETE_ALL_NAME As String = "_DELETE_ALL_RESULTS"
    Private Const QUERYDEF_DELETE_ITEM_NAME As String = "_DELETE_ITEM_RESULTS"

    ''' <summary>
    ''' Supplies the cache, and indexing it by a name returns a query definition.
    ''' </summary>
    Private moResultsMgr As CResultsMgr
    ''' <summary>
    ''' The recordset is handed in at construction, and this class only closes it, in Dispose.
    ''' </summary>
    Private mrsData As dao.Recordset

    Private msUniqueID As String
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As CallaRo.enuSymbolType

    Private msKey As String
    Private msTableName As String

    Friend Sub New(ByVal oResultsMgr As CResultsMgr, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal sTableName As String, ByVal rsData As dao.Recordset)
        moResultsMgr = oResultsMgr
        mrsData = rsData
        msUniqueID = sUniqueID
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        ' This identity prefix starts every cache key of this result. For example, ID u1, symbol
        ' ABC, country US, exchange X and symbol type 2 give u1;ABC;US;X;2.
        msKey = msUniqueID + ";" + sSymbol + ";" + sCountry + ";" + sExchange + ";" + CInt(nSymbolType).ToString()
        msTableName = sTableName
    End Sub

    Public Overrides Sub Dispose()
        If Not mrsData Is Nothing Then
            ' Closing errors are swallowed so Dispose doesn't throw. mrsData becomes Nothing only
            ' when Close succeeds, so a later Dispose tries to close it again.
            Try
                mrsData.Close()
                mrsData = Nothing
            Catch ex As Exception

            End Try
        End If
    End Sub
    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Return msUniqueID
        End Get
    End Property

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return msSymbol
        End Get
    End Property

    Public Overrides ReadOnly Property Country() As String
        Get
            Return msCountry
        End Get
    End Property

    Public Overrides ReadOnly Property Exchange() As String
        Get
            Return msExchange
        End Get
    End Property

    Public Overrides ReadOnly Property SymbolType() As CallaRo.enuSymbolType
        Get
            Return mnSymbolType
        End Get
    End Property

    Public Overrides Function LoadBoolean(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef bData As Boolean) As Boolean
        Dim sKey As String
        sKey = MakeKey(sItem, nPeriodicity, nCompression, dDate)

        ' Only the cache is consulted. A miss returns False and leaves bData as the caller passed
        ' it.
        If moResultsMgr.Cache.GetItem(sKey, bData) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Overrides Function LoadDate(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef dValue As Date) As Boolean
        Dim sKey As String
        sKey = MakeKey(sItem, nPeriodicity, nCompression, dDate)

        If moResultsMgr.Cache.GetItem(sKey, dValue) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Overrides Function LoadFloat(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef fData As Single) As Boolean
        Dim sKey As String
        sKey = MakeKey(sItem, nPeriodicity, nCompression, dDate)

        If moResultsMgr.Cache.GetItem(sKey, fData) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Overrides Function LoadFloatArray(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef afValues() As Single) As Integer
        Dim sKey As String

        sKey = MakeKey(sItem, nPeriodicity, nCompression, dDate)

        ' On a hit, afValues refers to the cached array itself, so writing into it changes the
        ' stored result. An empty cached array also returns 0, the same count as a miss.
        If moResultsMgr.Cache.GetItem(sKey, afValues) Then
            Return afValues.Length
        Else
            Return 0
        End If
    End Function

    Public Overrides Sub SaveBoolean(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal bData As Boolean)
        ' UpdateItem replaces any earlier value under the same key, so repeated saves for one
        ' item, periodicity, compression and date keep only the latest.
        moResultsMgr.Cache.UpdateItem(MakeKey(sItem, nPeriodicity, nCompression, dDate), bData)
    End Sub
    Public Overrides Sub SaveDate(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal dValue As Date)
        moResultsMgr.Cache.UpdateItem(MakeKey(sItem, nPeriodicity, nCompression, dDate), dValue)
    End Sub
    Public Overrides Sub SaveFloat(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal fData As Single)
        moResultsMgr.Cache.UpdateItem(MakeKey(sItem, nPeriodicity, nCompression, dDate), fData)
    End Sub

    Public Overrides Sub SaveFloatArray(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef afValue() As Single)
        ' A Single() goes to the System.Array overload of UpdateItem, so the cache keeps its own
        ' copy, and later changes to afValue don't alter the saved value.
        moResultsMgr.Cache.UpdateItem(MakeKey(sItem, nPeriodicity, nCompression, dDate), afValue)
    End Sub

    Public Overrides Function LoadResults(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef atResults() As CallaRo.TypeResult) As Integer
        Return 0
    End Function

    Public Overrides Sub SaveResults(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal nNumResults As Integer, ByRef atResults() As CallaRo.TypeResult)

    End Sub

    '*****************************************************
    '*
    '*  Function:       LoadBinary
    '*
    '*****************************************************
    Public Overrides Function LoadBinary(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String) As Byte()
        Dim sKey As String
        ' Starting at Nothing means a miss returns Nothing. A hit returns the cached array itself,
        ' not a copy.
        Dim abyData() As Byte = Nothing

        sKey = MakeKey(sItem, nPeriodicity, nCompression, dDate)

        If moResultsMgr.Cache.GetItem(sKey, abyData) Then
            Return abyData
        Else
            Return Nothing
        End If
    End Function

    '*****************************************************
    '*
    '*  Function:       SaveBinary
    '*
    '*****************************************************
    Public Overrides Sub SaveBinary(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal abyData() As Byte)
        ' Byte() goes to the System.Array overload, so the cache stores a copy of abyData.
        moResultsMgr.Cache.UpdateItem(MakeKey(sItem, nPeriodicity, nCompression, dDate), abyData)
    End Sub

    '*****************************************************
    '*
    '*  Procedure:      DeleteALL
    '*
    '*****************************************************
    Public Overrides Sub DeleteAll()
        Dim rdQueryDef As dao.QueryDef

        ' Each table needs its own delete-all query taking these five named parameters; looking up
        ' a parameter the query lacks raises an error.
        rdQueryDef = moResultsMgr(msTableName + QUERYDEF_DELETE_ALL_NAME)
        rdQueryDef.Parameters("parUniqueID").Value = msUniqueID
        rdQueryDef.Parameters("parSymbol").Value = msSymbol
        rdQueryDef.Parameters("parCountry").Value = msCountry
        rdQueryDef.Parameters("parExchange").Value = msExchange
        rdQueryDef.Parameters("parSymbolType").Value = mnSymbolType
        ' dbFailOnError makes a failed delete raise an error. Only database rows are deleted here,
        ' and the cache is left as it is.
        rdQueryDef.Execute(dao.RecordsetOptionEnum.dbFailOnError)
    End Sub

    '*****************************************************
    '*
    '*  Procedure:      DeleteItem
    '*
    '*****************************************************
    Public Overrides Sub DeleteItem(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String)
        Dim rdQueryDef As dao.QueryDef
        ' The item delete needs four more parameters than the delete-all query, so that it narrows
        ' the rows to one item, periodicity, compression and date.
        rdQueryDef = moResultsMgr(msTableName + QUERYDEF_DELETE_ITEM_NAME)
        rdQueryDef.Parameters("parUniqueID").Value = msUniqueID
        rdQueryDef.Parameters("parSymbol").Value = msSymbol
        rdQueryDef.Parameters("parCountry").Value = msCountry
        rdQueryDef.Parameters("parExchange").Value = msExchange
        rdQueryDef.Parameters("parSymbolType").Value = mnSymbolType
        rdQueryDef.Parameters("parPeriodicity").Value = nPeriodicity
        rdQueryDef.Parameters("parCompression").Value = nCompression
        rdQueryDef.Parameters("parDate").Value = dDate
        rdQueryDef.Parameters("parItem").Value = sItem
        rdQueryDef.Execute(dao.RecordsetOptionEnum.dbFailOnError)
        ' A failed Execute raises before this line, so the cache entry is dropped only after the
        ' database delete succeeds. Removing a key that isn't cached does nothing.
        moResultsMgr.Cache.RemoveItem(MakeKey(sItem, nPeriodicity, nCompression, dDate))
    End Sub

    '*****************************************************
    '*
    '*  Function:       GetResult
    '*
    '*****************************************************
    Public Overrides Function GetResult(ByVal sUniqueID As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType) As CallaRo.CVotingResultBase
        ' Delegates to the shared manager, so a result for another identity uses the same cache
        ' and query definitions.
        Return moResultsMgr.GetResult(sUniqueID, sSymbol, sCountry, sExchange, nSymbolType)
    End Function

    Private Function MakeKey(ByVal sItem As String, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date) As String
        ' The full key adds four parts to the prefix. For example, prefix u1;ABC;US;X;2, item
        ' Close, periodicity 1 and compression 5 give u1;ABC;US;X;2;Close;1;5; followed by the
        ' date as DateFormatToUS formats it. Loads, saves and DeleteItem must all build the key
        ' this way to meet the same cache entry.
        Return msKey + ";" + sItem + ";" + CInt(nPeriodicity).ToString() + ";" + nCompression.ToString() + ";" + DateFormatToUS(dDate)
    End Function
End Class
