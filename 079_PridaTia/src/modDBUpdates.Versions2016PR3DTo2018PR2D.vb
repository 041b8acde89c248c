' Upgrades a DAO database's stored data. It reads and writes older binary layouts of option finder
' settings, option search settings, orders, positions and position managers. It also runs upgrade
' steps that change tables and re-encode stored trade plans, then write the new version string
' into the Version table. Each blob takes the same path: the row's field becomes a BinaryReader
' through CDBUtils.ReadBinaryData, the object is rebuilt and adjusted, then it is written to a
' MemoryStream and stored back with AppendBinaryData between Edit and Update. Each reader must
' consume values in exactly the order and widths they were written, and every list is stored as a
' count followed by its items.
Option Strict Off
Option Explicit On

Imports dao
Imports System.IO


Partial Module modDBUpdates
    ''' <summary>
    ''' Writes the settings as a flat run of values with no tags or length header, so the file's
    ''' position in the stream alone identifies each value. The order here must match what the
    ''' paired reader consumes.
    ''' </summary>
    Public Sub OptionFinderSettingsToBinary2016PR3D(ByVal oOptionFinderSettings As CallaRo.IOptionFinderSettings, ByVal oWriter As System.IO.BinaryWriter)
        With oOptionFinderSettings
            oWriter.Write(.TargetType)
            oWriter.Write(.PointPrice)
            oWriter.Write(.PointTime)
            oWriter.Write(.PointLoss)
            oWriter.Write(.RangePrice1)
            oWriter.Write(.RangeTime1)
            oWriter.Write(.RangePrice2)
            oWriter.Write(.RangeTime2)
            oWriter.Write(.RangeLoss1)
            oWriter.Write(.RangeLoss2)
            oWriter.Write(.DoubleRangePrice1)
            oWriter.Write(.DoubleRangeTime1)
            oWriter.Write(.DoubleRangePrice2)
            oWriter.Write(.DoubleRangeTime2)
            oWriter.Write(.DoubleRangePrice3)
            oWriter.Write(.DoubleRangePrice4)
            oWriter.Write(.RiskFixedLoss)
            oWriter.Write(.MarginMin)
            oWriter.Write(.MarginMax)
            oWriter.Write(.PriceMin)
            oWriter.Write(.PriceMax)
            oWriter.Write(.VolumeMin)
            oWriter.Write(.VolumeMax)
            oWriter.Write(.BidAskSpreadMin)
            oWriter.Write(.BidAskSpreadMax)
            oWriter.Write(.BidAskSpreadPercentMin)
            oWriter.Write(.BidAskSpreadPercentMax)
            oWriter.Write(.IVMin)
            oWriter.Write(.IVMax)
            oWriter.Write(.RunAllPlans)
            oWriter.Write(.ApplyFilters)
            oWriter.Write(.LossAmount)
            oWriter.Write(.AdjustedLossAmount1)
            oWriter.Write(.AdjustedLossAmount2)
            oWriter.Write(.CalcMarginMax)
            oWriter.Write(.CalcRiskMax)
            oWriter.Write(.IVMultiplier)
            oWriter.Write(.MaxPriceAtExpiration)
            oWriter.Write(.OptionFinderDirection)
        End With
    End Sub
    ''' <summary>
    ''' Fills the passed settings object in place from the stream, in fixed order. The two enums are
    ''' read as Int32 and cast, the price, time and loss entries as length-prefixed BinaryReader
    ''' strings, and the numeric limits as Double or Single. Reading stops right after the direction
    ''' value, so any data that follows in the stream is left for the caller.
    ''' </summary>
    Public Sub OptionFindersettingsFromBinary2016PR3D(ByRef oSettings As CallaRo.IOptionFinderSettings, ByVal oReader As System.IO.BinaryReader)
        With oSettings
            .TargetType = CType(oReader.ReadInt32(), CallaRo.IOptionFinderSettings.enuOptionTargetType)
            .PointPrice = oReader.ReadString()
            .PointTime = oReader.ReadString()
            .PointLoss = oReader.ReadString()
            .RangePrice1 = oReader.ReadString()
            .RangeTime1 = oReader.ReadString()
            .RangePrice2 = oReader.ReadString()
            .RangeTime2 = oReader.ReadString()
            .RangeLoss1 = oReader.ReadString()
            .RangeLoss2 = oReader.ReadString()
            .DoubleRangePrice1 = oReader.ReadString()
            .DoubleRangeTime1 = oReader.ReadString()
            .DoubleRangePrice2 = oReader.ReadString()
            .DoubleRangeTime2 = oReader.ReadString()
            .DoubleRangePrice3 = oReader.ReadString()
            .DoubleRangePrice4 = oReader.ReadString()
            .RiskFixedLoss = oReader.ReadBoolean()
            .MarginMin = oReader.ReadDouble()
            .MarginMax = oReader.ReadDouble()
            .PriceMin = oReader.ReadSingle()
            .PriceMax = oReader.ReadSingle()
            .VolumeMin = oReader.ReadSingle()
            .VolumeMax = oReader.ReadSingle()
            .BidAskSpreadMin = oReader.ReadSingle()
            .BidAskSpreadMax = oReader.ReadSingle()
            ' The spread-percent bounds are not read from the stream. They are set to the full
            ' Single range, so those two limits exclude nothing after loading.
            .BidAskSpreadPercentMin = Single.MinValue
            .BidAskSpreadPercentMax = Single.MaxValue
            .IVMin = oReader.ReadSingle()
            .IVMax = oReader.ReadSingle()
            .RunAllPlans = oReader.ReadBoolean()
            .ApplyFilters = oReader.ReadBoolean()
            .LossAmount = oReader.ReadDouble()
            .AdjustedLossAmount1 = oReader.ReadDouble()
            .AdjustedLossAmount2 = oReader.ReadDouble()
            .CalcMarginMax = oReader.ReadDouble()
            .CalcRiskMax = oReader.ReadDouble()
            .IVMultiplier = oReader.ReadSingle()
            .MaxPriceAtExpiration = oReader.ReadSingle()
            .OptionFinderDirection = CType(oReader.ReadInt32(), CallaRo.IOptionFinderSettings.enuOptionFinderDirection)
        End With
    End Sub
    ''' <summary>
    ''' Writes the scalar search options, then each list as its count followed by each item's own
    ''' ToBinary output. Writing the count first lets the reader know how many items to rebuild.
    ''' </summary>
    Public Sub OptionSearchSettingsToBinary2016PR3D(ByVal oSearchSettings As CallaRo.IOptionSearchSettings, ByVal oWriter As System.IO.BinaryWriter)
        oWriter.Write(oSearchSettings.SearchOptionSpace)
        oWriter.Write(oSearchSettings.SearchObjective)
        oWriter.Write(oSearchSettings.Highest)
        oWriter.Write(oSearchSettings.StrikeMinOffset)
        oWriter.Write(oSearchSettings.StrikeMaxOffset)
        oWriter.Write(oSearchSettings.ExpMinOffset)
        oWriter.Write(oSearchSettings.ExpMaxOffset)
        oWriter.Write(oSearchSettings.AllowCrossATM)
        oWriter.Write(oSearchSettings.AllowExpiration)
        oWriter.Write(oSearchSettings.AllowWeeklyOptions)
        ' A count of 0 writes no items, because the loop runs from 0 to -1.
        oWriter.Write(oSearchSettings.Equivalencies.Count)
        For nIndex As Integer = 0 To oSearchSettings.Equivalencies.Count - 1
            oSearchSettings.Equivalencies(nIndex).ToBinary(oWriter)
        Next
        oWriter.Write(oSearchSettings.Distances.Count)
        For nIndex As Integer = 0 To oSearchSettings.Distances.Count - 1
            oSearchSettings.Distances(nIndex).ToBinary(oWriter)
        Next
    End Sub
    ''' <summary>
    ''' Reads the values in the same order they were written. New equivalency and distance objects
    ''' are appended to the passed object's existing collections, which are not cleared first, so
    ''' the caller should pass a freshly created settings object.
    ''' </summary>
    Public Sub OptionSearchSettingsFromBinary2016PR3D(ByRef oSearchSettings As CallaRo.IOptionSearchSettings, ByVal oReader As System.IO.BinaryReader)
        Dim oEquiv As CallaRo.IOptionSearchEquivalency
        Dim oDistance As CallaRo.IOptionSearchDistance
        With oSearchSettings
            .SearchOptionSpace = oReader.ReadBoolean()
            .SearchObjective = CType(oReader.ReadInt32(), CallaRo.IOptionSearchSettings.enuOptionSearchObjective)
            .Highest = oReader.ReadBoolean()
            .StrikeMinOffset = oReader.ReadInt32()
            .StrikeMaxOffset = oReader.ReadInt32()
            .ExpMinOffset = oReader.ReadInt32()
            .ExpMaxOffset = oReader.ReadInt32()
            .AllowCrossATM = oReader.ReadBoolean()
            .AllowExpiration = oReader.ReadBoolean()
            .AllowWeeklyOptions = oReader.ReadBoolean()
            Dim nEquivCount As Integer = oReader.ReadInt32()
            ' A count of 0 gives the range 0 To -1, so the loop runs no times and the collection
            ' stays as it was.
            For nEquivIndex As Integer = 0 To nEquivCount - 1
                oEquiv = New LanbeRa.COptionSearchEquivalency()
                oEquiv.FromBinary(oReader)
                .Equivalencies.Add(oEquiv)
            Next
            Dim nDistanceCount As Integer = oReader.ReadInt32()
            For nDistanceIndex As Integer = 0 To nDistanceCount - 1
                oDistance = New LanbeRa.COptionSearchDistance()
                oDistance.FromBinary(oReader)
                .Distances.Add(oDistance)
            Next
        End With
    End Sub
    ''' <summary>
    ''' Re-encodes every row of one confirmations table. bHistorical chooses the historical table or
    ''' the open one. For each OrderData blob, the order is decoded, its two bar dates are set from
    ''' the order and execution dates, and the result is re-encoded into the same field.
    ''' </summary>
    Private Sub UpdateConfirmations2016PR3D(ByVal oDatabase As dao.Database, ByVal bHistorical As Boolean)
        Dim sSQL As String
        Dim oRS As dao.Recordset
        Dim sTable As String
        Dim oReader As System.IO.BinaryReader
        Dim oMemoryStream As System.IO.MemoryStream
        Dim oWriter As System.IO.BinaryWriter
        Dim oAccount As CallaRo.IAccount
        Dim oOrder As CallaRo.IOrder
        If bHistorical Then
            sTable = "HistoricalConfirmations"
        Else
            sTable = "OpenConfirmations"
        End If
        sSQL = "Select [OrderData] From [" & sTable & "] "
        ' A dynaset is needed because rows are edited in place while the loop moves through them.
        oRS = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
        Do While Not oRS.EOF
            oReader = QuariRex.CDBUtils.ReadBinaryData(oRS.Fields("OrderData"))
            oOrder = OrderFromBinary2016PR3D(oReader, oAccount)
            ' The reader is closed before the row is edited, so the old blob is no longer in use
            ' when the new bytes are written.
            oReader.Close()
            oReader = Nothing
            ' The bar dates are overwritten from the plain order and execution dates, whatever
            ' values were decoded for them. For example, an order dated 3 March gets a submitted
            ' bar date of 3 March.
            oOrder.BarSubmittedDate = oOrder.OrderDate
            oOrder.BarExecutedDate = oOrder.ExecutionDate
            oMemoryStream = New System.IO.MemoryStream()
            oWriter = New System.IO.BinaryWriter(oMemoryStream)
            OrderToBinary2016PR3D(oOrder, oAccount, oWriter)
            oRS.Edit()
            ' The bytes must be appended before the writer is closed, because closing a
            ' BinaryWriter also closes its MemoryStream.
            QuariRex.CDBUtils.AppendBinaryData(oMemoryStream, oRS.Fields("OrderData"))
            oRS.Update()
            oWriter.Close()
            oMemoryStream = Nothing
            oWriter = Nothing
            ' MoveNext comes after Update, so the edited row is saved before the cursor moves on.
            oRS.MoveNext()
        Loop
        oRS.Close()
        oRS = Nothing
    End Sub
    ''' <summary>
    ''' Builds a new order from the stream. Text fields use CBinaryUtils.StringFromBinary, while
    ''' numeric codes and enums are Int16. Dates are stored as OLE Automation doubles and turned
    ''' back into Date values with FromOADate. The oAccount argument is not read or set here.
    ''' </summary>
    Private Function OrderFromBinary2016PR3D(ByVal oReader As System.IO.BinaryReader, ByRef oAccount As CallaRo.IAccount) As CallaRo.IOrder
        Dim oOrder As CallaRo.IOrder

        oOrder = New QuariRex.COrder()
        oOrder.AccountName = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oOrder.Symbol = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oOrder.Country = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oOrder.Exchange = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oOrder.SymbolType = oReader.ReadInt16()
        oOrder.UnderlyerSymbol = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oOrder.UnderlyerCountry = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oOrder.UnderlyerExchange = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oOrder.UnderlyerSymbolType = oReader.ReadInt16()
        oOrder.Periodicity = oReader.ReadInt16()
        oOrder.Compression = oReader.ReadInt16()
        oOrder.OrderNumber = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oOrder.Token = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oOrder.Message = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oOrder.Route = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oOrder.OrderClass = CType(oReader.ReadInt16(), CallaRo.IOrder.enuOrderClass)
        oOrder.OrderAction = CType(oReader.ReadInt16(), CallaRo.IOrder.enuOrderAction)
        oOrder.OrderType = CType(oReader.ReadInt16(), CallaRo.IOrder.enuOrderType)
        oOrder.OrderEvent = CType(oReader.ReadInt16(), CallaRo.IOrder.enuOrderEvent)
        oOrder.TimeInForce = CType(oReader.ReadInt16(), CallaRo.IOrder.enuTimeInForce)
        oOrder.TimeLimit = oReader.ReadInt32()
        oOrder.Acknowledged = oReader.ReadBoolean()
        oOrder.BarExecutedDate = Date.FromOADate(oReader.ReadDouble())
        oOrder.BarSubmittedDate = Date.FromOADate(oReader.ReadDouble())
        oOrder.OrderDate = Date.FromOADate(oReader.ReadDouble())
        oOrder.ExecutionDate = Date.FromOADate(oReader.ReadDouble())
        oOrder.OrderAtTime = Date.FromOADate(oReader.ReadDouble())
        oOrder.ExecutionPrice = oReader.ReadDouble()
        oOrder.PriceFactor = oReader.ReadDouble()
        oOrder.Margin = oReader.ReadDouble()
        oOrder.LastPrice = oReader.ReadDouble()
        oOrder.LimitPrice = oReader.ReadDouble()
        oOrder.StopPrice = oReader.ReadDouble()
        oOrder.Quantity = oReader.ReadSingle()
        oOrder.QuantityFilled = oReader.ReadSingle()
        oOrder.Commission = oReader.ReadDouble()
        oOrder.Submitted = oReader.ReadBoolean()
        ' An option contract is stored only for option symbols. For any other symbol type the
        ' stream ends after the Submitted flag, and OptionContract is left unset.
        If oOrder.SymbolType = CallaRo.enuSymbolType.Options Then
            oOrder.OptionContract = New CallaRo.COption()
            oOrder.OptionContract.FromBinary(oReader)
        End If

        Return oOrder

    End Function
    ''' <summary>
    ''' Reads the manager's identity strings and symbol type, then an Int32 count and that many
    ''' positions. Each position is added through AddPosition rather than placed in a collection
    ''' directly.
    ''' </summary>
    Private Function PositionManagerFromBinary2016PR3D(ByVal oReader As System.IO.BinaryReader) As CallaRo.IPositionManager
        Dim oPositionManager As CallaRo.IPositionManager
        Dim oPosition As CallaRo.IPosition

        oPositionManager = New QuariRex.CPositionManager()

        oPositionManager.ID = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oPositionManager.AccountName = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oPositionManager.Symbol = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oPositionManager.Country = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oPositionManager.Exchange = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oPositionManager.SymbolType = oReader.ReadInt16()
        Dim nPositionCount As Integer = oReader.ReadInt32()
        ' A count of 0 gives a manager with no positions.
        For nIndex As Integer = 0 To nPositionCount - 1
            oPosition = PositionFromBinary2016PR3D(oReader)
            oPositionManager.AddPosition(oPosition)
        Next
        Return oPositionManager

    End Function
    ''' <summary>
    ''' Mirrors PositionManagerFromBinary2016PR3D. Each value's write width must match the width the
    ''' reader uses.
    ''' </summary>
    Private Sub PositionManagerToBinary2016PR3D(ByVal oPositionMgr As CallaRo.IPositionManager, ByVal oWriter As System.IO.BinaryWriter)
        QuariRex.CBinaryUtils.StringToBinary(oPositionMgr.ID, oWriter)
        QuariRex.CBinaryUtils.StringToBinary(oPositionMgr.AccountName, oWriter)
        QuariRex.CBinaryUtils.StringToBinary(oPositionMgr.Symbol, oWriter)
        QuariRex.CBinaryUtils.StringToBinary(oPositionMgr.Country, oWriter)
        QuariRex.CBinaryUtils.StringToBinary(oPositionMgr.Exchange, oWriter)
        ' SymbolType is cast to Int16 so exactly two bytes are written, matching the reader's
        ' ReadInt16.
        oWriter.Write(CType(oPositionMgr.SymbolType, Int16))
        With oPositionMgr.Positions
            oWriter.Write(.Count)
            For nIndex As Integer = 0 To .Count - 1
                PositionToBinary2016PR3D(.Item(nIndex), oWriter)
            Next
        End With
    End Sub
    ''' <summary>
    ''' Rebuilds one position from the stream. Dates come from OLE Automation doubles. The
    ''' transaction list, stored as an Int32 count followed by the records, is replayed through
    ''' AddTransaction. An option contract follows only for option symbols.
    ''' </summary>
    Private Function PositionFromBinary2016PR3D(ByVal oReader As System.IO.BinaryReader) As CallaRo.IPosition
        Dim oPosition As CallaRo.IPosition
        ' This one variable is reused for every transaction record, and each loop pass overwrites
        ' its fields.
        Dim nTran As CallaRo.IPosition.TypePositionTransaction

        oPosition = New QuariRex.CPosition()
        oPosition.ManagerID = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oPosition.AccountName = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oPosition.Symbol = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oPosition.Country = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oPosition.Exchange = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oPosition.SymbolType = oReader.ReadInt16()
        oPosition.UnderlyerSymbol = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oPosition.UnderlyerCountry = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oPosition.UnderlyerExchange = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        oPosition.UnderlyerSymbolType = oReader.ReadInt16()
        oPosition.Periodicity = oReader.ReadInt16()
        oPosition.Compression = oReader.ReadInt16()
        oPosition.BarEntryDate = Date.FromOADate(oReader.ReadDouble())
        oPosition.BarExitDate = Date.FromOADate(oReader.ReadDouble())
        oPosition.EntryDate = Date.FromOADate(oReader.ReadDouble())
        oPosition.ExitDate = Date.FromOADate(oReader.ReadDouble())
        oPosition.CloseableQuantity = oReader.ReadSingle()
        oPosition.PendingBuyQuantity = oReader.ReadSingle()
        oPosition.PendingSellQuantity = oReader.ReadSingle()
        ' The aggregate quantity is not stored and is worked out here. For example, 100 closeable
        ' plus 20 pending buys minus 50 pending sells gives 70.
        oPosition.AggregateQuantity = oPosition.CloseableQuantity + oPosition.PendingBuyQuantity - oPosition.PendingSellQuantity
        oPosition.PriceFactor = oReader.ReadDouble()
        oPosition.Margin = oReader.ReadDouble()
        oPosition.EntryPrice = oReader.ReadDouble()
        oPosition.ExitPrice = oReader.ReadDouble()
        oPosition.CurrentPL = oReader.ReadDouble()
        oPosition.RealizedPL = oReader.ReadDouble()
        oPosition.CurrentCommission = oReader.ReadDouble()
        oPosition.LastPrice = oReader.ReadDouble()
        oPosition.Advisor = oReader.ReadInt32()
        oPosition.Memo = QuariRex.CBinaryUtils.StringFromBinary(oReader)
        Dim nTransactionCount As Integer = oReader.ReadInt32()
        For nTransIndex As Integer = 0 To nTransactionCount - 1
            ' The fields are read in stored order: order number, date, action, type, quantity,
            ' price, commission, amount.
            nTran.sOrderNumber = QuariRex.CBinaryUtils.StringFromBinary(oReader)
            nTran.dTransDate = Date.FromOADate(oReader.ReadDouble())
            nTran.nOrderAction = oReader.ReadInt16()
            nTran.nOrderType = oReader.ReadInt16()
            nTran.fQuantity = oReader.ReadSingle()
            nTran.dPrice = oReader.ReadDouble()
            nTran.dCommission = oReader.ReadDouble()
            nTran.dAmount = oReader.ReadDouble()
            ' dFees is never assigned in this loop, so every transaction is added with the same
            ' unassigned fee value.
            oPosition.AddTransaction(nTran.sOrderNumber, nTran.dTransDate, nTran.nOrderAction, nTran.nOrderType, _
                False, nTran.fQuantity, nTran.dPrice, nTran.dCommission, nTran.dFees, nTran.dAmount)
        Next
        If oPosition.SymbolType = CallaRo.enuSymbolType.Options Then
            oPosition.OptionContract = New CallaRo.COption()
            oPosition.OptionContract.FromBinary(oReader)
        End If
        Return oPosition
    End Function
    ''' <summary>
    ''' Adds the LongIndicator and ShortIndicator text columns to Alerts and fills them with empty
    ''' strings. It then writes the new version into the Version table. sVersion is passed ByRef so
    ''' the caller learns which version was reached.
    ''' </summary>
    Private Sub UpdateTo2018R1(ByVal oDatabase As dao.Database, ByRef sVersion As String)
        Dim sSQL As String
        Dim oTableDef As dao.TableDef

        ' A status message is shown while the step runs and cleared to an empty string at the end.
        CallaRo.goProcess.ProcessMajor = CallaRo.TL("Updating Alerts Table.")
        sVersion = "2018 R1"
        '*** Rev Alerts Table *** 
        Call oDatabase.TableDefs.Refresh()
        oTableDef = oDatabase.TableDefs("Alerts")
        CreateDBField(oTableDef, "LongIndicator", dao.DataTypeEnum.dbText, False, "")
        SetDBFieldDescription(oTableDef.Fields("LongIndicator"), "Long Indicator Alert")
        ' Zero-length strings must be allowed before the UPDATE below stores '' in these columns.
        oTableDef.Fields("LongIndicator").AllowZeroLength = True
        CreateDBField(oTableDef, "ShortIndicator", dao.DataTypeEnum.dbText, False, "")
        SetDBFieldDescription(oTableDef.Fields("ShortIndicator"), "Short Indicator Alert")
        oTableDef.Fields("ShortIndicator").AllowZeroLength = True
        ' Existing rows are set to empty strings so the new columns do not stay Null.
        sSQL = "UPDATE [Alerts] SET [LongIndicator] = '', [ShortIndicator] = ''"
        Call oDatabase.Execute(sSQL)
        '*** update Version table ***
        sSQL = "UPDATE [Version] SET [Number] = '" & PelviLix.SQLFixup(sVersion) & "'"
        Call oDatabase.Execute(sSQL)
        CallaRo.goProcess.ProcessMajor = ""
    End Sub
    ''' <summary>
    ''' Re-encodes all stored trade plans through UpdateActivePlans2018PR2D. It then writes "2018
    ''' PR2D" into the Version table and passes the same value back through sVersion.
    ''' </summary>
    Private Sub UpdateTo2018PR2D(ByVal oDatabase As dao.Database, ByVal oOTUtility As CallaRo.IOTUtility, ByRef sVersion As String)
        Dim sSQL As String

        CallaRo.goProcess.ProcessMajor = CallaRo.TL("Updating Trade Plans.")
        sVersion = "2018 PR2D"
        Call UpdateActivePlans2018PR2D(oDatabase, oOTUtility)
        sSQL = "Update [Version] Set [Number] = '" & PelviLix.SQLFixup(sVersion) & "'"
        Call oDatabase.Execute(sSQL)
        CallaRo.goProcess.ProcessMajor = ""
    End Sub
    ''' <summary>
    ''' For each TradePlans row, the plan is rebuilt from the row's columns plus its TradePlanData
    ''' blob, and the blob is then written again through TradePlanToBinary2018PR2D. Rows whose blob
    ''' gives no reader are skipped unchanged.
    ''' </summary>
    Private Sub UpdateActivePlans2018PR2D(ByVal oDatabase As dao.Database, ByVal oOTUtility As CallaRo.IOTUtility)
        Dim sSQL As String
        Dim oRS As dao.Recordset
        Dim sAccountName As String
        Dim sSymbol As String
        Dim sCountry As String
        Dim sExchange As String
        Dim nSymbolType As CallaRo.enuSymbolType
        Dim nPeriodicity As CallaRo.enuPeriodicity
        Dim nCompression As Short
        Dim sTPExchange As String
        Dim oDataReader As System.IO.BinaryReader
        Dim oTradePlan As CallaRo.ITradePlan
        Dim colStops As System.Collections.SortedList

        colStops = New System.Collections.SortedList()
        sSQL = "Select * From [TradePlans]"
        oRS = oDatabase.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
        ' The stop-price collection is fetched once, before the loop, and shared by every plan
        ' decoded below.
        Dim colSDKStops As System.Collections.SortedList = oOTUtility.GetSDKCollection(CallaRo.IOTUtility.enuSDKCollectionType.StopPriceSDKCollection)
        Do While Not oRS.EOF
            ' These column values are assigned straight into typed locals, so they depend on
            ' Option Strict Off's implicit conversions.
            sAccountName = oRS.Fields("AccountName").Value
            sSymbol = oRS.Fields("Symbol").Value
            sCountry = oRS.Fields("Country").Value
            sExchange = oRS.Fields("Exchange").Value
            nSymbolType = oRS.Fields("SymbolType").Value
            nPeriodicity = oRS.Fields("Periodicity").Value
            nCompression = oRS.Fields("Compression").Value
            sTPExchange = oRS.Fields("TPExchange").Value
            oDataReader = QuariRex.CDBUtils.ReadBinaryData(oRS.Fields("TradePlanData"))
            ' ReadBinaryData can return Nothing for a row. Such a row is neither decoded nor
            ' edited.
            If Not oDataReader Is Nothing Then
                oTradePlan = New LanbeRa.CTradePlan()
                TradePlanFromBinary2018PR2D(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, sTPExchange, colSDKStops, oOTUtility, oDataReader, oTradePlan)
                ' The reader is closed before Edit, so the old blob is released before its field
                ' is rewritten.
                oDataReader.Close()
                oRS.Edit()
                TradePlanToBinary2018PR2D(oTradePlan, True, oRS.Fields("TradePlanData"))
                oRS.Update()
            End If
            oRS.MoveNext()
        Loop
        oRS.Close()
    End Sub
    ''' <summary>
    ''' Serializes the plan into a MemoryStream using the stream overload, then appends the bytes to
    ''' oField only when bAppendData is True. When it is False the encoded bytes are thrown away.
    ''' Closing the writer afterwards also closes the stream.
    ''' </summary>
    Friend Sub TradePlanToBinary2018PR2D(ByRef oTradePlan As CallaRo.ITradePlan, ByVal bAppendData As Boolean, ByVal oField As dao.Field)
        Dim oMemoryStream As New System.IO.MemoryStream()
        Dim oWriter As New System.IO.BinaryWriter(oMemoryStream)
        TradePlanToBinary2018PR2D(oTradePlan, oWriter)
        If bAppendData Then QuariRex.CDBUtils.AppendBinaryData(oMemoryStream, oField)
        oWriter.Close()
    End Sub
    ''' <summary>
    ''' Fills the passed plan in two parts. The identity fields come from the row's column values
    ''' passed in as arguments, and the rest comes from the stream in fixed order: template and
    ''' class codes, base string, flags, OLE-date pair, step indexes, quantity, then the counted
    ''' steps. Option finder settings and option search settings follow at the end.
    ''' </summary>
    Friend Sub TradePlanFromBinary2018PR2D(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
            ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal nPeriodicity As CallaRo.enuPeriodicity, _
            ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As System.Collections.SortedList, _
            ByVal oOTUtility As CallaRo.IOTUtility, ByVal oReader As System.IO.BinaryReader, ByRef oTradePlan As CallaRo.ITradePlan)
        Dim nStepIndex As Integer
        Dim oStep As CallaRo.ITradeStep

        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression
        oTradePlan.TPExchange = sTPExchange
        oTradePlan.TemplateTarget = oReader.ReadInt16()
        oTradePlan.OptionsClass = CType(oReader.ReadInt16(), CallaRo.ITradePlanTemplate.enuOptionsClass)
        oTradePlan.TradePlanBase = oReader.ReadString()
        oTradePlan.LongSide = oReader.ReadBoolean()
        oTradePlan.CloseAllOnComplete = oReader.ReadBoolean()
        oTradePlan.Started = oReader.ReadBoolean()
        oTradePlan.Completed = oReader.ReadBoolean()
        oTradePlan.StartDate = Date.FromOADate(oReader.ReadDouble())
        oTradePlan.CompletedDate = Date.FromOADate(oReader.ReadDouble())
        oTradePlan.CurrentStep = oReader.ReadInt32()
        oTradePlan.PreviousStep = oReader.ReadInt32()
        oTradePlan.InitialQuantity = oReader.ReadSingle()
        Dim nStepCount As Integer = oReader.ReadInt32()
        ' Each step is decoded completely, with its conditions, before it is added, so
        ' AddTradeStep always receives a filled step.
        For nStepIndex = 0 To nStepCount - 1
            oStep = New LanbeRa.CTradeStep()
            TradeStepFromBinary2018PR2D(oStep, oReader, colStops, oOTUtility)
            oTradePlan.AddTradeStep(oStep)
        Next
        ' IdentifyLegs runs only after every step has been added, so it works on the full step
        ' list.
        oTradePlan.IdentifyLegs()
        ' New settings objects are attached before the readers run, because those readers fill the
        ' object they are given instead of returning a new one.
        oTradePlan.OptionFinderSettings = New LanbeRa.COptionFinderSettings()
        OptionFindersettingsFromBinary2018PR2D(oTradePlan.OptionFinderSettings, oReader)

        oTradePlan.OptionSearchSettings = New LanbeRa.COptionSearchSettings()
        OptionSearchSettingsFromBinary2018PR2D(oTradePlan.OptionSearchSettings, oReader)
        ' Source is not stored in this layout and is set to an empty string.
        oTradePlan.Source = ""
    End Sub
    ''' <summary>
    ''' Reads a step's two flags, two OLE-date values and underlyer close, then an Int32 count of
    ''' conditions. Each condition is decoded with the shared stop collection and utility and added
    ''' to the step's Conditions.
    ''' </summary>
    Private Sub TradeStepFromBinary2018PR2D(ByRef oTradeStep As CallaRo.ITradeStep, ByVal oReader As System.IO.BinaryReader, _
            ByVal colStops As System.Collections.SortedList, ByVal oOTUtility As CallaRo.IOTUtility)
        Dim nConditionIndex As Integer
        Dim oCondition As CallaRo.ITradeCondition

        oTradeStep.Started = oReader.ReadBoolean()
        oTradeStep.Completed = oReader.ReadBoolean()
        oTradeStep.StartDate = Date.FromOADate(oReader.ReadDouble())
        oTradeStep.CompletedDate = Date.FromOADate(oReader.ReadDouble())
        oTradeStep.UnderlyerClose = oReader.ReadSingle()
        Dim nConditionCount As Integer = oReader.ReadInt32()
        ' A count of 0 leaves the step with no conditions added.
        For nConditionIndex = 0 To nConditionCount - 1
            oCondition = New LanbeRa.CTradeCondition()
            TradeConditionFromBinary2018PR2D(oCondition, oReader, colStops, oOTUtility)
            oTradeStep.Conditions.Add(oCondition)
        Next
    End Sub

End Module
