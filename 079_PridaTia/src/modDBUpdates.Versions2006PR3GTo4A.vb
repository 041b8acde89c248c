' Migrates the binary blobs stored in a trade database from the 3G layout to the 2006 PR4A layout.
' UpdateTo2006PR4A drives the upgrade for three paper brokerages. It rewrites account rows first,
' then open and historical orders, then open and historical positions, and only after that stamps
' the Version table. Each pass selects the brokerage's rows, decodes each blob into an in-memory
' object, serializes it into a MemoryStream with the matching writer, and stores it back through
' DAO Edit and Update. Decoders read fields strictly in stored order, and retired fields are still
' read so that every later field stays aligned.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports PelviLix.modFileFolder
Imports PelviLix.modUtility
Imports PelviLix.modDBUtils
Imports PelviLix.modDateTime
Imports CallaRo.modMain
Imports CallaRo.modLocalize
Imports CallaRo.CAssets
Imports QuariRex.CDBUtils
Imports QuariRex.CBinaryUtils
Imports QuariRex.modUtility

Partial Module modDBUpdates
#Region "DB 3G to 2006 PR4A"

    ''' <summary>
    ''' Fills an existing trade plan order from a 3G order-detail blob. Reads must match the stored
    ''' sequence and widths exactly: flags are booleans, enums are Int16, the retired price type is
    ''' Int32, quantities are Single, and prices, offsets and dates are Double. Reading any field at
    ''' the wrong width would shift every field after it and corrupt the rest of the order.
    ''' </summary>
    Private Sub OrderDetailsFromBinary3G(ByVal oBin As System.IO.BinaryReader, ByRef oTradePlanOrder As CallaRo.ITradePlanOrder)
        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean()
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean()
        oTradePlanOrder.OrderError = oBin.ReadBoolean()
        oTradePlanOrder.OrderRoute = StringFromBinary(oBin)
        oTradePlanOrder.OrderToken = StringFromBinary(oBin)
        oTradePlanOrder.OrderNumber = StringFromBinary(oBin)
        oTradePlanOrder.OrderEvent = CType(oBin.ReadInt16(), CallaRo.IOrder.enuOrderEvent)
        oTradePlanOrder.OrderAction = CType(oBin.ReadInt16(), CallaRo.IOrder.enuOrderAction)
        oTradePlanOrder.OrderType = CType(oBin.ReadInt16(), CallaRo.IOrder.enuOrderType)
        oTradePlanOrder.OrderTIF = CType(oBin.ReadInt16(), CallaRo.IOrder.enuTimeInForce)
        oTradePlanOrder.Quantity = oBin.ReadSingle()
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle()
        ' Retired fields are read only to move the reader past their bytes; their values are
        ' thrown away.
        oBin.ReadInt32() 'retired PriceType
        oTradePlanOrder.LimitOffset = oBin.ReadDouble()
        oBin.ReadDouble() 'retired LimitPercent
        oTradePlanOrder.StopOffset = oBin.ReadDouble()
        oBin.ReadDouble() 'retired StopPercent
        oBin.ReadDouble() 'retired Price1
        oBin.ReadDouble() 'retired Price2
        oTradePlanOrder.StopOffsetDirection = CType(oBin.ReadInt16(), CallaRo.IOrder.enuOffsetDirection)
        oTradePlanOrder.StopOffsetUnit = CType(oBin.ReadInt16(), CallaRo.IOrder.enuOffsetUnit)
        ' Dates are stored as OLE automation doubles, so for example 0.5 decodes to noon on 30
        ' December 1899.
        oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.SubmittedPrice = oBin.ReadDouble()
        oTradePlanOrder.ExecutedPrice = oBin.ReadDouble()
        'temporary initial fix for existing users
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", vbTextCompare) = 0 Then
            ' StrComp with vbTextCompare ignores case, so any casing of that legacy route name is
            ' remapped to Default.
            oTradePlanOrder.OrderRoute = "Default"
        End If
    End Sub

    ''' <summary>
    ''' Re-encodes every position row of one brokerage in place, and bHistorical picks the table.
    ''' Accounts are loaded first because each position decode is handed its account object. If the
    ''' brokerage has no account rows, the position table is not opened at all, even when it holds
    ''' rows.
    ''' </summary>
    Private Sub UpdatePositions3G(ByVal oDatabase As DAO.Database, ByVal sBroker As String, ByVal bHistorical As Boolean)
        Dim sTable As String
        If bHistorical Then
            sTable = "HistoricalPositions"
        Else
            sTable = "OpenPositions"
        End If

        Dim colAccounts As CallaRo.IAccountCollection
        colAccounts = New QuariRex.CAccountCollection
        LoadAccounts3G(oDatabase, sBroker, colAccounts)

        If colAccounts.NumAccounts > 0 Then
            Dim sSQL As String
            sSQL = "Select * From [" & sTable & "] Where [Brokerage] = '" & SQLFixup(sBroker) & "'"
            Dim rs As DAO.Recordset
            rs = oDatabase.OpenRecordset(sSQL)

            Dim oAccount As CallaRo.IAccount
            Dim oPosition As CallaRo.IPosition
            Dim oReader As System.IO.BinaryReader
            Dim oStream As System.IO.MemoryStream
            Dim oWriter As System.IO.BinaryWriter
            Dim sSymbol As String
            Dim sCountry As String
            Dim sExchange As String
            Dim nSymbolType As CallaRo.enuSymbolType
            Dim nPeriodicity As CallaRo.enuPeriodicity
            Dim nCompression As Short

            ' Symbol, country, exchange, symbol type, periodicity and compression come from table
            ' columns rather than the blob. They are passed to the decoder so the rebuilt position
            ' carries them.
            Do Until rs.EOF
                'Create our stuff
                oAccount = colAccounts.Account(rs.Fields("AccountNumber").Value)
                sSymbol = rs.Fields("Symbol").Value
                sCountry = rs.Fields("Country").Value
                sExchange = rs.Fields("Exchange").Value
                nSymbolType = CType(rs.Fields("SymbolType").Value, CallaRo.enuSymbolType)
                nPeriodicity = CType(rs.Fields("Periodicity").Value, CallaRo.enuPeriodicity)
                nCompression = CType(rs.Fields("Compression").Value, Short)

                'PositionData
                oReader = ReadBinaryData(rs.Fields("PositionData"))
                oPosition = PositionFromBinary3G(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oAccount, oReader)
                ' The reader is closed before the new blob is built, because the decoded position
                ' object now holds all of the row's data.
                oReader.Close()
                oReader = Nothing
                oStream = New System.IO.MemoryStream
                oWriter = New System.IO.BinaryWriter(oStream)
                PositionToBinary3G(oPosition, oWriter)
                ' Edit must come before the field is written and Update must follow it to commit.
                ' Moving to the next record without Update would drop the change.
                rs.Edit()
                AppendBinaryData(oStream, rs.Fields("PositionData"))
                rs.Update()
                ' Closing the BinaryWriter also closes the MemoryStream it wraps. The stream's
                ' bytes have already been appended to the field by this point.
                oWriter.Close()
                oStream = Nothing
                oWriter = Nothing

                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fills the caller's collection with every account of one brokerage, decoded with the 3G
    ''' layout and keyed by the AccountNumber column. The collection is not cleared first. A
    ''' forward-only recordset is enough because the rows are only read once, in sequence.
    ''' </summary>
    Private Sub LoadAccounts3G(ByVal oDatabase As DAO.Database, ByVal sBroker As String, ByVal colAccounts As CallaRo.IAccountCollection)
        Dim sSQL As String = "Select [AccountNumber], [AccountData] From Accounts Where [Brokerage] = '" & SQLFixup(sBroker) & "'"
        Dim rs As DAO.Recordset = oDatabase.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenForwardOnly)

        Dim sAccountNumber As String
        Dim oReader As System.IO.BinaryReader
        Do Until rs.EOF
            sAccountNumber = rs.Fields("AccountNumber").Value

            oReader = ReadBinaryData(rs.Fields("AccountData"))
            colAccounts.AddAccount(sAccountNumber, AccountFromBinary3G(sAccountNumber, oReader))
            oReader.Close()

            rs.MoveNext()
        Loop
        rs.Close()
        rs = Nothing
    End Sub

    ''' <summary>
    ''' Decodes a 3G account blob into a new account object. The account number comes from the
    ''' caller, which takes it from the table column, not from the blob. Customer name and address
    ''' are read only to skip them. Retired commission fields are consumed, and a new commission
    ''' object is built from fixed defaults plus the stored stock calculation method and an averaged
    ''' stock commission.
    ''' </summary>
    Private Function AccountFromBinary3G(ByVal sAccountNumber As String, ByVal oReader As System.IO.BinaryReader) As CallaRo.IAccount
        '*** CHANGED to currently save database version for account only. Cannot be changed b/c of DB update routines!!!
        Dim nOldStyleBothCommission As CallaRo.enuCalculationMethod
        Dim dOldCommissionFutOptEq As Double
        Dim dOldCommissionFutOptAbs As Double
        Dim dOldCommissionFutOptRel As Double

        '*** CHANGED to currently save database version for account only. Cannot be changed b/c of DB update routines!!!
        Dim sCustomerName As String
        Dim sAccountAddress As String
        sCustomerName = StringFromBinary(oReader)
        sAccountAddress = StringFromBinary(oReader)

        Dim oAccount As CallaRo.IAccount 'own structure
        oAccount = New QuariRex.CAccount 'temp until read is done

        oAccount.AccountName = StringFromBinary(oReader)
        '**CHANGED*** was once saved
        oAccount.AccountNumber = sAccountNumber
        oAccount.Bank = StringFromBinary(oReader)
        oAccount.Branch = StringFromBinary(oReader)
        oAccount.CustomerInfo = StringFromBinary(oReader)
        oAccount.AccountType = CType(oReader.ReadInt16(), CallaRo.IAccount.enuAccountType)
        nOldStyleBothCommission = CType(oReader.ReadInt16(), CallaRo.enuCalculationMethod)

        'the accounts commission is created in the commission object and set
        Dim oComm As CallaRo.ICommissions = New PelviLix.CCommissions
        ' The single stored calculation method becomes the stock commission type.
        oComm.CommissionTypeStocks = nOldStyleBothCommission
        oAccount.DefaultAccount = oReader.ReadBoolean()

        '*** changed to calc value and store it here based on old ways!
        Dim dOldCommissionStocksOdd As Double
        Dim dOldCommissionStocksRound As Double
        Dim dOldCommissionStocksInternet As Double
        dOldCommissionStocksOdd = oReader.ReadDouble() 'retired CommissionStocksOdd
        dOldCommissionStocksRound = oReader.ReadDouble() 'retired CommissionStocksRound
        '*** changed to calc value and store it here based on old ways!
        dOldCommissionStocksInternet = oReader.ReadDouble() 'retired CommissionStocksInternet

        'set the combined average commission here from the old way of working
        oComm.CommissionStocks = (dOldCommissionStocksOdd + dOldCommissionStocksRound) / 2
        ' The stock commission above is the mean of the odd-lot and round-lot values, so 10 and 6
        ' give 8. The internet value is read but not used.
        oComm.CommissionReferenceStocks = CallaRo.enuCommissionReference.Shares

        'The commissions new follow the setup from the old way of working
        oComm.IncrementalCommissionEnabled = False
        ' The incremental, maximum, minimum and fund settings are constants, not read from the
        ' blob. Every migrated account gets the same values, and all three limits start disabled.
        oComm.IncrementalCommission = 0.005
        oComm.IncrementalCommissionLimit = 500
        oComm.IncrementalCommissionType = CallaRo.enuCalculationMethod.Relative
        oComm.MaxCommissionEnabled = False
        oComm.MaxCommission = 10
        oComm.MaxCommissionType = CallaRo.enuCalculationMethod.Relative
        oComm.MinCommissionEnabled = False
        oComm.MinCommission = 1
        oComm.CommissionFunds = 0
        oComm.CommissionTypeFunds = CallaRo.enuCalculationMethod.Relative

        oComm.CommissionFutures = 2 'do not change this so we force users to change it to what they want

        oComm.CommissionTypeFutures = CallaRo.enuCalculationMethod.Absolute
        oComm.CommissionReferenceFutures = CallaRo.enuCommissionReference.Shares

        'set all of the values into the overall commission object now
        oAccount.Commissions.SetCommissions(oComm)

        '*** read and you should set, do not read and not set. use temp variables
        Dim oldSeparateOptionCommission As Boolean
        oldSeparateOptionCommission = oReader.ReadBoolean() 'retired SeparateOptionCommission
        Dim dOldCommissionOptionsAbs As Double
        Dim dOldCommissionOptionsRel As Double
        dOldCommissionOptionsAbs = oReader.ReadDouble() 'retired CommissionOptionsAbs
        dOldCommissionOptionsRel = oReader.ReadDouble() 'retired CommissionOptionsRel

        '*** changed to calculate using old methods!
        Dim sngOldCommissionStocksPower As Single
        sngOldCommissionStocksPower = oReader.ReadSingle() 'retired CommissionStocksPower
        ' Tax type is forced to Special for every migrated account. It is set between reads and
        ' consumes no bytes from the blob.
        oAccount.TaxType = CallaRo.IAccount.enuTaxType.Special

        ' The balance block follows in fixed order: twelve doubles, then today's quantity as a
        ' Single and today's trade count as an Int32.
        oAccount.Credit = oReader.ReadDouble()
        oAccount.CurrentCash = oReader.ReadDouble()
        oAccount.CurrentBP = oReader.ReadDouble()
        oAccount.CurrentEquity = oReader.ReadDouble()
        oAccount.CurrentExcess = oReader.ReadDouble()
        oAccount.RealizedPL = oReader.ReadDouble()
        oAccount.Margin = oReader.ReadDouble() 'used
        oAccount.MorningBP = oReader.ReadDouble()
        oAccount.MorningCash = oReader.ReadDouble()
        oAccount.MorningEquity = oReader.ReadDouble()
        oAccount.MorningExcess = oReader.ReadDouble()
        oAccount.MorningOvernightBP = oReader.ReadDouble()
        oAccount.QuantityToday = oReader.ReadSingle()
        oAccount.TradesToday = oReader.ReadInt32()

        'ADD TRANSACTIONS HERE.  NO NEED TO LOAD HERE
        Dim nCount As Integer = oReader.ReadInt32()
        Dim nCtr As Integer
        ' Each transaction is stored as a date double, an Int16 type and a double amount. They are
        ' read inside the argument list, which VB evaluates left to right, so the read order
        ' matches the stored order. A count of zero skips the loop.
        For nCtr = 0 To nCount - 1
            oAccount.AddTransaction(Date.FromOADate(oReader.ReadDouble()), CType(oReader.ReadInt16(), CallaRo.IAccount.enuTransactionType), oReader.ReadDouble(), "")
        Next

        Return oAccount
    End Function

    ''' <summary>
    ''' Decodes a 3G position blob, taking identity fields from the parameters. The blob starts with
    ''' account number and name strings that are read only to advance the reader. The body then
    ''' holds dates, Single quantities, Double prices and P&amp;L, and a counted list of
    ''' transactions.
    ''' </summary>
    Private Function PositionFromBinary3G(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal oAccount As CallaRo.IAccount, ByVal oReader As System.IO.BinaryReader) As CallaRo.IPosition
        Dim oPosition As CallaRo.IPosition
        Dim sAccountNumber As String
        Dim sAccountName As String
        sAccountNumber = StringFromBinary(oReader)
        sAccountName = StringFromBinary(oReader)

        oPosition = New QuariRex.CPosition
        oPosition.Symbol = sSymbol
        oPosition.Country = sCountry
        oPosition.Exchange = sExchange
        oPosition.SymbolType = nSymbolType
        oPosition.Periodicity = nPeriodicity
        oPosition.Compression = nCompression

        ' Entry and exit dates are OLE automation doubles, followed by the three quantities as
        ' Singles and the price factor as a Double.
        oPosition.EntryDate = Date.FromOADate(oReader.ReadDouble())
        oPosition.ExitDate = Date.FromOADate(oReader.ReadDouble())
        oPosition.CloseableQuantity = oReader.ReadSingle()
        oPosition.PendingBuyQuantity = oReader.ReadSingle()
        oPosition.PendingSellQuantity = oReader.ReadSingle()
        oPosition.PriceFactor = oReader.ReadDouble()

        oPosition.Margin = oReader.ReadDouble()
        oPosition.EntryPrice = oReader.ReadDouble()
        oPosition.ExitPrice = oReader.ReadDouble()

        oPosition.RealizedPL = oReader.ReadDouble()

        'record the date time as well here
        Dim i As Integer
        Dim nCount As Integer = oReader.ReadInt32()
        Dim tpos As CallaRo.IPosition.TypePositionTransaction

        ' Stored transactions carry no price or commission. Only the first and last transactions
        ' get a price, taken from the position's entry and exit price. With three transactions,
        ' index 0 gets EntryPrice, index 2 gets ExitPrice and index 1 stays 0. With a single
        ' transaction, index 0 takes the first branch, so ExitPrice is never applied.
        For i = 0 To nCount - 1
            tpos.dTransDate = Date.FromOADate(oReader.ReadDouble())
            tpos.nOrderAction = CType(oReader.ReadInt16(), CallaRo.IOrder.enuOrderAction)
            tpos.nOrderType = CType(oReader.ReadInt16(), CallaRo.IOrder.enuOrderType)
            tpos.fQuantity = oReader.ReadSingle()
            ' tpos is declared once outside the loop and reused. Resetting price and commission
            ' here stops a middle transaction from inheriting the previous one's price.
            tpos.dPrice = 0.0
            tpos.dCommission = 0.0
            tpos.dAmount = oReader.ReadDouble()

            'do a fix here for the entry and exit price
            If (i = 0) Then
                tpos.dPrice = oPosition.EntryPrice
            ElseIf (i = (nCount - 1)) Then
                tpos.dPrice = oPosition.ExitPrice
            End If
            oPosition.AddTransaction("", tpos.dTransDate, tpos.nOrderAction, tpos.nOrderType, False, tpos.fQuantity, tpos.dPrice, tpos.dCommission, 0.0, tpos.dAmount)
        Next

        Return oPosition
    End Function

    ''' <summary>
    ''' Runs the PR4A migration for the Paper, Paper-LabMode and Paper-GameMode brokerages, each
    ''' with open and historical passes for orders and positions. Accounts must come first. The
    ''' order pass reads account blobs with bAssembly False, and blobs still in the 3G layout begin
    ''' with two extra strings that this layout does not skip.
    ''' </summary>
    Private Sub UpdateTo2006PR4A(ByVal oDatabase As DAO.Database, ByVal oOTUtility As CallaRo.IOTUtility, ByRef sVersion As String)
        goProcess.ProcessMajor = TL("Updating Accounts Structure.")

        ' sVersion is ByRef and is set before any work, so the caller sees the new value even if a
        ' later step throws. The Version row itself is written only at the end.
        sVersion = "2006 PR4A"
        UpdateAccounts4A(oDatabase, "Paper")
        UpdateAccounts4A(oDatabase, "Paper-LabMode")
        UpdateAccounts4A(oDatabase, "Paper-GameMode")

        goProcess.ProcessMajor = TL("Updating Orders Structure.")
        UpdateOrders4A(oDatabase, "Paper", False)
        UpdateOrders4A(oDatabase, "Paper", True)
        UpdateOrders4A(oDatabase, "Paper-LabMode", False)
        UpdateOrders4A(oDatabase, "Paper-LabMode", True)
        UpdateOrders4A(oDatabase, "Paper-GameMode", False)
        UpdateOrders4A(oDatabase, "Paper-GameMode", True)

        goProcess.ProcessMajor = TL("Updating Positions Structure.")
        UpdatePositions4A(oDatabase, "Paper", False)
        UpdatePositions4A(oDatabase, "Paper", True)
        UpdatePositions4A(oDatabase, "Paper-LabMode", False)
        UpdatePositions4A(oDatabase, "Paper-LabMode", True)
        UpdatePositions4A(oDatabase, "Paper-GameMode", False)
        UpdatePositions4A(oDatabase, "Paper-GameMode", True)

        'do not save the version # until everything is working perfectly
        Dim s As String
        ' The Update has no Where clause, so every row of the Version table receives the new
        ' number.
        s = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(s)

        goProcess.ProcessMajor = ""
    End Sub

    ''' <summary>
    ''' Works in two phases. First every account row of the brokerage is decoded with the
    ''' 3G-compatible layout (bAssembly True) into a collection, and the forward-only recordset is
    ''' closed. Then each account is reopened by brokerage and number as a dynaset and rewritten
    ''' with AccountToBinary4A. The reopen is needed because a DAO forward-only recordset cannot be
    ''' edited.
    ''' </summary>
    Private Sub UpdateAccounts4A(ByVal oDatabase As DAO.Database, ByVal sBroker As String)
        Dim oAccount As CallaRo.IAccount
        Dim colAccounts As CallaRo.IAccountCollection
        colAccounts = New QuariRex.CAccountCollection

        Dim oReader As System.IO.BinaryReader
        Dim sSQL As String = "Select [AccountNumber], [AccountData] From Accounts Where [Brokerage] = '" & SQLFixup(sBroker) & "'"
        Dim rs As DAO.Recordset = oDatabase.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenForwardOnly)
        Dim sAccountNumber As String
        Do Until rs.EOF
            sAccountNumber = rs.Fields("AccountNumber").Value
            oReader = ReadBinaryData(rs.Fields("AccountData"))
            oAccount = AccountFromBinary4A(sAccountNumber, oReader, True)
            ' The collection is keyed by the decoded account number, which in the True layout is
            ' the AccountNumber column value.
            colAccounts.AddAccount(oAccount.AccountNumber, oAccount)
            oReader.Close()
            rs.MoveNext()
        Loop
        rs.Close()
        rs = Nothing

        For Each oAccount In colAccounts.Accounts
            ' Each account is located by both brokerage and account number, so a number shared
            ' across brokerages is not touched here.
            sSQL = "Select * From Accounts Where [Brokerage] = '" & SQLFixup(sBroker) & "' AND [AccountNumber] = '" & SQLFixup(oAccount.AccountNumber) & "'"
            rs = oDatabase.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)

            ' If the row no longer matches, nothing is written, but the recordset is still closed
            ' below.
            If rs.EOF = False Then
                Dim oStream As System.IO.MemoryStream
                Dim oWriter As System.IO.BinaryWriter
                oStream = New System.IO.MemoryStream
                oWriter = New System.IO.BinaryWriter(oStream)
                AccountToBinary4A(oAccount, oWriter)
                rs.Edit()
                ' AccountNumber is written back from the decoded object. In the True layout it
                ' equals the column value already stored.
                rs.Fields("AccountNumber").Value = oAccount.AccountNumber
                AppendBinaryData(oStream, rs.Fields("AccountData"))
                rs.Update()
                oStream = Nothing
                oWriter.Close()
                oWriter = Nothing
            End If
            rs.Close()
            rs = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Decodes an account blob in one of two layouts. With bAssembly True, it reads customer name,
    ''' address and account name, and the account number comes from the parameter. With bAssembly
    ''' False, it reads account name and then the account number from the blob, ignoring the
    ''' parameter. Everything after that matches AccountFromBinary3G byte for byte, including the
    ''' averaged stock commission and the fixed commission defaults.
    ''' </summary>
    Private Function AccountFromBinary4A(ByVal sAccountNumber As String, ByVal oReader As System.IO.BinaryReader, ByVal bAssembly As Boolean) As CallaRo.IAccount
        'bAssembly indicates that the structure is assembly version (different from database version)
        '*** CHANGED to currently save database version for account only. Cannot be changed b/c of DB update routines!!!
        Dim nOldStyleBothCommission As CallaRo.enuCalculationMethod
        Dim dOldCommissionFutOptEq As Double
        Dim dOldCommissionFutOptAbs As Double
        Dim dOldCommissionFutOptRel As Double

        '*** CHANGED to currently save database version for account only. Cannot be changed b/c of DB update routines!!!
        Dim sCustomerName As String
        Dim sAccountAddress As String
        ' The customer name and address strings exist only in the True layout and are read solely
        ' to skip past them.
        If bAssembly = True Then
            sCustomerName = StringFromBinary(oReader)
            sAccountAddress = StringFromBinary(oReader)
        End If

        Dim oAccount As CallaRo.IAccount
        oAccount = New QuariRex.CAccount
        oAccount.AccountName = StringFromBinary(oReader)

        ' In the True layout the number is not in the blob, so the table column is used. In the
        ' False layout the next string in the blob is the number.
        If bAssembly = True Then 'get the first hidden field from the assembly for the bug fix
            oAccount.AccountNumber = sAccountNumber
        Else
            oAccount.AccountNumber = StringFromBinary(oReader)
        End If

        oAccount.Bank = StringFromBinary(oReader)
        oAccount.Branch = StringFromBinary(oReader)
        oAccount.CustomerInfo = StringFromBinary(oReader)
        oAccount.AccountType = CType(oReader.ReadInt16(), CallaRo.IAccount.enuAccountType)
        nOldStyleBothCommission = CType(oReader.ReadInt16(), CallaRo.enuCalculationMethod)

        'the accounts commission is created in the commission object and set
        Dim oComm As CallaRo.ICommissions = New PelviLix.CCommissions
        oComm.CommissionTypeStocks = nOldStyleBothCommission
        oAccount.DefaultAccount = oReader.ReadBoolean()

        '*** changed to calc value and store it here based on old ways!
        Dim dOldCommissionStocksOdd As Double
        Dim dOldCommissionStocksRound As Double
        Dim dOldCommissionStocksInternet As Double
        dOldCommissionStocksOdd = oReader.ReadDouble() 'retired CommissionStocksOdd
        dOldCommissionStocksRound = oReader.ReadDouble() 'retired CommissionStocksRound
        '*** changed to calc value and store it here based on old ways!
        dOldCommissionStocksInternet = oReader.ReadDouble() 'retired CommissionStocksInternet

        'set the combined average commission here from the old way of working
        oComm.CommissionStocks = (dOldCommissionStocksOdd + dOldCommissionStocksRound) / 2
        oComm.CommissionReferenceStocks = CallaRo.enuCommissionReference.Shares

        'The commissions new follow the setup from the old way of working
        oComm.IncrementalCommissionEnabled = False
        oComm.IncrementalCommission = 0.005
        oComm.IncrementalCommissionLimit = 500
        oComm.IncrementalCommissionType = CallaRo.enuCalculationMethod.Relative
        oComm.MaxCommissionEnabled = False
        oComm.MaxCommission = 10
        oComm.MaxCommissionType = CallaRo.enuCalculationMethod.Relative
        oComm.MinCommissionEnabled = False
        oComm.MinCommission = 1
        oComm.CommissionFunds = 0
        oComm.CommissionTypeFunds = CallaRo.enuCalculationMethod.Relative
        oComm.CommissionFutures = 2
        oComm.CommissionTypeFutures = CallaRo.enuCalculationMethod.Absolute
        oComm.CommissionReferenceFutures = CallaRo.enuCommissionReference.Shares

        'set all of the values into the overall commission object now
        oAccount.Commissions.SetCommissions(oComm)

        '*** read and you should set, do not read and not set. use temp variables
        Dim oldSeparateOptionCommission As Boolean
        oldSeparateOptionCommission = oReader.ReadBoolean() 'retired SeparateOptionCommission
        Dim dOldCommissionOptionsAbs As Double
        Dim dOldCommissionOptionsRel As Double
        dOldCommissionOptionsAbs = oReader.ReadDouble() 'retired CommissionOptionsAbs
        dOldCommissionOptionsRel = oReader.ReadDouble() 'retired CommissionOptionsRel

        '*** changed to calculate using old methods!
        Dim sngOldCommissionStocksPower As Single
        sngOldCommissionStocksPower = oReader.ReadSingle() 'retired CommissionStocksPower
        oAccount.TaxType = CallaRo.IAccount.enuTaxType.Special

        ' The balance block is twelve doubles, then a Single quantity and an Int32 trade count, in
        ' this exact order.
        oAccount.Credit = oReader.ReadDouble()
        oAccount.CurrentCash = oReader.ReadDouble()
        oAccount.CurrentBP = oReader.ReadDouble()
        oAccount.CurrentEquity = oReader.ReadDouble()
        oAccount.CurrentExcess = oReader.ReadDouble()
        oAccount.RealizedPL = oReader.ReadDouble()
        oAccount.Margin = oReader.ReadDouble() 'used
        oAccount.MorningBP = oReader.ReadDouble()
        oAccount.MorningCash = oReader.ReadDouble()
        oAccount.MorningEquity = oReader.ReadDouble()
        oAccount.MorningExcess = oReader.ReadDouble()
        oAccount.MorningOvernightBP = oReader.ReadDouble()
        oAccount.QuantityToday = oReader.ReadSingle()
        oAccount.TradesToday = oReader.ReadInt32()

        'ADD TRANSACTIONS HERE.  NO NEED TO LOAD HERE
        Dim nCount As Integer = oReader.ReadInt32()
        Dim nCtr As Integer
        ' The transaction arguments are read left to right as date, Int16 type and amount,
        ' matching the stored order.
        For nCtr = 0 To nCount - 1
            oAccount.AddTransaction(Date.FromOADate(oReader.ReadDouble()), CType(oReader.ReadInt16(), CallaRo.IAccount.enuTransactionType), oReader.ReadDouble(), "")
        Next

        Return oAccount
    End Function

    ''' <summary>
    ''' Rewrites every order row of one brokerage, with bHistorical picking the table. Accounts are
    ''' loaded with bAssembly False. Rows are read from a snapshot into an unkeyed history list or
    ''' an order-number-keyed open collection, and the snapshot is closed. Each order is then
    ''' written back through its own dynaset query. With no accounts, nothing is read or written.
    ''' </summary>
    Private Sub UpdateOrders4A(ByVal oDatabase As DAO.Database, ByVal sBroker As String, ByVal bHistorical As Boolean)
        Dim sTable As String
        If bHistorical Then
            sTable = "HistoricalOrders"
        Else
            sTable = "OpenOrders"
        End If

        Dim oAccountDatabase As QuariRex.CAccountDatabase
        oAccountDatabase = New QuariRex.CAccountDatabase(sBroker, oDatabase)
        Dim oOrderDatabase As QuariRex.COrderDatabase
        oOrderDatabase = New QuariRex.COrderDatabase(sBroker, oDatabase)
        Dim colAccounts As CallaRo.IAccountCollection
        colAccounts = New QuariRex.CAccountCollection

        Dim oAccount As CallaRo.IAccount
        Dim oReader As System.IO.BinaryReader
        Dim colOpenOrders As CallaRo.IOrderCollection
        colOpenOrders = New QuariRex.COrderCollection
        Dim oHistoricalOrderList As CallaRo.IOrderHistoryList = New QuariRex.COrderHistoryList
        LoadAccountData4A(colAccounts, oDatabase, sBroker, False)
        If colAccounts.NumAccounts > 0 Then
            Dim sSQL As String
            sSQL = "Select * From [" & sTable & "] Where [Brokerage] = '" & SQLFixup(sBroker) & "'"
            Dim rs As DAO.Recordset
            ' A snapshot is a static copy, so reading completes on data unaffected by the later
            ' dynaset edits.
            rs = oDatabase.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)
            Dim oOrder As CallaRo.IOrder
            Dim sOrderNumber As String
            Dim sSymbol As String
            Dim sCountry As String
            Dim sExchange As String
            Dim nSymbolType As CallaRo.enuSymbolType
            Dim nPeriodicity As CallaRo.enuPeriodicity
            Dim nCompression As Short
            Do Until rs.EOF
                ' The row's AccountNumber column selects the account, and that account's number is
                ' what the decoder receives.
                oAccount = colAccounts.Account(rs.Fields("AccountNumber").Value)
                sOrderNumber = rs.Fields("OrderNumber").Value
                sSymbol = rs.Fields("Symbol").Value
                sCountry = rs.Fields("Country").Value
                sExchange = rs.Fields("Exchange").Value
                nSymbolType = CType(rs.Fields("SymbolType").Value, CallaRo.enuSymbolType)
                nPeriodicity = CType(rs.Fields("Periodicity").Value, CallaRo.enuPeriodicity)
                nCompression = CType(rs.Fields("Compression").Value, Short)
                oReader = ReadBinaryData(rs.Fields("OrderData"))
                ' Historical orders go into a list with no key. Open orders are keyed by order
                ' number, so both paths keep every decoded order for the write phase.
                If bHistorical Then
                    oHistoricalOrderList.AddOrder(OrderFromBinary4A(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, sOrderNumber, oAccount.AccountNumber, oReader))
                Else
                    colOpenOrders.AddOrder(sOrderNumber, OrderFromBinary4A(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, sOrderNumber, oAccount.AccountNumber, oReader))
                End If
                oReader.Close()
                oReader = Nothing
                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing

            If bHistorical Then
                For Each oOrder In oHistoricalOrderList.Orders
                    ' colAccounts is keyed by account number, so this lookup only finds the
                    ' account if the order's AccountName holds that number.
                    oAccount = colAccounts.Account(oOrder.AccountName)
                    UpdateHistoricalOrder4A(oOrder, oAccount, sTable, sBroker, oDatabase)
                Next
            Else
                For Each oOrder In colOpenOrders.Orders
                    oAccount = colAccounts.Account(oOrder.AccountName)
                    UpdateOpenOrder4A(oOrder, oAccount, sTable, sBroker, oDatabase)
                Next
            End If
        End If
        ' Both objects are disposed whether or not any accounts were found.
        oAccountDatabase.Dispose()
        oOrderDatabase.Dispose()
    End Sub

    ''' <summary>
    ''' Finds the open order row by brokerage and order number only, and replaces its OrderData with
    ''' the PR4A encoding. If several rows match, only the first (the current record after opening)
    ''' is rewritten. A missing row is skipped.
    ''' </summary>
    Private Sub UpdateOpenOrder4A(ByVal oOrder As CallaRo.IOrder, ByVal oAccount As CallaRo.IAccount, ByVal sTable As String, ByVal sBroker As String, ByVal oDatabase As DAO.Database)
        Dim sSQL As String
        sSQL = "Select * From [" & sTable & "] Where [Brokerage] = '" & SQLFixup(sBroker) & "' AND       " & _
                "[OrderNumber] = '" & SQLFixup(oOrder.OrderNumber) & "'"
        Dim rs As DAO.Recordset = oDatabase.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
        If rs.EOF = False Then
            Dim oStream As System.IO.MemoryStream
            Dim oWriter As System.IO.BinaryWriter
            oStream = New System.IO.MemoryStream
            oWriter = New System.IO.BinaryWriter(oStream)
            OrderToBinary4A(oOrder, oAccount, oWriter)
            rs.Edit()
            AppendBinaryData(oStream, rs.Fields("OrderData"))
            rs.Update()
            oWriter.Close()
        End If
        rs.Close()
        rs = Nothing
    End Sub

    ''' <summary>
    ''' Finds a historical order row by brokerage, account, order number, symbol, country, exchange,
    ''' symbol type, order date and event, then replaces its OrderData. Enums are cast to Integer to
    ''' embed them as numbers. The date goes through DateFormatToUS because Jet reads #...# literals
    ''' as month/day/year. Only the first matching row is rewritten, and no match writes nothing.
    ''' </summary>
    Private Sub UpdateHistoricalOrder4A(ByVal oOrder As CallaRo.IOrder, ByVal oAccount As CallaRo.IAccount, ByVal sTable As String, ByVal sBroker As String, ByVal oDatabase As DAO.Database)
        Dim sSQL As String
        sSQL = "Select [OrderData] From [" & sTable & "] Where [Brokerage] = '" & SQLFixup(sBroker) & "' AND       " & _
                "[AccountNumber] = '" & SQLFixup(oAccount.AccountNumber) & "' AND       " & _
                "[OrderNumber] = '" & SQLFixup(oOrder.OrderNumber) & "' AND       " & _
                "[Symbol] = '" & SQLFixup(oOrder.Symbol) & "' AND       " & _
                "[Country] = '" & SQLFixup(oOrder.Country) & "' AND       " & _
                "[Exchange] = '" & SQLFixup(oOrder.Exchange) & "' AND       " & _
                "[SymbolType] = " & CType(oOrder.SymbolType, Integer) & " AND       " & _
                "[Date] = #" & DateFormatToUS(oOrder.OrderDate) & "# AND       " & _
                "[Event] = " & CType(oOrder.OrderEvent, Integer)
        Dim rs As DAO.Recordset = oDatabase.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
        If rs.EOF = False Then
            Dim oStream As System.IO.MemoryStream
            Dim oWriter As System.IO.BinaryWriter
            oStream = New System.IO.MemoryStream
            oWriter = New System.IO.BinaryWriter(oStream)
            OrderToBinary4A(oOrder, oAccount, oWriter)
            rs.Edit()
            AppendBinaryData(oStream, rs.Fields("OrderData"))
            rs.Update()
            oWriter.Close()
        End If
        rs.Close()
        rs = Nothing
    End Sub

    ''' <summary>
    ''' Clears and refills colAccounts from the brokerage's account rows, decoding with the layout
    ''' chosen by bAssembly. Entries are keyed by the decoded account number, which in the False
    ''' layout comes from the blob rather than the column. It returns silently if the database or
    ''' the collection is Nothing, leaving the collection untouched.
    ''' </summary>
    Private Sub LoadAccountData4A(ByVal colAccounts As CallaRo.IAccountCollection, ByVal oDatabase As DAO.Database, ByVal sBroker As String, ByVal bAssembly As Boolean)
        If oDatabase Is Nothing Then Exit Sub
        If colAccounts Is Nothing Then Exit Sub

        ' Clearing first means repeated calls replace the contents instead of adding duplicate
        ' account keys.
        colAccounts.ClearAccounts()

        Dim sSQL As String
        sSQL = "Select [AccountNumber], [AccountData] From Accounts Where [Brokerage] = '" & SQLFixup(sBroker) & "'"
        Dim rs As DAO.Recordset = oDatabase.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenForwardOnly)

        Dim sAccountNumber As String
        Dim oReader As System.IO.BinaryReader
        Dim oAccount As CallaRo.IAccount
        Do Until rs.EOF
            sAccountNumber = rs.Fields("AccountNumber").Value

            oReader = ReadBinaryData(rs.Fields("AccountData"))
            oAccount = AccountFromBinary4A(sAccountNumber, oReader, bAssembly)
            colAccounts.AddAccount(oAccount.AccountNumber, oAccount)
            oReader.Close()

            rs.MoveNext()
        Loop
        rs.Close()
        rs = Nothing
    End Sub

#End Region
End Module
