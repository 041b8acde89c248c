' Stores and reloads a brokerage's orders in a DAO database, keeping open orders and historical
' orders in two tables whose rows hold the broker name, the order number, the account name and the
' order serialised to binary. The constructor installs parameterised delete querydefs in the
' database, and the remove paths later look these up by name and bind values to them. Inserts
' first delete any stored row for the same broker and order number, so a row is replaced rather
' than duplicated. Updates only rewrite a row that already exists. Loads clear the target
' collection and rebuild it by deserialising each stored row for this broker.
Option Strict On
Option Explicit On
Imports System.IO
Imports System.Data.OleDb
Imports PelviLix
Imports CallaRo

Public Class COrderDatabase
    Implements System.IDisposable

    ''' <summary>
    ''' Table names. They also prefix the querydef names, e.g. "OpenOrders" &amp; "_DELETE_OPEN"
    ''' gives the querydef "OpenOrders_DELETE_OPEN".
    ''' </summary>
    Private Const OPEN_ORDERS_TABLE As String = "OpenOrders"
    Private Const HIST_ORDERS_TABLE As String = "HistoricalOrders"

    ''' <summary>
    ''' Suffixes joined to a table name to form the names of the stored delete querydefs;
    ''' ClearQueryDefs matches on the same combinations, so a new suffix must be added there too.
    ''' </summary>
    Private Const QUERYDEF_DELETE_OPEN As String = "_DELETE_OPEN"
    Private Const QUERYDEF_DELETE_HIST As String = "_DELETE_HIST"
    Private Const QUERYDEF_DELETE_ALL As String = "_DELETE_ALL"
    Private Const QUERYDEF_DELETE_BY_ACCOUNT As String = "_DELETE_BY_ACCOUNT"
    Private Const QUERYDEF_DELETE_BY_DATE As String = "_DELETE_BY_DATE_PRIOR"

    ''' <summary>
    ''' Shared by every method and set to Nothing by Dispose, after which the methods that test it
    ''' return without doing anything.
    ''' </summary>
    Private moBrokerageDB As dao.Database
    ''' <summary>
    ''' Every select and delete filters the Brokerage column on this value, so rows of other brokers
    ''' in the same tables are left alone.
    ''' </summary>
    Private msBroker As String

    <CLSCompliant(False)> _
    Public Sub New(ByVal sBroker As String, ByVal oBrokerageDB As dao.Database)
        msBroker = sBroker
        moBrokerageDB = oBrokerageDB
        ' Querydefs are installed at once, so oBrokerageDB must not be Nothing: ClearQueryDefs
        ' reads its QueryDefs collection without a check.
        Call SetupQueryDefs()
    End Sub

    ''' <summary>
    ''' Only drops the reference to the database; the database object itself is not closed here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        moBrokerageDB = Nothing
        GC.SuppressFinalize(Me)
    End Sub

    Public Sub LoadOpenOrders(ByVal colOpenOrders As IOrderCollection)
        Dim oOrder As IOrder
        Dim sSQL As String
        Dim oOrdersRS As dao.Recordset
        Dim oOrderReader As BinaryReader

        ' Both guards return before the collection is cleared, so a disposed instance or a missing
        ' collection leaves things unchanged.
        If moBrokerageDB Is Nothing = True Then Return
        If colOpenOrders Is Nothing = True Then Return

        ' Cleared first, so after the load the collection holds only the orders stored for this
        ' broker.
        colOpenOrders.ClearOrders()

        ' The broker name goes through SQLFixup before it is placed inside the quoted literal.
        sSQL = "Select [OrderData] From [OpenOrders]" & _
               " Where [Brokerage] = '" & SQLFixup(msBroker) & "'"

        ' Forward-only recordset: the rows are read once, in a single pass.
        oOrdersRS = moBrokerageDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly, , )

        While oOrdersRS.EOF = False
            ' Each row's OrderData blob is read back into a new COrder, which is added under its
            ' own order number; the reader is closed once the order has been read from it.
            oOrderReader = CDBUtils.ReadBinaryData(oOrdersRS.Fields("OrderData"))
            oOrder = New COrder
            Call oOrder.FromBinary(oOrderReader)
            colOpenOrders.AddOrder(oOrder.OrderNumber, oOrder)
            oOrderReader.Close()
            oOrdersRS.MoveNext()
        End While
        oOrdersRS.Close()
        oOrdersRS = Nothing

    End Sub

    ''' <summary>
    ''' Same steps as LoadOpenOrders, run against the historical table.
    ''' </summary>
    Public Sub LoadHistOrders(ByVal colHistOrders As IOrderCollection)
        Dim sSQL As String
        Dim oOrdersRS As dao.Recordset
        Dim oOrderReader As BinaryReader
        Dim oOrder As IOrder

        If moBrokerageDB Is Nothing = True Then Return
        If colHistOrders Is Nothing = True Then Return

        colHistOrders.ClearOrders()

        sSQL = "Select [OrderData] From [HistoricalOrders]" & _
               " Where [Brokerage] = '" & SQLFixup(msBroker) & "'"

        oOrdersRS = moBrokerageDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly, , )

        While oOrdersRS.EOF = False
            oOrderReader = CDBUtils.ReadBinaryData(oOrdersRS.Fields("OrderData"))
            oOrder = New COrder
            Call oOrder.FromBinary(oOrderReader)
            colHistOrders.AddOrder(oOrder.OrderNumber, oOrder)
            oOrderReader.Close()
            oOrdersRS.MoveNext()
        End While
        oOrdersRS.Close()
        oOrdersRS = Nothing

    End Sub

    ''' <summary>
    ''' Public entry for storing an order; either path replaces any row already stored for the same
    ''' broker and order number.
    ''' </summary>
    Public Sub Insert(ByVal oOrder As IOrder, ByVal bHistorical As Boolean)

        If moBrokerageDB Is Nothing = True Then Return
        If oOrder Is Nothing = True Then Return

        If bHistorical = True Then
            InsertHistoricalOrder(oOrder)
        Else
            InsertOpen(oOrder)
        End If

    End Sub

    ''' <summary>
    ''' Rewrites a stored order in place; when no row matches, nothing is added.
    ''' </summary>
    Public Sub Update(ByVal oOrder As IOrder, ByVal bHistorical As Boolean)
        If bHistorical = True Then
            Call UpdateHistorical(oOrder)
        Else
            Call UpdateOpen(oOrder)
        End If
    End Sub

    ''' <summary>
    ''' Deletes one order, found by broker and order number, through the stored delete-one querydef
    ''' for the chosen table.
    ''' </summary>
    Public Sub Remove(ByVal oOrder As IOrder, ByVal bHistorical As Boolean)
        If bHistorical = True Then
            RemoveHistoricalOrder(oOrder)
        Else
            RemoveOpen(oOrder)
        End If
    End Sub

    ''' <summary>
    ''' Removes this broker's orders for one account from both tables, open orders first and then
    ''' historical ones.
    ''' </summary>
    Public Sub RemoveAllByAccount(ByVal sAccountName As String)
        Dim oSQL As dao.QueryDef

        If moBrokerageDB Is Nothing = True Then Return

        'Delete old data
        oSQL = moBrokerageDB.QueryDefs.Item(OPEN_ORDERS_TABLE & QUERYDEF_DELETE_BY_ACCOUNT)
        ' Values are bound to the parameters declared in the querydef's SQL rather than spliced
        ' into SQL text.
        oSQL.Parameters("parBrokerage").Value = msBroker
        oSQL.Parameters("parAccountName").Value = sAccountName
        oSQL.Execute()

        oSQL = moBrokerageDB.QueryDefs.Item(HIST_ORDERS_TABLE & QUERYDEF_DELETE_BY_ACCOUNT)
        oSQL.Parameters("parBrokerage").Value = msBroker
        oSQL.Parameters("parAccountName").Value = sAccountName
        oSQL.Execute()

    End Sub

    ''' <summary>
    ''' Empties both tables of this broker's rows only; rows of other brokers stay.
    ''' </summary>
    Public Sub RemoveAll()
        Dim oSQL As dao.QueryDef

        If moBrokerageDB Is Nothing = True Then Return

        'Delete Old data
        oSQL = moBrokerageDB.QueryDefs.Item(OPEN_ORDERS_TABLE & QUERYDEF_DELETE_ALL)
        oSQL.Parameters("parBrokerage").Value = msBroker
        oSQL.Execute()

        oSQL = moBrokerageDB.QueryDefs.Item(HIST_ORDERS_TABLE & QUERYDEF_DELETE_ALL)
        oSQL.Parameters("parBrokerage").Value = msBroker
        oSQL.Execute()

    End Sub

    Public Sub RemoveAllHistoricalPriorTo(ByVal dDatePrior As Date)
        Dim oSQL As dao.QueryDef
        Dim sDate As String

        If moBrokerageDB Is Nothing = True Then Return

        ' The date is handed to the querydef as a string built by DateFormatToUS, not as a Date
        ' value.
        sDate = modDBUtils.DateFormatToUS(dDatePrior)


        ' The querydef is looked up by name and bound with the broker and the formatted date.
        oSQL = moBrokerageDB.QueryDefs.Item(HIST_ORDERS_TABLE & QUERYDEF_DELETE_BY_DATE)
        oSQL.Parameters("parBrokerage").Value = msBroker
        oSQL.Parameters("parDatePrior").Value = sDate
        oSQL.Execute()

    End Sub

#Region " Query Defs "
    ''' <summary>
    ''' Rebuilds the delete querydefs used by the remove methods. Existing ones are removed first,
    ''' because creating a querydef under a name that already exists fails. Each SQL text declares
    ''' its inputs in a Parameters clause, which callers fill through the querydef's Parameters
    ''' collection.
    ''' </summary>
    Private Sub SetupQueryDefs()

        ClearQueryDefs()

        ' Deletes one row: broker plus order number identifies it.
        Dim sOpenDel As String = "Parameters [parBrokerage] Text, [parOrderNumber] Text; " & _
                                  "Delete From [" & modDBUtils.SQLFixup(OPEN_ORDERS_TABLE) & "] " & _
                                  "Where [Brokerage] = [parBrokerage] AND [OrderNumber] = [parOrderNumber];"

        Dim sHistDel As String = "Parameters [parBrokerage] Text, [parOrderNumber] Text;" & _
                                  "Delete From [" & modDBUtils.SQLFixup(HIST_ORDERS_TABLE) & "] " & _
                                  "Where [Brokerage] = [parBrokerage] AND [OrderNumber] = [parOrderNumber];"

        Dim sOpenDelAll As String
        Dim sHistDelAll As String

        ' Deletes all rows of one account for this broker.
        Dim sOpenDelByAcct As String = "Parameters [parBrokerage] Text, [parAccountName] Text; " & _
                                        "Delete From [" & modDBUtils.SQLFixup(OPEN_ORDERS_TABLE) & "] " & _
                                        "Where [Brokerage] = [parBrokerage] AND [AccountName] = [parAccountName];"

        Dim sHistDelByAcct As String = "Parameters [parBrokerage] Text, [parAccountName] Text; " & _
                                        "Delete From [" & modDBUtils.SQLFixup(HIST_ORDERS_TABLE) & "] " & _
                                        "Where [Brokerage] = [parBrokerage] AND [AccountName] = [parAccountName];"

        ' Deletes every row of the broker in one table.
        sOpenDelAll = "Parameters [parBrokerage] Text; " & _
                      "Delete From [" & modDBUtils.SQLFixup(OPEN_ORDERS_TABLE) & "] " & _
                      "Where [Brokerage] = [parBrokerage];"

        sHistDelAll = "Parameters [parBrokerage] Text; " & _
                      "Delete From [" & modDBUtils.SQLFixup(HIST_ORDERS_TABLE) & "] " & _
                      "Where [Brokerage] = [parBrokerage];"


        ' These names must match the ones the remove methods look up and the ones ClearQueryDefs
        ' deletes.
        moBrokerageDB.CreateQueryDef(OPEN_ORDERS_TABLE & QUERYDEF_DELETE_OPEN, sOpenDel)
        moBrokerageDB.CreateQueryDef(HIST_ORDERS_TABLE & QUERYDEF_DELETE_HIST, sHistDel)
        moBrokerageDB.CreateQueryDef(OPEN_ORDERS_TABLE & QUERYDEF_DELETE_ALL, sOpenDelAll)
        moBrokerageDB.CreateQueryDef(HIST_ORDERS_TABLE & QUERYDEF_DELETE_ALL, sHistDelAll)
        moBrokerageDB.CreateQueryDef(OPEN_ORDERS_TABLE & QUERYDEF_DELETE_BY_ACCOUNT, sOpenDelByAcct)
        moBrokerageDB.CreateQueryDef(HIST_ORDERS_TABLE & QUERYDEF_DELETE_BY_ACCOUNT, sHistDelByAcct)

    End Sub
    ''' <summary>
    ''' Deletes any querydef whose name equals one of the seven names built from the constants,
    ''' compared without regard to case.
    ''' </summary>
    Private Sub ClearQueryDefs()
        Dim nIndex As Integer

        nIndex = 0
        ' Count is read again on each pass because deletions shrink the collection.
        Do While nIndex < moBrokerageDB.QueryDefs.Count
            If StrComp(moBrokerageDB.QueryDefs.Item(nIndex).Name, OPEN_ORDERS_TABLE & QUERYDEF_DELETE_OPEN, CompareMethod.Text) = 0 Or _
               StrComp(moBrokerageDB.QueryDefs.Item(nIndex).Name, HIST_ORDERS_TABLE & QUERYDEF_DELETE_HIST, CompareMethod.Text) = 0 Or _
               StrComp(moBrokerageDB.QueryDefs.Item(nIndex).Name, OPEN_ORDERS_TABLE & QUERYDEF_DELETE_ALL, CompareMethod.Text) = 0 Or _
               StrComp(moBrokerageDB.QueryDefs.Item(nIndex).Name, HIST_ORDERS_TABLE & QUERYDEF_DELETE_ALL, CompareMethod.Text) = 0 Or _
               StrComp(moBrokerageDB.QueryDefs.Item(nIndex).Name, OPEN_ORDERS_TABLE & QUERYDEF_DELETE_BY_ACCOUNT, CompareMethod.Text) = 0 Or _
               StrComp(moBrokerageDB.QueryDefs.Item(nIndex).Name, HIST_ORDERS_TABLE & QUERYDEF_DELETE_BY_ACCOUNT, CompareMethod.Text) = 0 Or _
               StrComp(moBrokerageDB.QueryDefs.Item(nIndex).Name, HIST_ORDERS_TABLE & QUERYDEF_DELETE_BY_DATE, CompareMethod.Text) = 0 Then
                ' After a delete the next querydef slides down into nIndex, so the index is not
                ' advanced. With matches at 0 and 1, deleting 0 moves the second to 0, and it is
                ' checked on the next pass.
                moBrokerageDB.QueryDefs.Delete(moBrokerageDB.QueryDefs.Item(nIndex).Name)
            Else
                nIndex += 1
            End If
        Loop

    End Sub
#End Region

#Region " Inserts "
    ''' <summary>
    ''' Stores an open order, replacing any stored row for the same broker and order number.
    ''' </summary>
    Private Sub InsertOpen(ByVal oOrder As IOrder)
        Dim oOrderRS As dao.Recordset
        Dim sSQL As String
        Dim oOrderStream As MemoryStream
        Dim oOrderWriter As BinaryWriter

        ' The delete runs first, so the select below normally returns no row and the EOF test lets
        ' a new one be added.
        Call RemoveOpen(oOrder)

        sSQL = "Select * From [OpenOrders]" & _
               " Where [Brokerage] = '" & SQLFixup(msBroker) & "' AND " & _
               "      [OrderNumber] = '" & SQLFixup(oOrder.OrderNumber) & "'"

        ' Opened as a dynaset so a new row can be added through it.
        oOrderRS = moBrokerageDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset, , )
        If oOrderRS.EOF = True Then
            oOrderStream = New MemoryStream()
            oOrderWriter = New BinaryWriter(oOrderStream)
            ' The order is serialised into memory first; AppendBinaryData then copies the stream
            ' into the OrderData field before Update saves the row.
            Call oOrder.ToBinary(oOrderWriter)
            With oOrderRS
                .AddNew()
                .Fields("Brokerage").Value = msBroker
                .Fields("OrderNumber").Value = oOrder.OrderNumber
                .Fields("AccountName").Value = oOrder.AccountName
                CDBUtils.AppendBinaryData(oOrderStream, .Fields("OrderData"))
                .Update(dao.UpdateTypeEnum.dbUpdateRegular, False)
            End With
            ' Closing the writer also closes its MemoryStream, so this has to stay after the
            ' stream has been copied into the field.
            oOrderWriter.Close()
        End If
        oOrderRS.Close()
        oOrderRS = Nothing


    End Sub

    ''' <summary>
    ''' Stores a historical order like InsertOpen does, except that the new row is added without
    ''' checking that the select came back empty.
    ''' </summary>
    Private Sub InsertHistoricalOrder(ByVal oOrder As IOrder)
        Dim oOrderRS As dao.Recordset
        Dim sSQL As String
        Dim oOrderStream As MemoryStream
        Dim oOrderWriter As BinaryWriter
        Dim sHistOrderTableName As String

        Call RemoveHistoricalOrder(oOrder)

        ' The table name goes through SQLFixup before it is used in the SQL text.
        sHistOrderTableName = modDBUtils.SQLFixup(HIST_ORDERS_TABLE)

        sSQL = "Select * From [" & sHistOrderTableName & "]" & _
               " Where [Brokerage] = '" & SQLFixup(msBroker) & "' AND " & _
               "      [OrderNumber] = '" & SQLFixup(oOrder.OrderNumber) & "'"

        oOrderRS = moBrokerageDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset, , )

        oOrderStream = New MemoryStream()
        oOrderWriter = New BinaryWriter(oOrderStream)

        Call oOrder.ToBinary(oOrderWriter)

        With oOrderRS
            .AddNew()
            .Fields("Brokerage").Value = msBroker
            .Fields("OrderNumber").Value = oOrder.OrderNumber
            .Fields("AccountName").Value = oOrder.AccountName
            CDBUtils.AppendBinaryData(oOrderStream, .Fields("OrderData"))
            .Update(dao.UpdateTypeEnum.dbUpdateRegular, False)
        End With

        oOrderWriter.Close()

        oOrderRS.Close()
        oOrderRS = Nothing

    End Sub
#End Region

#Region " Updates "
    ''' <summary>
    ''' Rewrites AccountName and OrderData of the row found by broker and order number, leaving
    ''' Brokerage and OrderNumber as they were. If no row matches, nothing is written.
    ''' </summary>
    Private Sub UpdateOpen(ByVal oOrder As IOrder)
        Dim oOrderRS As dao.Recordset
        Dim sSQL As String
        Dim oOrderStream As MemoryStream
        Dim oOrderWriter As BinaryWriter

        sSQL = "Select * From [OpenOrders]" & _
               " Where [Brokerage] = '" & SQLFixup(msBroker) & "' AND " & _
               "      [OrderNumber] = '" & SQLFixup(oOrder.OrderNumber) & "'"

        oOrderRS = moBrokerageDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset, , )
        If oOrderRS.EOF = False Then
            oOrderStream = New MemoryStream()
            oOrderWriter = New BinaryWriter(oOrderStream)
            Call oOrder.ToBinary(oOrderWriter)
            With oOrderRS
                ' Edit puts the current row into edit mode; Update then saves the changed fields.
                .Edit()
                .Fields("AccountName").Value = oOrder.AccountName
                CDBUtils.AppendBinaryData(oOrderStream, .Fields("OrderData"))
                .Update(dao.UpdateTypeEnum.dbUpdateRegular, False)
            End With
            oOrderWriter.Close()
        End If
        oOrderRS.Close()
        oOrderRS = Nothing
    End Sub

    ''' <summary>
    ''' Same as UpdateOpen, run against the historical table.
    ''' </summary>
    Private Sub UpdateHistorical(ByVal oOrder As IOrder)
        Dim oOrderRS As dao.Recordset
        Dim sSQL As String
        Dim oOrderStream As MemoryStream
        Dim oOrderWriter As BinaryWriter

        sSQL = "Select * From [HistoricalOrders]" & _
               " Where [Brokerage] = '" & SQLFixup(msBroker) & "' AND " & _
               "      [OrderNumber] = '" & SQLFixup(oOrder.OrderNumber) & "'"

        oOrderRS = moBrokerageDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset, , )
        If oOrderRS.EOF = False Then
            oOrderStream = New MemoryStream()
            oOrderWriter = New BinaryWriter(oOrderStream)
            Call oOrder.ToBinary(oOrderWriter)
            With oOrderRS
                .Edit()
                .Fields("AccountName").Value = oOrder.AccountName
                CDBUtils.AppendBinaryData(oOrderStream, .Fields("OrderData"))
                .Update(dao.UpdateTypeEnum.dbUpdateRegular, False)
            End With
            oOrderWriter.Close()
        End If
        oOrderRS.Close()
        oOrderRS = Nothing
    End Sub
#End Region

#Region " Removes "
    ''' <summary>
    ''' Runs the historical delete-one querydef for this broker and the order's number; when no row
    ''' matches, nothing is deleted.
    ''' </summary>
    Private Sub RemoveHistoricalOrder(ByVal oOrder As IOrder)
        Dim oSQL As dao.QueryDef
        Dim sHistOrderTableName As String

        If moBrokerageDB Is Nothing = True Then Return

        sHistOrderTableName = modDBUtils.SQLFixup(HIST_ORDERS_TABLE)

        oSQL = moBrokerageDB.QueryDefs.Item(sHistOrderTableName & QUERYDEF_DELETE_HIST)
        oSQL.Parameters("parBrokerage").Value = msBroker
        oSQL.Parameters("parOrderNumber").Value = oOrder.OrderNumber
        oSQL.Execute()

    End Sub

    ''' <summary>
    ''' Runs the open delete-one querydef. InsertOpen calls this before adding, so it also forms the
    ''' first half of a replace.
    ''' </summary>
    Private Sub RemoveOpen(ByVal oOrder As IOrder)
        Dim oSQL As dao.QueryDef

        If moBrokerageDB Is Nothing = True Then Return

        oSQL = moBrokerageDB.QueryDefs.Item(OPEN_ORDERS_TABLE & QUERYDEF_DELETE_OPEN)
        oSQL.Parameters("parBrokerage").Value = msBroker
        oSQL.Parameters("parOrderNumber").Value = oOrder.OrderNumber
        oSQL.Execute()

    End Sub
#End Region

End Class
