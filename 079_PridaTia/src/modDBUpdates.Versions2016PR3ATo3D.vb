' Rewrites binary data stored in the database into the 2016 PR3D layout. UpdateTo2016PR3D drives
' the run: it converts active trade plans, then open and historical positions, orders and
' confirmations, and only then writes the new version number. Each table pass reads a row's binary
' field with a FromBinary routine, rebuilds the object, serialises it again with the matching
' ToBinary routine into a fresh MemoryStream, and copies that back into the same field. The trade
' plan readers follow a fixed nesting: plan header, count-prefixed steps, count-prefixed
' conditions inside each step, then each condition's optional orders and stop, then option finder
' and option search settings. Every reader must consume exactly the bytes its writer produced, in
' the same order, or every later field is misread. Progress text goes to the shared goProcess, and
' goGlobals.Mode affects how option contracts are loaded.
Imports System.IO
Imports CallaRo
Imports QuariRex.CDBUtils
Imports NSEditor
Imports LanbeRa
Imports PelviLix
Imports PelviLix.modDBUtils

Partial Module modDBUpdates

#Region "Pre Production Update Code"
    ''' <summary>
    ''' Writes the finder settings as a flat sequence with no tags, counts or version marker. The
    ''' BinaryWriter overload picked by each property's declared type sets the width of each value,
    ''' so OptionFindersettingsFromBinary2016PR3A must use the matching Read call at the same
    ''' position.
    ''' </summary>
    Public Sub OptionFinderSettingsToBinary2016PR3A(ByVal oOptionFinderSettings As IOptionFinderSettings,
                                                    ByVal oWriter As BinaryWriter)
        oWriter.Write(oOptionFinderSettings.TargetType)
        oWriter.Write(oOptionFinderSettings.PointPrice)
        oWriter.Write(oOptionFinderSettings.PointTime)
        oWriter.Write(oOptionFinderSettings.PointLoss)
        oWriter.Write(oOptionFinderSettings.RangePrice1)
        oWriter.Write(oOptionFinderSettings.RangeTime1)
        oWriter.Write(oOptionFinderSettings.RangePrice2)
        oWriter.Write(oOptionFinderSettings.RangeTime2)
        oWriter.Write(oOptionFinderSettings.RangeLoss1)
        oWriter.Write(oOptionFinderSettings.RangeLoss2)
        oWriter.Write(oOptionFinderSettings.DoubleRangePrice1)
        oWriter.Write(oOptionFinderSettings.DoubleRangeTime1)
        oWriter.Write(oOptionFinderSettings.DoubleRangePrice2)
        oWriter.Write(oOptionFinderSettings.DoubleRangeTime2)
        oWriter.Write(oOptionFinderSettings.DoubleRangePrice3)
        oWriter.Write(oOptionFinderSettings.DoubleRangePrice4)
        oWriter.Write(oOptionFinderSettings.RiskFixedLoss)
        oWriter.Write(oOptionFinderSettings.MarginMin)
        oWriter.Write(oOptionFinderSettings.MarginMax)
        oWriter.Write(oOptionFinderSettings.PriceMin)
        oWriter.Write(oOptionFinderSettings.PriceMax)
        oWriter.Write(oOptionFinderSettings.VolumeMin)
        oWriter.Write(oOptionFinderSettings.VolumeMax)
        oWriter.Write(oOptionFinderSettings.BidAskSpreadMin)
        oWriter.Write(oOptionFinderSettings.BidAskSpreadMax)
        oWriter.Write(oOptionFinderSettings.IVMin)
        oWriter.Write(oOptionFinderSettings.IVMax)
        oWriter.Write(oOptionFinderSettings.RunAllPlans)
        oWriter.Write(oOptionFinderSettings.ApplyFilters)
        oWriter.Write(oOptionFinderSettings.LossAmount)
        oWriter.Write(oOptionFinderSettings.AdjustedLossAmount1)
        oWriter.Write(oOptionFinderSettings.AdjustedLossAmount2)
        oWriter.Write(oOptionFinderSettings.CalcMarginMax)
        oWriter.Write(oOptionFinderSettings.CalcRiskMax)
        oWriter.Write(oOptionFinderSettings.IVMultiplier)
        oWriter.Write(oOptionFinderSettings.MaxPriceAtExpiration)
        oWriter.Write(oOptionFinderSettings.OptionFinderDirection)
    End Sub
    ''' <summary>
    ''' Reads back the layout written by OptionFinderSettingsToBinary2016PR3A, field by field and in
    ''' the same order. Only properties of the passed instance are set, so the caller must supply a
    ''' non-Nothing object. A stream that ends early throws EndOfStreamException.
    ''' </summary>
    Public Sub OptionFindersettingsFromBinary2016PR3A(ByRef oSettings As IOptionFinderSettings,
                                                  ByVal oReader As BinaryReader)
        oSettings.TargetType = oReader.ReadInt32
        ' ReadString expects the length prefix that BinaryWriter.Write(String) puts before each
        ' string, so all fourteen text settings must have been written as strings.
        oSettings.PointPrice = oReader.ReadString
        oSettings.PointTime = oReader.ReadString
        oSettings.PointLoss = oReader.ReadString
        oSettings.RangePrice1 = oReader.ReadString
        oSettings.RangeTime1 = oReader.ReadString
        oSettings.RangePrice2 = oReader.ReadString
        oSettings.RangeTime2 = oReader.ReadString
        oSettings.RangeLoss1 = oReader.ReadString
        oSettings.RangeLoss2 = oReader.ReadString
        oSettings.DoubleRangePrice1 = oReader.ReadString
        oSettings.DoubleRangeTime1 = oReader.ReadString
        oSettings.DoubleRangePrice2 = oReader.ReadString
        oSettings.DoubleRangeTime2 = oReader.ReadString
        oSettings.DoubleRangePrice3 = oReader.ReadString
        oSettings.DoubleRangePrice4 = oReader.ReadString
        ' RiskFixedLoss is a single-byte Boolean placed between the strings and the doubles;
        ' moving it would shift every value after it.
        oSettings.RiskFixedLoss = oReader.ReadBoolean
        oSettings.MarginMin = oReader.ReadDouble
        oSettings.MarginMax = oReader.ReadDouble
        ' The price, volume, spread and IV bounds are 4-byte Singles while the margins are 8-byte
        ' Doubles. Reading PriceMin with ReadDouble, for example, would take 8 bytes and misalign
        ' everything that follows.
        oSettings.PriceMin = oReader.ReadSingle
        oSettings.PriceMax = oReader.ReadSingle
        oSettings.VolumeMin = oReader.ReadSingle
        oSettings.VolumeMax = oReader.ReadSingle
        oSettings.BidAskSpreadMin = oReader.ReadSingle
        oSettings.BidAskSpreadMax = oReader.ReadSingle
        oSettings.IVMin = oReader.ReadSingle
        oSettings.IVMax = oReader.ReadSingle
        oSettings.RunAllPlans = oReader.ReadBoolean
        oSettings.ApplyFilters = oReader.ReadBoolean
        oSettings.LossAmount = oReader.ReadDouble
        oSettings.AdjustedLossAmount1 = oReader.ReadDouble
        oSettings.AdjustedLossAmount2 = oReader.ReadDouble
        oSettings.CalcMarginMax = oReader.ReadDouble
        oSettings.CalcRiskMax = oReader.ReadDouble
        oSettings.IVMultiplier = oReader.ReadSingle
        oSettings.MaxPriceAtExpiration = oReader.ReadSingle
        oSettings.OptionFinderDirection = oReader.ReadInt32
    End Sub
    ''' <summary>
    ''' Writes the scalar search options, then two count-prefixed lists: an Int32 count of
    ''' Equivalencies followed by each item's own ToBinary output, then the same for Distances. An
    ''' empty list writes only a count of 0.
    ''' </summary>
    Public Sub OptionSearchSettingsToBinary2016PR3A(ByVal oSearchSettings As IOptionSearchSettings,
                                                    ByVal oWriter As BinaryWriter)
        oWriter.Write(oSearchSettings.SearchOptionSpace)
        oWriter.Write(oSearchSettings.SearchObjective)
        oWriter.Write(oSearchSettings.Highest)
        oWriter.Write(oSearchSettings.StrikeMinOffset)
        oWriter.Write(oSearchSettings.StrikeMaxOffset)
        oWriter.Write(oSearchSettings.ExpMinOffset)
        oWriter.Write(oSearchSettings.ExpMaxOffset)
        oWriter.Write(oSearchSettings.AllowCrossATM)
        oWriter.Write(oSearchSettings.AllowExpiration)
        Dim i As Integer

        ' The count comes before the items so the reader knows how many FromBinary calls to make
        ' before the Distances count starts.
        oWriter.Write(oSearchSettings.Equivalencies.Count)
        For i = 0 To oSearchSettings.Equivalencies.Count - 1
            oSearchSettings.Equivalencies(i).ToBinary(oWriter)
        Next

        Dim j As Integer
        oWriter.Write(oSearchSettings.Distances.Count)
        For j = 0 To oSearchSettings.Distances.Count - 1
            oSearchSettings.Distances(j).ToBinary(oWriter)
        Next
    End Sub
    ''' <summary>
    ''' Mirrors OptionSearchSettingsToBinary2016PR3A. Items are appended to whatever Equivalencies
    ''' and Distances already hold, so the lists should be empty on entry to get an exact copy.
    ''' </summary>
    Public Sub OptionSearchSettingsFromBinary2016PR3A(ByRef oSearchSettings As IOptionSearchSettings,
                                                 ByVal oReader As BinaryReader)
        oSearchSettings.SearchOptionSpace = oReader.ReadBoolean
        oSearchSettings.SearchObjective = oReader.ReadInt32
        oSearchSettings.Highest = oReader.ReadBoolean
        oSearchSettings.StrikeMinOffset = oReader.ReadInt32
        oSearchSettings.StrikeMaxOffset = oReader.ReadInt32
        oSearchSettings.ExpMinOffset = oReader.ReadInt32
        oSearchSettings.ExpMaxOffset = oReader.ReadInt32
        oSearchSettings.AllowCrossATM = oReader.ReadBoolean
        oSearchSettings.AllowExpiration = oReader.ReadBoolean

        Dim i As Integer
        ' A count of 0 or below makes For i = 0 To iCount - 1 run zero times, so an empty list
        ' reads no item bytes.
        Dim iCount As Integer = oReader.ReadInt32

        Dim oEquivalency As IOptionSearchEquivalency
        Dim oDistance As IOptionSearchDistance
        Dim j As Integer

        For i = 0 To iCount - 1
            ' A new instance for each item, so every list entry is a separate object filled by its
            ' own FromBinary.
            oEquivalency = New COptionSearchEquivalency
            oEquivalency.FromBinary(oReader)
            oSearchSettings.Equivalencies.Add(oEquivalency)
        Next

        Dim jCount As Integer = oReader.ReadInt32

        For j = 0 To jCount - 1
            oDistance = New COptionSearchDistance
            oDistance.FromBinary(oReader)
            oSearchSettings.Distances.Add(oDistance)
        Next
    End Sub
    ''' <summary>
    ''' Runs the PR3D conversions in a fixed order and stamps the Version table last. An exception
    ''' from any step stops the sequence before the version is written, so the stored number still
    ''' shows the old version. sVersion is ByRef, so the caller sees the new version string.
    ''' </summary>
    Private Sub UpdateTo2016PR3D(ByVal oDatabase As dao.Database,
                                 ByVal oOTUtility As IOTUtility,
                                 ByRef sVersion As String)
        goProcess.ProcessMajor = TL("Updating Trade Plans.")
        sVersion = "2016 PR3D"
        ' Each of the following tables is processed twice: False selects the open table and True
        ' the historical one.
        UpdateActivePlans2016PR3D(oDatabase, oOTUtility)
        UpdatePositions2016PR3D(oDatabase, False)
        UpdatePositions2016PR3D(oDatabase, True)
        UpdateOrders2016PR3D(oDatabase, False)
        UpdateOrders2016PR3D(oDatabase, True)
        UpdateConfirmations2016PR3D(oDatabase, False)
        UpdateConfirmations2016PR3D(oDatabase, True)

        Dim sSQL As String

        ' SQLFixup is applied to the version text before it is embedded in the SQL. The statement
        ' has no WHERE clause, so every row of Version gets the new number.
        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSQL)
        goProcess.ProcessMajor = ""
    End Sub
    ''' <summary>
    ''' Decodes each position row's PositionData with PositionManagerFromBinary2016PR3D and
    ''' re-encodes it with PositionManagerToBinary2016PR3D. The ID column is also overwritten with
    ''' the decoded object's ID, so the row key follows whatever ID the blob holds.
    ''' </summary>
    Private Sub UpdatePositions2016PR3D(ByVal oDatabase As dao.Database,
                                        ByVal bHistorical As Boolean)
        Dim oRecordset As dao.Recordset
        Dim oPositionManager As IPositionManager
        Dim oBinary As System.IO.MemoryStream
        Dim oBinaryWriter As System.IO.BinaryWriter
        Dim oBinaryReader As System.IO.BinaryReader
        Dim sTable As String
        Dim sSQL As String

        If bHistorical Then
            sTable = "HistoricalPositions"
        Else
            sTable = "OpenPositions"
        End If

        sSQL = "Select [ID], [PositionData] From [" & sTable & "]"

        ' A dynaset recordset is needed so that Edit and Update can be called on each row.
        oRecordset = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)


        Do While Not oRecordset.EOF
            oBinaryReader = ReadBinaryData(oRecordset.Fields("PositionData"))
            oPositionManager = PositionManagerFromBinary2016PR3D(oBinaryReader)
            ' The reader is closed before the rewrite so that the old field data is no longer held
            ' open while the new value is written.
            oBinaryReader.Close()
            oBinaryReader = Nothing

            ' A new stream for each row keeps bytes from the previous record out of this one.
            oBinary = New System.IO.MemoryStream
            oBinaryWriter = New System.IO.BinaryWriter(oBinary)
            PositionManagerToBinary2016PR3D(oPositionManager, oBinaryWriter)
            oRecordset.Edit()
            oRecordset.Fields("ID").Value = oPositionManager.ID
            AppendBinaryData(oBinary, oRecordset.Fields("PositionData"))
            ' With Force set to False, DAO will not overwrite a record that another user changed
            ' since it was read; Update raises an error instead.
            oRecordset.Update(, False)

            ' Closing the BinaryWriter also closes the MemoryStream under it, so this must follow
            ' AppendBinaryData.
            oBinaryWriter.Close()
            oBinary = Nothing
            oBinaryWriter = Nothing
            oRecordset.MoveNext()
        Loop
        oRecordset.Close()
        oRecordset = Nothing

    End Sub
    ''' <summary>
    ''' Same read, rebuild and write cycle for orders, on OpenOrders or HistoricalOrders. The same
    ''' oAccount variable is handed to OrderFromBinary2016PR3D and then to OrderToBinary2016PR3D, so
    ''' the writer gets whatever the reader left in it.
    ''' </summary>
    Private Sub UpdateOrders2016PR3D(ByVal oDatabase As dao.Database,
                                     ByVal bHistorical As Boolean)
        Dim oRecordset As dao.Recordset
        Dim sTable As String
        Dim sSQL As String
        Dim oOrder As IOrder
        Dim oAccount As IAccount
        Dim oBinary As System.IO.MemoryStream
        Dim oBinaryReader As System.IO.BinaryReader
        Dim oBinaryWriter As System.IO.BinaryWriter

        If bHistorical Then
            sTable = "HistoricalOrders"
        Else
            sTable = "OpenOrders"
        End If

        ' Only OrderData is selected, so unlike positions no key column is rewritten.
        sSQL = "Select [OrderData] From [" & sTable & "] "

        oRecordset = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        Do While Not oRecordset.EOF
            oBinaryReader = ReadBinaryData(oRecordset.Fields("OrderData"))
            oOrder = OrderFromBinary2016PR3D(oBinaryReader, oAccount)
            oBinaryReader.Close()
            oBinaryReader = Nothing
            ' Every converted order is reset to single-leg with zero legs before it is written
            ' again.
            oOrder.MultiLeg = False
            oOrder.NumMultiLegs = 0

            oBinary = New System.IO.MemoryStream
            oBinaryWriter = New System.IO.BinaryWriter(oBinary)
            OrderToBinary2016PR3D(oOrder,
                                  oAccount,
                                  oBinaryWriter)
            oRecordset.Edit()
            AppendBinaryData(oBinary, oRecordset.Fields("OrderData"))
            oRecordset.Update(, False)

            oBinaryWriter.Close()
            oBinary = Nothing
            oBinaryWriter = Nothing
            oRecordset.MoveNext()
        Loop
        oRecordset.Close()
        oRecordset = Nothing
    End Sub
    ''' <summary>
    ''' Converts template rows. The query reads only TradePlanData, so the identity values the plan
    ''' reader expects are passed as fixed literals: empty strings, symbol type -1, periodicity 255
    ''' and compression 0.
    ''' </summary>
    Private Sub UpdateTemplates2016PR3D(ByVal oDatabase As dao.Database,
                                        ByVal oOTUtility As IOTUtility)
        Dim oRecordset As dao.Recordset
        Dim sSQL As String
        Dim oTradePlan As ITradePlan
        Dim oReader As System.IO.BinaryReader
        Dim oBinary As System.IO.MemoryStream
        Dim oWriter As System.IO.BinaryWriter
        Dim colStops As SortedList

        sSQL = "Select [TradePlanData] From [TemplateData]"

        oRecordset = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        ' The stop collection is fetched once and shared by every row;
        ' TradeConditionFromBinary2016PR3D looks up stop names in it.
        colStops = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.Stops)

        Do While Not oRecordset.EOF
            ' A new plan for each row, because TradePlanFromBinary2016PR3D fills the instance it
            ' is given and would otherwise add steps to the previous template's plan.
            oTradePlan = New CTradePlan
            oReader = ReadBinaryData(oRecordset.Fields("TradePlanData"))

            TradePlanFromBinary2016PR3D("", "", "", "", CType(-1, enuSymbolType), CType(255, enuPeriodicity), 0, "", colStops,
                                        oOTUtility, oReader, oTradePlan)
            oBinary = New System.IO.MemoryStream
            oWriter = New System.IO.BinaryWriter(oBinary)
            ' This call uses the writer overload of TradePlanToBinary2016PR3D, so the stream is
            ' filled here and copied into the field just below.
            TradePlanToBinary2016PR3D(oTradePlan, oWriter)
            oRecordset.Edit()
            AppendBinaryData(oBinary, oRecordset.Fields("TradePlanData"))
            oRecordset.Update(, False)
            oReader.Close()
            oReader = Nothing
            oTradePlan = Nothing
            oWriter.Close()
            oWriter = Nothing
            oBinary = Nothing
            oRecordset.MoveNext()
        Loop
        oRecordset.Close()
    End Sub
    ''' <summary>
    ''' Rewrites each active trade plan. Symbol, account and period details live in their own
    ''' columns rather than in the blob, so they are read first and passed into the plan reader.
    ''' Rows for which ReadBinaryData returns Nothing are left untouched.
    ''' </summary>
    Private Sub UpdateActivePlans2016PR3D(ByVal oDatabase As dao.Database,
                                        ByVal oOTUtility As IOTUtility)
        Dim oRecordset As dao.Recordset
        Dim sSQL As String
        Dim oTradePlan As ITradePlan
        Dim oReader As System.IO.BinaryReader
        Dim colStops As New SortedList
        Dim sAccountName As String
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim sTPExchange As String
        Dim colStops2 As SortedList


        sSQL = "Select * From [TradePlans]"

        oRecordset = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        ' Stop definitions are loaded once for the whole table and passed down to every condition
        ' that names a stop.
        colStops2 = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.Stops)
        Do While Not oRecordset.EOF
            ' These columns must hold values. CStr and CType on a DBNull field value throw
            ' InvalidCastException and end the whole update.
            sAccountName = CStr(oRecordset.Fields("AccountName").Value)
            sSymbol = CStr(oRecordset.Fields("Symbol").Value)
            sCountry = CStr(oRecordset.Fields("Country").Value)
            sExchange = CStr(oRecordset.Fields("Exchange").Value)
            nSymbolType = CType(oRecordset.Fields("SymbolType").Value, enuSymbolType)
            nPeriodicity = CType(oRecordset.Fields("Periodicity").Value, enuPeriodicity)
            nCompression = CType(oRecordset.Fields("Compression").Value, Short)
            sTPExchange = CStr(oRecordset.Fields("TPExchange").Value)
            oReader = ReadBinaryData(oRecordset.Fields("TradePlanData"))

            ' Skips rows without readable plan data; MoveNext still runs, so the loop moves on.
            If oReader IsNot Nothing Then
                oTradePlan = New CTradePlan

                TradePlanFromBinary2016PR3D(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity,
                                  nCompression, sTPExchange, colStops2, oOTUtility, oReader, oTradePlan)
                oReader.Close()

                oRecordset.Edit()
                ' With bAppendData True, the field overload serialises the plan and writes it
                ' straight into TradePlanData inside the open Edit.
                TradePlanToBinary2016PR3D(oTradePlan, True, oRecordset.Fields("TradePlanData"))
                oRecordset.Update(, False)
            End If
            oRecordset.MoveNext()
        Loop
        oRecordset.Close()
    End Sub
    ''' <summary>
    ''' Serialises a plan into a fresh stream with the writer overload and copies it into oField
    ''' only when bAppendData is True. With False the bytes are built and then thrown away. Closing
    ''' the writer also closes the stream.
    ''' </summary>
    Private Sub TradePlanToBinary2016PR3D(ByRef oTradePlan As ITradePlan,
                             bAppendData As Boolean, oField As dao.Field)

        Dim oBinary As System.IO.MemoryStream
        Dim oWriter As System.IO.BinaryWriter

        oBinary = New System.IO.MemoryStream
        oWriter = New System.IO.BinaryWriter(oBinary)

        TradePlanToBinary2016PR3D(oTradePlan, oWriter)
        If bAppendData Then
            AppendBinaryData(oBinary, oField)
        End If
        oWriter.Close()
    End Sub
    ''' <summary>
    ''' Fills oTradePlan in two stages. First come the identity values the caller supplies, then the
    ''' blob in this order: two Int16 enums, the base string, four Booleans, two dates stored as OLE
    ''' Automation doubles, two Int32 step indexes, a Single quantity, an Int32 step count and the
    ''' steps, then finder and search settings. The object must already exist; it is filled, not
    ''' replaced.
    ''' </summary>
    Private Sub TradePlanFromBinary2016PR3D(ByVal sAccountName As String,
                                ByVal sSymbol As String,
                                ByVal sCountry As String,
                                ByVal sExchange As String,
                                ByVal nSymbolType As enuSymbolType,
                                ByVal nPeriodicity As enuPeriodicity,
                                ByVal nCompression As Short,
                                ByVal sTPExchange As String,
                                ByVal colStops As SortedList,
                                ByVal oOTUtility As IOTUtility,
                                ByVal oReader As BinaryReader,
                                ByRef oTradePlan As ITradePlan)

        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression
        oTradePlan.TPExchange = sTPExchange
        ' Enums are stored as Int16 and converted back with CType. A stored value with no matching
        ' member is still accepted as the raw number.
        oTradePlan.TemplateTarget = CType(oReader.ReadInt16, ITradePlanTemplate.enuTemplateTarget)
        oTradePlan.OptionsClass = CType(oReader.ReadInt16, ITradePlanTemplate.enuOptionsClass)
        oTradePlan.TradePlanBase = oReader.ReadString

        oTradePlan.LongSide = oReader.ReadBoolean
        oTradePlan.CloseAllOnComplete = oReader.ReadBoolean
        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.Completed = oReader.ReadBoolean
        ' Dates are stored as OLE Automation doubles. A value outside the range FromOADate accepts
        ' throws ArgumentException.
        oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        oTradePlan.InitialQuantity = oReader.ReadSingle

        Dim i As Integer
        Dim iCount As Integer = oReader.ReadInt32
        Dim oTradeStep As ITradeStep

        ' Steps are rebuilt in stored order, each from a new CTradeStep, and added through
        ' AddTradeStep.
        For i = 0 To iCount - 1
            oTradeStep = New CTradeStep
            TradeStepFromBinary2016PR3D(oTradeStep, oReader, colStops, oOTUtility)
            oTradePlan.AddTradeStep(oTradeStep)
        Next

        ' IdentifyLegs is called only after every step, with its conditions and orders, has been
        ' loaded.
        oTradePlan.IdentifyLegs()

        ' A new settings instance is assigned first and then filled from the stream, so values
        ' from any earlier settings cannot leak in.
        oTradePlan.OptionFinderSettings = New COptionFinderSettings
        OptionFindersettingsFromBinary2016PR3D(oTradePlan.OptionFinderSettings, oReader)

        oTradePlan.OptionSearchSettings = New COptionSearchSettings
        OptionSearchSettingsFromBinary2016PR3D(oTradePlan.OptionSearchSettings, oReader)

    End Sub
    ''' <summary>
    ''' Writes a step's header fields, then its conditions. Conditions whose ConditionType is 0 are
    ''' left out. The first pass counts the rest so the Int32 count comes before the items and
    ''' matches them exactly. For example, types 0, nonzero and 0 produce a count of 1 followed by
    ''' one condition record.
    ''' </summary>
    Private Sub TradeStepToBinary2016PR3D(ByVal oTradeStep As ITradeStep,
                                ByVal oWriter As BinaryWriter)
        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)
        oWriter.Write(oTradeStep.UnderlyerClose)

        Dim oCondition As ITradeCondition
        Dim iWritten As Integer = 0
        For Each oCondition In oTradeStep.Conditions
            If oCondition.ConditionType <> 0 Then
                iWritten += 1
            End If
        Next
        oWriter.Write(iWritten)
        For Each oCondition In oTradeStep.Conditions
            If oCondition.ConditionType <> 0 Then
                TradeConditionToBinary2016PR3D(oCondition, oWriter)
            End If
        Next
    End Sub
    Private Sub TradeStepFromBinary2016PR3D(ByRef oTradeStep As ITradeStep,
                                  ByVal oReader As BinaryReader,
                                  ByVal colStops As SortedList,
                                  ByVal oOTUtility As IOTUtility)
        ' Field order and widths mirror TradeStepToBinary2016PR3D: two Booleans, two OADate
        ' doubles and a Single.
        oTradeStep.Started = oReader.ReadBoolean
        oTradeStep.Completed = oReader.ReadBoolean
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble)
        oTradeStep.UnderlyerClose = oReader.ReadSingle

        Dim i As Integer
        Dim iCount As Integer
        Dim oTradeCondition As ITradeCondition

        ' Each counted condition is read into its own new CTradeCondition and appended to the step
        ' in stream order.
        iCount = oReader.ReadInt32
        For i = 0 To iCount - 1
            oTradeCondition = New CTradeCondition
            TradeConditionFromBinary2016PR3D(oTradeCondition, oReader, colStops, oOTUtility)
            oTradeStep.Conditions.Add(oTradeCondition)

        Next
    End Sub
    ''' <summary>
    ''' Reads one condition. It starts with two Int16 values, the condition type and the virtual
    ''' type. An order list follows for OrderCondition or Both, and a stop block for Stop or Both,
    ''' but only when VirtualType is None. A common tail is always read last. Multi-leg settings are
    ''' not in this layout and get fixed defaults at the end.
    ''' </summary>
    Private Sub TradeConditionFromBinary2016PR3D(ByRef oTradeCondition As ITradeCondition,
                                                 ByVal oReader As BinaryReader,
                                                 ByVal colStops As SortedList,
                                                 ByVal oOTUtility As IOTUtility)
        Dim i As Integer
        Dim j As Integer
        Dim sBytes As String
        Dim sName As String
        Dim iCount As Integer
        Dim iBytes As Integer
        Dim oOrder As ITradePlanOrder
        Dim nValue As Single

        oTradeCondition.ConditionType = CType(oReader.ReadInt16, ITradeCondition.enuConditionType)
        oTradeCondition.VirtualType = CType(oReader.ReadInt16, ITradeCondition.enuVirtualType)
        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.OrderCondition) Or
                (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.Both) Then
            ' The Int32 order count is followed by that many order records, each read by
            ' OrderDetailsFromBinary2016PR3D.
            iCount = oReader.ReadInt32

            For j = 0 To iCount - 1
                oOrder = New CTradePlanOrder
                OrderDetailsFromBinary2016PR3D(oOrder, oReader)
                oTradeCondition.Orders.Add(oOrder)

            Next
        End If

        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.Stop) Or
            (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.Both) Then
            If oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.None Then
                ' The stop name is stored as one length byte, so it holds at most 255 characters.
                ' ReadChars counts characters, not bytes, in the reader's encoding, and the
                ' resulting Char array is converted to String on assignment.
                iBytes = oReader.ReadByte
                sName = oReader.ReadChars(iBytes)
                ' This count gives the number of stored parameter entries. It is read before the
                ' name lookup so the entries can be consumed even when no stop is created.
                iCount = oReader.ReadInt32

                ' Stop locators were changed so that "Break even stop" is now
                ' "Break Even Stop"
                If StrComp(sName, "Break even stop", CompareMethod.Text) = 0 Then
                    sName = "Break Even Stop"
                End If

                ' The stored name is the key into colStops, and the matching entry's value is what
                ' CreateStop receives. If the name is not found, no stop is created here.
                If colStops.ContainsKey(sName) Then
                    oTradeCondition.Stop = oOTUtility.CreateStop(CStr(colStops(sName)))
                End If

                ' Parameters are applied only when a stop exists and reports Compiled; otherwise
                ' the Else branch drops the stop.
                If (oTradeCondition.Stop IsNot Nothing) AndAlso (oTradeCondition.Stop.Compiled) Then
                    For i = 0 To iCount - 1
                        iBytes = oReader.ReadByte
                        sBytes = oReader.ReadChars(iBytes)
                        nValue = oReader.ReadSingle

                        ' A stored value is applied only when its name matches the stop's
                        ' parameter at the same index, ignoring case. For example, a stored
                        ' "Periods" at index 0 against a stop whose first parameter is "Length" is
                        ' read and discarded, and that parameter keeps its current value.
                        If StrComp(sBytes, oTradeCondition.Stop.ParameterName(i), CompareMethod.Text) = 0 Then
                            oTradeCondition.Stop.ParameterValue(i) = nValue
                        End If
                    Next
                    ' These three settings follow the parameter list in the stream and must be
                    ' read after it.
                    oTradeCondition.Stop.EntryCalcOption = oReader.ReadInt32
                    oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                    oTradeCondition.Stop.Unit = CType(oReader.ReadInt16, enuPriceUnit)
                    ' RefreshStopInfo runs once all stop values are set.
                    oTradeCondition.RefreshStopInfo()
                Else
                    ' Without a usable stop the condition is downgraded: Both becomes
                    ' OrderCondition and Stop becomes None. The orders read above are kept.
                    oTradeCondition.Stop = Nothing
                    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.Both Then
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.OrderCondition
                    Else
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.None
                    End If
                    ' The stop bytes are still read and discarded, with the same reads as the
                    ' branch above, so the stream stays aligned for the tail and for any later
                    ' conditions.
                    For i = 0 To iCount - 1
                        iBytes = oReader.ReadByte
                        oReader.ReadChars(iBytes)
                        oReader.ReadSingle()
                    Next
                    oReader.ReadInt32()
                    oReader.ReadBoolean()
                    oReader.ReadInt16()
                End If
            End If
        End If
        ' The tail is read for every condition, whatever its type.
        oTradeCondition.ModifiedEntry = oReader.ReadDouble
        oTradeCondition.DateSatisfied = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.DateModified = Date.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32
        oTradeCondition.VBARule = oReader.ReadString
        oTradeCondition.StopAlwaysActive = oReader.ReadBoolean
        oTradeCondition.SimBasedTesting = oReader.ReadBoolean
        oTradeCondition.TestStopDuringTradingSession = oReader.ReadBoolean
        ' Multi-leg settings are not in this stored layout, so each converted condition is given
        ' single-leg defaults.
        oTradeCondition.MultiLegOrder = False
        oTradeCondition.MultiLegOrderType = IOrder.enuOrderType.NotSet
        oTradeCondition.MultiLegOrderTIF = IOrder.enuTimeInForce.None
        oTradeCondition.MultiLegOrderLevel = 0
        oTradeCondition.MultiLegOrderLevelUnit = IOrder.enuOffsetUnit.Absolute
        oTradeCondition.MultiLegOffsetDirection = IOrder.enuOffsetDirection.Any

    End Sub
    ''' <summary>
    ''' Reads one trade plan order as a fixed block of fields. The option block is present only for
    ''' Option or Combo classes, and an option contract only when the order was already submitted.
    ''' The writer must follow the same conditions, or the next record starts in the wrong place.
    ''' </summary>
    Private Sub OrderDetailsFromBinary2016PR3D(ByRef oOrder As ITradePlanOrder,
                                 ByVal oReader As BinaryReader)
        oOrder.OrderClass = CType(oReader.ReadInt16, IOrder.enuOrderClass)
        oOrder.LegID = oReader.ReadInt32
        oOrder.OrderSubmitted = oReader.ReadBoolean
        oOrder.OrderFilled = oReader.ReadBoolean
        oOrder.OrderError = oReader.ReadBoolean
        oOrder.OrderRoute = oReader.ReadString
        oOrder.OrderToken = oReader.ReadString
        oOrder.OrderNumber = oReader.ReadString
        oOrder.OrderEvent = CType(oReader.ReadInt16, IOrder.enuOrderEvent)
        oOrder.OrderAction = CType(oReader.ReadInt16, IOrder.enuOrderAction)
        oOrder.OrderType = CType(oReader.ReadInt16, IOrder.enuOrderType)
        oOrder.OrderTIF = CType(oReader.ReadInt16, IOrder.enuTimeInForce)
        oOrder.ATRPeriods = oReader.ReadInt32
        oOrder.TimeLimit = oReader.ReadInt32
        oOrder.Quantity = oReader.ReadSingle
        oOrder.QuantityPercent = oReader.ReadSingle
        oOrder.LimitOffset = oReader.ReadDouble
        oOrder.StopOffset = oReader.ReadDouble
        oOrder.TriggerTime = Date.FromOADate(oReader.ReadDouble)
        oOrder.SubmittedStopPrice = oReader.ReadDouble
        oOrder.StopOffsetDirection = CType(oReader.ReadInt16, IOrder.enuOffsetDirection)
        oOrder.StopOffsetUnit = CType(oReader.ReadInt16, IOrder.enuOffsetUnit)
        oOrder.LimitOffsetDirection = CType(oReader.ReadInt16, IOrder.enuOffsetDirection)
        oOrder.LimitOffsetUnit = CType(oReader.ReadInt16, IOrder.enuOffsetUnit)
        oOrder.TriggerAtTime = oReader.ReadBoolean
        oOrder.AllorNone = oReader.ReadBoolean
        oOrder.DateSubmitted = Date.FromOADate(oReader.ReadDouble)
        oOrder.DateExecuted = Date.FromOADate(oReader.ReadDouble)
        oOrder.SubmittedPrice = oReader.ReadDouble
        oOrder.ExecutedPrice = oReader.ReadDouble

        ' OrderClass is read first so this test can decide whether the option fields come next in
        ' the stream.
        If (oOrder.OrderClass = IOrder.enuOrderClass.Option) _
            OrElse (oOrder.OrderClass = IOrder.enuOrderClass.Combo) Then
            oOrder.OptionRoll = oReader.ReadInt32
            oOrder.OptionExpiration = oReader.ReadInt32
            oOrder.OptionITM = oReader.ReadBoolean
            oOrder.OptionOffset = CType(oReader.ReadInt16, IOptionable.enuMoneyOffset)
            oOrder.OptionOffsetAmount = oReader.ReadSingle
            oOrder.UseWeeklyOptions = oReader.ReadBoolean
            If oOrder.OrderSubmitted Then
                oOrder.OptionContract = New COption
                ' In Backtest or OptionSampleSearch mode, IsFromRealChain is set to False on the
                ' new contract before it reads its own data.
                If goGlobals.Mode = enuMode.Backtest Or goGlobals.Mode = enuMode.OptionSampleSearch Then
                    oOrder.OptionContract.IsFromRealChain = False
                End If
                ' The contract reads its own bytes from the same reader, so its layout sits inline
                ' between this order and the next record.
                oOrder.OptionContract.FromBinary(oReader)
            End If
        End If
        ' A stored route equal to "Dalriza", ignoring case, is renamed to "Default"; any other
        ' route is kept as read.
        If StrComp(oOrder.OrderRoute, "Dalriza", CompareMethod.Text) = 0 Then
            oOrder.OrderRoute = "Default"
        End If
    End Sub
#End Region


End Module
