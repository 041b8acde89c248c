' Upgrades a brokerage database through the 2006 PR4A, PR4B, PR4C and PR4G layouts. Each step
' reads binary blobs for orders, positions or accounts field by field in their old layout,
' rebuilds the objects and writes them back into the same row in the new layout. The PR4C and PR4G
' steps run over the three paper brokerages, "Paper", "Paper-LabMode" and "Paper-GameMode". Each
' UpdateTo routine sets its ByRef version string and writes it to the [Version] table as its last
' database statement. In PR4G, the account collections loaded first are passed to all the later
' table edits.
Imports System.IO
Imports CallaRo
Imports QuariRex
Imports PelviLix

Partial Friend Module modDBUpdates
#Region "Update to 4A"
   ''' <summary>
   ''' Rebuilds an order from a 4A-layout blob. The identity fields come from the row's columns, and
   ''' everything else comes from oReader in a fixed order. Each read advances the stream, so
   ''' moving, adding or dropping a read shifts every field after it.
   ''' </summary>
   Private Function OrderFromBinary4A(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                      ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sOrderNumber As String, _
                                      ByVal sAccountName As String, ByVal oReader As BinaryReader) As IOrder
      Dim sBrokerage As String
      Dim sAccountNumber As String
      Dim oOrder As IOrder

      ' The brokerage and account number at the front of the blob are read but not used, because
      ' the caller already supplies them.
      sBrokerage = CBinaryUtils.StringFromBinary(oReader)
      sAccountNumber = CBinaryUtils.StringFromBinary(oReader)

      oOrder = New COrder

      oOrder.AccountName = sAccountName

      oOrder.Symbol = sSymbol
      oOrder.Country = sCountry
      oOrder.Exchange = sExchange
      oOrder.SymbolType = nSymbolType
      oOrder.Periodicity = nPeriodicity
      oOrder.Compression = nCompression

      oOrder.OrderNumber = sOrderNumber

      oOrder.Token = CBinaryUtils.StringFromBinary(oReader)
      oOrder.Message = CBinaryUtils.StringFromBinary(oReader)
      ' These three strings and the Int16 read after TimeInForce are not kept, but they must still
      ' be consumed so that the later fields line up.
      CBinaryUtils.StringFromBinary(oReader)
      CBinaryUtils.StringFromBinary(oReader)
      CBinaryUtils.StringFromBinary(oReader)
      oOrder.Route = CBinaryUtils.StringFromBinary(oReader)
      oOrder.OrderAction = oReader.ReadInt16
      oOrder.OrderType = oReader.ReadInt16
      oOrder.OrderEvent = oReader.ReadInt16
      oOrder.TimeInForce = oReader.ReadInt16
      oReader.ReadInt16()
      oOrder.Acknowledged = oReader.ReadBoolean
      ' Dates are stored as OLE Automation doubles, so 0.0 would come back as 30 December 1899.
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

      ' A route equal to "Dalriza", in any letter case, is renamed to "Default". Every other route
      ' is kept as read.
      If StrComp(oOrder.Route, "Dalriza", CompareMethod.Text) = 0 Then
         oOrder.Route = "Default"
      End If

      Return oOrder
   End Function

   ''' <summary>
   ''' Rewrites every position blob of one brokerage in either HistoricalPositions or OpenPositions.
   ''' It reads all rows first, then writes each position back through the update routine for the
   ''' matching account. Nothing is changed if the brokerage has no accounts.
   ''' </summary>
   Private Sub UpdatePositions4A(ByVal oDatabase As dao.Database, ByVal sBroker As String, ByVal bHistorical As Boolean)
      Dim sSymbol As String
      Dim sCountry As String
      Dim sExchange As String
      Dim nSymbolType As enuSymbolType
      Dim nPeriodicity As enuPeriodicity
      Dim nCompression As Short
      Dim oReader As BinaryReader
      Dim oRS As dao.Recordset
      Dim oPos As IPosition
      Dim sQuery As String
      Dim colHistPos As List(Of IPosition)
      Dim colPositions As List(Of IPosition)
      ' Holds each row's AccountNumber at the same index as its position in colHistPos or
      ' colPositions. Only one of those two lists is filled per call, so index nIdx in that list
      ' and in colPosAcct refer to the same row.
      Dim colPosAcct As List(Of String)
      Dim nIdx As Integer
      Dim oAcct As IAccount
      Dim colAccounts As IAccountCollection
      Dim sTableName As String
      Dim nCommissionType As enuCalculationMethod
      Dim dEntryCommission As Double
      Dim dExitCommission As Double
      Dim dSlippage As Double

      If bHistorical Then
         sTableName = "HistoricalPositions"
      Else
         sTableName = "OpenPositions"
      End If

      colAccounts = New CAccountCollection
      colHistPos = New List(Of IPosition)
      colPositions = New List(Of IPosition)
      colPosAcct = New List(Of String)

      Call LoadAccountData4A(colAccounts, oDatabase, sBroker, False)

      If colAccounts.NumAccounts > 0 Then
         sQuery = "Select * From [" & sTableName & "] Where [Brokerage] = '" & SQLFixup(sBroker) & "'"

         ' A forward-only recordset can only be read, so all rows are loaded and the recordset is
         ' closed before any row is edited by a separate dynaset query.
         oRS = oDatabase.OpenRecordset(sQuery, dao.RecordsetTypeEnum.dbOpenForwardOnly)
         While Not oRS.EOF
            sSymbol = oRS.Fields("Symbol").Value
            sCountry = oRS.Fields("Country").Value
            sExchange = oRS.Fields("Exchange").Value
            nSymbolType = oRS.Fields("SymbolType").Value
            nPeriodicity = oRS.Fields("Periodicity").Value
            nCompression = oRS.Fields("Compression").Value
            oReader = CDBUtils.ReadBinaryData(oRS.Fields("PositionData"))
            colPosAcct.Add(oRS.Fields("AccountNumber").Value)

            If bHistorical Then
               colHistPos.Add(PositionFromBinary4A(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oReader))
            Else
               colPositions.Add(PositionFromBinary4A(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oReader))
            End If

            ' Each row gets its own reader from its PositionData field, so it is closed before the
            ' next row.
            oReader.Close()
            oRS.MoveNext()
         End While
         oRS.Close()
         oRS = Nothing

         If bHistorical Then
            ' A position whose account number matches no loaded account is left in its old layout.
            ' Account numbers are compared without regard to case.
            For nIdx = 0 To colHistPos.Count - 1
               oPos = colHistPos(nIdx)
               ' Each position is offered only to the account its row belongs to. The update query
               ' filters on AccountNumber, so only the row belonging to that account is rewritten.
               For Each oAcct In colAccounts.Accounts
                  If StrComp(oAcct.AccountNumber, colPosAcct(nIdx), CompareMethod.Text) = 0 Then
                     Call UpdateHistoricalPosition4A(oPos, oAcct, sTableName, sBroker, oDatabase, nCommissionType, dEntryCommission, dExitCommission, dSlippage)
                  End If
               Next
            Next
         Else
            For nIdx = 0 To colPositions.Count - 1
               oPos = colPositions(nIdx)
               For Each oAcct In colAccounts.Accounts
                  If StrComp(oAcct.AccountNumber, colPosAcct(nIdx), CompareMethod.Text) = 0 Then
                     Call UpdateOpenPosition4A(oPos, oAcct, sTableName, sBroker, oDatabase, nCommissionType, dEntryCommission, dExitCommission, dSlippage)
                  End If
               Next
            Next
         End If
      End If
   End Sub

   ''' <summary>
   ''' Finds the open-position row for this brokerage, account, symbol, country, exchange and symbol
   ''' type, and writes the position back in the new layout. The commission and slippage arguments
   ''' are accepted but are not used here.
   ''' </summary>
   Private Sub UpdateOpenPosition4A(ByVal oPosition As IPosition, ByVal oAccount As IAccount, ByVal sTable As String, ByVal sBroker As String, ByVal oDatabase As dao.Database, ByVal nCommissionType As enuCalculationMethod, ByVal dEntryCommission As Double, ByVal dExitCommission As Double, ByVal dSlippage As Double)
      Dim oRS As dao.Recordset
      Dim oWriter As BinaryWriter
      Dim sQuery As String
      Dim oStream As MemoryStream

      sQuery = "Select [Periodicity], [Compression], [PositionData] From [" + sTable + "] Where [Brokerage] = '" + SQLFixup(sBroker) + "' AND " +
                "      [AccountNumber] = '" + SQLFixup(oAccount.AccountNumber) + "' AND " +
                "      [Symbol] = '" + SQLFixup(oPosition.Symbol) + "' AND " +
                "      [Country] = '" + SQLFixup(oPosition.Country) + "' AND " +
                "      [Exchange] = '" + SQLFixup(oPosition.Exchange) + "' AND " +
                "      [SymbolType] = " + CStr(oPosition.SymbolType)

      ' A dynaset is needed so the row can be edited. If several rows match, only the first is
      ' rewritten, and if none match, nothing is written.
      oRS = oDatabase.OpenRecordset(sQuery, dao.RecordsetTypeEnum.dbOpenDynaset)
      If Not oRS.EOF Then
         oStream = New MemoryStream
         oWriter = New BinaryWriter(oStream)
         Call PositionToBinary4A(oPosition, oAccount, oWriter)

         oRS.Edit()
         ' Periodicity and Compression are written back to the columns along with the blob, so the
         ' columns stay in step with the rewritten data.
         oRS.Fields("Periodicity").Value = oPosition.Periodicity
         oRS.Fields("Compression").Value = oPosition.Compression

         Call CDBUtils.AppendBinaryData(oStream, oRS.Fields("PositionData"))
         oRS.Update()
         ' Closing the writer also closes the underlying MemoryStream, so this must wait until
         ' AppendBinaryData has copied the stream into the field.
         oWriter.Close()
      End If
      oRS.Close()
      oRS = Nothing
   End Sub

   Private Sub UpdateHistoricalPosition4A(ByVal oPosition As IPosition, ByVal oAccount As IAccount, ByVal sTable As String, ByVal sBroker As String, ByVal oDatabase As dao.Database, ByVal nCommissionType As enuCalculationMethod, ByVal dEntryCommission As Double, ByVal dExitCommission As Double, ByVal dSlippage As Double)
      Dim oRS As dao.Recordset
      Dim sQuery As String
      Dim oWriter As BinaryWriter
      Dim oStream As MemoryStream

      ' Historical rows can repeat the same symbol for one account, so the EntryDate is added to
      ' the key. It is embedded as a #...# date literal in the US format that the date is
      ' converted to.
      sQuery = "Select [PositionData] From [" + sTable + "] Where [Brokerage] = '" + SQLFixup(sBroker) + "' AND " +
               "      [AccountNumber] = '" + SQLFixup(oAccount.AccountNumber) + "' AND " +
               "      [Symbol] = '" + SQLFixup(oPosition.Symbol) + "' AND " +
               "      [Country] = '" + SQLFixup(oPosition.Country) + "' AND " +
               "      [Exchange] = '" + SQLFixup(oPosition.Exchange) + "' AND " +
               "      [SymbolType] = " + CStr(oPosition.SymbolType) + " AND " +
               "      [EntryDate] = #" + DateFormatToUS(oPosition.EntryDate) + "#"

      oRS = oDatabase.OpenRecordset(sQuery, dao.RecordsetTypeEnum.dbOpenDynaset)
      If Not oRS.EOF Then
         oStream = New MemoryStream
         oWriter = New BinaryWriter(oStream)
         Call PositionToBinary4A(oPosition, oAccount, oWriter)

         oRS.Edit()
         Call CDBUtils.AppendBinaryData(oStream, oRS.Fields("PositionData"))

         oRS.Update()
         oWriter.Close()
      End If
      oRS.Close()
      oRS = Nothing
   End Sub

   ''' <summary>
   ''' Rebuilds a position from a 4A-layout blob, using the identity fields from the row's columns.
   ''' It reads the header values in order, then a count and that many transaction records.
   ''' </summary>
   Private Function PositionFromBinary4A(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oReader As BinaryReader) As IPosition
      Dim sBrokerage As String
      Dim sAccount As String
      Dim nPos As Integer
      Dim nCount As Integer
      Dim tTrans As IPosition.TypePositionTransaction
      Dim oPosition As IPosition

      ' The leading brokerage and account strings are read only to advance the reader.
      sBrokerage = CBinaryUtils.StringFromBinary(oReader)
      sAccount = CBinaryUtils.StringFromBinary(oReader)

      oPosition = New CPosition
      oPosition.Symbol = sSymbol
      oPosition.Country = sCountry
      oPosition.Exchange = sExchange
      oPosition.SymbolType = nSymbolType
      oPosition.Periodicity = nPeriodicity
      oPosition.Compression = nCompression

      oPosition.EntryDate = Date.FromOADate(oReader.ReadDouble)
      oPosition.ExitDate = Date.FromOADate(oReader.ReadDouble)
      oPosition.CloseableQuantity = oReader.ReadSingle
      oPosition.PendingBuyQuantity = oReader.ReadSingle
      oPosition.PendingSellQuantity = oReader.ReadSingle
      oPosition.PriceFactor = oReader.ReadDouble
      oPosition.Margin = oReader.ReadDouble
      oPosition.EntryPrice = oReader.ReadDouble
      oPosition.ExitPrice = oReader.ReadDouble
      ' One double between ExitPrice and CurrentPL is skipped so that the profit-and-loss fields
      ' line up.
      oReader.ReadDouble()
      oPosition.CurrentPL = oReader.ReadDouble
      oPosition.RealizedPL = oReader.ReadDouble

      ' Holds the number of transaction records that follow. A count of zero or less adds no
      ' transactions.
      nCount = oReader.ReadInt32

      For nPos = 0 To nCount - 1
         tTrans.dTransDate = Date.FromOADate(oReader.ReadDouble)

         tTrans.nOrderAction = oReader.ReadInt16
         tTrans.nOrderType = oReader.ReadInt16
         tTrans.fQuantity = oReader.ReadSingle
         ' The old layout stores no per-transaction price or commission, so both start at zero and
         ' only the amount is read from the blob.
         tTrans.dPrice = 0
         tTrans.dCommission = 0
         tTrans.dAmount = oReader.ReadDouble

         ' The first transaction gets the entry price and the last gets the exit price. With
         ' nCount = 3, index 0 gets EntryPrice, index 1 keeps 0 and index 2 gets ExitPrice. With
         ' nCount = 1, only the entry price is set, because the ElseIf is never reached.
         If nPos = 0 Then
            tTrans.dPrice = oPosition.EntryPrice
         ElseIf nPos = (nCount - 1) Then
            tTrans.dPrice = oPosition.ExitPrice
         End If
         oPosition.AddTransaction("", tTrans.dTransDate, tTrans.nOrderAction, tTrans.nOrderType, False, tTrans.fQuantity, tTrans.dPrice, tTrans.dCommission, tTrans.dFees, tTrans.dAmount)
      Next

      Return oPosition
   End Function
#End Region
#Region "Update to 2006PR4B"
   ''' <summary>
   ''' Moves to 2006 PR4B by setting the "Paper" default broker in the INI settings held inside this
   ''' database file, then stamping the new version.
   ''' </summary>
   Private Sub UpdateTo2006PR4B(ByVal oDatabase As dao.Database, ByRef sVersion As String)
      Dim sQuery As String
      Dim oIni As CIni

      oIni = New CIni(oDatabase.Name, "INI")
      sVersion = "2006 PR4B"

      oIni.SaveData("Brokerage Settings", "Default Broker", "Paper")
      ' The INI object is disposed before the version update runs against the same database.
      oIni.Dispose()

      ' The statement has no WHERE clause, so every row of [Version] receives the new number.
      sQuery = "Update [Version] Set [Number] = '" + SQLFixup(sVersion) + "'"
      oDatabase.Execute(sQuery)
   End Sub
#End Region
#Region "Update to 2006PR4C"
   ''' <summary>
   ''' Moves to 2006 PR4C by rewriting the order blobs of the three paper brokerages in both order
   ''' tables, then stamping the version and clearing the progress text.
   ''' </summary>
   Private Sub UpdateTo2006PR4C(ByVal oDatabase As dao.Database, ByRef sVersion As String)
      Dim sQuery As String

      goProcess.ProcessMajor = TL("Updating Orders Structure.")

      sVersion = "2006 PR4C"

      ' Each brokerage is updated in OpenOrders (False) and then in HistoricalOrders (True), for
      ' six passes in all, before the version is written.
      Call UpdateOrders4C(oDatabase, "Paper", False)
      Call UpdateOrders4C(oDatabase, "Paper", True)

      Call UpdateOrders4C(oDatabase, "Paper-LabMode", False)
      Call UpdateOrders4C(oDatabase, "Paper-LabMode", True)

      Call UpdateOrders4C(oDatabase, "Paper-GameMode", False)
      Call UpdateOrders4C(oDatabase, "Paper-GameMode", True)

      sQuery = "Update [Version] Set [Number] = '" + SQLFixup(sVersion) + "'"
      oDatabase.Execute(sQuery)

      goProcess.ProcessMajor = ""
   End Sub

   ''' <summary>
   ''' Rewrites every order blob of one brokerage in one order table. Each blob is read in the old
   ''' layout, which carries a full account record, and is written back in place through
   ''' OrderToBinary4C.
   ''' </summary>
   Private Sub UpdateOrders4C(ByVal oDatabase As dao.Database, ByVal sBroker As String, ByVal bHistorical As Boolean)
      Dim sTableName As String
      Dim sQuery As String
      Dim oRS As dao.Recordset
      Dim oReader As BinaryReader
      Dim oOrder As IOrder
      Dim oAccount As IAccount
      Dim oStream As MemoryStream
      Dim oWriter As BinaryWriter
      Dim nCommissionType As enuCalculationMethod
      Dim dEntryCommission As Double
      Dim dExitCommission As Double
      Dim dSlippage As Double

      If bHistorical Then
         sTableName = "HistoricalOrders"
      Else
         sTableName = "OpenOrders"
      End If

      sQuery = "Select [OrderData] From [" + sTableName + "] Where [Brokerage] = '" + SQLFixup(sBroker) + "'"

      ' A dynaset is used because each row is edited in place while the loop walks the same
      ' recordset.
      oRS = oDatabase.OpenRecordset(sQuery, dao.RecordsetTypeEnum.dbOpenDynaset)
      While Not oRS.EOF
         oReader = CDBUtils.ReadBinaryData(oRS.Fields("OrderData"))

         ' The account and its commission and slippage values are returned through the ByRef
         ' arguments. They are replaced on every row and then passed to OrderToBinary4C for that
         ' row's output.
         oOrder = OrderFromBinary4C(oReader, nCommissionType, dEntryCommission, dExitCommission, dSlippage, oAccount)

         ' The reader is closed before the row is edited, so the old blob is fully read before it
         ' is replaced.
         oReader.Close()
         oReader = Nothing

         oStream = New MemoryStream
         oWriter = New BinaryWriter(oStream)

         Call OrderToBinary4C(oOrder, oAccount, oWriter, nCommissionType, dEntryCommission, dExitCommission, dSlippage)

         oRS.Edit()
         Call CDBUtils.AppendBinaryData(oStream, oRS.Fields("OrderData"))
         oRS.Update()

         ' The writer is closed only after Update, because closing it also closes the stream whose
         ' bytes were appended to OrderData.
         oWriter.Close()
         oStream = Nothing
         oWriter = Nothing

         oRS.MoveNext()
      End While
      oRS.Close()
      oRS = Nothing
   End Sub

   ''' <summary>
   ''' Reads a 4C-input order blob: first the embedded account record, then the order's own identity
   ''' and detail fields. Three strings and one Int16 are consumed without being stored so that the
   ''' later fields line up.
   ''' </summary>
   Private Function OrderFromBinary4C(ByVal oReader As BinaryReader, ByRef nCommissionType As enuCalculationMethod, _
                                      ByRef dEntryCommission As Double, ByRef dExitCommission As Double, ByRef dSlippage As Double, ByRef oAccount As IAccount) As IOrder
      Dim oOrder As IOrder = New COrder

      ' The account record sits at the start of the blob, so it has to be read before any order
      ' field.
      oAccount = AccountFromBinary4C(oReader, nCommissionType, dEntryCommission, dExitCommission, dSlippage)

      oOrder.Symbol = CBinaryUtils.StringFromBinary(oReader)
      oOrder.Country = CBinaryUtils.StringFromBinary(oReader)
      oOrder.Exchange = CBinaryUtils.StringFromBinary(oReader)
      oOrder.SymbolType = oReader.ReadInt16()
      oOrder.Periodicity = oReader.ReadInt16()
      oOrder.Compression = oReader.ReadInt16()
      oOrder.OrderNumber = CBinaryUtils.StringFromBinary(oReader)
      oOrder.Token = CBinaryUtils.StringFromBinary(oReader)
      oOrder.Message = CBinaryUtils.StringFromBinary(oReader)
      CBinaryUtils.StringFromBinary(oReader)
      CBinaryUtils.StringFromBinary(oReader)
      CBinaryUtils.StringFromBinary(oReader)
      oOrder.Route = CBinaryUtils.StringFromBinary(oReader)
      oOrder.OrderAction = oReader.ReadInt16
      oOrder.OrderType = oReader.ReadInt16
      oOrder.OrderEvent = oReader.ReadInt16
      oOrder.TimeInForce = oReader.ReadInt16
      oReader.ReadInt16()
      oOrder.Acknowledged = oReader.ReadBoolean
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

      Return oOrder
   End Function

   ''' <summary>
   ''' Reads the account record embedded at the start of an order blob, and returns the commission
   ''' type, the two commissions and the slippage through ByRef arguments. It builds a commission
   ''' set for the account between reads without consuming any bytes.
   ''' </summary>
   Private Function AccountFromBinary4C(ByVal oReader As BinaryReader, ByRef nCommissionType As enuCalculationMethod, _
                                        ByRef dEntryCommission As Double, ByRef dExioCommission As Double, ByRef dSlippage As Double) As IAccount
      Dim oAcct As IAccount
      Dim nPos As Integer
      Dim nCount As Integer

      oAcct = New CAccount
      oAcct.AccountName = CBinaryUtils.StringFromBinary(oReader)
      oAcct.AccountNumber = CBinaryUtils.StringFromBinary(oReader)
      oAcct.Bank = CBinaryUtils.StringFromBinary(oReader)
      oAcct.Branch = CBinaryUtils.StringFromBinary(oReader)
      oAcct.CustomerInfo = CBinaryUtils.StringFromBinary(oReader)
      oAcct.AccountType = oReader.ReadInt16()
      ' The commission type is returned to the caller rather than stored on the account.
      nCommissionType = oReader.ReadInt16()
      oAcct.DefaultAccount = oReader.ReadBoolean
      dEntryCommission = oReader.ReadDouble
      dExioCommission = oReader.ReadDouble
      dSlippage = oReader.ReadDouble

      Dim tCommissions As CallaRo.ICommissions = New PelviLix.CCommissions
      ' The stock commission is the mean of the entry and exit commissions, so 10 and 6 give 8.
      ' Every other commission setting is a fixed value set here, not read from the blob.
      tCommissions.CommissionStocks = (dEntryCommission + dExioCommission) / 2
      tCommissions.CommissionReferenceStocks = enuCommissionReference.enuCRGeneral
      tCommissions.IncrementalCommissionEnabled = False
      tCommissions.IncrementalCommission = 0.005
      tCommissions.IncrementalCommissionLimit = 500
      tCommissions.IncrementalCommissionType = enuCalculationMethod.enuCMPercent
      tCommissions.MaxCommissionEnabled = False
      tCommissions.MaxCommission = 10
      tCommissions.MaxCommissionType = enuCalculationMethod.enuCMPercent
      tCommissions.MinCommissionEnabled = False
      tCommissions.MinCommission = 1
      tCommissions.CommissionFunds = 0
      tCommissions.CommissionTypeFunds = enuCalculationMethod.enuCMPercent
      tCommissions.CommissionFutures = 2
      tCommissions.CommissionTypeFutures = enuCalculationMethod.enuCMPercent
      tCommissions.CommissionReferenceFutures = enuCommissionReference.enuCRGeneral

      oAcct.Commissions.SetCommissions(tCommissions)

      ' The tax type is always set to enuTT123. It is not read from the data, and no bytes are
      ' consumed for it.
      oAcct.TaxType = IAccount.enuTaxType.enuTT123
      oAcct.Credit = oReader.ReadDouble
      oAcct.CurrentCash = oReader.ReadDouble
      oAcct.CurrentBP = oReader.ReadDouble
      oAcct.CurrentEquity = oReader.ReadDouble
      oAcct.CurrentExcess = oReader.ReadDouble
      oAcct.RealizedPL = oReader.ReadDouble
      oAcct.Margin = oReader.ReadDouble
      oAcct.MorningBP = oReader.ReadDouble
      oAcct.MorningCash = oReader.ReadDouble
      oAcct.MorningEquity = oReader.ReadDouble
      oAcct.MorningExcess = oReader.ReadDouble
      oAcct.MorningOvernightBP = oReader.ReadDouble
      oAcct.QuantityToday = oReader.ReadSingle
      oAcct.TradesToday = oReader.ReadInt32

      ' Holds the number of account transactions that follow, each made of a date double, an Int16
      ' and an amount double.
      nCount = oReader.ReadInt32

      For nPos = 0 To nCount - 1
         ' The arguments are evaluated left to right, so the three reads run in stream order:
         ' date, then Int16, then double.
         oAcct.AddTransaction(Date.FromOADate(oReader.ReadDouble), oReader.ReadInt16, oReader.ReadDouble, "")
      Next

      Return oAcct
   End Function
#End Region
#Region "Update to 2006PR4G"
   ''' <summary>
   ''' Moves to 2006 PR4G. It reloads and rewrites the accounts of the three paper brokerages, edits
   ''' the order and position tables with those accounts, and replaces account numbers with account
   ''' names across six tables. It then recreates both notification tables, stores default sort
   ''' settings and finally stamps the version.
   ''' </summary>
   Private Sub UpdateTo2006PR4G(ByVal oDatabase As dao.Database, ByRef sVersion As String)
      Dim oAcctsPaper As IAccountCollection
      Dim oAcctsLM As IAccountCollection
      Dim oAcctsGM As IAccountCollection
      Dim sQuery As String
      Dim oIni As CIni

      goProcess.ProcessMajor = TL("Updating Accounts, Orders and Positions.")

      sVersion = "2006 PR4G"

      ' From here on, any step that raises an error stops the upgrade before the version update at
      ' the end, so a partly failed upgrade is not stamped with the new version.
      On Error GoTo 0

      ' Each call creates and fills the collection passed ByRef. These collections must exist
      ' before the table edits below, which receive them.
      Call UpdateAccounts4G(oDatabase, oAcctsPaper, "Paper")
      Call UpdateAccounts4G(oDatabase, oAcctsLM, "Paper-LabMode")
      Call UpdateAccounts4G(oDatabase, oAcctsGM, "Paper-GameMode")

      Call EditOrderTable2006PR4G(oDatabase, "OpenOrders", oAcctsPaper, "Paper")
      Call EditOrderTable2006PR4G(oDatabase, "OpenOrders", oAcctsLM, "Paper-LabMode")
      Call EditOrderTable2006PR4G(oDatabase, "OpenOrders", oAcctsGM, "Paper-GameMode")

      Call EditOrderTable2006PR4G(oDatabase, "HistoricalOrders", oAcctsPaper, "Paper")
      Call EditOrderTable2006PR4G(oDatabase, "HistoricalOrders", oAcctsLM, "Paper-LabMode")
      Call EditOrderTable2006PR4G(oDatabase, "HistoricalOrders", oAcctsGM, "Paper-GameMode")

      Call EditPositionTable2006PR4G(oDatabase, "OpenPositions", oAcctsPaper, "Paper")
      Call EditPositionTable2006PR4G(oDatabase, "OpenPositions", oAcctsLM, "Paper-LabMode")
      Call EditPositionTable2006PR4G(oDatabase, "OpenPositions", oAcctsGM, "Paper-GameMode")

      Call EditPositionTable2006PR4G(oDatabase, "HistoricalPositions", oAcctsPaper, "Paper")
      Call EditPositionTable2006PR4G(oDatabase, "HistoricalPositions", oAcctsLM, "Paper-LabMode")
      Call EditPositionTable2006PR4G(oDatabase, "HistoricalPositions", oAcctsGM, "Paper-GameMode")

      ' Runs after every order and position edit, covering the Accounts and TradePlans tables as
      ' well as the four order and position tables.
      Call ChangeAccountNumberToAccountName4G(oDatabase, "Accounts", oAcctsPaper, oAcctsLM, oAcctsGM)
      Call ChangeAccountNumberToAccountName4G(oDatabase, "OpenOrders", oAcctsPaper, oAcctsLM, oAcctsGM)
      Call ChangeAccountNumberToAccountName4G(oDatabase, "HistoricalOrders", oAcctsPaper, oAcctsLM, oAcctsGM)
      Call ChangeAccountNumberToAccountName4G(oDatabase, "OpenPositions", oAcctsPaper, oAcctsLM, oAcctsGM)
      Call ChangeAccountNumberToAccountName4G(oDatabase, "HistoricalPositions", oAcctsPaper, oAcctsLM, oAcctsGM)
      Call ChangeAccountNumberToAccountName4G(oDatabase, "TradePlans", oAcctsPaper, oAcctsLM, oAcctsGM)

      ' The TableDefs collection is refreshed so that the existence check sees the tables as they
      ' currently are.
      oDatabase.TableDefs.Refresh()

      ' An existing notification table is dropped rather than altered, so its rows are lost and
      ' the new definition always applies.
      If DAOTableExists(oDatabase, "OpenNotifications") Then
         sQuery = "DROP TABLE [OpenNotifications]"
         oDatabase.Execute(sQuery)
      End If

      ' The primary key includes AccountName, so the same order on one date may appear once per
      ' account.
      sQuery = "CREATE TABLE [OpenNotifications] (" +
               "[Brokerage]     TEXT(50) NOT NULL,  " +
               "[OrderNumber]   TEXT(50) NOT NULL,  " +
               "[Symbol]        TEXT(50) NOT NULL,  " +
               "[Country]       TEXT(50) NOT NULL,  " +
               "[Exchange]      TEXT(50) NOT NULL,  " +
               "[SymbolType]    Int NOT NULL,  " +
               "[Date]          Date NOT NULL,  " +
               "[OrderData]     IMAGE,  " +
               "[Periodicity]   Int NOT NULL,  " +
               "[Compression]   Int NOT NULL,  " +
               "[AccountName]   TEXT(255) NOT NULL, " +
               "Primary Key ([Brokerage], [OrderNumber], " +
               "             [Symbol], [Country], [Exchange], " +
               "             [SymbolType], [Date], [AccountName]))"
      oDatabase.Execute(sQuery)

      oDatabase.TableDefs.Refresh()

      If DAOTableExists(oDatabase, "HistoricalNotifications") Then
         sQuery = "DROP TABLE [HistoricalNotifications]"
         oDatabase.Execute(sQuery)
      End If

      sQuery = "CREATE TABLE [HistoricalNotifications] (" +
               "[Brokerage]     TEXT(50) NOT NULL,  " +
               "[OrderNumber]   TEXT(50) NOT NULL,  " +
               "[Symbol]        TEXT(50) NOT NULL,  " +
               "[Country]       TEXT(50) NOT NULL,  " +
               "[Exchange]      TEXT(50) NOT NULL,  " +
               "[SymbolType]    Int NOT NULL,  " +
               "[Date]          Date NOT NULL,  " +
               "[OrderData]     IMAGE,  " +
               "[Periodicity]   Int NOT NULL,  " +
               "[Compression]   Int NOT NULL,  " +
               "[AccountName]   TEXT(255) NOT NULL, " +
               "Primary Key ([Brokerage], [OrderNumber], " +
               "             [Symbol], [Country], [Exchange], " +
               "             [SymbolType], [Date], [AccountName]))"
      oDatabase.Execute(sQuery)

      ' These sort settings go to the INI table at CDBUtils.BrokerageDBPath, not through
      ' oDatabase.Name as in the PR4B step.
      oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

      oIni.SaveData("OpenPositions Control Settings", "Open Positions Sort", "Symbol")
      oIni.SaveData("Notifications Control Settings", "Open Notifications Sort", "Symbol")
      oIni.SaveData("Notifications Control Settings", "Historical Notifications Sort", "Symbol")
      oIni.SaveData("HistPositions Control Settings", "Hist Positions Sort", "Symbol")

      oIni.Dispose()

      ' This runs only after every earlier step completes, so a failed upgrade keeps its previous
      ' version number.
      sQuery = "UPDATE [Version] SET [Number] = '" & SQLFixup(sVersion) & "'"

      oDatabase.Execute(sQuery)

      goProcess.ProcessMajor = ""
   End Sub

   ''' <summary>
   ''' Loads every account of one brokerage into colAccounts, which it replaces, and rewrites each
   ''' account's blob in the current layout. The same collection is returned to the caller for the
   ''' later table edits.
   ''' </summary>
   Private Sub UpdateAccounts4G(ByVal oDatabase As dao.Database, ByRef colAccounts As IAccountCollection, ByVal sBroker As String)
      Dim sQuery As String
      Dim oRS As dao.Recordset
      Dim sAcctNum As String
      Dim oReader As BinaryReader
      Dim oWriter As BinaryWriter
      Dim oStream As MemoryStream
      Dim oAccount As IAccount

      colAccounts = New CAccountCollection

      sQuery = "Select * From Accounts Where [Brokerage] = '" + SQLFixup(sBroker) + "'"
      ' The first pass only reads. Because a forward-only recordset cannot be edited, every
      ' account is collected and this recordset is closed before any write.
      oRS = oDatabase.OpenRecordset(sQuery, dao.RecordsetTypeEnum.dbOpenForwardOnly)
      While Not oRS.EOF
         sAcctNum = oRS.Fields("AccountNumber").Value

         oReader = CDBUtils.ReadBinaryData(oRS.Fields("AccountData"))
         oAccount = AccountFromBinary4G(oReader)
         oReader.Close()
         oReader = Nothing

         ' Accounts are keyed by the AccountNumber decoded from the blob, not by the row's column
         ' value.
         colAccounts.AddAccount(oAccount.AccountNumber, oAccount)

         oRS.MoveNext()
      End While
      oRS.Close()
      oRS = Nothing

      ' The second pass reopens each account's row by number and brokerage in a dynaset. An
      ' account with no matching row is skipped.
      For Each oAccount In colAccounts.Accounts
         sQuery = "Select * From Accounts Where [AccountNumber] = '" + SQLFixup(oAccount.AccountNumber) + "' AND " +
                  "[Brokerage] = '" + SQLFixup(sBroker) + "'"
         oRS = oDatabase.OpenRecordset(sQuery, dao.RecordsetTypeEnum.dbOpenDynaset)
         If Not oRS.EOF Then
            oStream = New MemoryStream
            oWriter = New BinaryWriter(oStream)
            oRS.Edit()
            ' The account serializes itself into the stream after Edit has started, and the bytes
            ' are then appended to AccountData before Update commits the row.
            Call oAccount.ToBinary(oWriter)
            Call CDBUtils.AppendBinaryData(oStream, oRS.Fields("AccountData"))
            oRS.Update()
            oWriter.Close()
            oWriter = Nothing
            oStream.Close()
            oStream = Nothing
            oRS.MoveNext()
         End If
         oRS.Close()
         oRS = Nothing
      Next
   End Sub
#End Region

End Module
