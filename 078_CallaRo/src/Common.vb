' Defines the records that a trading-simulation program passes between its parts and stores:
' hot-strategy finder statistics, bins and results, simulation parameter lists, sort keys, two
' small fixed-capacity stacks, and the equity simulation's settings, orders, per-run state and
' summary statistics. Most of these types carry a ToBinary/FromBinary pair that writes and reads
' fields with BinaryWriter and BinaryReader in one fixed order. The calls nest: a parent writes
' its own fields, then asks each child record to write itself. Variable-length arrays are framed
' by an Int32 count written before their elements. A stream can only be read by the matching
' FromBinary with the same field order, so any change to one method of a pair must be mirrored in
' the other.
Imports NSCloudClient
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Serialized as one Single, three Int32 and five Singles, which is 36 bytes per record with no
''' count or tag, so the reader depends purely on position.
''' </summary>
<Guid("97B6297D-DC73-42CB-ACC0-234E1A96BD03")>
Public Structure TypeHotStrategyFinderStats

    Public fPPTNT As Single 'ppt/(ttt-ttht)
    Public nNT As Int32 'Number Trades
    Public nNL As Int32 'Number Losers
    Public nNS As Int32 'Num Shares
    Public fHR As Single 'Hit rate
    Public fAPR As Single 'Annual Percent Return
    Public fPPT As Single 'Profit per Trade
    Public fPPercent As Single 'Percent gain of bin
    Public fSortVal As Single 'Value used for sortint the bins to find the highest.

    ''' <summary>
    ''' Writes the fields in exactly the order FromBinary reads them. Swapping two Singles here
    ''' would not fail on read; it would silently put each value in the other field.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As BinaryWriter)

        oBin.Write(fPPTNT)
        oBin.Write(nNT)
        oBin.Write(nNL)
        oBin.Write(nNS)
        oBin.Write(fHR)
        oBin.Write(fAPR)
        oBin.Write(fPPT)
        oBin.Write(fPPercent)
        oBin.Write(fSortVal)

    End Sub

    ''' <summary>
    ''' Overwrites every field from the next 36 bytes of the stream and throws EndOfStreamException
    ''' if fewer remain.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As BinaryReader)
        fPPTNT = oBin.ReadSingle
        nNT = oBin.ReadInt32
        nNL = oBin.ReadInt32
        nNS = oBin.ReadInt32
        fHR = oBin.ReadSingle
        fAPR = oBin.ReadSingle
        fPPT = oBin.ReadSingle
        fPPercent = oBin.ReadSingle
        fSortVal = oBin.ReadSingle
    End Sub

End Structure

''' <summary>
''' A bin is the date range [dDateBegin, dDateEnd], stored as two OLE Automation doubles of 8 bytes
''' each, 16 bytes per bin.
''' </summary>
<Guid("57E7E8C0-ACF4-4646-8ABA-908178A456AC")>
Public Structure TypeHotStrategyFinderBin
    Public dDateBegin As Date
    Public dDateEnd As Date

    Public Sub ToBinary(ByVal oBin As BinaryWriter)

        ' ToOADate keeps only the date and time value, so DateTime.Kind is not carried through the
        ' round trip.
        oBin.Write(dDateBegin.ToOADate)
        oBin.Write(dDateEnd.ToOADate)

    End Sub

    Public Sub FromBinary(ByVal oBin As BinaryReader)

        dDateBegin = Date.FromOADate(oBin.ReadDouble)
        dDateEnd = Date.FromOADate(oBin.ReadDouble)

    End Sub
End Structure

''' <summary>
''' One strategy's outcome: its name and rank, stats over the whole span, one stats record per bin,
''' and a flat list of per-bin values.
''' </summary>
<Guid("AE7F714C-35B2-4043-A65C-FAAE4285AC97")>
Public Structure TypeHotStrategyFinderResults

    Public sStrategy As String
    Public nRank As Int32

    Public tCumulativeStats As TypeHotStrategyFinderStats
    Public atBinStats() As TypeHotStrategyFinderStats

    Public afBinStatValues() As Single

    ''' <summary>
    ''' The layout is a length-prefixed string, the rank, 36 bytes of cumulative stats, a count plus
    ''' bin stats, and a count plus Singles. BinaryWriter.Write(String) throws ArgumentNullException
    ''' on Nothing, so sStrategy must be set before this is called.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        Dim n As Int32
        Dim nNumBins As Int32
        Dim nNumStats As Int32

        oBin.Write(sStrategy)
        oBin.Write(nRank)

        tCumulativeStats.ToBinary(oBin)

        ' A Nothing array and an empty one are both written as a bare count of 0, so the reader
        ' cannot tell them apart.
        If Not (atBinStats Is Nothing) Then
            oBin.Write(atBinStats.Length)
            For n = 0 To atBinStats.Length - 1
                atBinStats(n).ToBinary(oBin)
            Next
        Else
            oBin.Write(0)
        End If

        If Not (afBinStatValues Is Nothing) Then
            oBin.Write(afBinStatValues.Length)
            For n = 0 To afBinStatValues.Length - 1
                oBin.Write(afBinStatValues(n))
            Next
        Else
            oBin.Write(0)
        End If

    End Sub

    ''' <summary>
    ''' Reads in the same order ToBinary wrote, nested stats first, so the two methods must change
    ''' together.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As BinaryReader)

        Dim n As Int32
        Dim nNumBins As Int32
        Dim nNumStats As Int32

        sStrategy = oBin.ReadString
        nRank = oBin.ReadInt32

        tCumulativeStats.FromBinary(oBin)

        nNumBins = oBin.ReadInt32
        ' A count of 0 or less skips the ReDim and leaves atBinStats as it was. On a fresh
        ' structure that is Nothing, but a reused value keeps its earlier array.
        If (nNumBins > 0) Then
            ' ReDim to count minus one gives count slots; for example, a count of 3 gives indices
            ' 0 to 2. Each slot is then filled in place, because the elements are structures.
            ReDim atBinStats(nNumBins - 1)
            For n = 0 To nNumBins - 1
                atBinStats(n).FromBinary(oBin)
            Next
        End If

        nNumStats = oBin.ReadInt32
        ' The same rule applies here: a zero count leaves afBinStatValues untouched rather than
        ' clearing it.
        If (nNumStats > 0) Then
            ReDim afBinStatValues(nNumStats - 1)
            For n = 0 To nNumStats - 1
                afBinStatValues(n) = oBin.ReadSingle
            Next
        End If

    End Sub

End Structure

''' <summary>
''' One finder run: a date series, the back-test and forward-test periods, the bins, per-bin max and
''' min values, each strategy's results and a Boolean per plot.
''' </summary>
<Guid("71BC4CED-8B14-4C44-B923-FA669CF13F92")>
Public Structure TypeHotStrategyFinderRunResults

    Public adDate() As Date
    Public dBTStartDate As Date
    Public dBTEndDate As Date
    Public dFTStartDate As Date
    Public dFTEndDate As Date

    Public atBins() As TypeHotStrategyFinderBin
    Public afBinMaxValues() As Single
    Public afBinMinValues() As Single

    Public atResults() As TypeHotStrategyFinderResults

    <MarshalAs(UnmanagedType.Bool)> Public abPlot() As Boolean

#Region "Binary Serialization"

    ''' <summary>
    ''' The layout is a date count plus OA doubles, four fixed period dates, then five counted
    ''' blocks in this order: bins, max values, min values, results and plot flags.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As BinaryWriter)

        Dim n As Int32
        Dim nNumBins As Int32
        Dim nNumStrategies As Int32
        Dim nNumChartPoints As Int32

        If Not (adDate Is Nothing) Then
            oBin.Write(adDate.Length)
            For n = 0 To adDate.Length - 1
                oBin.Write(adDate(n).ToOADate)
            Next
        Else
            oBin.Write(0)
        End If

        ' The four period dates have no count and are always written, between the date series and
        ' the bins.
        oBin.Write(dBTStartDate.ToOADate)
        oBin.Write(dBTEndDate.ToOADate)
        oBin.Write(dFTStartDate.ToOADate)
        oBin.Write(dFTEndDate.ToOADate)

        If Not (atBins Is Nothing) Then
            oBin.Write(atBins.Length)
            For n = 0 To atBins.Length - 1
                atBins(n).ToBinary(oBin)
            Next
        Else
            oBin.Write(0)
        End If

        If Not (afBinMaxValues Is Nothing) Then
            oBin.Write(afBinMaxValues.Length)
            For n = 0 To afBinMaxValues.Length - 1
                oBin.Write(afBinMaxValues(n))
            Next
        Else
            oBin.Write(0)
        End If
        If Not (afBinMinValues Is Nothing) Then
            oBin.Write(afBinMinValues.Length)
            For n = 0 To afBinMinValues.Length - 1
                oBin.Write(afBinMinValues(n))
            Next
        Else
            oBin.Write(0)
        End If

        If Not (atResults Is Nothing) Then
            oBin.Write(atResults.Length)
            For n = 0 To atResults.Length - 1
                atResults(n).ToBinary(oBin)
            Next
        Else
            oBin.Write(0)
        End If

        ' BinaryWriter writes each Boolean as a single byte.
        If Not (abPlot Is Nothing) Then
            oBin.Write(abPlot.Length)
            For n = 0 To abPlot.Length - 1
                oBin.Write(abPlot(n))
            Next
        Else
            oBin.Write(0)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors ToBinary block for block. Each counted block is only reallocated when its count is
    ''' above 0; otherwise the existing array is left as it is.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As BinaryReader)

        Dim n As Int32
        Dim nNumChartPoints As Int32
        Dim nNumBins As Int32
        Dim nNumStrategies As Int32
        Dim nNumPlots As Int32

        nNumChartPoints = oBin.ReadInt32
        If (nNumChartPoints > 0) Then
            ReDim adDate(nNumChartPoints - 1)
            For n = 0 To nNumChartPoints - 1
                adDate(n) = Date.FromOADate(oBin.ReadDouble)
            Next
        End If

        dBTStartDate = Date.FromOADate(oBin.ReadDouble)
        dBTEndDate = Date.FromOADate(oBin.ReadDouble)
        dFTStartDate = Date.FromOADate(oBin.ReadDouble)
        dFTEndDate = Date.FromOADate(oBin.ReadDouble)

        nNumBins = oBin.ReadInt32
        If (nNumBins > 0) Then
            ReDim atBins(nNumBins - 1)
            For n = 0 To nNumBins - 1
                atBins(n).FromBinary(oBin)
            Next
        End If

        ' nNumChartPoints is reused for the max and min counts. Each count is read fresh from the
        ' stream, so the date, max and min arrays may differ in length.
        nNumChartPoints = oBin.ReadInt32
        If (nNumChartPoints > 0) Then
            ReDim afBinMaxValues(nNumChartPoints - 1)
            For n = 0 To nNumChartPoints - 1
                afBinMaxValues(n) = oBin.ReadSingle
            Next
        End If

        nNumChartPoints = oBin.ReadInt32
        If (nNumChartPoints > 0) Then
            ReDim afBinMinValues(nNumChartPoints - 1)
            For n = 0 To nNumChartPoints - 1
                afBinMinValues(n) = oBin.ReadSingle
            Next
        End If

        ' Each result reads its own nested string, stats and arrays, so a mismatch inside one
        ' result shifts every record after it.
        nNumStrategies = oBin.ReadInt32
        If (nNumStrategies > 0) Then
            ReDim atResults(nNumStrategies - 1)
            For n = 0 To nNumStrategies - 1
                atResults(n).FromBinary(oBin)
            Next
        End If

        nNumPlots = oBin.ReadInt32
        If (nNumPlots > 0) Then
            ReDim abPlot(nNumPlots - 1)
            For n = 0 To nNumPlots - 1
                abPlot(n) = oBin.ReadBoolean
            Next
        End If

    End Sub

#End Region
End Structure

''' <summary>
''' A list of named parameters held in parallel arrays indexed by parameter. For each index,
''' abStringType selects whether asValues or afValues holds the value.
''' </summary>
<Guid("520E213A-70A3-4674-90AB-6E49BBF6ADAE")>
Public Structure TypeSimulationParams
    Public nNumParams As Int32
    Public asNames() As String
    Public afValues() As Single 'used when not a string type
    Public asValues() As String 'used when string type
    Public abStringType() As Boolean

    ''' <summary>
    ''' Gives this instance its own arrays through ReDim plus Array.Copy. The elements are Strings,
    ''' Singles and Booleans, so later edits to either side's arrays do not reach the other. A
    ''' Nothing source array leaves this instance's array as it was.
    ''' </summary>
    Public Sub CopyFrom(ByVal tFromParams As TypeSimulationParams)
        If Not tFromParams.asNames Is Nothing Then
            ReDim asNames(tFromParams.asNames.Length - 1)
            Array.Copy(tFromParams.asNames, asNames, tFromParams.asNames.Length)
        End If

        If Not tFromParams.abStringType Is Nothing Then
            ReDim abStringType(tFromParams.abStringType.Length - 1)
            Array.Copy(tFromParams.abStringType, abStringType, tFromParams.abStringType.Length)
        End If

        If Not tFromParams.afValues Is Nothing Then
            ReDim afValues(tFromParams.afValues.Length - 1)
            Array.Copy(tFromParams.afValues, afValues, tFromParams.afValues.Length)
        End If

        If Not tFromParams.asValues Is Nothing Then
            ReDim asValues(tFromParams.asValues.Length - 1)
            Array.Copy(tFromParams.asValues, asValues, tFromParams.asValues.Length)
        End If

        ' nNumParams is copied whatever the arrays held, so it can disagree with the array lengths
        ' if the source did.
        nNumParams = tFromParams.nNumParams
    End Sub


#Region "Binary Serialization"
    ''' <summary>
    ''' For each parameter this writes the name, the flag, then either a string or a Single. For
    ''' example, ("Len", False, 14) and ("Mode", True, "X") give the count 2, then "Len", False,
    ''' 14.0, "Mode", True, "X".
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As BinaryWriter)

        Dim n As Integer
        oWriter.Write(nNumParams)

        ' Only the first nNumParams entries are written, so the name and flag arrays, and
        ' whichever value array each flag selects, must hold at least that many.
        For n = 0 To nNumParams - 1
            oWriter.Write(asNames(n))
            oWriter.Write(abStringType(n))
            If (abStringType(n) = True) Then
                oWriter.Write(asValues(n))
            Else
                oWriter.Write(afValues(n))
            End If
        Next

    End Sub

    ''' <summary>
    ''' All four arrays are rebuilt at nNumParams length. For each index, the value array not chosen
    ''' by the flag keeps its default, either 0 or Nothing.
    ''' </summary>
    Public Sub FromBinary(ByVal oReader As BinaryReader)

        Dim n As Integer

        nNumParams = oReader.ReadInt32

        ' When nNumParams is 0, ReDim to -1 gives empty arrays rather than Nothing, and the loop
        ' below does not run.
        ReDim asNames(nNumParams - 1)
        ReDim abStringType(nNumParams - 1)
        ReDim afValues(nNumParams - 1)
        ReDim asValues(nNumParams - 1)

        For n = 0 To nNumParams - 1
            asNames(n) = oReader.ReadString
            abStringType(n) = oReader.ReadBoolean
            If (abStringType(n) = True) Then
                asValues(n) = oReader.ReadString
            Else
                afValues(n) = oReader.ReadSingle
            End If
        Next

    End Sub
#End Region

End Structure

''' <summary>
''' A sort key: which field to compare and in which direction. atSortOrder in CEquityParameters
''' holds a list of them.
''' </summary>
<Guid("03CED1D2-875C-48F1-A0A0-7DCC675CEFD9")>
Public Structure typePortSimCompareField
    Public nField As enuPortSimCompareField
    Public bAscending As Boolean

    Public Sub New(ByVal nField As enuPortSimCompareField, ByVal bAscending As Boolean)
        Me.nField = nField
        Me.bAscending = bAscending
    End Sub
End Structure

''' <summary>
''' A fixed-capacity stack of tTrendLine, where nIdx is the next free slot and nMax is the capacity.
''' The default structure constructor leaves atStack as Nothing, so the sized constructor must be
''' used.
''' </summary>
Public Structure tTEMPLINEARRAY
    Public nMax As Int32
    Public nIdx As Int32
    Public atStack() As tTrendLine

    Public Sub New(ByVal nMax As Int32)
        Me.nMax = nMax
        nIdx = 0 'set the stack pointer to next available slot
        ' Allocates nMax slots, indices 0 to nMax-1. The push and pop logic lives wherever nIdx is
        ' changed.
        ReDim atStack(nMax - 1)
    End Sub

    ''' <summary>
    ''' Leaves a zero-length array rather than Nothing, so later Length checks do not hit a null.
    ''' </summary>
    Public Sub Destroy()
        nMax = 0
        nIdx = 0
        ReDim atStack(-1)
    End Sub

End Structure

''' <summary>
''' A fixed-capacity stack of Int32, where nSP is the next free slot and nSize is the capacity. As
''' with tTEMPLINEARRAY, the default constructor leaves anStack as Nothing.
''' </summary>
Public Structure tHULL
    Public nSize As Int32
    Public nSP As Int32
    Public anStack() As Int32
    Public nAllocation As Int32

    Public Sub New(ByVal nStackSize As Int32)
        ReDim anStack(nStackSize - 1)
        nSP = 0
        nSize = nStackSize
        nAllocation = 0
    End Sub

    ''' <summary>
    ''' Resets all counters to zero and the stack to a zero-length array.
    ''' </summary>
    Public Sub Destroy()
        ReDim anStack(-1)
        nSP = 0
        nSize = 0
        nAllocation = 0
    End Sub

End Structure

''' <summary>
''' A plain bag of settings for an equity simulation, with no logic of its own. Any rules linking
''' its fields are applied by whichever code reads them.
''' </summary>
<Guid("4557C6FC-4C47-4E79-AB97-7C5871F76602")>
Public Class CEquityParameters
    Public nTestPeriod As enuSimulationPeriod
    ''' <summary>
    ''' Date and DateTime are the same type in Visual Basic, so this field matches the other dates
    ''' despite the different keyword.
    ''' </summary>
    Public dBTStartDate As DateTime
    Public dBTEndDate As Date
    Public dFTEndDate As Date
    Public dStartDate As Date
    Public dEndDate As Date
    Public nWarmupNumBars As Int32
    Public nTradeSource As enuSymbolSource
    Public sAccount As String
    Public sList As String
    Public sSymbol As String
    Public sProfile As String
    Public sStrategy As String
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Int16
    Public nBasePeriodicity As enuPeriodicity
    Public nBaseCompression As Int16
    Public bWorstDrawdown As Boolean
    Public fWorstDrawdown As Single
    Public bWorstTrade As Boolean
    Public fWorstTrade As Single
    Public bProfitFactor As Boolean
    Public fProfitFactor As Single
    Public bReturnDrawdownRatio As Boolean
    Public fReturnDrawdownRatio As Single
    Public nOptimizationGoal As enuOptimizationGoal
    Public bSetOptimizedValuesAsDefaults As Boolean
    Public dblStartingBalance As Double
    Public nLeverageMode As enuLeverageMode
    Public fLeverage As Single
    Public nAllocationMode As enuAllocationMode

    ''' <summary>
    ''' Several limits come as a Boolean plus a value sharing the same stem. Nothing in this class
    ''' ties the two together, so the value is kept even when the flag is False.
    ''' </summary>
    Public bMinPercent As Boolean
    Public fMinPercent As Single

    Public bMaxPercent As Boolean
    Public fMaxPercent As Single

    Public bMinShares As Boolean
    Public nMinShares As Int32

    Public bMaxShares As Boolean
    Public nMaxShares As Int32

    Public bMinAmount As Boolean
    Public dblMinAmount As Double

    Public bMaxAmount As Boolean
    Public dblMaxAmount As Double

    Public bTradeinIncrementsOf As Boolean

    Public nTradeinIncrementsOf As Int32

    Public bAdvisorFilter As Boolean
    Public fAdvisorFilter As Single

    Public bReuseIntradayMoney As Boolean

    Public atSortOrder() As typePortSimCompareField
    Public oCommissions As ICommissions

    Public tProfileAnalyzeSettings As TypeAnalyzeSettings

    Public oTestBoundaryTP As INSTradePeriodPC
    Public oDefaultTP As INSTradePeriodPC

    Public bIntradayRun As Boolean
End Class

''' <summary>
''' One order or position row in the simulation, carrying symbol identity, prices, exchange rates,
''' quantity and per-timestep ranking data.
''' </summary>
<Guid("CAEB3CEA-5348-42CB-BC83-EFFF91E95F6D")>
Public Class CEquityOrder
    Public nTradeID As Integer
    Public sSymbol As String
    Public sBaseSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public nBaseSymbolType As enuSymbolType
    Public oTradeOnSymbolX As CSymbolX
    Public nLegID As Integer
    Public sStrategy As String
    Public nTradeplanOrderIndex As Integer
    Public nADV As Integer
    Public tBTStats As TSTATS
    Public dPriceFactor As Double
    Public dMargin As Double
    Public dDate As Date
    Public dSigDate As Date
    Public dPrevDate As Date
    Public dPriceDate As Date
    Public bLong As Boolean
    Public bNewPosition As Boolean
    Public bExit As Boolean
    Public sCondition As String
    Public nOrderType As IOrder.enuOrderType
    Public fQuantity As Single
    Public fCommissions As Single
    Public fCurrentPrice As Single
    Public fUnderlyerPrice As Single
    Public fMarginPrice As Single
    Public fCurrentExchangeRate As Single
    Public fPreviousPrice As Single
    Public fPreviousExchangeRate As Single
    Public fInvestment As Single
    Public bCash As Boolean
    Public nUniqueStepID As Integer 'varies by timestep
    Public fRankValue As Single 'varies by timestep
    Public sVotedStrategy As String 'varies by timestep
    Public bPendingSignal As Boolean
    Public bPriceNotFound As Boolean

    'Protection Related Code
    Public bUsedForProtection As Boolean 'tells you if this trade is protective put/call
    Public fQuantityForProtection As Single 'quantity for protection. used only if BUsedForProtection = true
    Public dProfit As Double
    ''' <summary>
    ''' Created for each instance, so every order starts with its own empty set. Adding a state that
    ''' is already present has no effect.
    ''' </summary>
    Public colMarketStates As New HashSet(Of String)

    ''' <summary>
    ''' Builds the label from two flags. For example, bLong False with bPendingSignal True gives
    ''' "Forming Short"; both flags True give "Forming Long".
    ''' </summary>
    Public ReadOnly Property SignalDesc As String
        Get
            If bLong Then
                If bPendingSignal Then
                    Return "Forming Long"
                Else
                    Return "Long"
                End If
            Else
                If bPendingSignal Then
                    Return ("Forming Short")
                Else
                    Return "Short"
                End If
            End If
        End Get
    End Property

End Class

''' <summary>
''' The simulation's running state. Only some fields are serialized: dNextDate, nEquityIndex,
''' oStats, nRunDetailIndex and all the protection fields are neither written nor read.
''' </summary>
<Guid("23B63912-6294-41D1-BF8A-2BB3F82E25BC")>
Public Class CEquityRunDetails
    'Current values for each loop through the simulation
    Public dCurrentDate As Date
    Public dPreviousDate As Date
    Public dNextDate As Date
    Public dMargin As Double
    Public dCurrentCash As Double
    Public dCurrentInvested As Double
    Public dCurrentEquity As Double
    Public dCurrentBP As Double
    Public dEquityAtLastOrder As Double
    Public dABSInvested As Double
    Public dAvgProfit As Double
    Public dAvgLoss As Double
    Public dMaximumLoss As Double
    Public dOptimalF As Double
    Public dPercentInvested As Double
    Public nNumOpenPositions As Integer
    Public nNumOpenPositionsLong As Integer
    Public nNumOpenPositionsShort As Integer
    Public nNumPositionsOpened As Integer
    Public nNumPositionsClosed As Integer
    Public nNumWinners As Integer
    Public nNumLosers As Integer
    Public nEquityIndex As Integer
    Public bConstraintsMet As Boolean
    Public tOptimizedParams As TypeSimulationParams

    'LoadFromUIData and used in UI
    Public oStats As CEquityStatistics
    Public nRunDetailIndex As Integer

    'These values must be persisted between the cloud and local reruns
    Public adSimDates() As Date
    Public afEquity() As Single
    Public afOptionHedge() As Single
    Public afPercentInvested() As Single
    Public aoEntryDetails() As CEntryDetails

    'used for protection
    Public colProtectionTradesByTradeId As New SortedList(Of Int32, CEquityOrder())
    Public fLastProtectionLevel As Single 'contains option delta last computed
    Public fLastProtectionSymbolPrice As Single 'contains the underlying price when last computed
    Public dLastCheckedProtection As Date
    Public dLastProtectionExposure As Double 'contains the invested amount that we used in the last protection computation
    Public bProtectionLevelViolated As Boolean
    Public dInvestedExcludingProtection As Double
    Public bDisplayHedgeLevel As Boolean
    Public oAllocationMethodForProtection As CSimulationMethodBase 'protection puts and calls are bought using an allocation method... so we need this to order them

#Region "Binary Serialization"
    ''' <summary>
    ''' The layout is dates and the scalar header, the date count, the entry-detail count, the
    ''' per-date block, the entry records, then the optimized parameters.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        Dim n As Int32
        Dim nNumPorLen As Int32
        Dim nNumEntryDetailsLen As Int32

        oBin.Write(dCurrentDate.ToOADate)
        oBin.Write(dPreviousDate.ToOADate)
        oBin.Write(dMargin)
        oBin.Write(dCurrentCash)
        oBin.Write(dCurrentInvested)
        oBin.Write(dCurrentEquity)
        oBin.Write(dCurrentBP)
        oBin.Write(dEquityAtLastOrder)
        oBin.Write(dABSInvested)
        oBin.Write(dAvgProfit)
        oBin.Write(dAvgLoss)
        oBin.Write(dMaximumLoss)
        oBin.Write(dOptimalF)
        oBin.Write(dPercentInvested)

        oBin.Write(nNumOpenPositions)
        oBin.Write(nNumOpenPositionsLong)
        oBin.Write(nNumOpenPositionsShort)
        oBin.Write(nNumPositionsOpened)
        oBin.Write(nNumPositionsClosed)
        oBin.Write(nNumWinners)
        oBin.Write(nNumLosers)
        oBin.Write(bConstraintsMet)

        ' The count stays 0 when adSimDates is Nothing or empty, so no per-date block is written.
        If Not (adSimDates Is Nothing) AndAlso adSimDates.Length > 0 Then
            nNumPorLen = adSimDates.Length
        End If
        oBin.Write(nNumPorLen)

        ' A run's log is pre-sized and trimmed only at its end, so slots left Nothing are
        ' neither counted nor written.
        If Not (aoEntryDetails Is Nothing) Then
            For n = 0 To aoEntryDetails.Length - 1
                If Not (aoEntryDetails(n) Is Nothing) Then nNumEntryDetailsLen += 1
            Next
        End If
        ' The entry-detail count comes right after the date count; its CEntryDetails records
        ' follow the date block and come before the parameters.
        oBin.Write(nNumEntryDetailsLen)

        ' Each date writes 8+4+4+4 = 20 bytes. afEquity, afPercentInvested and afOptionHedge must
        ' be at least as long as adSimDates, since they share its index.
        For n = 0 To nNumPorLen - 1
            oBin.Write(adSimDates(n).ToOADate)
            oBin.Write(afEquity(n))
            oBin.Write(afPercentInvested(n))
            oBin.Write(afOptionHedge(n))
        Next

        ' Nothing slots are skipped, so the stored list is compacted. For example, [A, Nothing, B]
        ' writes a count of 2 and reads back as [A, B], with B's index shifted.
        If nNumEntryDetailsLen > 0 Then
            For n = 0 To aoEntryDetails.Length - 1
                If Not (aoEntryDetails(n) Is Nothing) Then aoEntryDetails(n).ToBinary(oBin)
            Next
        End If

        ' A default tOptimizedParams has nNumParams of 0 and writes just a single zero count.
        tOptimizedParams.ToBinary(oBin)

    End Sub

    ''' <summary>
    ''' Reads back in ToBinary's order. Both counts are read before either block because that is
    ''' where ToBinary placed them.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As BinaryReader)
        Dim n As Int32
        Dim nNumPorLen As Int32
        Dim nNumEntryDetailLen As Int32

        dCurrentDate = Date.FromOADate(oBin.ReadDouble)
        dPreviousDate = Date.FromOADate(oBin.ReadDouble)
        dMargin = oBin.ReadDouble
        dCurrentCash = oBin.ReadDouble
        dCurrentInvested = oBin.ReadDouble
        dCurrentEquity = oBin.ReadDouble
        dCurrentBP = oBin.ReadDouble
        dEquityAtLastOrder = oBin.ReadDouble
        dABSInvested = oBin.ReadDouble
        dAvgProfit = oBin.ReadDouble
        dAvgLoss = oBin.ReadDouble
        dMaximumLoss = oBin.ReadDouble
        dOptimalF = oBin.ReadDouble
        dPercentInvested = oBin.ReadDouble
        nNumOpenPositions = oBin.ReadInt32
        nNumOpenPositionsLong = oBin.ReadInt32
        nNumOpenPositionsShort = oBin.ReadInt32
        nNumPositionsOpened = oBin.ReadInt32
        nNumPositionsClosed = oBin.ReadInt32
        nNumWinners = oBin.ReadInt32
        nNumLosers = oBin.ReadInt32
        bConstraintsMet = oBin.ReadBoolean

        nNumPorLen = oBin.ReadInt32
        nNumEntryDetailLen = oBin.ReadInt32

        ' A count of 0 gives four empty arrays, so after a load these fields are never Nothing.
        ReDim adSimDates(nNumPorLen - 1)
        ReDim afEquity(nNumPorLen - 1)
        ReDim afPercentInvested(nNumPorLen - 1)
        ReDim afOptionHedge(nNumPorLen - 1)
        For n = 0 To nNumPorLen - 1
            adSimDates(n) = Date.FromOADate(oBin.ReadDouble)
            afEquity(n) = oBin.ReadSingle
            afPercentInvested(n) = oBin.ReadSingle
            afOptionHedge(n) = oBin.ReadSingle
        Next

        ' Each entry gets a new CEntryDetails, which then reads its own fields from the stream.
        ReDim aoEntryDetails(nNumEntryDetailLen - 1)
        For n = 0 To nNumEntryDetailLen - 1
            aoEntryDetails(n) = New CEntryDetails
            aoEntryDetails(n).FromBinary(oBin)
        Next

        tOptimizedParams.FromBinary(oBin)

    End Sub
#End Region
End Class

''' <summary>
''' Summary figures for one simulation run, plus the parameters it used.
''' </summary>
<Guid("7DCBF13A-F042-44F5-8777-90B7FB472915")>
Public Class CEquityStatistics
    Public dRunDate As Date

    Public sMethodName As String
    Public nPositionUnits As enuPositionUnit 'dollars or shares use for position sizing
    Public dblMaxSizeDollar As Double
    Public dblMaxSizeShares As Double
    Public dblMinSizeDollar As Double
    Public dblMinSizeShares As Double
    Public dblAvgSizeDollar As Double
    Public dblAvgSizeShares As Double
    Public dblStartingEquity As Double
    Public dblEndingEquity As Double
    Public dblEquityHigh As Double
    Public dblEquityLow As Double
    ''' <summary>
    ''' dblEndingCash is not part of the binary layout, so it keeps its value across a
    ''' ToBinary/FromBinary round trip.
    ''' </summary>
    Public dblEndingCash As Double
    Public dblNetProfit As Double
    Public fROI As Single
    Public nNumberOfTrades As Int32
    Public dblHR As Double
    Public fAvgDaysInTrade As Single
    Public dblLargestWin As Double
    Public fLargestWinPercent As Single
    Public dblAvgWinDollar As Double
    Public dblAvgWinPercent As Double
    Public nMaxConsecutiveWins As Int32
    Public dblLargestLoss As Double
    Public fLargestLossPercent As Single
    Public dblAveLossDollar As Double
    Public dblAvgLossPercent As Double
    Public nMaxConsecutiveLosses As Int32
    Public fWinLossRatio As Single
    Public dblAvgGainDollar As Double
    Public fAvgGainPercent As Single
    Public fGainStandardDeviation As Single
    Public dblMaxDrawDownDollar As Double
    Public fMaxDrawDownPercent As Single
    Public fAvgMonthlyDrawdownPercent As Single
    Public fAvgQuarterlyDrawdownPercent As Single
    Public fAvgYearlyDrawdownPercent As Single
    Public fProfitFactor As Single
    Public fReturnDrawDownRatio As Single
    Public fSharpeRatioModified As Single
    Public fLargestLossOnEquity As Single
    Public fAvgInvestedPercent As Single
    Public fAvgYealryROI As Single
    Public dMaxDrawDownDate As Date
    Public fCalmarRatio As Single

    Public tOptimizedParams As TypeSimulationParams

    ''' <summary>
    ''' The return series and its labels are not serialized either.
    ''' </summary>
    Public afReturn() As Single
    Public asReturnLabel() As String
    Public nNumReturn As Int32


#Region "Binary Serialization"

    ''' <summary>
    ''' The write order follows the field list except that fGainStandardDeviation is written after
    ''' fAvgInvestedPercent. FromBinary reads it in that same place, and sMethodName must not be
    ''' Nothing.
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As BinaryWriter)
        oWriter.Write(dRunDate.ToOADate)
        oWriter.Write(sMethodName)

        ' The enum travels as an Int32, and FromBinary converts it back with CType; changing the
        ' enum's underlying values would change what old streams mean.
        oWriter.Write(CInt(nPositionUnits))
        oWriter.Write(dblMaxSizeDollar)
        oWriter.Write(dblMaxSizeShares)
        oWriter.Write(dblMinSizeDollar)
        oWriter.Write(dblMinSizeShares)
        oWriter.Write(dblAvgSizeDollar)
        oWriter.Write(dblAvgSizeShares)
        oWriter.Write(dblStartingEquity)
        oWriter.Write(dblEndingEquity)
        oWriter.Write(dblEquityHigh)
        oWriter.Write(dblEquityLow)
        oWriter.Write(dblNetProfit)
        oWriter.Write(fROI)
        oWriter.Write(nNumberOfTrades)
        oWriter.Write(dblHR)
        oWriter.Write(fAvgDaysInTrade)
        oWriter.Write(dblLargestWin)
        oWriter.Write(fLargestWinPercent)
        oWriter.Write(dblAvgWinDollar)
        oWriter.Write(dblAvgWinPercent)
        oWriter.Write(nMaxConsecutiveWins)
        oWriter.Write(dblLargestLoss)
        oWriter.Write(fLargestLossPercent)
        oWriter.Write(dblAveLossDollar)
        oWriter.Write(dblAvgLossPercent)
        oWriter.Write(nMaxConsecutiveLosses)
        oWriter.Write(fWinLossRatio)
        oWriter.Write(dblAvgGainDollar)
        oWriter.Write(fAvgGainPercent)
        oWriter.Write(dblMaxDrawDownDollar)
        oWriter.Write(fMaxDrawDownPercent)
        oWriter.Write(fAvgMonthlyDrawdownPercent)
        oWriter.Write(fAvgQuarterlyDrawdownPercent)
        oWriter.Write(fAvgYearlyDrawdownPercent)
        oWriter.Write(fProfitFactor)
        oWriter.Write(fReturnDrawDownRatio)
        oWriter.Write(fSharpeRatioModified)
        oWriter.Write(fLargestLossOnEquity)
        oWriter.Write(fAvgInvestedPercent)
        oWriter.Write(fGainStandardDeviation)
        oWriter.Write(fAvgYealryROI)
        oWriter.Write(dMaxDrawDownDate.ToOADate)
        oWriter.Write(fCalmarRatio)

        tOptimizedParams.ToBinary(oWriter)

    End Sub

    ''' <summary>
    ''' Reads field by field in exactly ToBinary's order, then the nested parameter list last.
    ''' </summary>
    Public Sub FromBinary(ByVal oReader As BinaryReader)

        dRunDate = Date.FromOADate(oReader.ReadDouble)
        sMethodName = oReader.ReadString

        nPositionUnits = CType(oReader.ReadInt32, enuPositionUnit)
        dblMaxSizeDollar = oReader.ReadDouble
        dblMaxSizeShares = oReader.ReadDouble
        dblMinSizeDollar = oReader.ReadDouble
        dblMinSizeShares = oReader.ReadDouble
        dblAvgSizeDollar = oReader.ReadDouble
        dblAvgSizeShares = oReader.ReadDouble
        dblStartingEquity = oReader.ReadDouble
        dblEndingEquity = oReader.ReadDouble
        dblEquityHigh = oReader.ReadDouble
        dblEquityLow = oReader.ReadDouble
        dblNetProfit = oReader.ReadDouble
        fROI = oReader.ReadSingle
        nNumberOfTrades = oReader.ReadInt32
        dblHR = oReader.ReadDouble
        fAvgDaysInTrade = oReader.ReadSingle
        dblLargestWin = oReader.ReadDouble
        fLargestWinPercent = oReader.ReadSingle
        dblAvgWinDollar = oReader.ReadDouble
        dblAvgWinPercent = oReader.ReadDouble
        nMaxConsecutiveWins = oReader.ReadInt32
        dblLargestLoss = oReader.ReadDouble
        fLargestLossPercent = oReader.ReadSingle
        dblAveLossDollar = oReader.ReadDouble
        dblAvgLossPercent = oReader.ReadDouble
        nMaxConsecutiveLosses = oReader.ReadInt32
        fWinLossRatio = oReader.ReadSingle
        dblAvgGainDollar = oReader.ReadDouble
        fAvgGainPercent = oReader.ReadSingle
        dblMaxDrawDownDollar = oReader.ReadDouble
        fMaxDrawDownPercent = oReader.ReadSingle
        fAvgMonthlyDrawdownPercent = oReader.ReadSingle
        fAvgQuarterlyDrawdownPercent = oReader.ReadSingle
        fAvgYearlyDrawdownPercent = oReader.ReadSingle
        fProfitFactor = oReader.ReadSingle
        fReturnDrawDownRatio = oReader.ReadSingle
        fSharpeRatioModified = oReader.ReadSingle
        fLargestLossOnEquity = oReader.ReadSingle
        fAvgInvestedPercent = oReader.ReadSingle
        fGainStandardDeviation = oReader.ReadSingle
        fAvgYealryROI = oReader.ReadSingle
        dMaxDrawDownDate = Date.FromOADate(oReader.ReadDouble)
        fCalmarRatio = oReader.ReadSingle

        ' This must stay last because ToBinary writes the parameters after every scalar field.
        tOptimizedParams.FromBinary(oReader)

    End Sub

#End Region

End Class
