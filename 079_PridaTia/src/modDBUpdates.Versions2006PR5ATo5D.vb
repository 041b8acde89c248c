' Database upgrade steps that move stored order, position, account and trade-plan blobs from older
' binary layouts to newer ones, with string comparisons in this file ignoring case. Each update
' routine opens a dynaset over one table, reads each row's blob with a FromBinary reader for the
' old layout, adjusts the loaded objects, writes them back with the matching ToBinary writer, and
' stores the result in the same row. The readers consume the stream strictly in order and read and
' discard retired slots, so every later field stays aligned. The PR5B and PR5D steps write the new
' number into the Version table only after their rewrites return.
Option Compare Text

Imports System.IO
Imports dao
Imports CallaRo
Imports PelviLix
Imports QuariRex
Imports LanbeRa

Partial Module modDBUpdates

    ''' <summary>
    ''' Reads one trade condition in the 5A layout into the object passed in. Breakout types carry
    ''' one embedded order. Limit-stop and breakout-cancel types that are not virtual carry a named
    ''' stop with its parameters. The stream is always consumed to the end of the condition, even
    ''' when the stop cannot be restored, so the caller's next read starts at the right byte.
    ''' </summary>
    Private Sub TradeConditionFromBinary5A(ByVal oReader As BinaryReader, _
                                           ByVal oOTUtility As IOTUtility, _
                                           ByRef oTradeCondition As ITradeCondition)

        Dim oStops As SortedList

        ' Stops available to the program, keyed by name; the name stored in the blob is looked up
        ' here to rebuild the stop object.
        oStops = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.Stops)

        oTradeCondition.ConditionType = oReader.ReadInt16
        oTradeCondition.VirtualType = oReader.ReadInt16

        ' Both breakout kinds store their order details at this point, so the order must exist at
        ' index 0 before OrderDetailsFromBinary5A fills it.
        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.BreakOutCondition) Or _
           (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.BreakOutCancelCondition) Then
            oTradeCondition.Orders.Add(New CTradePlanOrder)
            OrderDetailsFromBinary5A(oReader, oTradeCondition.Orders(0))
        End If

        ' Breakout-cancel passes both tests, so its stream holds an order block followed by a stop
        ' block.
        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.LimitStopCondition) Or _
           (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.BreakOutCancelCondition) Then
            ' Virtual conditions have no stop block in the stream, so nothing is read for them
            ' here.
            If oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.VirtualNone Then
                Dim nLength As Integer
                Dim sName As String = ""
                Dim nParams As Integer
                Dim sParamName As String = ""
                Dim fParamValue As Single
                Dim i As Integer

                '
                ' This code is crafted to get past errors in the incoming binary structure.
                '
                nLength = oReader.ReadByte
                ' The name is prefixed by a single length byte, so it is 0 to 255 characters. For
                ' example, a byte of 4 is followed by four characters.
                sName = New String(oReader.ReadChars(nLength))
                nParams = oReader.ReadInt32
                ' An unknown name leaves Stop untouched here; the test below then decides whether
                ' the parameters are applied or skipped.
                If oStops.ContainsKey(sName) Then
                    oTradeCondition.Stop = oOTUtility.CreateStop(oStops(sName))
                End If
                ' Parameters are applied only to a stop that was found and compiled, because only
                ' then can ParameterName and ParameterValue be indexed.
                If Not oTradeCondition.Stop Is Nothing AndAlso oTradeCondition.Stop.Compiled Then
                    For i = 0 To nParams - 1
                        nLength = oReader.ReadByte
                        sParamName = New String(oReader.ReadChars(nLength))
                        fParamValue = oReader.ReadSingle
                        ' A stored value is kept only if the name at the same position still
                        ' matches. A renamed or reordered parameter keeps the stop's own value,
                        ' but its bytes are still consumed.
                        If StrComp(sParamName, oTradeCondition.Stop.ParameterName(i), CompareMethod.Text) = 0 Then
                            oTradeCondition.Stop.ParameterValue(i) = fParamValue
                        End If
                    Next
                    ' These two fields follow the parameter list in the stop block, so they must
                    ' be read after the loop.
                    oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                    oTradeCondition.Stop.Unit = oReader.ReadInt16
                Else
                    ' Without a usable stop, the condition is downgraded to the matching type that
                    ' needs no stop. Breakout-cancel becomes breakout and limit-stop becomes
                    ' limit, so the condition stays valid.
                    oTradeCondition.Stop = Nothing
                    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.BreakOutCancelCondition Then
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.BreakOutCondition
                    Else
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.LimitCondition
                    End If
                    ' The stop block is still read and thrown away, with the same field widths as
                    ' the branch above, so that the fields after it line up.
                    For i = 0 To nParams - 1
                        nLength = oReader.ReadByte
                        sParamName = New String(oReader.ReadChars(nLength))
                        fParamValue = oReader.ReadSingle
                    Next
                    oReader.ReadBoolean()
                    oReader.ReadInt16()
                End If
            End If

        End If

        ' These trailing fields are common to every condition type and always follow any order or
        ' stop block.
        oTradeCondition.ModifiedEntry = oReader.ReadDouble
        ' Dates are stored as OLE Automation doubles: the whole part counts days and the fraction
        ' is the time of day, so a value ending in .5 is noon.
        oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32

    End Sub

    ''' <summary>
    ''' Fills an existing plan order from the 5A order-detail block. Every read happens in stream
    ''' order, including the discarded ones, because the caller goes on reading from the same
    ''' reader.
    ''' </summary>
    Private Sub OrderDetailsFromBinary5A(ByVal oBin As BinaryReader, _
                                         ByRef oTradePlanOrder As ITradePlanOrder)

        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean
        oTradePlanOrder.OrderError = oBin.ReadBoolean
        oTradePlanOrder.OrderRoute = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderToken = CBinaryUtils.StringFromBinary(oBin)
        oTradePlanOrder.OrderNumber = CBinaryUtils.StringFromBinary(oBin)

        oTradePlanOrder.OrderEvent = oBin.ReadInt16
        oTradePlanOrder.OrderAction = oBin.ReadInt16
        oTradePlanOrder.OrderType = oBin.ReadInt16
        oTradePlanOrder.OrderTIF = oBin.ReadInt16
        oTradePlanOrder.Quantity = oBin.ReadSingle
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle
        ' A 4-byte slot with no target in the current order object; it is read only to advance the
        ' stream.
        oBin.ReadInt32()
        oTradePlanOrder.LimitOffset = oBin.ReadDouble
        ' Discarded 8-byte slot between the limit and stop offsets.
        oBin.ReadDouble()
        oTradePlanOrder.StopOffset = oBin.ReadDouble
        ' Three more discarded 8-byte slots before the offset direction and unit.
        oBin.ReadDouble()
        oBin.ReadDouble()
        oBin.ReadDouble()
        oTradePlanOrder.StopOffsetDirection = oBin.ReadInt16
        oTradePlanOrder.StopOffsetUnit = oBin.ReadInt16
        oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.SubmittedPrice = oBin.ReadDouble
        oTradePlanOrder.ExecutedPrice = oBin.ReadDouble
        ' A stored route equal, ignoring case, to this literal is renamed to Default. The check
        ' runs after all reads, so it does not affect stream position.
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then
            oTradePlanOrder.OrderRoute = "Default"
        End If

    End Sub

    ''' <summary>
    ''' Rewrites every order blob of one brokerage from the 5A layout to the layout written by
    ''' OrderToBinary5A, giving each order a TimeLimit of 5. The account stored inside each blob is
    ''' read and written back with its order.
    ''' </summary>
    Private Sub UpdateOrders5A(ByVal oDatabase As Database, _
                               ByVal sBroker As String, _
                               ByVal bHistorical As Boolean)

        Dim oReader As BinaryReader
        Dim sTable As String
        Dim sSQL As String
        Dim oRS As Recordset
        Dim oWriter As BinaryWriter
        Dim oMemoryStream As MemoryStream
        Dim oOrder As IOrder
        Dim oAccount As IAccount
        Dim nCommissionType As enuCalculationMethod
        Dim dEntryCommission As Double
        Dim dExitCommission As Double
        Dim dSlippage As Double

        ' The table name comes only from these two literals, so it can be placed in brackets
        ' without escaping. The brokerage value is passed through SQLFixup.
        If bHistorical Then
            sTable = "HistoricalOrders"
        Else
            sTable = "OpenOrders"
        End If

        sSQL = "Select [OrderData] From [" & sTable & "] Where [Brokerage] = '" & SQLFixup(sBroker) & "'"
        oRS = oDatabase.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)

        Do Until oRS.EOF
            oReader = CDBUtils.ReadBinaryData(oRS.Fields("OrderData"))
            ' The account is returned through oAccount and handed to the writer below. The
            ' commission arguments are not assigned in OrderFromBinary5A.
            oOrder = OrderFromBinary5A(oReader, nCommissionType, dEntryCommission, dExitCommission, dSlippage, oAccount)
            oReader.Close()
            oReader = Nothing

            ' The 5A layout has no time-limit field (OrderFromBinary5B reads one that
            ' OrderFromBinary5A lacks), so migrated orders get a fixed value of 5.
            oOrder.TimeLimit = 5
            oMemoryStream = New MemoryStream
            oWriter = New BinaryWriter(oMemoryStream)
            OrderToBinary5A(oOrder, oAccount, oWriter)
            ' The row goes into edit mode before the new bytes are put into the field, and Update
            ' then commits it.
            oRS.Edit()
            CDBUtils.AppendBinaryData(oMemoryStream, oRS.Fields("OrderData"))
            oRS.Update()
            ' The writer is closed only after the bytes have been appended, because closing a
            ' BinaryWriter also closes its MemoryStream.
            oWriter.Close()
            oMemoryStream = Nothing
            oWriter = Nothing

            ' Each row is read, rewritten and saved once before the cursor moves on; an empty
            ' result skips the loop.
            oRS.MoveNext()

        Loop

        oRS.Close()
        oRS = Nothing

    End Sub

    ''' <summary>
    ''' Reads one order in the 5A layout. The embedded account comes first and is returned through
    ''' oAccount; the order fields follow in fixed order.
    ''' </summary>
    Private Function OrderFromBinary5A(ByVal oReader As BinaryReader, _
                                       ByRef nCommissionType As enuCalculationMethod, _
                                       ByRef dEntryCommission As Double, _
                                       ByRef dExitCommission As Double, _
                                       ByRef dSlippage As Double, _
                                       ByRef oAccount As IAccount) As IOrder

        Dim oOrder As IOrder

        ' The account block precedes the order fields in the stream, so it must be read first.
        oAccount = AccountFromBinary5A(oReader)

        oOrder = New COrder
        oOrder.Symbol = CBinaryUtils.StringFromBinary(oReader)
        oOrder.Country = CBinaryUtils.StringFromBinary(oReader)
        oOrder.Exchange = CBinaryUtils.StringFromBinary(oReader)
        oOrder.SymbolType = oReader.ReadInt16
        oOrder.Periodicity = oReader.ReadInt16
        oOrder.Compression = oReader.ReadInt16
        oOrder.OrderNumber = CBinaryUtils.StringFromBinary(oReader)
        oOrder.Token = CBinaryUtils.StringFromBinary(oReader)
        oOrder.Message = CBinaryUtils.StringFromBinary(oReader)
        ' Three string slots that have no target in the order object; they are consumed to stay
        ' aligned.
        CBinaryUtils.StringFromBinary(oReader)
        CBinaryUtils.StringFromBinary(oReader)
        CBinaryUtils.StringFromBinary(oReader)
        oOrder.Route = CBinaryUtils.StringFromBinary(oReader)
        oOrder.OrderAction = oReader.ReadInt16
        oOrder.OrderType = oReader.ReadInt16
        oOrder.OrderEvent = oReader.ReadInt16
        oOrder.TimeInForce = oReader.ReadInt16
        ' Discarded 2-byte slot after TimeInForce. In the 5B layout a 4-byte TimeLimit follows it,
        ' which this layout lacks.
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
        oOrder.Commission = oReader.ReadDouble
        oOrder.Submitted = oReader.ReadBoolean

        OrderFromBinary5A = oOrder

    End Function

    ''' <summary>
    ''' Reads an account, its commission settings and its transaction list. The layout matches
    ''' AccountFromBinary5B field for field.
    ''' </summary>
    Private Function AccountFromBinary5A(ByVal oReader As BinaryReader) As IAccount

        Dim oAccount As IAccount
        Dim noj As Integer
        Dim nNumTrans As Integer
        Dim oCommissions As ICommissions = New PelviLix.CCommissions

        oAccount = New CAccount
        oAccount.AccountName = CBinaryUtils.StringFromBinary(oReader)
        oAccount.AccountNumber = CBinaryUtils.StringFromBinary(oReader)
        oAccount.Bank = CBinaryUtils.StringFromBinary(oReader)
        oAccount.Branch = CBinaryUtils.StringFromBinary(oReader)
        oAccount.CustomerInfo = CBinaryUtils.StringFromBinary(oReader)
        oAccount.AccountType = oReader.ReadInt16
        oAccount.DefaultAccount = oReader.ReadBoolean

        oCommissions.CommissionStocks = oReader.ReadDouble
        oCommissions.CommissionTypeStocks = oReader.ReadInt16
        oCommissions.CommissionReferenceStocks = oReader.ReadInt16
        oCommissions.IncrementalCommissionEnabled = oReader.ReadBoolean
        oCommissions.IncrementalCommission = oReader.ReadDouble
        oCommissions.IncrementalCommissionType = oReader.ReadInt16
        oCommissions.IncrementalCommissionLimit = oReader.ReadInt32
        oCommissions.MaxCommissionEnabled = oReader.ReadBoolean
        oCommissions.MaxCommission = oReader.ReadDouble
        oCommissions.MaxCommissionType = oReader.ReadInt16
        oCommissions.MinCommissionEnabled = oReader.ReadBoolean
        oCommissions.MinCommission = oReader.ReadDouble
        oCommissions.CommissionFunds = oReader.ReadDouble
        oCommissions.CommissionTypeFunds = oReader.ReadInt16
        ' An 8-byte and a 2-byte slot between the fund and futures commissions, read and dropped.
        oReader.ReadDouble()
        oReader.ReadInt16()
        oCommissions.CommissionFutures = oReader.ReadDouble
        oCommissions.CommissionTypeFutures = oReader.ReadInt16
        oCommissions.CommissionReferenceFutures = oReader.ReadInt16

        ' Commissions are filled into a separate object first and then handed to the account in
        ' one SetCommissions call.
        oAccount.Commissions.SetCommissions(oCommissions)

        oAccount.Credit = oReader.ReadDouble
        oAccount.CurrentCash = oReader.ReadDouble
        oAccount.CurrentBP = oReader.ReadDouble
        oAccount.CurrentEquity = oReader.ReadDouble
        oAccount.LongPositionsValue = oReader.ReadDouble
        oAccount.ShortPositionsValue = oReader.ReadDouble
        oAccount.CurrentExcess = oReader.ReadDouble
        oAccount.RealizedPL = oReader.ReadDouble
        oAccount.Margin = oReader.ReadDouble
        oAccount.MorningBP = oReader.ReadDouble
        oAccount.MorningCash = oReader.ReadDouble
        oAccount.MorningEquity = oReader.ReadDouble
        oAccount.MorningExcess = oReader.ReadDouble
        oAccount.MorningOvernightBP = oReader.ReadDouble
        oAccount.OpeningBalance = oReader.ReadDouble
        oAccount.QuantityToday = oReader.ReadSingle
        oAccount.TaxType = oReader.ReadInt16
        oAccount.TradesToday = oReader.ReadInt32
        oAccount.RequireNotificationConfirmation = oReader.ReadBoolean

        ' An Int32 count is followed by that many transactions. A count of zero or less reads
        ' nothing more.
        nNumTrans = oReader.ReadInt32
        For noj = 0 To nNumTrans - 1
            ' VB evaluates arguments left to right, so the date, short, double and string are read
            ' in stream order. Reordering these arguments would misread the stream.
            oAccount.AddTransaction(Date.FromOADate(oReader.ReadDouble), _
                                    oReader.ReadInt16, _
                                    oReader.ReadDouble, _
                                    CBinaryUtils.StringFromBinary(oReader))
        Next

        AccountFromBinary5A = oAccount

    End Function

    ''' <summary>
    ''' Moves order and position blobs to the 5B layout for the three paper brokerages, open and
    ''' historical. It then records the new version number and clears the progress text.
    ''' </summary>
    Private Sub UpdateTo2006PR5B(ByVal oDatabase As Database, _
                                 ByRef sVersion As String)

        Dim sSQL As String

        goProcess.ProcessMajor = TL("Updating Orders and Positions Structure.")

        ' sVersion is ByRef so the caller sees the new version after this step.
        sVersion = "2006 PR5B"

        ' Orders are rewritten for each brokerage, first open and then historical, before any
        ' positions.
        UpdateOrders5B(oDatabase, "Paper", False)
        UpdateOrders5B(oDatabase, "Paper", True)
        UpdateOrders5B(oDatabase, "Paper-LabMode", False)
        UpdateOrders5B(oDatabase, "Paper-LabMode", True)
        UpdateOrders5B(oDatabase, "Paper-GameMode", False)
        UpdateOrders5B(oDatabase, "Paper-GameMode", True)

        ' Positions follow, with the same six brokerage and history combinations.
        UpdatePositions5B(oDatabase, "Paper", False)
        UpdatePositions5B(oDatabase, "Paper", True)
        UpdatePositions5B(oDatabase, "Paper-LabMode", False)
        UpdatePositions5B(oDatabase, "Paper-LabMode", True)
        UpdatePositions5B(oDatabase, "Paper-GameMode", False)
        UpdatePositions5B(oDatabase, "Paper-GameMode", True)

        ' The version row is updated only after every rewrite has returned; an exception earlier
        ' leaves the old number in place.
        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSQL)

        goProcess.ProcessMajor = ""

    End Sub

    ''' <summary>
    ''' Rewrites every order blob of one brokerage from the 5B layout. The bar submitted and
    ''' executed dates are initialised from the stored order and execution dates.
    ''' </summary>
    Private Sub UpdateOrders5B(ByVal oDatabase As Database, _
                               ByVal sBroker As String, _
                               ByVal bHistorical As Boolean)

        Dim oReader As BinaryReader
        Dim sTable As String
        Dim sSQL As String
        Dim oRS As Recordset
        Dim oWriter As BinaryWriter
        Dim oMemoryStream As MemoryStream
        Dim oOrder As IOrder
        Dim oAccount As IAccount

        If bHistorical Then
            sTable = "HistoricalOrders"
        Else
            sTable = "OpenOrders"
        End If

        sSQL = "Select [OrderData] From [" & sTable & "] Where [Brokerage] = '" & SQLFixup(sBroker) & "'"
        oRS = oDatabase.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)

        Do Until oRS.EOF
            oReader = CDBUtils.ReadBinaryData(oRS.Fields("OrderData"))
            oOrder = OrderFromBinary5B(oReader, oAccount)
            oReader.Close()
            oReader = Nothing

            ' The 5B layout stores no bar dates, so they start out equal to the order's own dates.
            oOrder.BarSubmittedDate = oOrder.OrderDate
            oOrder.BarExecutedDate = oOrder.ExecutionDate
            oMemoryStream = New MemoryStream
            oWriter = New BinaryWriter(oMemoryStream)
            ' The account read with the order is written back with it in the new layout.
            OrderToBinary5B(oOrder, oAccount, oWriter)
            oRS.Edit()
            CDBUtils.AppendBinaryData(oMemoryStream, oRS.Fields("OrderData"))
            oRS.Update()
            oWriter.Close()
            oMemoryStream = Nothing
            oWriter = Nothing

            oRS.MoveNext()

        Loop

        oRS.Close()
        oRS = Nothing

    End Sub

    ''' <summary>
    ''' Same read, adjust and write cycle as UpdateOrders5B, applied to position blobs. The bar
    ''' entry and exit dates are seeded from the stored entry and exit dates.
    ''' </summary>
    Private Sub UpdatePositions5B(ByVal oDatabase As Database, _
                                  ByVal sBroker As String, _
                                  ByVal bHistorical As Boolean)

        Dim oReader As BinaryReader
        Dim sTable As String
        Dim sSQL As String
        Dim oRS As Recordset
        Dim oWriter As BinaryWriter
        Dim oMemoryStream As MemoryStream
        Dim oPosition As IPosition
        Dim oAccount As IAccount

        If bHistorical Then
            sTable = "HistoricalPositions"
        Else
            sTable = "OpenPositions"
        End If

        sSQL = "Select [PositionData] From [" & sTable & "] Where [Brokerage] = '" & SQLFixup(sBroker) & "'"
        oRS = oDatabase.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)

        Do Until oRS.EOF
            oReader = CDBUtils.ReadBinaryData(oRS.Fields("PositionData"))
            oPosition = PositionFromBinary5B(oReader, oAccount)
            oReader.Close()
            oReader = Nothing

            ' The bar dates do not exist in the 5B position layout and are copied from the real
            ' dates.
            oPosition.BarEntryDate = oPosition.EntryDate
            oPosition.BarExitDate = oPosition.ExitDate
            oMemoryStream = New MemoryStream
            oWriter = New BinaryWriter(oMemoryStream)
            PositionToBinary5B(oPosition, oAccount, oWriter)
            oRS.Edit()
            CDBUtils.AppendBinaryData(oMemoryStream, oRS.Fields("PositionData"))
            oRS.Update()
            oWriter.Close()
            oMemoryStream = Nothing
            oWriter = Nothing

            oRS.MoveNext()

        Loop

        oRS.Close()
        oRS = Nothing

    End Sub


    ''' <summary>
    ''' Reads the account block of the 5B layout, which is byte for byte the same as the 5A account
    ''' block.
    ''' </summary>
    Private Function AccountFromBinary5B(ByVal oReader As BinaryReader) As IAccount

        Dim oAccount As IAccount
        Dim noj As Integer
        Dim nNumTrans As Integer
        Dim oCommissions As ICommissions = New PelviLix.CCommissions

        oAccount = New CAccount
        oAccount.AccountName = CBinaryUtils.StringFromBinary(oReader)
        oAccount.AccountNumber = CBinaryUtils.StringFromBinary(oReader)
        oAccount.Bank = CBinaryUtils.StringFromBinary(oReader)
        oAccount.Branch = CBinaryUtils.StringFromBinary(oReader)
        oAccount.CustomerInfo = CBinaryUtils.StringFromBinary(oReader)
        oAccount.AccountType = oReader.ReadInt16
        oAccount.DefaultAccount = oReader.ReadBoolean

        oCommissions.CommissionStocks = oReader.ReadDouble
        oCommissions.CommissionTypeStocks = oReader.ReadInt16
        oCommissions.CommissionReferenceStocks = oReader.ReadInt16
        oCommissions.IncrementalCommissionEnabled = oReader.ReadBoolean
        oCommissions.IncrementalCommission = oReader.ReadDouble
        oCommissions.IncrementalCommissionType = oReader.ReadInt16
        oCommissions.IncrementalCommissionLimit = oReader.ReadInt32
        oCommissions.MaxCommissionEnabled = oReader.ReadBoolean
        oCommissions.MaxCommission = oReader.ReadDouble
        oCommissions.MaxCommissionType = oReader.ReadInt16
        oCommissions.MinCommissionEnabled = oReader.ReadBoolean
        oCommissions.MinCommission = oReader.ReadDouble
        oCommissions.CommissionFunds = oReader.ReadDouble
        oCommissions.CommissionTypeFunds = oReader.ReadInt16
        oReader.ReadDouble()
        oReader.ReadInt16()
        oCommissions.CommissionFutures = oReader.ReadDouble
        oCommissions.CommissionTypeFutures = oReader.ReadInt16
        oCommissions.CommissionReferenceFutures = oReader.ReadInt16

        oAccount.Commissions.SetCommissions(oCommissions)

        oAccount.Credit = oReader.ReadDouble
        oAccount.CurrentCash = oReader.ReadDouble
        oAccount.CurrentBP = oReader.ReadDouble
        oAccount.CurrentEquity = oReader.ReadDouble
        oAccount.LongPositionsValue = oReader.ReadDouble
        oAccount.ShortPositionsValue = oReader.ReadDouble
        oAccount.CurrentExcess = oReader.ReadDouble
        oAccount.RealizedPL = oReader.ReadDouble
        oAccount.Margin = oReader.ReadDouble
        oAccount.MorningBP = oReader.ReadDouble
        oAccount.MorningCash = oReader.ReadDouble
        oAccount.MorningEquity = oReader.ReadDouble
        oAccount.MorningExcess = oReader.ReadDouble
        oAccount.MorningOvernightBP = oReader.ReadDouble
        oAccount.OpeningBalance = oReader.ReadDouble
        oAccount.QuantityToday = oReader.ReadSingle
        oAccount.TaxType = oReader.ReadInt16
        oAccount.TradesToday = oReader.ReadInt32
        oAccount.RequireNotificationConfirmation = oReader.ReadBoolean

        nNumTrans = oReader.ReadInt32
        For noj = 0 To nNumTrans - 1
            oAccount.AddTransaction(Date.FromOADate(oReader.ReadDouble), _
                                    oReader.ReadInt16, _
                                    oReader.ReadDouble, _
                                    CBinaryUtils.StringFromBinary(oReader))
        Next

        AccountFromBinary5B = oAccount

    End Function

    ''' <summary>
    ''' Reads one order in the 5B layout. Compared with 5A, it also copies the account name onto the
    ''' order and reads a TimeLimit field.
    ''' </summary>
    Private Function OrderFromBinary5B(ByVal oReader As BinaryReader, _
                                       ByRef oAccount As IAccount) As IOrder

        Dim oOrder As IOrder

        oOrder = New COrder

        oAccount = AccountFromBinary5B(oReader)
        ' The account name from the embedded account is copied onto the order, which the 5A reader
        ' does not do.
        oOrder.AccountName = oAccount.AccountName
        oOrder.Symbol = CBinaryUtils.StringFromBinary(oReader)
        oOrder.Country = CBinaryUtils.StringFromBinary(oReader)
        oOrder.Exchange = CBinaryUtils.StringFromBinary(oReader)
        oOrder.SymbolType = oReader.ReadInt16
        oOrder.Periodicity = oReader.ReadInt16
        oOrder.Compression = oReader.ReadInt16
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
        ' A 4-byte time limit follows the discarded 2-byte slot; this is the field the 5A layout
        ' lacks.
        oOrder.TimeLimit = oReader.ReadInt32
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
        oOrder.Commission = oReader.ReadDouble
        oOrder.Submitted = oReader.ReadBoolean

        OrderFromBinary5B = oOrder

    End Function

    ''' <summary>
    ''' Reads a position in the 5B layout: the embedded account, then the position fields and memo,
    ''' then a counted list of transactions. Each transaction is added to the position as it is
    ''' read.
    ''' </summary>
    Private Function PositionFromBinary5B(ByVal oReader As BinaryReader, _
                                          ByRef oAccount As IAccount) As IPosition

        Dim noj As Integer
        Dim oPosition As IPosition
        Dim nTrans As Integer
        Dim oTransaction As IPosition.TypePositionTransaction

        oPosition = New CPosition

        oAccount = AccountFromBinary5B(oReader)
        oPosition.Symbol = CBinaryUtils.StringFromBinary(oReader)
        oPosition.Country = CBinaryUtils.StringFromBinary(oReader)
        oPosition.Exchange = CBinaryUtils.StringFromBinary(oReader)
        oPosition.SymbolType = oReader.ReadInt16
        oPosition.Periodicity = oReader.ReadInt16
        oPosition.Compression = oReader.ReadInt16
        oPosition.EntryDate = Date.FromOADate(oReader.ReadDouble)
        oPosition.ExitDate = Date.FromOADate(oReader.ReadDouble)
        oPosition.CloseableQuantity = oReader.ReadSingle
        oPosition.PendingBuyQuantity = oReader.ReadSingle
        oPosition.PendingSellQuantity = oReader.ReadSingle
        oPosition.PriceFactor = oReader.ReadDouble
        oPosition.Margin = oReader.ReadDouble
        oPosition.EntryPrice = oReader.ReadDouble
        oPosition.ExitPrice = oReader.ReadDouble
        ' Discarded 8-byte slot between exit price and current P&L.
        oReader.ReadDouble()
        oPosition.CurrentPL = oReader.ReadDouble
        oPosition.RealizedPL = oReader.ReadDouble
        oPosition.CurrentCommission = oReader.ReadDouble
        oPosition.LastPrice = oReader.ReadDouble
        oPosition.Memo = CBinaryUtils.StringFromBinary(oReader)

        ' The transaction count is an Int32, and a count of zero or less adds no transactions.
        nTrans = oReader.ReadInt32
        For noj = 0 To nTrans - 1
            ' One structure is reused for every transaction; the fields read from the stream are
            ' overwritten on each pass.
            With oTransaction
                .dTransDate = Date.FromOADate(oReader.ReadDouble)
                .nOrderAction = oReader.ReadInt16
                .nOrderType = oReader.ReadInt16
                .fQuantity = oReader.ReadSingle
                .dPrice = oReader.ReadDouble
                .dCommission = oReader.ReadDouble
                .dAmount = oReader.ReadDouble
                ' The 5B transaction record carries no fees, and .dFees is not set in this loop.
                ' The empty string and False are passed as fixed values for every transaction.
                oPosition.AddTransaction("", .dTransDate, .nOrderAction, .nOrderType, False, _
                       .fQuantity, .dPrice, .dCommission, .dFees, .dAmount)
            End With
        Next


        PositionFromBinary5B = oPosition

    End Function

    ''' <summary>
    ''' Rewrites every stored trade plan through the 5D reader and writer, then records the new
    ''' version number and clears the progress text.
    ''' </summary>
    Private Sub UpdateTo2006PR5D(ByVal oDatabase As Database, _
                                 ByVal oOTUtility As IOTUtility, _
                                 ByRef sVersion As String)

        Dim sSQL As String

        sVersion = "2006 PR5D"

        ' The plans are converted before the version row is changed, so an exception here leaves
        ' the old number.
        UpdateActivePlans5D(oDatabase, oOTUtility)

        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSQL)

        goProcess.ProcessMajor = ""

    End Sub

    ''' <summary>
    ''' Rebuilds each trade plan row, whatever the account, using the key columns beside the blob.
    ''' Rows whose blob yields no reader are left unchanged.
    ''' </summary>
    Private Sub UpdateActivePlans5D(ByVal oDatabase As Database, _
                                    ByVal oOTUtility As IOTUtility)

        Dim oRS As Recordset
        Dim oBin As BinaryReader
        Dim sSQL As String
        Dim oTradePlan As ITradePlan
        Dim sAccount As String
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short

        ' The key columns are read with the blob because TradePlanFromBinary5D takes them as
        ' separate arguments.
        sSQL = "Select [AccountName], [Symbol], [Country], [Exchange], [SymbolType], " & _
               "       [Periodicity], [Compression], [TradePlanData] From [TradePlans]"

        oRS = oDatabase.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)
        Do Until oRS.EOF
            sAccount = oRS.Fields("AccountName").Value
            sSymbol = oRS.Fields("Symbol").Value
            sCountry = oRS.Fields("Country").Value
            sExchange = oRS.Fields("Exchange").Value
            nSymbolType = oRS.Fields("SymbolType").Value
            nPeriodicity = oRS.Fields("Periodicity").Value
            nCompression = oRS.Fields("Compression").Value
            oBin = CDBUtils.ReadBinaryData(oRS.Fields("TradePlanData"))
            ' Only rows for which ReadBinaryData returns a reader are edited; the others are
            ' skipped without an Edit call.
            If Not (oBin Is Nothing) Then
                oTradePlan = New CTradePlan
                TradePlanFromBinary5D(sAccount, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oOTUtility, oBin, oTradePlan)
                oBin.Close()
                oRS.Edit()
                ' The writer is given the field itself and puts the new blob there directly,
                ' inside the Edit and Update pair.
                TradePlanToBinary5D(oTradePlan, oRS.Fields("TradePlanData"))
                oRS.Update()
            End If
            oRS.MoveNext()
        Loop

        oRS.Close()
        oRS = Nothing

    End Sub

End Module
