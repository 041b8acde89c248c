Option Strict On
Option Explicit On
Imports System.IO
Imports CallaRo

''' <summary>
''' Written for this project from its callers (CBrokerUtils, 079's game control), as COrderDatabase
''' stores orders: one broker's position managers in two tables, OpenPositions and
''' HistoricalPositions, each row keyed by Brokerage, ID and AccountName (the keys 079's database
''' updates give the tables), with the manager's binary form in the PositionData field.
''' </summary>
Public Class CPositionDatabase
    Implements System.IDisposable

    Private Const OPEN_POSITIONS_TABLE As String = "OpenPositions"
    Private Const HIST_POSITIONS_TABLE As String = "HistoricalPositions"

    Private Const QUERYDEF_DELETE As String = "_DELETE"
    Private Const QUERYDEF_DELETE_BY_ACCOUNT As String = "_DELETE_BY_ACCOUNT"

    Private moBrokerageDB As dao.Database
    Private msBroker As String

    <CLSCompliant(False)> _
    Public Sub New(ByVal sBroker As String, ByVal oBrokerageDB As dao.Database)
        msBroker = sBroker
        moBrokerageDB = oBrokerageDB
        Call SetupQueryDefs()
    End Sub

    ''' <summary>
    ''' Only drops the reference; the database stays open with the caller.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        moBrokerageDB = Nothing
        GC.SuppressFinalize(Me)
    End Sub

    Public Sub LoadOpenPositions(ByVal colOpenPositions As IPositionCollection)
        If moBrokerageDB Is Nothing OrElse colOpenPositions Is Nothing Then Return

        colOpenPositions.ClearPositions()
        For Each oPositionMgr As IPositionManager In LoadPositions(OPEN_POSITIONS_TABLE)
            colOpenPositions.AddPosition(oPositionMgr)
        Next
    End Sub

    Public Sub LoadHistPositions(ByVal colHistPositions As IPositionHistCollection)
        If moBrokerageDB Is Nothing OrElse colHistPositions Is Nothing Then Return

        colHistPositions.ClearPositions()
        For Each oPositionMgr As IPositionManager In LoadPositions(HIST_POSITIONS_TABLE)
            colHistPositions.AddPosition(oPositionMgr)
        Next
    End Sub

    ''' <summary>
    ''' Insert replaces: a stored row of the same ID is deleted first.
    ''' </summary>
    Public Sub Insert(ByVal oPositionMgr As IPositionManager, ByVal bHistorical As Boolean)
        Dim oRS As dao.Recordset

        If moBrokerageDB Is Nothing OrElse oPositionMgr Is Nothing Then Return

        Call Remove(oPositionMgr, bHistorical)
        oRS = moBrokerageDB.OpenRecordset(TableName(bHistorical), dao.RecordsetTypeEnum.dbOpenDynaset)
        oRS.AddNew()
        oRS.Fields("Brokerage").Value = msBroker
        oRS.Fields("ID").Value = oPositionMgr.ID
        oRS.Fields("AccountName").Value = oPositionMgr.AccountName
        WritePositionData(oPositionMgr, oRS)
        oRS.Update(dao.UpdateTypeEnum.dbUpdateRegular, False)
        oRS.Close()
    End Sub

    ''' <summary>
    ''' Rewrites a stored row; a position with no row is not added.
    ''' </summary>
    Public Sub Update(ByVal oPositionMgr As IPositionManager, ByVal bHistorical As Boolean)
        Dim oRS As dao.Recordset

        If moBrokerageDB Is Nothing OrElse oPositionMgr Is Nothing Then Return

        oRS = OpenByID(TableName(bHistorical), oPositionMgr.ID)
        If oRS.EOF = False Then
            oRS.Edit()
            oRS.Fields("AccountName").Value = oPositionMgr.AccountName
            WritePositionData(oPositionMgr, oRS)
            oRS.Update(dao.UpdateTypeEnum.dbUpdateRegular, False)
        End If
        oRS.Close()
    End Sub

    Public Sub Remove(ByVal oPositionMgr As IPositionManager, ByVal bHistorical As Boolean)
        Dim oSQL As dao.QueryDef

        If moBrokerageDB Is Nothing OrElse oPositionMgr Is Nothing Then Return

        oSQL = moBrokerageDB.QueryDefs.Item(TableName(bHistorical) & QUERYDEF_DELETE)
        oSQL.Parameters("parBrokerage").Value = msBroker
        oSQL.Parameters("parID").Value = oPositionMgr.ID
        oSQL.Execute()
    End Sub

    ''' <summary>
    ''' Deletes the account's rows of this broker from both tables.
    ''' </summary>
    Public Sub RemoveAllByAccount(ByVal sAccountName As String)
        Dim oSQL As dao.QueryDef

        If moBrokerageDB Is Nothing Then Return

        For Each sTable As String In New String() {OPEN_POSITIONS_TABLE, HIST_POSITIONS_TABLE}
            oSQL = moBrokerageDB.QueryDefs.Item(sTable & QUERYDEF_DELETE_BY_ACCOUNT)
            oSQL.Parameters("parBrokerage").Value = msBroker
            oSQL.Parameters("parAccountName").Value = sAccountName
            oSQL.Execute()
        Next
    End Sub

    Private Function LoadPositions(ByVal sTable As String) As List(Of IPositionManager)
        Dim listPositions As New List(Of IPositionManager)
        Dim oQuery As dao.QueryDef
        Dim oRS As dao.Recordset
        Dim oReader As BinaryReader
        Dim oPositionMgr As IPositionManager

        oQuery = moBrokerageDB.CreateQueryDef("", "Parameters [parBrokerage] Text; Select [PositionData] From [" & sTable & "] Where [Brokerage] = [parBrokerage]")
        oQuery.Parameters("parBrokerage").Value = msBroker
        oRS = oQuery.OpenRecordset(dao.RecordsetTypeEnum.dbOpenForwardOnly)
        While oRS.EOF = False
            oReader = CDBUtils.ReadBinaryData(oRS.Fields("PositionData"))
            oPositionMgr = New CPositionManager
            oPositionMgr.FromBinary(oReader)
            oReader.Close()
            listPositions.Add(oPositionMgr)
            oRS.MoveNext()
        End While
        oRS.Close()
        Return listPositions
    End Function

    Private Function OpenByID(ByVal sTable As String, ByVal sID As String) As dao.Recordset
        Dim oQuery As dao.QueryDef

        oQuery = moBrokerageDB.CreateQueryDef("", "Parameters [parBrokerage] Text, [parID] Text; Select * From [" & sTable & "] Where [Brokerage] = [parBrokerage] AND [ID] = [parID]")
        oQuery.Parameters("parBrokerage").Value = msBroker
        oQuery.Parameters("parID").Value = sID
        Return oQuery.OpenRecordset(dao.RecordsetTypeEnum.dbOpenDynaset)
    End Function

    Private Sub WritePositionData(ByVal oPositionMgr As IPositionManager, ByVal oRS As dao.Recordset)
        Dim oStream As New MemoryStream()
        Dim oWriter As New BinaryWriter(oStream)

        oPositionMgr.ToBinary(oWriter)
        CDBUtils.AppendBinaryData(oStream, oRS.Fields("PositionData"))
        oWriter.Close()
    End Sub

    Private Shared Function TableName(ByVal bHistorical As Boolean) As String
        If bHistorical Then Return HIST_POSITIONS_TABLE
        Return OPEN_POSITIONS_TABLE
    End Function

    ''' <summary>
    ''' The stored delete queries, made anew by each instance as COrderDatabase makes its own.
    ''' </summary>
    Private Sub SetupQueryDefs()
        Dim sName As String

        For Each sTable As String In New String() {OPEN_POSITIONS_TABLE, HIST_POSITIONS_TABLE}
            sName = sTable & QUERYDEF_DELETE
            If QueryDefExists(sName) Then moBrokerageDB.QueryDefs.Delete(sName)
            moBrokerageDB.CreateQueryDef(sName, "Parameters [parBrokerage] Text, [parID] Text; " & _
                                         "Delete From [" & sTable & "] Where [Brokerage] = [parBrokerage] AND [ID] = [parID];")
            sName = sTable & QUERYDEF_DELETE_BY_ACCOUNT
            If QueryDefExists(sName) Then moBrokerageDB.QueryDefs.Delete(sName)
            moBrokerageDB.CreateQueryDef(sName, "Parameters [parBrokerage] Text, [parAccountName] Text; " & _
                                         "Delete From [" & sTable & "] Where [Brokerage] = [parBrokerage] AND [AccountName] = [parAccountName];")
        Next
    End Sub

    Private Function QueryDefExists(ByVal sName As String) As Boolean
        For nIndex As Integer = 0 To moBrokerageDB.QueryDefs.Count - 1
            If StrComp(moBrokerageDB.QueryDefs.Item(nIndex).Name, sName, CompareMethod.Text) = 0 Then Return True
        Next
        Return False
    End Function

End Class
