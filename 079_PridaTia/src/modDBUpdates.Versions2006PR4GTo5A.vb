' Compiled only when the DAOLIB conditional constant is non-empty, this module upgrades records
' stored as binary blobs in a DAO database from one layout to the next. For the 4G step, order and
' position rows of one brokerage are decoded with the older reader routines, which also read an
' embedded account, and written back through OrderToBinary4G or PositionToBinary4G with an account
' looked up by number in a supplied collection. ChangeAccountNumberToAccountName4G replaces the
' AccountNumber column with AccountName and rebuilds each table's primary key around it.
' UpdateTo2006PR5A rewrites every trade plan blob, runs UpdateOrders5A for each paper brokerage in
' both modes and then stamps the Version table. Every reader must consume fields in exactly the
' order the matching writer emits them, or all later fields are misread.
#If DAOLIB <> "" Then
Option Compare Binary
Option Explicit On
Option Strict On

Imports CallaRo
Imports CallaRo.IOrder
Imports CallaRo.IPosition
Imports CallaRo.IAccount
Imports CallaRo.IDialogResponder
Imports PelviLix.modDBUtils
Imports PelviLix.modIOUtils
Imports QuariRex.CDBUtils
Imports QuariRex.CBinaryUtils
Imports CallaRo.ITradeCondition
Imports CallaRo.modDateTime
Imports CallaRo.ITradePlan
Imports System.IO
Imports BelleTec.CDialogResponder

' ************************************************************************************************
' * Contains SQL constant declarations, flow control and version updates
' ************************************************************************************************
Partial Module modDBUpdates

#Region " Private Methods "

    ''' <summary>
    ''' Rewrites the OrderData blob of every row in sTable whose Brokerage equals sBroker. Rows
    ''' whose AccountNumber is not found in colAccounts are left unchanged.
    ''' </summary>
    Private Sub EditOrderTable2006PR4G( _
     ByVal oDatabase As DAO.Database, _
     ByVal sTable As String, _
     ByVal colAccounts As IAccountCollection, _
     ByVal sBroker As String _
    )
        Dim sSQL As String
        Dim oRecordset As DAO.Recordset
        Dim sAccountNumber As String
        Dim oReader As BinaryReader
        Dim oAccount As IAccount
        Dim oOrder As IOrder
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Integer
        Dim oMemoryStream As MemoryStream
        Dim oWriter As BinaryWriter

        ' Only the broker value passes through SQLFixup; sTable is concatenated as given, so it
        ' must be a valid table name.
        sSQL = "Select * From " & sTable & " Where " & _
         "[Brokerage] = '" & SQLFixup(sBroker) & "'"

        ' A dynaset is opened so that the Edit and Update calls in the loop can modify the rows it
        ' returns.
        oRecordset = oDatabase.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)

        Do While Not oRecordset.EOF
            sAccountNumber = CStr(oRecordset.Fields("AccountNumber").Value)
            ' A Nothing result means the account is unknown, and the row is skipped without being
            ' edited.
            oAccount = colAccounts.Account(sAccountNumber)
            If oAccount IsNot Nothing Then
                sSymbol = CStr(oRecordset.Fields("Symbol").Value)
                sCountry = CStr(oRecordset.Fields("Country").Value)
                sExchange = CStr(oRecordset.Fields("Exchange").Value)
                nSymbolType = CType(oRecordset.Fields("SymbolType").Value, enuSymbolType)
                nPeriodicity = CType(oRecordset.Fields("Periodicity").Value, enuPeriodicity)
                nCompression = CType(oRecordset.Fields("Compression").Value, Short)

                ' The embedded account read by OrderFromBinary4G is not kept on the order, so the
                ' account from colAccounts is the one serialized back.
                oReader = ReadBinaryData(oRecordset.Fields("OrderData"))
                oOrder = OrderFromBinary4G(oReader)
                oReader.Close()
                oReader = Nothing

                ' A fresh stream for each row keeps one row's bytes out of the next row's blob.
                oMemoryStream = New MemoryStream
                oWriter = New BinaryWriter(oMemoryStream)

                ' Edit must come before the field is written, and Update commits it; the order is
                ' serialized into the stream first and then copied into the field by
                ' AppendBinaryData.
                oRecordset.Edit()
                OrderToBinary4G(oOrder, oAccount, oWriter)
                AppendBinaryData(oMemoryStream, oRecordset.Fields("OrderData"))
                oRecordset.Update()

                oWriter.Close()
                oWriter = Nothing
                oMemoryStream.Close()
                oMemoryStream = Nothing
            End If

            ' MoveNext runs on both the skipped and the edited path, so the loop always reaches
            ' EOF.
            oRecordset.MoveNext()
        Loop

        oRecordset.Close()
        oRecordset = Nothing
    End Sub

    ''' <summary>
    ''' Rewrites the PositionData blob of every row in sTable for brokerage sBroker. Unlike the
    ''' order version there is no check on the account lookup, so every row is rewritten, and a row
    ''' whose AccountNumber is not in colAccounts has Nothing passed to PositionToBinary4G as its
    ''' account.
    ''' </summary>
    Private Sub EditPositionTable2006PR4G( _
     ByVal oDatabase As DAO.Database, _
     ByVal sTable As String, _
     ByVal colAccounts As IAccountCollection, _
     ByVal sBroker As String _
    )
        Dim sSQL As String
        Dim oRecordset As DAO.Recordset
        Dim sAccountNumber As String
        Dim oReader As BinaryReader
        Dim oAccount As IAccount
        Dim oPosition As IPosition
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Integer
        Dim oMemoryStream As MemoryStream
        Dim oWriter As BinaryWriter

        sSQL = "Select * From " & sTable & " Where " & _
         "[Brokerage] = '" & SQLFixup(sBroker) & "'"

        oRecordset = oDatabase.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)

        Do While Not oRecordset.EOF
            sAccountNumber = CStr(oRecordset.Fields("AccountNumber").Value)
            oAccount = colAccounts.Account(sAccountNumber)
            sSymbol = CStr(oRecordset.Fields("Symbol").Value)
            sCountry = CStr(oRecordset.Fields("Country").Value)
            sExchange = CStr(oRecordset.Fields("Exchange").Value)
            nSymbolType = CType(oRecordset.Fields("SymbolType").Value, enuSymbolType)
            nPeriodicity = CType(oRecordset.Fields("Periodicity").Value, enuPeriodicity)
            nCompression = CType(oRecordset.Fields("Compression").Value, Short)

            oReader = ReadBinaryData(oRecordset.Fields("PositionData"))
            oPosition = PositionFromBinary4G(oReader)
            oReader.Close()
            oReader = Nothing

            oMemoryStream = New MemoryStream
            oWriter = New BinaryWriter(oMemoryStream)

            oRecordset.Edit()
            PositionToBinary4G(oPosition, oAccount, oWriter)
            AppendBinaryData(oMemoryStream, oRecordset.Fields("PositionData"))
            oRecordset.Update()

            oWriter.Close()
            oWriter = Nothing
            oMemoryStream.Close()
            oMemoryStream = Nothing

            oRecordset.MoveNext()
        Loop

        oRecordset.Close()
        oRecordset = Nothing
    End Sub

    ''' <summary>
    ''' Decodes an order in the 4G layout: embedded account, three strings, three Int16 values,
    ''' identifiers and messages, four enums, a flag, three dates stored as OLE Automation doubles,
    ''' prices as Double and quantities as Single.
    ''' </summary>
    Private Function OrderFromBinary4G( _
     ByVal oReader As BinaryReader _
    ) As IOrder
        Dim oAccount As IAccount
        Dim oOrder As IOrder

        oOrder = New QuariRex.COrder

        ' The account is read only to move the reader past its bytes; it is not attached to the
        ' order.
        oAccount = AccountFromBinary4G(oReader)
        oOrder.Symbol = StringFromBinary(oReader)
        oOrder.Country = StringFromBinary(oReader)
        oOrder.Exchange = StringFromBinary(oReader)
        oOrder.SymbolType = CType(oReader.ReadInt16, enuSymbolType)
        oOrder.Periodicity = CType(oReader.ReadInt16, enuPeriodicity)
        oOrder.Compression = oReader.ReadInt16
        oOrder.OrderNumber = StringFromBinary(oReader)
        oOrder.Token = StringFromBinary(oReader)
        oOrder.Message = StringFromBinary(oReader)
        ' These three strings are read and discarded; skipping them would shift every later field.
        StringFromBinary(oReader)
        StringFromBinary(oReader)
        StringFromBinary(oReader)
        oOrder.Route = StringFromBinary(oReader)
        oOrder.OrderAction = CType(oReader.ReadInt16, enuOrderAction)
        oOrder.OrderType = CType(oReader.ReadInt16, enuOrderType)
        oOrder.OrderEvent = CType(oReader.ReadInt16, enuOrderEvent)
        oOrder.TimeInForce = CType(oReader.ReadInt16, enuTimeInForce)
        ' One Int16 sits between TimeInForce and Acknowledged and is consumed without being
        ' stored.
        oReader.ReadInt16()
        oOrder.Acknowledged = oReader.ReadBoolean
        ' FromOADate turns the stored double into a Date; for example 0.0 gives midnight on 30
        ' December 1899 and 1.5 gives noon the next day.
        oOrder.OrderDate = Date.FromOADate(oReader.ReadDouble)
        oOrder.ExecutionDate = Date.FromOADate(oReader.ReadDouble)
        oOrder.OrderAtTime = Date.FromOADate(oReader.ReadDouble)
        oOrder.PriceFactor = oReader.ReadDouble
        oOrder.Margin = oReader.ReadDouble
        oOrder.LastPrice = oReader.ReadDouble
        oOrder.LimitPrice = oReader.ReadDouble
        oOrder.StopPrice = oReader.ReadDouble
        oOrder.Quantity = oReader.ReadSingle
        oOrder.QuantityFilled = oReader.ReadSingle
        oOrder.Commission = oReader.ReadDouble

        Return oOrder
    End Function

    ''' <summary>
    ''' Decodes a position in the 4G layout, then rebuilds its transaction list through
    ''' AddTransaction. The embedded account is consumed but not attached.
    ''' </summary>
    Private Function PositionFromBinary4G( _
     ByVal oReader As BinaryReader _
    ) As IPosition
        Dim oAccount As IAccount
        Dim oPosition As IPosition
        Dim nTransactions As Integer
        Dim ixTransactions As Integer
        Dim oTransaction As TypePositionTransaction

        oPosition = New QuariRex.CPosition

        oAccount = AccountFromBinary4G(oReader)
        oPosition.Symbol = StringFromBinary(oReader)
        oPosition.Country = StringFromBinary(oReader)
        oPosition.Exchange = StringFromBinary(oReader)
        oPosition.SymbolType = CType(oReader.ReadInt16, enuSymbolType)
        oPosition.Periodicity = CType(oReader.ReadInt16, enuPeriodicity)
        oPosition.Compression = oReader.ReadInt16
        oPosition.EntryDate = Date.FromOADate(oReader.ReadDouble)
        oPosition.ExitDate = Date.FromOADate(oReader.ReadDouble)
        oPosition.CloseableQuantity = oReader.ReadSingle
        oPosition.PendingBuyQuantity = oReader.ReadSingle
        oPosition.PendingSellQuantity = oReader.ReadSingle
        oPosition.PriceFactor = oReader.ReadDouble
        oPosition.Margin = oReader.ReadDouble
        oPosition.EntryPrice = oReader.ReadDouble
        ' No last price is read, so LastPrice starts out equal to EntryPrice.
        oPosition.LastPrice = oPosition.EntryPrice
        oPosition.ExitPrice = oReader.ReadDouble
        ' The deprecated value must still be consumed to keep CurrentPL and RealizedPL aligned.
        oReader.ReadDouble() ' Deprecated - PreviousClosePrice
        oPosition.CurrentPL = oReader.ReadDouble
        oPosition.RealizedPL = oReader.ReadDouble

        ' A count of zero or less makes the loop below run no times.
        nTransactions = oReader.ReadInt32
        For ixTransactions = 0 To nTransactions - 1
            ' Each stored transaction carries date, action, type, quantity and amount, but no
            ' price or commission; commission is set to zero.
            oTransaction.dTransDate = Date.FromOADate(oReader.ReadDouble)
            oTransaction.nOrderAction = CType(oReader.ReadInt16, enuOrderAction)
            oTransaction.nOrderType = CType(oReader.ReadInt16, enuOrderType)
            oTransaction.fQuantity = oReader.ReadSingle
            oTransaction.dPrice = 0.0#
            oTransaction.dCommission = 0.0#
            oTransaction.dAmount = oReader.ReadDouble

            ' Prices are filled in from the position: with three transactions, index 0 gets
            ' EntryPrice, index 1 keeps 0.0 and index 2 gets ExitPrice. With a single transaction,
            ' index 0 is both first and last, and the first branch gives it EntryPrice.
            If ixTransactions = 0 Then
                oTransaction.dPrice = oPosition.EntryPrice
            ElseIf ixTransactions = nTransactions - 1 Then
                oTransaction.dPrice = oPosition.ExitPrice
            End If

            ' Each transaction is added with an empty first argument and False for the flag
            ' argument.
            oPosition.AddTransaction("", oTransaction.dTransDate, oTransaction.nOrderAction, _
             oTransaction.nOrderType, False, oTransaction.fQuantity, oTransaction.dPrice, _
             oTransaction.dCommission, oTransaction.dFees, oTransaction.dAmount)
        Next ixTransactions

        Return oPosition
    End Function

    ''' <summary>
    ''' Decodes an account in the 4G layout. Identity fields and balances come from the stream,
    ''' while the commission schedule is rebuilt from fixed defaults plus two stored stock
    ''' commission values, and the tax type is fixed.
    ''' </summary>
    Private Function AccountFromBinary4G( _
     ByVal oReader As BinaryReader _
    ) As IAccount
        Dim oAccount As IAccount
        Dim nCalculationMethod As enuCalculationMethod
        Dim nStockCommisssionSellPrevious As Double
        Dim nStockCommisssionBuyPrevious As Double
        Dim nStockCommisssionSell As Double
        Dim oCommissions As ICommissions = New PelviLix.CCommissions
        Dim nTransactions As Integer
        Dim ixTransactions As Integer
        Dim dDate As Date
        Dim nTransactionType As enuTransactionType
        Dim dAmount As Double
        Dim sComment As String

        oAccount = New QuariRex.CAccount

        oAccount.AccountName = StringFromBinary(oReader)
        oAccount.AccountNumber = StringFromBinary(oReader)
        oAccount.Bank = StringFromBinary(oReader)
        oAccount.Branch = StringFromBinary(oReader)
        oAccount.CustomerInfo = StringFromBinary(oReader)
        oAccount.AccountType = CType(oReader.ReadInt16, enuAccountType)
        ' The calculation method is read to advance the reader and is not applied to the account.
        nCalculationMethod = CType(oReader.ReadInt16, enuCalculationMethod)
        oAccount.DefaultAccount = oReader.ReadBoolean
        ' Three commission doubles are read in this order; only the first two feed the new
        ' schedule.
        nStockCommisssionSellPrevious = oReader.ReadDouble
        nStockCommisssionBuyPrevious = oReader.ReadDouble
        nStockCommisssionSell = oReader.ReadDouble

        ' The stock commission becomes the average of the previous sell and buy values, for
        ' example (9.99 + 7.99) / 2 = 8.99 in dollars.
        oCommissions.CommissionStocks = (nStockCommisssionSellPrevious + nStockCommisssionBuyPrevious) / 2
        oCommissions.CommissionReferenceStocks = enuCommissionReference.Dollars
        oCommissions.IncrementalCommissionEnabled = False
        oCommissions.IncrementalCommission = 0.005
        oCommissions.IncrementalCommissionLimit = CInt(500)
        oCommissions.IncrementalCommissionType = enuCalculationMethod.Flat
        oCommissions.MaxCommissionEnabled = False
        oCommissions.MaxCommission = 10.0#
        oCommissions.MaxCommissionType = enuCalculationMethod.Flat
        oCommissions.MinCommissionEnabled = False
        oCommissions.MinCommission = 1.0#
        oCommissions.CommissionFunds = 0.0#
        oCommissions.CommissionTypeFunds = enuCalculationMethod.Flat
        oCommissions.CommissionFutures = 2.0#
        oCommissions.CommissionTypeFutures = enuCalculationMethod.Flat
        oCommissions.CommissionReferenceFutures = enuCommissionReference.Dollars
        ' The locally built schedule is applied to the account's Commissions object through
        ' SetCommissions.
        oAccount.Commissions.SetCommissions(oCommissions)
        oAccount.TaxType = enuTaxType.LongCapitalGain

        ' These balances follow the commission block in the stream and must be read in this exact
        ' order.
        oAccount.Credit = oReader.ReadDouble
        oAccount.CurrentCash = oReader.ReadDouble
        oAccount.CurrentBP = oReader.ReadDouble
        oAccount.CurrentEquity = oReader.ReadDouble
        oAccount.CurrentExcess = oReader.ReadDouble
        oAccount.RealizedPL = oReader.ReadDouble
        oAccount.Margin = oReader.ReadDouble
        oAccount.MorningBP = oReader.ReadDouble
        oAccount.MorningCash = oReader.ReadDouble
        oAccount.MorningEquity = oReader.ReadDouble
        oAccount.MorningExcess = oReader.ReadDouble
        oAccount.MorningOvernightBP = oReader.ReadDouble
        oAccount.QuantityToday = oReader.ReadSingle
        oAccount.TradesToday = oReader.ReadInt32

        ' Account transactions follow: date as an OLE Automation double, Int16 type and Double
        ' amount for each.
        nTransactions = oReader.ReadInt32
        For ixTransactions = 0 To nTransactions - 1
            dDate = Date.FromOADate(oReader.ReadDouble)
            nTransactionType = CType(oReader.ReadInt16, enuTransactionType)
            dAmount = oReader.ReadDouble
            sComment = ""

            ' The first transaction defines the opening balance. For amounts 5000 then -200,
            ' OpeningBalance becomes 5000, and that entry is labelled "Opening balance".
            If ixTransactions = 0 Then
                oAccount.OpeningBalance = dAmount
                sComment = "Opening balance"
            End If

            oAccount.AddTransaction(dDate, nTransactionType, dAmount, sComment)
        Next ixTransactions

        Return oAccount
    End Function

    ''' <summary>
    ''' Adds an AccountName text field to sTable and fills it by matching each row's AccountNumber
    ''' and Brokerage against the paper, lab and game collections. It then drops the PrimaryKey
    ''' index and the AccountNumber column, and recreates a primary key that starts with Brokerage
    ''' and AccountName.
    ''' </summary>
    Private Sub ChangeAccountNumberToAccountName4G( _
     ByVal oDatabase As DAO.Database, _
     ByVal sTable As String, _
     ByVal colPaperAccounts As IAccountCollection, _
     ByVal colLabAccounts As IAccountCollection, _
     ByVal colGameAccounts As IAccountCollection _
    )
        Dim oTableDef As DAO.TableDef
        Dim sSQL As String
        Dim oRecordset As DAO.Recordset
        Dim ixAccount As Integer
        Dim bFound As Boolean

        ' Create the "AccountName" field
        oTableDef = oDatabase.TableDefs(sTable)

        ' Table names other than the five listed below get the field without a description.
        CreateDBField(oTableDef, "AccountName", DAO.DataTypeEnum.dbText, False, "")

        Select Case sTable
            Case "Accounts"
                SetDBFieldDescription(oTableDef.Fields("AccountName"), "The account name.")
            Case "OpenOrders", "HistoricalOrders"
                SetDBFieldDescription(oTableDef.Fields("AccountName"), "The account name of the order.")
            Case "OpenPositions", "HistoricalPositions"
                SetDBFieldDescription(oTableDef.Fields("AccountName"), "The account name of the position.")
            Case "TradePlans"
                SetDBFieldDescription(oTableDef.Fields("AccountName"), "The account name the trade plan is under.")
            Case Else
        End Select

        ' Initialize AccountName from AccountNumber
        sSQL = "Select [AccountNumber], [AccountName], [Brokerage] From " & sTable
        ' Only the three columns needed for matching and writing are selected.
        oRecordset = oDatabase.OpenRecordset(sSQL)

        Do While Not oRecordset.EOF
            bFound = False
            ' Edit is started before the search. If no collection matches, Update is never called,
            ' and in DAO moving to the next record discards the pending edit, so that row's
            ' AccountName stays as created.
            oRecordset.Edit()

            ' Find the AccountNumber in the collections, if we
            ' find it then set the AccountName from the collection
            For ixAccount = 0 To colPaperAccounts.NumAccounts - 1
                ' A match needs both the number and the brokerage. A row with Brokerage
                ' "Paper-LabMode" never matches here even if a paper account has the same number;
                ' it is checked against the lab collection next.
                If (colPaperAccounts.Accounts(ixAccount).AccountNumber = CStr(oRecordset.Fields("AccountNumber").Value)) And _
                   (CStr(oRecordset.Fields("Brokerage").Value) = "Paper") Then
                    oRecordset.Fields("AccountName").Value = colPaperAccounts.Accounts(ixAccount).AccountName
                    oRecordset.Update()
                    bFound = True
                    Exit For
                End If
            Next ixAccount

            ' Each later collection is searched only if the earlier ones failed, so a row is
            ' updated at most once.
            If Not bFound Then
                For ixAccount = 0 To colLabAccounts.NumAccounts - 1
                    If (colLabAccounts.Accounts(ixAccount).AccountNumber = CStr(oRecordset.Fields("AccountNumber").Value)) And _
                       (CStr(oRecordset.Fields("Brokerage").Value) = "Paper-LabMode") Then
                        oRecordset.Fields("AccountName").Value = colLabAccounts.Accounts(ixAccount).AccountName
                        oRecordset.Update()
                        bFound = True
                        Exit For
                    End If
                Next
            End If

            If Not bFound Then
                For ixAccount = 0 To colGameAccounts.NumAccounts - 1
                    If (colGameAccounts.Accounts(ixAccount).AccountNumber = CStr(oRecordset.Fields("AccountNumber").Value)) And _
                       (CStr(oRecordset.Fields("Brokerage").Value) = "Paper-GameMode") Then
                        oRecordset.Fields("AccountName").Value = colGameAccounts.Accounts(ixAccount).AccountName
                        oRecordset.Update()
                        bFound = True
                        Exit For
                    End If
                Next ixAccount
            End If

            oRecordset.MoveNext()
        Loop

        ' The recordset is closed before the schema of the same table is altered.
        oRecordset.Close()

        ' Drop the primary key
        sSQL = "Drop Index PrimaryKey On [" & sTable & "]"
        ' The PrimaryKey index is dropped before AccountNumber, because Jet does not drop a column
        ' that an index still uses.
        oDatabase.Execute(sSQL)

        ' Drop the "AccountNumber" field
        sSQL = "Alter Table [" & sTable & "] Drop [AccountNumber]"
        oDatabase.Execute(sSQL)

        ' Each new key puts AccountName where AccountNumber was. The historical tables add Event
        ' or EntryDate, so repeated records of the same order or position stay distinct.
        Select Case sTable
            Case "Accounts"
                ' Create the primary key
                sSQL = "Alter Table [" & sTable & "] " & _
                 "Add Primary Key ([Brokerage], [AccountName]) " & _
                 "PrimaryKey"
            Case "OpenOrders"
                ' Create the primary key
                sSQL = "Alter Table [" & sTable & "] " & _
                 "Add Primary Key ([Brokerage], [AccountName], " & _
                 "[OrderNumber], [Symbol], [Country], [Exchange], " & _
                 "[SymbolType], [Date]) " & _
                 "PrimaryKey"
            Case "HistoricalOrders"
                ' Create the primary key
                sSQL = "Alter Table [" & sTable & "] " & _
                 "Add Primary Key ([Brokerage], [AccountName], " & _
                 "[OrderNumber], [Symbol], [Country], [Exchange], " & _
                 "[SymbolType], [Date], [Event]) " & _
                 "PrimaryKey"
            Case "OpenPositions"
                ' Create the primary key
                sSQL = "Alter Table [" & sTable & "] " & _
                 "Add Primary Key ([Brokerage], [AccountName], " & _
                 "[Symbol], [Country], [Exchange], [SymbolType]) " & _
                 "PrimaryKey"
            Case "HistoricalPositions"
                ' Create the primary key
                sSQL = "Alter Table [" & sTable & "] " & _
                 "Add Primary Key ([Brokerage], [AccountName], " & _
                 "[Symbol], [Country], [Exchange], [SymbolType], " & _
                 "[EntryDate]) " & _
                 "PrimaryKey"
            Case "TradePlans"
                ' Create the primary key
                sSQL = "Alter Table [" & sTable & "] " & _
                 "Add Primary Key ([Brokerage], [AccountName], " & _
                 "[Symbol], [Country], [Exchange], [SymbolType], " & _
                 "[Periodicity], [Compression]) " & _
                 "PrimaryKey"
            Case Else
        End Select
        oDatabase.Execute(sSQL)

        oTableDef = Nothing
    End Sub

#End Region

#Region " Private 2006PR5A Upgrade Methods "

    ''' <summary>
    ''' Raises the database to 2006 PR5A. sVersion is ByRef, so the caller sees the new version
    ''' string. The Version table is written only after all data updates have returned, so an
    ''' exception midway leaves the stored version unchanged.
    ''' </summary>
    Private Sub UpdateTo2006PR5A( _
     ByVal oDatabase As DAO.Database, _
     ByVal oOTUtility As IOTUtility, _
     ByRef sVersion As String _
    )
        Dim sSQL As String

        ' Set the updated version number
        sVersion = "2006 PR5A"

        ' Trade plans are updated first, then UpdateOrders5A runs for each of the three paper
        ' brokerages with False and then True.
        UpdateActivePlans5A(oDatabase, oOTUtility)
        UpdateOrders5A(oDatabase, "Paper", False)
        UpdateOrders5A(oDatabase, "Paper", True)
        UpdateOrders5A(oDatabase, "Paper-LabMode", False)
        UpdateOrders5A(oDatabase, "Paper-LabMode", True)
        UpdateOrders5A(oDatabase, "Paper-GameMode", False)
        UpdateOrders5A(oDatabase, "Paper-GameMode", True)

        ' Set the new DBVersion == new UI version  
        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSQL)

        ' The major progress text is cleared once the upgrade is finished.
        goProcess.ProcessMajor = ""
    End Sub

    ''' <summary>
    ''' Loads every TradePlans row, sets the time limit to Day on the orders of expiring and
    ''' executing conditions, and writes the blob back in the same 5A layout.
    ''' </summary>
    Private Sub UpdateActivePlans5A( _
     ByVal oDatabase As DAO.Database, _
     ByVal oOTUtility As IOTUtility _
    )
        Dim sSQL As String
        Dim oRecordset As DAO.Recordset
        Dim oReader As BinaryReader
        Dim oTradePlan As ITradePlan
        Dim oTradeStep As ITradeStep
        Dim oTradeCondition As ITradeCondition
        Dim oOrder As ITradePlanOrder
        Dim sAccountName As String
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short

        ' Get TradePlans records
        sSQL = "Select [AccountName], [Symbol], [Country], [Exchange], " & _
         "[SymbolType],        [Periodicity], [Compression], [TradePlanData] " & _
         "From [TradePlans]"
        ' The blob does not hold the plan's identity, so the key columns are selected along with
        ' it and passed into the decoder.
        oRecordset = oDatabase.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)

        Do While Not oRecordset.EOF
            ' Get key fields
            sAccountName = CStr(oRecordset.Fields("AccountName").Value)
            sSymbol = CStr(oRecordset.Fields("Symbol").Value)
            sCountry = CStr(oRecordset.Fields("Country").Value)
            sExchange = CStr(oRecordset.Fields("Exchange").Value)
            nSymbolType = CType(oRecordset.Fields("SymbolType").Value, enuSymbolType)
            nPeriodicity = CType(oRecordset.Fields("Periodicity").Value, enuPeriodicity)
            nCompression = CType(oRecordset.Fields("Compression").Value, Short)

            ' Get trade plan
            oReader = ReadBinaryData(oRecordset.Fields("TradePlanData"))
            ' Rows for which ReadBinaryData returns Nothing are left untouched.
            If oReader IsNot Nothing Then
                oTradePlan = New LanbeRa.CTradePlan
                TradePlanFromBinary5A(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oOTUtility, oReader, oTradePlan)
                oReader.Close()

                For Each oTradeStep In oTradePlan.Steps
                    For Each oTradeCondition In oTradeStep.Conditions
                        ' Only Expires and Executes conditions are changed; orders under every
                        ' other condition type keep their time limit.
                        If oTradeCondition.ConditionType = enuConditionType.Expires Or oTradeCondition.ConditionType = enuConditionType.Executes Then
                            For Each oOrder In oTradeCondition.Orders()
                                oOrder.TimeLimit = enuTimeInForce.Day
                            Next oOrder
                        End If
                    Next oTradeCondition
                Next oTradeStep

                ' The whole plan is re-serialized into the same field inside an Edit and Update
                ' pair.
                oRecordset.Edit()
                TradePlanToBinary5A(oTradePlan, oRecordset.Fields("TradePlanData"))
                oRecordset.Update()
            End If

            oRecordset.MoveNext()
        Loop

        oRecordset.Close()
        oRecordset = Nothing
    End Sub

    ''' <summary>
    ''' Fills a plan the caller has already created. Identity comes from the arguments, while the
    ''' stream supplies Started, CurrentStep, PreviousStep and InitialQuantity, followed by an Int32
    ''' step count and that many steps.
    ''' </summary>
    Private Sub TradePlanFromBinary5A( _
     ByVal sAccountName As String, _
     ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short, _
     ByVal oOTUtility As IOTUtility, _
     ByVal oReader As BinaryReader, _
     ByRef oTradePlan As ITradePlan _
    )
        Dim oTradeStep As ITradeStep
        Dim nTradeSteps As Integer
        Dim ixTradeSteps As Integer

        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression
        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        oTradePlan.InitialQuantity = oReader.ReadSingle

        ' Trade Steps
        nTradeSteps = oReader.ReadInt32
        ' Each step is decoded into a new CTradeStep and appended in stream order, so step indexes
        ' match the stored CurrentStep and PreviousStep.
        For ixTradeSteps = 0 To nTradeSteps - 1
            oTradeStep = New LanbeRa.CTradeStep
            TradeStepFromBinary5A(oReader, oOTUtility, oTradeStep)
            oTradePlan.AddTradeStep(oTradeStep)
        Next ixTradeSteps
    End Sub

    ''' <summary>
    ''' Writes the plan header and steps in the same order TradePlanFromBinary5A reads them. The
    ''' caller must already have called Edit on the record that owns oField.
    ''' </summary>
    Private Sub TradePlanToBinary5A( _
     ByVal oTradePlan As ITradePlan, _
     ByVal oField As DAO.Field _
    )
        ' Serialize trade plan data
        Dim oMemoryStream As MemoryStream
        Dim oWriter As BinaryWriter
        Dim oTradeStep As ITradeStep

        oMemoryStream = New MemoryStream
        oWriter = New BinaryWriter(oMemoryStream)

        oWriter.Write(oTradePlan.Started)
        oWriter.Write(oTradePlan.CurrentStep)
        oWriter.Write(oTradePlan.PreviousStep)
        oWriter.Write(oTradePlan.InitialQuantity)

        ' Save trade steps
        oWriter.Write(oTradePlan.Steps.Count)
        For Each oTradeStep In oTradePlan.Steps
            TradeStepToBinary5A(oTradeStep, oWriter)
        Next oTradeStep

        ' Add the trade plan record
        AppendBinaryData(oMemoryStream, oField)

        ' The writer is closed only after AppendBinaryData has copied the stream into the field.
        oWriter.Close()
    End Sub

    ''' <summary>
    ''' Decodes one step: a deprecated Single and Boolean, two flags, two dates stored as OLE
    ''' Automation doubles, then an Int32 condition count and that many conditions.
    ''' </summary>
    Private Sub TradeStepFromBinary5A( _
     ByVal oReader As BinaryReader, _
     ByVal oOTUtility As IOTUtility, _
     ByRef oTradeStep As ITradeStep _
    )
        Dim oTradeCondition As ITradeCondition
        Dim nTradeConditions As Integer
        Dim ixTradeConditions As Integer
        Dim nDeprecatedInitialQuantity As Single
        Dim bDeprecatedExpires As Boolean

        ' The deprecated values are read only to keep the reader aligned and are then ignored.
        nDeprecatedInitialQuantity = oReader.ReadSingle
        bDeprecatedExpires = oReader.ReadBoolean

        oTradeStep.Started = oReader.ReadBoolean
        oTradeStep.Completed = oReader.ReadBoolean
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)

        nTradeConditions = oReader.ReadInt32
        For ixTradeConditions = 0 To nTradeConditions - 1
            oTradeCondition = New LanbeRa.CTradeCondition
            TradeConditionFromBinary5A(oReader, oOTUtility, oTradeCondition)
            oTradeStep.Conditions.Add(oTradeCondition)
        Next ixTradeConditions
    End Sub

    ''' <summary>
    ''' Writes one step in the layout TradeStepFromBinary5A reads. Conditions of type None are
    ''' omitted.
    ''' </summary>
    Private Sub TradeStepToBinary5A( _
     ByVal oTradeStep As ITradeStep, _
     ByVal oWriter As BinaryWriter _
    )
        Dim oTradeCondition As ITradeCondition

        ' Placeholder values keep the deprecated slots in the layout, so existing readers still
        ' line up.
        oWriter.Write(0.0!) ' Deprecated - InitialQuantity
        oWriter.Write(False) ' Deprecated - Expires
        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)

        ' Conditions
        Dim nNumConditions As Integer = 0
        For Each oTradeCondition In oTradeStep.Conditions
            If oTradeCondition.ConditionType <> enuConditionType.None Then nNumConditions += 1
        Next oTradeCondition
        oWriter.Write(nNumConditions)
        For Each oTradeCondition In oTradeStep.Conditions
            If oTradeCondition.ConditionType <> enuConditionType.None Then
                TradeConditionToBinary5A(oTradeCondition, oWriter)
            End If
        Next oTradeCondition
    End Sub

#End Region

End Module
#End If
