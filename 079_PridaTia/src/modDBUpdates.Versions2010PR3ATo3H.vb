' Database upgrade steps that bring stored trading data to the 2010 PR3G and PR3H layouts.
' UpdateTo2010PR3G drives the work: it rewrites trade plans, then open and historical positions,
' orders and confirmations, record by record. Each binary blob is decoded with a version-specific
' reader and written back with the matching writer. The new version number is stamped into the
' Version table only after that. Every reader must consume fields in exactly the order and widths
' they were written, reading retired fields and discarding them so later fields stay aligned.
' UpdateTo2010PR3H runs a single plan-update step and stamps its own version number;
' PositionFromBinary2010PR3A reads an older position layout whose transactions carry no order
' number.
Partial Module modDBUpdates
    ''' <summary>
    ''' Reads a position in the older layout: the header fields match PositionFromBinary2010PR3G,
    ''' but each transaction record lacks a leading order-number string, so an empty order number is
    ''' passed to AddTransaction. Fields must be read in this exact sequence; reading one out of
    ''' order shifts every later value.
    ''' </summary>
    Private Function PositionFromBinary2010PR3A( _
            ByVal oReader As System.IO.BinaryReader) As CallaRo.IPosition

        'Create a new position
        PositionFromBinary2010PR3A = New QuariRex.CPosition
        With PositionFromBinary2010PR3A

            .AccountName = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .Symbol = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .Country = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .Exchange = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .SymbolType = oReader.ReadInt16
            .Periodicity = oReader.ReadInt16
            .Compression = oReader.ReadInt16
            ' Dates are stored as OLE Automation doubles, eight bytes each, which FromOADate turns
            ' back into Date values.
            .BarEntryDate = Date.FromOADate(oReader.ReadDouble())
            .BarExitDate = Date.FromOADate(oReader.ReadDouble())
            .EntryDate = Date.FromOADate(oReader.ReadDouble())
            .ExitDate = Date.FromOADate(oReader.ReadDouble())
            .CloseableQuantity = oReader.ReadSingle
            .PendingBuyQuantity = oReader.ReadSingle
            .PendingSellQuantity = oReader.ReadSingle
            ' AggregateQuantity is not stored; it is derived from the three quantities just read,
            ' e.g. 100 closeable + 20 pending buy - 30 pending sell gives 90.
            .AggregateQuantity = .CloseableQuantity + _
                                 .PendingBuyQuantity - _
                                 .PendingSellQuantity
            .PriceFactor = oReader.ReadDouble
            .Margin = oReader.ReadDouble
            .EntryPrice = oReader.ReadDouble
            .ExitPrice = oReader.ReadDouble
            .LastClosingPrice = oReader.ReadDouble
            .CurrentPL = oReader.ReadDouble
            .RealizedPL = oReader.ReadDouble
            .CurrentCommission = oReader.ReadDouble
            .LastPrice = oReader.ReadDouble
            .Advisor = oReader.ReadInt32
            .Memo = QuariRex.CBinaryUtils.StringFromBinary(oReader)

            Dim lIdx As Integer
            ' A transaction count of zero or less leaves the loop body unrun, so the position gets
            ' no transactions.
            Dim nNumTransactions As Integer = oReader.ReadInt32

            ' The one structure is reused for every transaction; each pass overwrites the fields
            ' read from the stream before handing them to AddTransaction.
            Dim nTransaction As CallaRo.IPosition.TypePositionTransaction
            For lIdx = 0 To nNumTransactions - 1
                nTransaction.dTransDate = Date.FromOADate(oReader.ReadDouble())
                nTransaction.nOrderAction = oReader.ReadInt16
                nTransaction.nOrderType = oReader.ReadInt16
                nTransaction.fQuantity = oReader.ReadSingle
                nTransaction.dPrice = oReader.ReadDouble
                nTransaction.dCommission = oReader.ReadDouble
                nTransaction.dAmount = oReader.ReadDouble
                ' The fifth argument is always False for transactions loaded here.
                .AddTransaction( _
                            "", _
                            nTransaction.dTransDate, _
                            nTransaction.nOrderAction, _
                            nTransaction.nOrderType, _
                            False, _
                            nTransaction.fQuantity, _
                            nTransaction.dPrice, _
                            nTransaction.dCommission, _
                            nTransaction.dFees, _
                            nTransaction.dAmount)
            Next lIdx
        End With

        Return PositionFromBinary2010PR3A

    End Function
    ''' <summary>
    ''' Upgrades the database to 2010 PR3G. sVersion is ByRef so the caller sees the new version
    ''' string. Open tables are rewritten before their historical counterparts, and the version row
    ''' is written only after every rewrite returns, so an error raised midway leaves the stored
    ''' version unchanged.
    ''' </summary>
    Private Sub UpdateTo2010PR3G(ByVal oDatabase As dao.Database, ByVal oOTUtility As CallaRo.IOTUtility, ByRef sVersion As String)

        sVersion = "2010 PR3G"

        UpdateActivePlans2010PR3G(oDatabase, oOTUtility)
        UpdatePositions2010PR3G(oDatabase, False)
        UpdatePositions2010PR3G(oDatabase, True)
        UpdateOrders2010PR3G(oDatabase, False)
        UpdateOrders2010PR3G(oDatabase, True)
        UpdateConfirmations2010PR3G(oDatabase, False)
        UpdateConfirmations2010PR3G(oDatabase, True)

        ' The Update has no Where clause, so every row of the Version table gets the new number;
        ' the value goes through SQLFixup before being placed inside the quotes.
        Dim sSQL As String = "Update [Version] Set [Number] = '" _
                            & PelviLix.modDBUtils.SQLFixup(sVersion) & "'"

        oDatabase.Execute(sSQL)

        ' Clears the process status text once this upgrade step has finished.
        CallaRo.modMain.goProcess.ProcessMajor = ""

    End Sub
    ''' <summary>
    ''' Rewrites every TradePlans row in place. The plan blob is decoded with the PR3G reader,
    ''' taking the identifying fields from the row's own columns rather than from the blob. It is
    ''' then re-encoded with the PR3G writer into the same field.
    ''' </summary>
    Private Sub UpdateActivePlans2010PR3G(ByVal oDatabase As dao.Database, ByVal oOTUtility As CallaRo.IOTUtility)

        Dim sSQL As String = "Select * From [TradePlans]"
        ' A dynaset is opened so rows can be edited while walking the set.
        Dim oRS As dao.Recordset = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
        Dim oBin As System.IO.BinaryReader
        Dim oTradePlan As CallaRo.ITradePlan
        Dim oColl As New SortedList

        While Not oRS.EOF

            Dim sAccountName As String = CStr(oRS.Fields("AccountName").Value)
            Dim sSymbol As String = CStr(oRS.Fields("Symbol").Value)
            Dim sCountry As String = CStr(oRS.Fields("Country").Value)
            Dim sExchange As String = CStr(oRS.Fields("Exchange").Value)
            ' CStr, CType and CShort raise an error if a column holds Null, which would end the
            ' upgrade before the version row is written.
            Dim nSymbolType As CallaRo.enuSymbolType = CType(oRS.Fields("SymbolType").Value, CallaRo.enuSymbolType)
            Dim nPeriodicity As CallaRo.enuPeriodicity = CType(oRS.Fields("Periodicity").Value, CallaRo.enuPeriodicity)
            Dim nCompression As Short = CShort(oRS.Fields("Compression").Value)

            oBin = QuariRex.CDBUtils.ReadBinaryData(oRS.Fields("TradePlanData"))

            ' Rows for which ReadBinaryData returns Nothing are left unchanged and skipped.
            If Not oBin Is Nothing Then

                oTradePlan = New LanbeRa.CTradePlan

                TradePlanFromBinary2010PR3G(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oOTUtility, oBin, oTradePlan)

                ' The reader is closed before Edit, once the whole blob has been consumed into
                ' oTradePlan.
                oBin.Close()

                ' Edit must come before the field is rewritten, and Update commits the new bytes;
                ' skipping either loses the change.
                oRS.Edit()

                ' True makes the writer append the serialized bytes to TradePlanData; with False
                ' nothing would be stored.
                TradePlanToBinary2010PR3G(oTradePlan, True, oRS.Fields("TradePlanData"))

                oRS.Update()

            End If

            ' MoveNext runs for every row, skipped ones included, so the loop reaches EOF.
            oRS.MoveNext()

        End While

        oRS.Close()

    End Sub
    ''' <summary>
    ''' Fills oTradePlan from the blob. Identity fields come from the caller, not the stream; the
    ''' stream starts with the plan base string in BinaryReader's length-prefixed form.
    ''' </summary>
    Private Sub TradePlanFromBinary2010PR3G(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal oOTUtility As CallaRo.IOTUtility, ByVal oReader As System.IO.BinaryReader, ByRef oTradePlan As CallaRo.ITradePlan)

        Dim lIdx As Integer
        Dim nNumSteps As Integer
        Dim oTradeStep As CallaRo.ITradeStep

        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression
        oTradePlan.TradePlanBase = oReader.ReadString
        ' A retired boolean is read and discarded to keep the stream aligned; the writer emits
        ' False in this slot.
        oReader.ReadBoolean()
        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.Completed = oReader.ReadBoolean
        oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble())
        oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble())
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        oTradePlan.InitialQuantity = oReader.ReadSingle
        ' Likewise a retired double is consumed here; the writer stores 0 in its place.
        oReader.ReadDouble()
        ' Each step is decoded in order into a fresh CTradeStep; a count of zero yields a plan
        ' with no steps.
        nNumSteps = oReader.ReadInt32

        For lIdx = 0 To nNumSteps - 1
            oTradeStep = New LanbeRa.CTradeStep
            TradeStepFromBinary2010PR3G(oReader, oOTUtility, oTradeStep)
            oTradePlan.AddTradeStep(oTradeStep)
        Next lIdx

    End Sub
    ''' <summary>
    ''' Serializes the plan into a memory stream and, when bAppendData is True, appends those bytes
    ''' to oField. The append must come before oBin.Close, because closing the BinaryWriter also
    ''' closes the memory stream it wraps.
    ''' </summary>
    Private Sub TradePlanToBinary2010PR3G(ByRef oTradePlan As CallaRo.ITradePlan, ByVal bAppendData As Boolean, ByVal oField As dao.Field)

        Dim oMemStream As New System.IO.MemoryStream()
        Dim oBin As New System.IO.BinaryWriter(oMemStream)

        TradePlanToBinary2010PR3G(oTradePlan, oBin)
        If bAppendData Then QuariRex.CDBUtils.AppendBinaryData(oMemStream, oField)

        oBin.Close()

    End Sub
    ''' <summary>
    ''' Writes the plan in the same order TradePlanFromBinary2010PR3G reads it, including
    ''' placeholder values for the two retired fields.
    ''' </summary>
    Private Sub TradePlanToBinary2010PR3G(ByRef oTradePlan As CallaRo.ITradePlan, ByVal oWriter As System.IO.BinaryWriter)

        Dim oTradeStep As CallaRo.ITradeStep

        oWriter.Write(oTradePlan.TradePlanBase)
        oWriter.Write(CBool(False))
        oWriter.Write(oTradePlan.Started)
        oWriter.Write(oTradePlan.Completed)
        oWriter.Write(oTradePlan.StartDate.ToOADate())
        oWriter.Write(oTradePlan.CompletedDate.ToOADate())
        oWriter.Write(oTradePlan.CurrentStep)
        oWriter.Write(oTradePlan.PreviousStep)
        oWriter.Write(oTradePlan.InitialQuantity)
        oWriter.Write(CDbl(0))
        ' The step count comes from Steps.Count and every step is written, so the count matches
        ' the number of step records that follow.
        oWriter.Write(oTradePlan.Steps.Count)

        For Each oTradeStep In oTradePlan.Steps

            TradeStepToBinary2010PR3G(oTradeStep, oWriter)

        Next oTradeStep

    End Sub
    ''' <summary>
    ''' Reads one step: a retired single and a retired boolean are discarded first, then status,
    ''' dates and the condition list.
    ''' </summary>
    Private Sub TradeStepFromBinary2010PR3G(ByVal oReader As System.IO.BinaryReader, ByVal oOTUtility As CallaRo.IOTUtility, ByRef oTradeStep As CallaRo.ITradeStep)

        Dim lIdx As Integer
        Dim nNumConditions As Integer
        Dim oTradeCondition As CallaRo.ITradeCondition

        oReader.ReadSingle()
        oReader.ReadBoolean()
        oTradeStep.Started = oReader.ReadBoolean
        oTradeStep.Completed = oReader.ReadBoolean
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble())
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble())
        ' Conditions are decoded in stream order; any that the condition reader marks invalid are
        ' still added here and are dropped only when the step is written again.
        nNumConditions = oReader.ReadInt32

        For lIdx = 0 To nNumConditions - 1
            oTradeCondition = New LanbeRa.CTradeCondition
            TradeConditionFromBinary2010PR3G(oReader, oOTUtility, oTradeCondition)
            oTradeStep.Conditions.Add(oTradeCondition)
        Next lIdx

    End Sub
    ''' <summary>
    ''' Writes one step, emitting 0 and False for the two retired leading fields.
    ''' </summary>
    Private Sub TradeStepToBinary2010PR3G(ByVal oTradeStep As CallaRo.ITradeStep, ByVal oWriter As System.IO.BinaryWriter)

        Dim oTradeCondition As CallaRo.ITradeCondition

        oWriter.Write(CSng(0))
        oWriter.Write(CBool(False))
        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate())
        oWriter.Write(oTradeStep.CompletedDate.ToOADate())
        ' The count is computed first because only conditions whose type is not
        ' TradeConditionInvalid are written. For example, a step holding three conditions, one of
        ' them invalid, writes 2 followed by two condition records, keeping count and records
        ' consistent for the reader.
        Dim nNumConditions As Integer = 0
        For Each oTradeCondition In oTradeStep.Conditions
            If oTradeCondition.ConditionType <> CallaRo.ITradeCondition.enuConditionType.TradeConditionInvalid Then nNumConditions += 1
        Next oTradeCondition
        oWriter.Write(nNumConditions)

        For Each oTradeCondition In oTradeStep.Conditions

            If oTradeCondition.ConditionType <> CallaRo.ITradeCondition.enuConditionType.TradeConditionInvalid Then

                TradeConditionToBinary2010PR3G(oTradeCondition, oWriter)

            End If

        Next oTradeCondition

    End Sub
    ''' <summary>
    ''' Reads one condition. The stream holds order details only for entry-stop types, and stop
    ''' details only for stop types with the time-virtual setting. The branches below must mirror
    ''' that layout exactly, or the trailing fields are misread.
    ''' </summary>
    Private Sub TradeConditionFromBinary2010PR3G(ByVal oReader As System.IO.BinaryReader, ByVal oOTUtility As CallaRo.IOTUtility, ByRef oTradeCondition As CallaRo.ITradeCondition)

        ' The stops collection is looked up by the name stored in the blob; the matching value is
        ' what CreateStop receives.
        Dim sColl As SortedList = oOTUtility.GetSDKCollection(CallaRo.IOTUtility.enuSDKCollectionType.SDKCollectionStops)
        Dim sName As String
        Dim sParameterName As String
        Dim nNameLength As Integer
        Dim nNumParams As Integer
        Dim lIdx2 As Integer
        Dim sParameterValue As Single

        oTradeCondition.ConditionType = CType(oReader.ReadInt16(), CallaRo.ITradeCondition.enuConditionType)
        oTradeCondition.VirtualType = CType(oReader.ReadInt16(), CallaRo.ITradeCondition.enuVirtualType)
        ' A retired boolean is read and discarded.
        oReader.ReadBoolean()

        If oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.TradeConditionEntryStop Or _
           oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.TradeConditionStopsEntryStop Then

            ' The condition is taken to start with no orders, so the order just added is the one
            ' at index 0.
            oTradeCondition.Orders.Add(New LanbeRa.CTradePlanOrder)
            OrderDetailsFromBinary2010PR3G(oReader, oTradeCondition.Orders(0))

        End If

        If oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.TradeConditionStops Or _
           oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.TradeConditionStopsEntryStop Then

            If oTradeCondition.VirtualType = CallaRo.ITradeCondition.enuVirtualType.StopVirtualTime Then

                ' Names are stored as a one-byte length followed by that many characters, so a
                ' name can be at most 255 characters long.
                nNameLength = oReader.ReadByte
                sName = New String(oReader.ReadChars(nNameLength))
                ' The parameter count is read before knowing whether the stop exists, because the
                ' parameter list is present in the stream either way.
                nNumParams = oReader.ReadInt32

                If sColl.ContainsKey(sName) Then

                    ' CreateStop is called only for names present in the collection; an unknown
                    ' name leaves Stop unassigned by this code.
                    oTradeCondition.Stop = oOTUtility.CreateStop(CStr(sColl.Item(sName)))

                End If

                ' A stop is kept only if it was found by name and reports Compiled; otherwise the
                ' Else branch drops it.
                If Not oTradeCondition.Stop Is Nothing AndAlso oTradeCondition.Stop.Compiled Then

                    For lIdx2 = 0 To nNumParams - 1

                        nNameLength = oReader.ReadByte
                        sParameterName = New String(oReader.ReadChars(nNameLength))
                        sParameterValue = oReader.ReadSingle

                        ' Parameters are matched by position and name, ignoring case; if the
                        ' stored name differs from the stop's parameter at that index, the stored
                        ' value is read but not applied.
                        If StrComp(sParameterName, oTradeCondition.Stop.ParameterName(lIdx2), CompareMethod.Text) = 0 Then _
                            oTradeCondition.Stop.ParameterValue(lIdx2) = sParameterValue

                    Next lIdx2

                    ' For a usable stop, its entry calculation option, close-price flag and unit
                    ' follow the parameter list in the stream.
                    oTradeCondition.Stop.EntryCalcOption = oReader.ReadInt32
                    oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                    oTradeCondition.Stop.Unit = oReader.ReadInt16

                Else

                    ' Without a usable stop the condition loses its stop part. A combined
                    ' stop-plus-entry-stop becomes a plain entry stop, and a stops-only condition
                    ' becomes TradeConditionInvalid, which TradeStepToBinary2010PR3G then omits.
                    oTradeCondition.Stop = Nothing

                    If oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.TradeConditionStopsEntryStop Then

                        oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.TradeConditionEntryStop

                    Else

                        oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.TradeConditionInvalid

                    End If

                    ' The parameters and the three trailing stop settings are still read and
                    ' thrown away, because the fields after them must start at the right offset.
                    For lIdx2 = 0 To nNumParams - 1

                        nNameLength = oReader.ReadByte
                        sParameterName = New String(oReader.ReadChars(nNameLength))
                        sParameterValue = oReader.ReadSingle

                    Next lIdx2

                    oReader.ReadInt32()
                    oReader.ReadBoolean()
                    oReader.ReadInt16()

                End If

            End If

        End If

        ' These fields are present for every condition type and follow any optional order and stop
        ' data.
        oTradeCondition.ModifiedEntry = oReader.ReadDouble
        oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble())
        oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble())
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32
        oTradeCondition.VBARule = oReader.ReadString
        oTradeCondition.StopAlwaysActive = oReader.ReadBoolean
        oTradeCondition.SimBasedTesting = oReader.ReadBoolean

    End Sub
    ''' <summary>
    ''' Reads the order part of an entry-stop condition; several retired fields are read and
    ''' discarded in their slots so that later fields stay aligned.
    ''' </summary>
    Private Sub OrderDetailsFromBinary2010PR3G(ByVal oBin As System.IO.BinaryReader, ByRef oTradePlanOrder As CallaRo.ITradePlanOrder)

        'Read the trade plan order
        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean
        oTradePlanOrder.OrderError = oBin.ReadBoolean
        ' Strings here use BinaryReader's length-prefixed format, unlike the StringFromBinary
        ' helper used for positions and orders.
        oTradePlanOrder.OrderRoute = oBin.ReadString()
        oTradePlanOrder.OrderToken = oBin.ReadString()
        oTradePlanOrder.OrderNumber = oBin.ReadString()
        oTradePlanOrder.OrderEvent = oBin.ReadInt16
        oTradePlanOrder.OrderAction = oBin.ReadInt16
        oTradePlanOrder.OrderType = oBin.ReadInt16
        oTradePlanOrder.OrderTIF = oBin.ReadInt16
        oTradePlanOrder.ATRPeriods = oBin.ReadInt32
        oTradePlanOrder.TimeLimit = oBin.ReadInt32
        oTradePlanOrder.Quantity = oBin.ReadSingle
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle
        oBin.ReadInt32()
        oTradePlanOrder.LimitOffset = oBin.ReadDouble
        oBin.ReadDouble()
        oTradePlanOrder.StopOffset = oBin.ReadDouble
        oBin.ReadDouble()
        oTradePlanOrder.TriggerTime = Date.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.SubmittedStopPrice = oBin.ReadDouble
        oTradePlanOrder.StopOffsetDirection = oBin.ReadInt16
        oTradePlanOrder.StopOffsetUnit = oBin.ReadInt16
        oTradePlanOrder.LimitOffsetDirection = oBin.ReadInt16
        oTradePlanOrder.LimitOffsetUnit = oBin.ReadInt16
        oBin.ReadInt16()
        oBin.ReadInt16()
        oTradePlanOrder.TriggerAtTime = oBin.ReadBoolean
        oTradePlanOrder.AllorNone = oBin.ReadBoolean
        oBin.ReadInt16()
        oBin.ReadInt16()
        oBin.ReadInt16()
        oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.DateExecuted = Date.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.SubmittedPrice = oBin.ReadDouble
        oTradePlanOrder.ExecutedPrice = oBin.ReadDouble

        ' A route stored under one specific legacy name, compared case-insensitively, is renamed
        ' to Default while loading.
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then _
            oTradePlanOrder.OrderRoute = "Default"

    End Sub
    ''' <summary>
    ''' Rewrites the PositionData blob of every row in OpenPositions or HistoricalPositions,
    ''' depending on bHistorical, by decoding with the PR3G reader and re-encoding through
    ''' PositionToBinary2010PR3G.
    ''' </summary>
    Private Sub UpdatePositions2010PR3G(ByVal oDatabase As dao.Database, ByVal bHistorical As Boolean)

        Dim sSQL As String
        Dim oRS As dao.Recordset
        Dim oPosition As CallaRo.IPosition
        Dim oMemStream As System.IO.MemoryStream
        Dim oBin2 As System.IO.BinaryWriter
        Dim oBin As System.IO.BinaryReader
        Dim sTableName As String

        If bHistorical Then
            sTableName = "HistoricalPositions"
        Else
            sTableName = "OpenPositions"
        End If

        ' Only the blob column is selected, and the table name comes from the fixed choice above.
        sSQL = "Select [PositionData] From [" & sTableName & "]"
        oRS = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        While Not oRS.EOF

            'Get the position
            oBin = QuariRex.CDBUtils.ReadBinaryData(oRS.Fields("PositionData"))
            oPosition = PositionFromBinary2010PR3G(oBin)
            ' The reader is closed right after decoding, before the row is put into edit mode.
            oBin.Close()
            oBin = Nothing

            'Write the position to binary
            oMemStream = New System.IO.MemoryStream()
            oBin2 = New System.IO.BinaryWriter(oMemStream)
            PositionToBinary2010PR3G(oPosition, oBin2)

            'Save the binary data
            oRS.Edit()
            ' The memory stream still holds the freshly written bytes here; oBin2 is closed only
            ' afterwards, since closing it also closes the stream.
            QuariRex.CDBUtils.AppendBinaryData(oMemStream, oRS.Fields("PositionData"))
            oRS.Update()

            'Move to the next record
            oBin2.Close()
            oMemStream = Nothing
            oBin2 = Nothing
            oRS.MoveNext()

        End While

        oRS.Close()
        oRS = Nothing

    End Sub
    ''' <summary>
    ''' Reads a position in the PR3G layout. It matches the PR3A reader field for field, except that
    ''' each transaction record starts with an order-number string, which is passed through to
    ''' AddTransaction.
    ''' </summary>
    Private Function PositionFromBinary2010PR3G( _
            ByVal oReader As System.IO.BinaryReader) As CallaRo.IPosition

        'Create a new position
        PositionFromBinary2010PR3G = New QuariRex.CPosition
        With PositionFromBinary2010PR3G

            .AccountName = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .Symbol = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .Country = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .Exchange = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .SymbolType = oReader.ReadInt16
            .Periodicity = oReader.ReadInt16
            .Compression = oReader.ReadInt16
            .BarEntryDate = Date.FromOADate(oReader.ReadDouble())
            .BarExitDate = Date.FromOADate(oReader.ReadDouble())
            .EntryDate = Date.FromOADate(oReader.ReadDouble())
            .ExitDate = Date.FromOADate(oReader.ReadDouble())
            .CloseableQuantity = oReader.ReadSingle
            .PendingBuyQuantity = oReader.ReadSingle
            .PendingSellQuantity = oReader.ReadSingle
            .AggregateQuantity = .CloseableQuantity + _
                                 .PendingBuyQuantity - _
                                 .PendingSellQuantity
            .PriceFactor = oReader.ReadDouble
            .Margin = oReader.ReadDouble
            .EntryPrice = oReader.ReadDouble
            .ExitPrice = oReader.ReadDouble
            .LastClosingPrice = oReader.ReadDouble
            .CurrentPL = oReader.ReadDouble
            .RealizedPL = oReader.ReadDouble
            .CurrentCommission = oReader.ReadDouble
            .LastPrice = oReader.ReadDouble
            .Advisor = oReader.ReadInt32
            .Memo = QuariRex.CBinaryUtils.StringFromBinary(oReader)

            Dim lIdx As Integer
            ' Transactions follow the header as a count and then fixed-order records.
            Dim nNumTransactions As Integer = oReader.ReadInt32

            Dim nTransaction As CallaRo.IPosition.TypePositionTransaction
            For lIdx = 0 To nNumTransactions - 1
                nTransaction.sOrderNumber = QuariRex.CBinaryUtils.StringFromBinary(oReader)
                nTransaction.dTransDate = Date.FromOADate(oReader.ReadDouble())
                nTransaction.nOrderAction = oReader.ReadInt16
                nTransaction.nOrderType = oReader.ReadInt16
                nTransaction.fQuantity = oReader.ReadSingle
                nTransaction.dPrice = oReader.ReadDouble
                nTransaction.dCommission = oReader.ReadDouble
                nTransaction.dAmount = oReader.ReadDouble
                .AddTransaction( _
                            nTransaction.sOrderNumber, _
                            nTransaction.dTransDate, _
                            nTransaction.nOrderAction, _
                            nTransaction.nOrderType, _
                            False, _
                            nTransaction.fQuantity, _
                            nTransaction.dPrice, _
                            nTransaction.dCommission, _
                            nTransaction.dFees, _
                            nTransaction.dAmount)
            Next lIdx
        End With

        Return PositionFromBinary2010PR3G

    End Function
    ''' <summary>
    ''' Rewrites every order blob in OpenOrders or HistoricalOrders, depending on bHistorical.
    ''' oAccount is passed by reference to the reader and then on to OrderToBinary2010PR3G.
    ''' </summary>
    Private Sub UpdateOrders2010PR3G(ByVal oDatabase As dao.Database, ByVal bHistorical As Boolean)

        Dim sSQL As String
        Dim oRS As dao.Recordset
        Dim oAccount As CallaRo.IAccount
        Dim oOrder As CallaRo.IOrder
        Dim oMemStream As System.IO.MemoryStream
        Dim oBin2 As System.IO.BinaryWriter
        Dim oBin As System.IO.BinaryReader
        Dim sTableName As String

        If bHistorical Then
            sTableName = "HistoricalOrders"
        Else
            sTableName = "OpenOrders"
        End If

        sSQL = "Select [OrderData] From [" & sTableName & "] "
        oRS = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        While Not oRS.EOF

            'Get the order
            oBin = QuariRex.CDBUtils.ReadBinaryData(oRS.Fields("OrderData"))
            ' After decoding, the bar submitted and executed dates are replaced with the order and
            ' execution dates, so the rewritten blob carries the same value in each pair.
            oOrder = OrderFromBinary2010PR3G(oBin, oAccount)
            oBin.Close()
            oBin = Nothing

            'Save additional datavalues
            oOrder.BarSubmittedDate = oOrder.OrderDate
            oOrder.BarExecutedDate = oOrder.ExecutionDate

            'Write the order to binary
            oMemStream = New System.IO.MemoryStream()
            oBin2 = New System.IO.BinaryWriter(oMemStream)
            OrderToBinary2010PR3G(oOrder, oAccount, oBin2)

            'Save the order
            oRS.Edit()
            QuariRex.CDBUtils.AppendBinaryData(oMemStream, oRS.Fields("OrderData"))
            oRS.Update()

            'Move to the next record
            oBin2.Close()
            oMemStream = Nothing
            oBin2 = Nothing
            oRS.MoveNext()

        End While

        oRS.Close()
        oRS = Nothing

    End Sub
    ''' <summary>
    ''' Performs the same rewrite as UpdateOrders2010PR3G on OpenConfirmations or
    ''' HistoricalConfirmations, whose OrderData blobs use the same order layout.
    ''' </summary>
    Private Sub UpdateConfirmations2010PR3G(ByVal oDatabase As dao.Database, ByVal bHistorical As Boolean)

        Dim sSQL As String
        Dim oRS As dao.Recordset
        Dim oAccount As CallaRo.IAccount
        Dim oOrder As CallaRo.IOrder
        Dim oMemStream As System.IO.MemoryStream
        Dim oBin2 As System.IO.BinaryWriter
        Dim oBin As System.IO.BinaryReader
        Dim sTableName As String

        If bHistorical Then
            sTableName = "HistoricalConfirmations"
        Else
            sTableName = "OpenConfirmations"
        End If

        sSQL = "Select [OrderData] From [" & sTableName & "] "
        oRS = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        While Not oRS.EOF

            'Get the order
            oBin = QuariRex.CDBUtils.ReadBinaryData(oRS.Fields("OrderData"))
            ' Confirmations reuse the order reader, and their bar dates are likewise reset from
            ' the order and execution dates.
            oOrder = OrderFromBinary2010PR3G(oBin, oAccount)
            oBin.Close()
            oBin = Nothing

            'Save additional datavalues
            oOrder.BarSubmittedDate = oOrder.OrderDate
            oOrder.BarExecutedDate = oOrder.ExecutionDate

            'Write the order to binary
            oMemStream = New System.IO.MemoryStream()
            oBin2 = New System.IO.BinaryWriter(oMemStream)
            OrderToBinary2010PR3G(oOrder, oAccount, oBin2)

            'Save the order
            oRS.Edit()
            QuariRex.CDBUtils.AppendBinaryData(oMemStream, oRS.Fields("OrderData"))
            oRS.Update()

            'Move to the next record
            oBin2.Close()
            oMemStream = Nothing
            oBin2 = Nothing
            oRS.MoveNext()

        End While

        oRS.Close()
        oRS = Nothing

    End Sub
    ''' <summary>
    ''' Reads an order blob in the PR3G layout, using the StringFromBinary helper for strings. The
    ''' bar executed date comes before the bar submitted date in the stream, so the read order here
    ''' must not be rearranged.
    ''' </summary>
    Private Function OrderFromBinary2010PR3G(ByVal oReader As System.IO.BinaryReader, ByRef oAccount As CallaRo.IAccount) As CallaRo.IOrder

        OrderFromBinary2010PR3G = New QuariRex.COrder

        With OrderFromBinary2010PR3G
            .AccountName = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .Symbol = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .Country = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .Exchange = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .SymbolType = oReader.ReadInt16
            .Periodicity = oReader.ReadInt16
            .Compression = oReader.ReadInt16
            .OrderNumber = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .Token = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .Message = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            QuariRex.CBinaryUtils.StringFromBinary(oReader) 'nouse
            QuariRex.CBinaryUtils.StringFromBinary(oReader) 'nouse
            QuariRex.CBinaryUtils.StringFromBinary(oReader) 'nouse
            .Route = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            .OrderAction = oReader.ReadInt16
            .OrderType = oReader.ReadInt16
            .OrderEvent = oReader.ReadInt16
            .TimeInForce = oReader.ReadInt16
            ' A retired Int16 sits between time in force and time limit; it is read only to keep
            ' alignment.
            oReader.ReadInt16()
            .TimeLimit = oReader.ReadInt32
            .Acknowledged = oReader.ReadBoolean

            .BarExecutedDate = Date.FromOADate(oReader.ReadDouble())
            .BarSubmittedDate = Date.FromOADate(oReader.ReadDouble())
            .OrderDate = Date.FromOADate(oReader.ReadDouble())
            .ExecutionDate = Date.FromOADate(oReader.ReadDouble())
            .OrderAtTime = Date.FromOADate(oReader.ReadDouble())
            .ExecutionPrice = oReader.ReadDouble
            .PriceFactor = oReader.ReadDouble
            .Margin = oReader.ReadDouble
            .LastPrice = oReader.ReadDouble
            .LimitPrice = oReader.ReadDouble
            .StopPrice = oReader.ReadDouble
            .Quantity = oReader.ReadSingle
            .QuantityFilled = oReader.ReadSingle
            .Commission = oReader.ReadDouble
            .Submitted = oReader.ReadBoolean

        End With

    End Function
    ''' <summary>
    ''' Upgrades to 2010 PR3H, in the same order as the PR3G step: it runs the plan update, stamps
    ''' the version number into every Version row and then clears the process status text.
    ''' </summary>
    Private Sub UpdateTo2010PR3H(ByVal oDatabase As dao.Database, ByVal oOTUtility As CallaRo.IOTUtility, ByRef sVersion As String)

        sVersion = "2010 PR3H"

        UpdateActivePlans2010PR3H(oDatabase, oOTUtility)

        Dim sSQL As String = "Update [Version] Set [Number] = '" _
                            & PelviLix.modDBUtils.SQLFixup(sVersion) & "'"

        oDatabase.Execute(sSQL)

        CallaRo.modMain.goProcess.ProcessMajor = ""

    End Sub
End Module
