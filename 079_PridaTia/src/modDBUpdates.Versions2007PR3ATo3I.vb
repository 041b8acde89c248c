' Upgrades a DAO database and the trade-plan blobs stored in it through a series of release steps.
' Each UpdateTo step sets sVersion, makes its change, writes that version into every [Version] row
' and then clears the shared goProcess.ProcessMajor text. The schema steps add broker fields and
' fill existing rows, or rename the notification tables to confirmation names and create new empty
' notification tables. The data steps walk every TradePlans row, rebuild a trade plan from the
' row's key columns and its TradePlanData blob, and write the blob back in the newer layout
' between Edit and Update. The readers go plan, step, condition, order in the exact byte order the
' writers use, so every field must be consumed, even one that is thrown away, or every later read
' is misaligned.
Partial Friend Module modDBUpdates

  ''' <summary>
  ''' Reads one condition in the layout that has no Boolean after the two Int16 type codes; in every
  ''' other respect it matches TradeConditionFromBinary2007PR3E. The type codes decide which
  ''' optional blocks follow, so they must be assigned before any branch.
  ''' </summary>
  Private Sub TradeConditionFromBinary2007PR3A(ByVal oReader As System.IO.BinaryReader, _
                                       ByVal oOTUtility As CallaRo.IOTUtility, _
                                       ByRef oTradeCondition As CallaRo.ITradeCondition)
    Dim sStops As System.Collections.SortedList
    Dim sParameterName As String
    Dim sText As String
    Dim nLen As Integer
    Dim nParameters As Integer
    Dim nParameter As Integer
    Dim nParameterValue As Single

    ' Stop definitions keyed by name; the name read from the stream is looked up here to rebuild
    ' the stop.
    sStops = oOTUtility.GetSDKCollection(CallaRo.IOTUtility.enuSDKCollectionType.knStops)

    oTradeCondition.ConditionType = oReader.ReadInt16
    oTradeCondition.VirtualType = oReader.ReadInt16
    ' Entry and notify conditions each carry one order record, which is read into Orders(0). A
    ' notify condition also carries the stop block below, so for notify the order record comes
    ' first and the stop block second.
    If oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.tpSimpleEntry Or oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.tpSimpleNotify Then
      oTradeCondition.Orders.Add(New LanbeRa.CTradePlanOrder)
      OrderDetailsFromBinary2007PR3A(oReader, oTradeCondition.Orders(0))
    End If
    If oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.tpSimpleStop Or oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.tpSimpleNotify Then
      ' Only in-house virtual stops have a serialized stop block; other stop kinds go straight to
      ' the trailing fields.
      If oTradeCondition.VirtualType = CallaRo.ITradeCondition.enuVirtualType.vtInHouseStop Then
        ' The stop name is a single length byte followed by that many characters, so it is at most
        ' 255 characters. ReadChars takes a character count, not a byte count.
        nLen = oReader.ReadByte
        ' The parameter count is read before the lookup because the stream holds it whether or not
        ' the stop can be rebuilt.
        sText = oReader.ReadChars(nLen)
        nParameters = oReader.ReadInt32
        ' An unknown name leaves Stop unassigned, and the Else branch then consumes the rest of
        ' the block.
        If sStops.ContainsKey(sText) Then
          oTradeCondition.Stop = oOTUtility.CreateStop(sStops.Item(sText))
        End If
        ' Parameters are applied only to a stop that exists and is compiled; any other case falls
        ' to the Else branch.
        If Not oTradeCondition.Stop Is Nothing AndAlso oTradeCondition.Stop.Compiled Then
          For nParameter = 0 To nParameters - 1
            nLen = oReader.ReadByte
            sParameterName = oReader.ReadChars(nLen)
            nParameterValue = oReader.ReadSingle
            ' Values are matched by position and by name, ignoring case. For example, "period"
            ' read at index 0 sets parameter 0 if the stop names it "Period". A value whose name
            ' differs from the stop's parameter at that index is read but dropped, so the stop
            ' keeps its own value.
            If StrComp(sParameterName, oTradeCondition.Stop.ParameterName(nParameter), CompareMethod.Text) = 0 Then
              oTradeCondition.Stop.ParameterValue(nParameter) = nParameterValue
            End If
          Next
          ' These two fields follow the parameter list and are read only on this path; the Else
          ' branch reads the same two and discards them.
          oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
          oTradeCondition.Stop.Unit = oReader.ReadInt16
        Else
          ' This odd
          oTradeCondition.Stop = Nothing
          ' When the stop can't be rebuilt, a notify condition becomes an entry and keeps its
          ' order, while a pure stop becomes manual. The PR3E writer leaves manual conditions out
          ' of the rewritten blob.
          If oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.tpSimpleNotify Then
            oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.tpSimpleEntry
          Else
            oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.tpSimpleManual
          End If
          ' The unusable parameter entries are still read so that the stream stays aligned for the
          ' trailing fields.
          For nParameter = 0 To nParameters - 1
            nLen = oReader.ReadByte
            sText = oReader.ReadChars(nLen)
            nParameterValue = oReader.ReadSingle
          Next
          oReader.ReadBoolean()
          oReader.ReadInt16()
        End If
      End If
    End If
    ' These trailing fields follow for every condition type. Dates are stored as OLE Automation
    ' doubles. VBARule uses ReadString's own length prefix, unlike the byte-prefixed names above.
    oTradeCondition.ModifiedEntry = oReader.ReadDouble
    oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
    oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
    oTradeCondition.ConditionMet = oReader.ReadBoolean
    oTradeCondition.Satisfied = oReader.ReadBoolean
    oTradeCondition.NextStep = oReader.ReadInt32
    oTradeCondition.VBARule = oReader.ReadString
  End Sub

  ''' <summary>
  ''' Reads one order record. The unassigned reads skip fields that the object does not keep, and
  ''' they must stay in their positions to keep the offsets right.
  ''' </summary>
  Private Sub OrderDetailsFromBinary2007PR3A(ByVal oBin As System.IO.BinaryReader, _
                                     ByRef oTradePlanOrder As CallaRo.ITradePlanOrder)
    Dim nDateExecuted As Double
    Dim nSubmittedPrice As Double
    Dim nExecutedPrice As Double

    oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
    oTradePlanOrder.OrderFilled = oBin.ReadBoolean
    oTradePlanOrder.OrderError = oBin.ReadBoolean
    ' The three strings are read through the CBinaryUtils helper, not ReadString, and must match
    ' the encoding used by its writer.
    oTradePlanOrder.OrderRoute = QuariRex.CBinaryUtils.StringFromBinary(oBin)
    oTradePlanOrder.OrderToken = QuariRex.CBinaryUtils.StringFromBinary(oBin)
    oTradePlanOrder.OrderNumber = QuariRex.CBinaryUtils.StringFromBinary(oBin)
    oTradePlanOrder.OrderEvent = oBin.ReadInt16
    oTradePlanOrder.OrderAction = oBin.ReadInt16
    oTradePlanOrder.OrderType = oBin.ReadInt16
    oTradePlanOrder.OrderTIF = oBin.ReadInt16
    oTradePlanOrder.TimeLimit = oBin.ReadInt32
    oTradePlanOrder.Quantity = oBin.ReadSingle
    oTradePlanOrder.QuantityPercent = oBin.ReadSingle
    ' An Int32 and then, between the offsets, four Doubles are read and discarded.
    oBin.ReadInt32()
    oTradePlanOrder.LimitOffset = oBin.ReadDouble
    oBin.ReadDouble()
    oTradePlanOrder.StopOffset = oBin.ReadDouble
    oBin.ReadDouble()
    oBin.ReadDouble()
    oBin.ReadDouble()
    oTradePlanOrder.StopOffsetDirection = oBin.ReadInt16
    oTradePlanOrder.StopOffsetUnit = oBin.ReadInt16
    oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble)
    ' Both dates are decoded from OLE Automation doubles.
    nDateExecuted = oBin.ReadDouble
    oTradePlanOrder.DateExecuted = Date.FromOADate(nDateExecuted)
    ' Both prices are read before either is assigned, which keeps the stream order independent of
    ' the property setters.
    nSubmittedPrice = oBin.ReadDouble
    nExecutedPrice = oBin.ReadDouble
    oTradePlanOrder.SubmittedPrice = nSubmittedPrice
    oTradePlanOrder.ExecutedPrice = nExecutedPrice
    ' A route equal to this literal, ignoring case, is renamed to "Default"; any other route is
    ' kept as read.
    If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then
      oTradePlanOrder.OrderRoute = "Default"
    End If
  End Sub

  ''' <summary>
  ''' Renames the notification tables to confirmation names and then creates fresh, empty
  ''' notification tables with the new column set.
  ''' </summary>
  Private Sub UpdateTo2007PR3B(ByVal oDatabase As dao.Database, ByRef sVersion As String)
    Dim oTDef As dao.TableDef
    Dim sSQL As String

    sVersion = "2007 PR3B"

    ' The collection is refreshed before it is enumerated so that the loop sees the current
    ' tables; the matches ignore case.
    oDatabase.TableDefs.Refresh()
    For Each oTDef In oDatabase.TableDefs
      If StrComp(oTDef.Name, "OpenNotifications", CompareMethod.Text) = 0 Then
        oTDef.Name = "OpenConfirmations"
      ElseIf StrComp(oTDef.Name, "HistoricalNotifications", CompareMethod.Text) = 0 Then
        oTDef.Name = "HistoricalConfirmations"
      End If
    Next
    ' The collection is refreshed again so that the existence checks run after the renames.
    oDatabase.TableDefs.Refresh()

    ' The table is created only when absent, so an existing table of that name is left as it is.
    ' The primary key spans nine columns, giving one row for each account, symbol, bar setting and
    ' date.
    If Not TableExists(oDatabase, "OpenNotifications") Then
      sSQL = "CREATE TABLE [OpenNotifications] (" & _
                  "[Brokerage]        TEXT(255) NOT NULL,  " & _
                  "[AccountName]      TEXT(255) NOT NULL,  " & _
                  "[Symbol]           TEXT(255) NOT NULL,  " & _
                  "[Country]          TEXT(255) NOT NULL,  " & _
                  "[Exchange]         TEXT(255) NOT NULL,  " & _
                  "[SymbolType]       INT NOT NULL,  " & _
                  "[Periodicity]      INT NOT NULL,  " & _
                  "[Compression]      INT NOT NULL,  " & _
                  "[Date]             DATE NOT NULL,  " & _
                  "[ProfitStopLevel]  DOUBLE NOT NULL,  " & _
                  "[LossStopLevel]    DOUBLE NOT NULL,  " & _
                  "[Acknowledged]     BIT NOT NULL, " & _
                  "Primary Key ([Brokerage], [AccountName], [Symbol], [Country], [Exchange],              [SymbolType], [Periodicity], [Compression], [Date]))"
      oDatabase.Execute(sSQL)
    End If

    If Not TableExists(oDatabase, "HistoricalNotifications") Then
      sSQL = "CREATE TABLE [HistoricalNotifications] (" & _
                                "[Brokerage]        TEXT(255) NOT NULL,  " & _
                                "[AccountName]      TEXT(255) NOT NULL,  " & _
                                "[Symbol]           TEXT(255) NOT NULL,  " & _
                                "[Country]          TEXT(255) NOT NULL,  " & _
                                "[Exchange]         TEXT(255) NOT NULL,  " & _
                                "[SymbolType]       INT NOT NULL,  " & _
                                "[Periodicity]      INT NOT NULL,  " & _
                                "[Compression]      INT NOT NULL,  " & _
                                "[Date]             DATE NOT NULL,  " & _
                                "[ProfitStopLevel]  DOUBLE NOT NULL,  " & _
                                "[LossStopLevel]    DOUBLE NOT NULL,  " & _
                                "[Acknowledged]     BIT NOT NULL, " & _
                                "Primary Key ([Brokerage], [AccountName], [Symbol], [Country], [Exchange],              [SymbolType], [Periodicity], [Compression], [Date]))"
      oDatabase.Execute(sSQL)
    End If

    ' The version text passes through SQLFixup before it goes inside the quoted literal. The
    ' UPDATE has no WHERE clause, so every [Version] row gets the number.
    sSQL = "Update [Version] Set [Number] = '" & PelviLix.modDBUtils.SQLFixup(sVersion) & "'"
    oDatabase.Execute(sSQL)
    ' The shared process status text is cleared once the step is done.
    CallaRo.modMain.goProcess.ProcessMajor = ""
  End Sub

  ''' <summary>
  ''' Adds a broker Timeout column with a default of 60 and a description.
  ''' </summary>
  Private Sub UpdateTo2007PR3D(ByVal oDatabase As dao.Database, ByRef sVersion As String)
    Dim oTDef As dao.TableDef
    Dim sSQL As String

    sVersion = "2007 PR3D"

    oTDef = oDatabase.TableDefs.Item("Brokers")
    CreateDBField(oTDef, "Timeout", dao.DataTypeEnum.dbInteger, True, 60)
    SetDBFieldDescription(oTDef.Fields.Item("Timeout"), "The timeout for the broker connection.")

    ' The field default applies only to new records, so the existing broker rows are set to 60
    ' explicitly.
    sSQL = "Update [Brokers] Set [Timeout] = 60"
    oDatabase.Execute(sSQL)

    sSQL = "Update [Version] Set [Number] = '" & PelviLix.modDBUtils.SQLFixup(sVersion) & "'"
    oDatabase.Execute(sSQL)
    CallaRo.modMain.goProcess.ProcessMajor = ""
  End Sub

  ''' <summary>
  ''' The plan blobs are converted before the version row is written, so an exception during
  ''' conversion leaves the old version stored.
  ''' </summary>
  Private Sub UpdateTo2007PR3E(ByVal oDatabase As dao.Database, ByVal oOTUtility As CallaRo.IOTUtility, ByRef sVersion As String)
    Dim sSQL As String

    sVersion = "2007 PR3E"

    UpdateActivePlans2007PR3E(oDatabase, oOTUtility)

    sSQL = "Update [Version] Set [Number] = '" & PelviLix.modDBUtils.SQLFixup(sVersion) & "'"
    oDatabase.Execute(sSQL)
    CallaRo.modMain.goProcess.ProcessMajor = ""
  End Sub

  ''' <summary>
  ''' Rewrites every trade-plan blob by reading it in the older layout and writing it in the PR3E
  ''' layout. The dynaset recordset allows each row to be edited in place.
  ''' </summary>
  Private Sub UpdateActivePlans2007PR3E(ByVal oDatabase As dao.Database, ByVal oOTUtility As CallaRo.IOTUtility)
    Dim oTradePlans As New System.Collections.SortedList
    Dim sSQL As String
    Dim oRS As dao.Recordset
    Dim oReader As System.IO.BinaryReader
    Dim oTradePlan As CallaRo.ITradePlan
    Dim sAccountName As String
    Dim sSymbol As String
    Dim sCountry As String
    Dim sExchange As String
    Dim nSymbolType As CallaRo.enuSymbolType
    Dim nPeriodicity As CallaRo.enuPeriodicity
    Dim nCompression As Short

    sSQL = "Select * From [TradePlans]"
    oRS = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
    Do Until oRS.EOF
      ' The key columns come from the row, not from the blob, and are passed into the rebuilt
      ' plan.
      sAccountName = CType(oRS.Fields("AccountName").Value, String)
      sSymbol = CType(oRS.Fields("Symbol").Value, String)
      sCountry = CType(oRS.Fields("Country").Value, String)
      sExchange = CType(oRS.Fields("Exchange").Value, String)
      nSymbolType = CType(oRS.Fields("SymbolType").Value, CallaRo.enuSymbolType)
      nPeriodicity = CType(oRS.Fields("Periodicity").Value, CallaRo.enuPeriodicity)
      nCompression = CType(oRS.Fields("Compression").Value, Short)
      ' A row for which ReadBinaryData returns Nothing is skipped and left unchanged.
      oReader = QuariRex.CDBUtils.ReadBinaryData(oRS.Fields("TradePlanData"))
      If Not oReader Is Nothing Then
        oTradePlan = New LanbeRa.CTradePlan
        TradePlanFromBinary2007PR3E(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oOTUtility, oReader, oTradePlan)
        ' The reader is closed before Edit because the same field is then rewritten.
        oReader.Close()
        oRS.Edit()
        ' The new blob is written between Edit and Update, so it is saved only when Update commits
        ' the row.
        TradePlanToBinary2007PR3E(oTradePlan, oRS.Fields("TradePlanData"))
        oRS.Update()
      End If
      oRS.MoveNext()
    Loop
    oRS.Close()
  End Sub

  ''' <summary>
  ''' Rebuilds a plan: the key fields come from the parameters, and the body comes from the stream
  ''' in the order TradePlanToBinary2007PR3E writes it.
  ''' </summary>
  Private Sub TradePlanFromBinary2007PR3E(ByVal sAccountName As String, _
                                ByVal sSymbol As String, _
                                ByVal sCountry As String, _
                                ByVal sExchange As String, _
                                ByVal nSymbolType As CallaRo.enuSymbolType, _
                                ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                ByVal nCompression As Short, _
                                ByVal oOTUtility As CallaRo.IOTUtility, _
                                ByVal oReader As System.IO.BinaryReader, _
                                ByRef oTradePlan As CallaRo.ITradePlan)

    Dim oTradeStep As CallaRo.ITradeStep
    Dim nStepCount As Integer
    Dim nStep As Integer

    oTradePlan.AccountName = sAccountName
    oTradePlan.Symbol = sSymbol
    oTradePlan.Country = sCountry
    oTradePlan.Exchange = sExchange
    oTradePlan.SymbolType = nSymbolType
    oTradePlan.Periodicity = nPeriodicity
    oTradePlan.Compression = nCompression

    oTradePlan.TradePlanBase = oReader.ReadString

    ' This Boolean is discarded; the writer puts False in the same position.
    oReader.ReadBoolean()

    oTradePlan.Started = oReader.ReadBoolean
    oTradePlan.Completed = oReader.ReadBoolean
    oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble)
    oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble)
    oTradePlan.CurrentStep = oReader.ReadInt32
    oTradePlan.PreviousStep = oReader.ReadInt32
    oTradePlan.InitialQuantity = oReader.ReadSingle
    ' This Double is discarded; the writer puts 0.0 in the same position.
    oReader.ReadDouble()
    ' The step count comes first, so a count of zero yields a plan with no steps.
    nStepCount = oReader.ReadInt32
    For nStep = 0 To nStepCount - 1
      oTradeStep = New LanbeRa.CTradeStep
      TradeStepFromBinary2007PR3E(oReader, oOTUtility, oTradeStep)
      oTradePlan.AddTradeStep(oTradeStep)
    Next
  End Sub

  ''' <summary>
  ''' Writes a plan in the same field order that TradePlanFromBinary2007PR3E reads, with
  ''' placeholders in the positions that the reader discards.
  ''' </summary>
  Private Sub TradePlanToBinary2007PR3E(ByRef oTradePlan As CallaRo.ITradePlan, ByVal oField As dao.Field)
    Dim oStream As System.IO.MemoryStream
    Dim oBinWriter As System.IO.BinaryWriter
    Dim oTradeStep As CallaRo.ITradeStep

    oStream = New System.IO.MemoryStream
    oBinWriter = New System.IO.BinaryWriter(oStream)

    oBinWriter.Write(oTradePlan.TradePlanBase)

    oBinWriter.Write(False)

    oBinWriter.Write(oTradePlan.Started)
    oBinWriter.Write(oTradePlan.Completed)
    oBinWriter.Write(oTradePlan.StartDate.ToOADate)
    oBinWriter.Write(oTradePlan.CompletedDate.ToOADate)
    oBinWriter.Write(oTradePlan.CurrentStep)
    oBinWriter.Write(oTradePlan.PreviousStep)
    oBinWriter.Write(oTradePlan.InitialQuantity)
    oBinWriter.Write(0.0#) ' This used to be notional dollars

    ' Steps.Count is written as an Int32, matching the reader's ReadInt32. A step may write fewer
    ' conditions than it holds, but its count always equals what it writes.
    oBinWriter.Write(oTradePlan.Steps.Count)
    For Each oTradeStep In oTradePlan.Steps
      TradeStepToBinary2007PR3E(oTradeStep, oBinWriter)
    Next
    ' The stream is appended to the field before Close, because closing the writer also closes
    ' oStream.
    QuariRex.CDBUtils.AppendBinaryData(oStream, oField)
    oBinWriter.Close()
  End Sub

  ''' <summary>
  ''' Reads one step. The leading Single and Boolean are discarded, and the writer puts 0.0 and
  ''' False in their place.
  ''' </summary>
  Private Sub TradeStepFromBinary2007PR3E(ByVal oReader As System.IO.BinaryReader, _
                                  ByVal oOTUtility As CallaRo.IOTUtility, _
                                  ByRef oTradeStep As CallaRo.ITradeStep)
    Dim oTradeCondition As CallaRo.ITradeCondition
    Dim nConditionCount As Integer
    Dim nCondition As Integer

    oReader.ReadSingle()

    oReader.ReadBoolean()

    oTradeStep.Started = oReader.ReadBoolean
    oTradeStep.Completed = oReader.ReadBoolean
    oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
    oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)
    nConditionCount = oReader.ReadInt32
    For nCondition = 0 To nConditionCount - 1
      oTradeCondition = New LanbeRa.CTradeCondition
      TradeConditionFromBinary2007PR3E(oReader, oOTUtility, oTradeCondition)
      oTradeStep.Conditions.Add(oTradeCondition)
    Next
  End Sub

  ''' <summary>
  ''' Writes one step without its manual conditions. The count must come before the records, so the
  ''' conditions are walked twice: for example, three conditions with one manual write a count of 2
  ''' and then two records.
  ''' </summary>
  Private Sub TradeStepToBinary2007PR3E(ByVal oTradeStep As CallaRo.ITradeStep, ByVal oWriter As System.IO.BinaryWriter)
    Dim oCondition As CallaRo.ITradeCondition
    Dim nConditionCount As Integer

    oWriter.Write(0.0!)

    oWriter.Write(False)

    oWriter.Write(oTradeStep.Started)
    oWriter.Write(oTradeStep.Completed)
    oWriter.Write(oTradeStep.StartDate.ToOADate)
    oWriter.Write(oTradeStep.CompletedDate.ToOADate)
    nConditionCount = 0
    For Each oCondition In oTradeStep.Conditions
      If oCondition.ConditionType <> CallaRo.ITradeCondition.enuConditionType.tpSimpleManual Then
        nConditionCount += 1
      End If
    Next
    oWriter.Write(nConditionCount)
    For Each oCondition In oTradeStep.Conditions
      If oCondition.ConditionType <> CallaRo.ITradeCondition.enuConditionType.tpSimpleManual Then
        TradeConditionToBinary2007PR3E(oCondition, oWriter)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Reads one condition in the layout that has a Boolean after the two type codes; that Boolean is
  ''' the only difference from the PR3A reader.
  ''' </summary>
  Private Sub TradeConditionFromBinary2007PR3E(ByVal oReader As System.IO.BinaryReader, _
                                  ByVal oOTUtility As CallaRo.IOTUtility, _
                                  ByRef oTradeCondition As CallaRo.ITradeCondition)
    Dim sStops As System.Collections.SortedList
    Dim bUseLimitStopOffset As Boolean
    Dim sParameterName As String
    Dim sText As String
    Dim nLen As Integer
    Dim nParameters As Integer
    Dim nParameter As Integer
    Dim nParameterValue As Single

    sStops = oOTUtility.GetSDKCollection(CallaRo.IOTUtility.enuSDKCollectionType.knStops)

    oTradeCondition.ConditionType = oReader.ReadInt16
    oTradeCondition.VirtualType = oReader.ReadInt16
    ' This Boolean must be read here, before the order and stop blocks, to keep the stream
    ' aligned.
    bUseLimitStopOffset = oReader.ReadBoolean
    If oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.tpSimpleEntry Or oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.tpSimpleNotify Then
      oTradeCondition.Orders.Add(New LanbeRa.CTradePlanOrder)
      OrderDetailsFromBinary2007PR3E(oReader, oTradeCondition.Orders(0))
    End If
    ' A notify condition reads both the order record above and this stop block, in that order.
    If oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.tpSimpleStop Or oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.tpSimpleNotify Then
      If oTradeCondition.VirtualType = CallaRo.ITradeCondition.enuVirtualType.vtInHouseStop Then
        nLen = oReader.ReadByte
        sText = oReader.ReadChars(nLen)
        nParameters = oReader.ReadInt32
        If sStops.ContainsKey(sText) Then
          oTradeCondition.Stop = oOTUtility.CreateStop(sStops.Item(sText))
        End If
        ' A missing or uncompiled stop sends the block to the Else branch, which reads and
        ' discards it.
        If Not oTradeCondition.Stop Is Nothing AndAlso oTradeCondition.Stop.Compiled Then
          For nParameter = 0 To nParameters - 1
            nLen = oReader.ReadByte
            sParameterName = oReader.ReadChars(nLen)
            nParameterValue = oReader.ReadSingle
            If StrComp(sParameterName, oTradeCondition.Stop.ParameterName(nParameter), CompareMethod.Text) = 0 Then
              oTradeCondition.Stop.ParameterValue(nParameter) = nParameterValue
            End If
          Next
          oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
          oTradeCondition.Stop.Unit = oReader.ReadInt16
        Else
          ' This odd
          oTradeCondition.Stop = Nothing
          ' The same fallback applies as in the PR3A reader: notify becomes entry and stop becomes
          ' manual, so TradeStepToBinary2007PR3E then drops the demoted stop conditions.
          If oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.tpSimpleNotify Then
            oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.tpSimpleEntry
          Else
            oTradeCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.tpSimpleManual
          End If
          For nParameter = 0 To nParameters - 1
            nLen = oReader.ReadByte
            sText = oReader.ReadChars(nLen)
            nParameterValue = oReader.ReadSingle
          Next
          oReader.ReadBoolean()
          oReader.ReadInt16()
        End If
      End If
    End If
    ' These trailing fields are common to every condition type, and VBARule is read with a
    ' length-prefixed ReadString.
    oTradeCondition.ModifiedEntry = oReader.ReadDouble
    oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
    oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
    oTradeCondition.ConditionMet = oReader.ReadBoolean
    oTradeCondition.Satisfied = oReader.ReadBoolean
    oTradeCondition.NextStep = oReader.ReadInt32
    oTradeCondition.VBARule = oReader.ReadString
  End Sub

  ''' <summary>
  ''' Reads one order record in the same byte layout as OrderDetailsFromBinary2007PR3A; it differs
  ''' only in filling the limit direction and unit.
  ''' </summary>
  Private Sub OrderDetailsFromBinary2007PR3E(ByVal oBin As System.IO.BinaryReader, _
                                     ByRef oTradePlanOrder As CallaRo.ITradePlanOrder)
    Dim nDateExecuted As Double
    Dim nSubmittedPrice As Double
    Dim nExecutedPrice As Double

    oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
    oTradePlanOrder.OrderFilled = oBin.ReadBoolean
    oTradePlanOrder.OrderError = oBin.ReadBoolean
    oTradePlanOrder.OrderRoute = QuariRex.CBinaryUtils.StringFromBinary(oBin)
    oTradePlanOrder.OrderToken = QuariRex.CBinaryUtils.StringFromBinary(oBin)
    oTradePlanOrder.OrderNumber = QuariRex.CBinaryUtils.StringFromBinary(oBin)
    oTradePlanOrder.OrderEvent = oBin.ReadInt16
    oTradePlanOrder.OrderAction = oBin.ReadInt16
    oTradePlanOrder.OrderType = oBin.ReadInt16
    oTradePlanOrder.OrderTIF = oBin.ReadInt16
    oTradePlanOrder.TimeLimit = oBin.ReadInt32
    oTradePlanOrder.Quantity = oBin.ReadSingle
    oTradePlanOrder.QuantityPercent = oBin.ReadSingle
    oBin.ReadInt32()
    oTradePlanOrder.LimitOffset = oBin.ReadDouble
    oBin.ReadDouble()
    oTradePlanOrder.StopOffset = oBin.ReadDouble
    oBin.ReadDouble()
    oBin.ReadDouble()
    oBin.ReadDouble()
    oTradePlanOrder.StopOffsetDirection = oBin.ReadInt16
    oTradePlanOrder.StopOffsetUnit = oBin.ReadInt16
    ' The stream holds only one direction and unit pair, so the limit side copies the stop side's
    ' values.
    oTradePlanOrder.LimitOffsetDirection = oTradePlanOrder.StopOffsetDirection
    oTradePlanOrder.LimitOffsetUnit = oTradePlanOrder.StopOffsetUnit

    oTradePlanOrder.DateSubmitted = Date.FromOADate(oBin.ReadDouble)
    nDateExecuted = oBin.ReadDouble
    oTradePlanOrder.DateExecuted = Date.FromOADate(nDateExecuted)
    nSubmittedPrice = oBin.ReadDouble
    nExecutedPrice = oBin.ReadDouble
    oTradePlanOrder.SubmittedPrice = nSubmittedPrice
    oTradePlanOrder.ExecutedPrice = nExecutedPrice
    ' A route equal to this literal, ignoring case, becomes "Default".
    If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then
      oTradePlanOrder.OrderRoute = "Default"
    End If
  End Sub

  ''' <summary>
  ''' Adds Host, Port and ClientID columns to Brokers with defaults and descriptions.
  ''' </summary>
  Private Sub UpdateTo2007PR3G(ByVal oDatabase As dao.Database, ByRef sVersion As String)
    Dim oTDef As dao.TableDef
    Dim sSQL As String

    sVersion = "2007 PR3G"

    oTDef = oDatabase.TableDefs.Item("Brokers")
    CreateDBField(oTDef, "Host", dao.DataTypeEnum.dbText, True, "")
    CreateDBField(oTDef, "Port", dao.DataTypeEnum.dbInteger, True, 7496)
    CreateDBField(oTDef, "ClientID", dao.DataTypeEnum.dbInteger, True, 2000)
    SetDBFieldDescription(oTDef.Fields.Item("Host"), "The host's IP address where the broker application resides.")
    SetDBFieldDescription(oTDef.Fields.Item("Port"), "The port to connect to the host broker application.")
    SetDBFieldDescription(oTDef.Fields.Item("ClientID"), "The unique ID to identify us to the host broker application.")

    ' Every existing broker row gets the same three values. Port and ClientID match the field
    ' defaults, while Host gets a literal in place of its empty default.
    sSQL = "Update [Brokers] Set [Host] = '127.0.0.1', [Port] = 7496, [ClientID] = 2000"
    oDatabase.Execute(sSQL)

    sSQL = "Update [Version] Set [Number] = '" & PelviLix.modDBUtils.SQLFixup(sVersion) & "'"
    oDatabase.Execute(sSQL)
    CallaRo.modMain.goProcess.ProcessMajor = ""
  End Sub

  ''' <summary>
  ''' Converts the plan blobs to the PR3I layout and only then records the version, just as the PR3E
  ''' step does.
  ''' </summary>
  Private Sub UpdateTo2007PR3I(ByVal oDatabase As dao.Database, ByVal oOTUtility As CallaRo.IOTUtility, ByRef sVersion As String)
    Dim sSQL As String

    sVersion = "2007 PR3I"

    UpdateActivePlans2007PR3I(oDatabase, oOTUtility)

    sSQL = "Update [Version] Set [Number] = '" & PelviLix.modDBUtils.SQLFixup(sVersion) & "'"
    oDatabase.Execute(sSQL)
    CallaRo.modMain.goProcess.ProcessMajor = ""
  End Sub

  ''' <summary>
  ''' Follows the same row walk as UpdateActivePlans2007PR3E but uses the PR3I reader and writer, so
  ''' each blob is rewritten once per step.
  ''' </summary>
  Private Sub UpdateActivePlans2007PR3I(ByVal oDatabase As dao.Database, ByVal oOTUtility As CallaRo.IOTUtility)
    Dim oTradePlans As New System.Collections.SortedList
    Dim sSQL As String
    Dim oRS As dao.Recordset
    Dim oReader As System.IO.BinaryReader
    Dim oTradePlan As CallaRo.ITradePlan
    Dim sAccountName As String
    Dim sSymbol As String
    Dim sCountry As String
    Dim sExchange As String
    Dim nSymbolType As CallaRo.enuSymbolType
    Dim nPeriodicity As CallaRo.enuPeriodicity
    Dim nCompression As Short

    sSQL = "Select * From [TradePlans]"
    oRS = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
    Do Until oRS.EOF
      sAccountName = CType(oRS.Fields("AccountName").Value, String)
      sSymbol = CType(oRS.Fields("Symbol").Value, String)
      sCountry = CType(oRS.Fields("Country").Value, String)
      sExchange = CType(oRS.Fields("Exchange").Value, String)
      nSymbolType = CType(oRS.Fields("SymbolType").Value, CallaRo.enuSymbolType)
      nPeriodicity = CType(oRS.Fields("Periodicity").Value, CallaRo.enuPeriodicity)
      nCompression = CType(oRS.Fields("Compression").Value, Short)
      oReader = QuariRex.CDBUtils.ReadBinaryData(oRS.Fields("TradePlanData"))
      ' A row with no readable blob is skipped and keeps its stored data.
      If Not oReader Is Nothing Then
        oTradePlan = New LanbeRa.CTradePlan
        TradePlanFromBinary2007PR3I(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, oOTUtility, oReader, oTradePlan)
        oReader.Close()
        oRS.Edit()
        ' The writer gets an extra True argument and writes into the field between Edit and
        ' Update.
        TradePlanToBinary2007PR3I(oTradePlan, True, oRS.Fields("TradePlanData"))
        oRS.Update()
      End If
      oRS.MoveNext()
    Loop
    oRS.Close()
  End Sub

End Module
