' Defines gap-trading building blocks on the CallaRo base classes: two entry strategies, a
' profit-target stop and two indicators. All of them rest on the PrevClose and DailyOpen helpers
' in modGapTraderUtils. A gap here is the distance between a session's open, found by DailyOpen,
' and the prior session's close, found by PrevClose. Both helpers return 0 when no record is
' found, and several callers test PrevClose for 0 to skip records with no prior session. Each
' class hands its line names, colours and parameter arrays to the base initializers in its
' constructor. The other methods read the settings back through the inherited mafParamValue,
' manLineColor, manLineWidth and manLineStyle arrays.
Imports System.Math
Imports CallaRo

'********************************************************************************
'Gap Open System
'********************************************************************************
Public Class CSystemOpenGap
    Inherits CSystemBase

    ''' <summary>
    ''' Registers one line and the single integer parameter CutTimeMinutes (default 25, range 0 to
    ''' 300), which CreateSignals reads back as mafParamValue(0).
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Basic Strategy information
        Dim sDescription = "Gap Open."
        Dim asLineNames() = {"Gap Open"}
        Dim acolDefaultColor() = {Drawing.Color.Blue}

        'Plotting methods
        Dim aenuLineStyle(0) As enuLineStyle
        Dim anLineWidth() As Short = {1}

        'Parameters
        Dim asParamNames() = {"CutTimeMinutes"}
        Dim aenuParamTypes() = {enuParamType.Integer}
        Dim afParamDefaults() As Single = {25}
        Dim afParamMin() As Single = {0}
        Dim afParamMax() As Single = {300}
        Dim afParamIncrement() As Single = {300}
        Dim afOptMin() As Single = {0}
        Dim afOptMax() As Single = {300}
        Dim afOptStep() As Single = {1}

        'parameter array definitions
        Dim abOptimize(0) As Boolean
        Dim abAllowMultiples(0) As Boolean

        'Now call base class to set the variables we have defined
        MyBase.InitializeSystem(enuSystemClass.Strategy)
        MyBase.InitializeDescription("Gap Open", "GAP-OPEN", sDescription)
        MyBase.InitializeDisplaySettings(asLineNames.Length, asLineNames, acolDefaultColor, aenuLineStyle, Nothing)
        MyBase.InitializeParameters(asParamNames.Length, asParamNames, aenuParamTypes, afParamDefaults)
        MyBase.InitializeParameterDisplaySettings(afParamMin, afParamMax, abAllowMultiples)
        MyBase.InitializeOptimization(afOptMin, afOptMax, afOptStep, abOptimize)

    End Sub

    ''' <summary>
    ''' One bar of warm-up covers the prior record that PrevClose reads on daily data.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return 1

    End Function

    ''' <summary>
    ''' Adds at most one entry signal per bar from nStartRec + 1 through nEndRec, trading against
    ''' the day's gap: a short inside an up gap, a buy inside a down gap.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim i As Integer
        Dim afClose() As Single
        Dim afOpen() As Single
        Dim afAfterOpen() As Single
        Dim nCutTime As Integer

        afClose = oDP.ArrClose
        afOpen = oDP.ArrOpen

        ' The Single parameter is converted implicitly to Integer, so a fractional value becomes a
        ' whole number of minutes.
        nCutTime = mafParamValue(0) ' minutes

        ' AfterSessionOpen gets the data, 0 and the cut time, and the loop below signals only on
        ' records where its result is exactly 0.
        afAfterOpen = AfterSessionOpen(oDP, 0, nCutTime)

        ' Record nStartRec never signals. When nStartRec is 0, starting at 1 keeps the daily path
        ' of PrevClose, which reads record i - 1, from asking for a record before the first.
        For i = nStartRec + 1 To nEndRec

            ' Short a down bar on a day that opened above the prior close, and buy an up bar
            ' on a day that opened below it. PrevClose and DailyOpen return 0 when no record
            ' is found, so a bar with no prior close gives no short signal.
            ' And does not short-circuit, so both daily lookups run on every bar.
            If afClose(i) < afOpen(i) And DailyOpen(oDP, i) > PrevClose(oDP, i) And PrevClose(oDP, i) <> 0 And afAfterOpen(i) = 0.0F Then
                ' Example: prior close 100 and daily open 102. A bar that opens at 101.5 and
                ' closes at 101 is down inside an up gap, so a short entry is added.
                oSignals.AddSignal(enuSignals.SellShortOpen, i)
            ElseIf afClose(i) > afOpen(i) And DailyOpen(oDP, i) < PrevClose(oDP, i) And afAfterOpen(i) = 0.0F Then
                ' Example: prior close 100 and daily open 97, with a bar that opens at 97.5 and
                ' closes at 98, gives a buy. With positive prices a PrevClose of 0 also blocks
                ' this branch, since the daily open would have to be below 0.
                oSignals.AddSignal(enuSignals.BuyOpen, i)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Left empty, so this strategy draws nothing on the plot.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
    End Sub

End Class

'********************************************************************************
'Gap Range System
'********************************************************************************
Public Class CSystemGapRange
    Inherits CSystemBase

    ''' <summary>
    ''' Registers the lower and upper opening-range lines, in that order. Also registers the integer
    ''' parameters After_Hour (1 to 12, default 1) and After_Min (0 to 59, default 0), which
    ''' RunSignals passes to both range indicators.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Basic Strategy information
        Dim sDescription = "Gap Range System"
        Dim asLineNames() = {"Open Range Lower", "Open Range Upper"}
        Dim acolDefaultColor() = {Drawing.Color.Red, Drawing.Color.Green}

        'Plotting methods
        Dim aenuLineStyle(1) As enuLineStyle
        Dim anLineWidth() As Short = {1, 1}

        'Parameters
        Dim asParamNames() = {"After_Hour", "After_Min"}
        Dim aenuParamTypes() = {enuParamType.Integer, enuParamType.Integer}
        Dim afParamDefaults() As Single = {1, 0}
        Dim afParamMin() As Single = {1, 0}
        Dim afParamMax() As Single = {12, 59}
        Dim afParamIncrement() As Single = {1, 0}
        Dim afOptMin() As Single = {1, 0}
        Dim afOptMax() As Single = {12, 59}
        Dim afOptStep() As Single = {1, 1}

        'parameter array definitions
        Dim abOptimize(1) As Boolean
        Dim abAllowMultiples(1) As Boolean

        'Now call base class to set the variables we have defined
        MyBase.InitializeSystem(enuSystemClass.Strategy)
        MyBase.InitializeDescription("Gap Range", "GAP-RNG", sDescription)
        MyBase.InitializeDisplaySettings(asLineNames.Length, asLineNames, acolDefaultColor, aenuLineStyle, anLineWidth)
        MyBase.InitializeParameters(asParamNames.Length, asParamNames, aenuParamTypes, afParamDefaults)
        MyBase.InitializeParameterDisplaySettings(afParamMin, afParamMax, abAllowMultiples)
        MyBase.InitializeOptimization(afOptMin, afOptMax, afOptStep, abOptimize)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return 1

    End Function

    ''' <summary>
    ''' Signal pass: runs RunSignals over the requested window with plotting off.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, False, Nothing)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

        ' Plot pass covers every record with plotting on. The same signal loop runs here too, so
        ' oSignals also receives entries for the whole series.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, True, oPlot)

    End Sub

    ''' <summary>
    ''' Builds the upper and lower opening-range arrays through the two CIndicatorOpenRange classes,
    ''' drawing them when bPlot is set. Then adds a buy when a bar crosses up through the upper line
    ''' and a short when a bar crosses down through the lower line.
    ''' </summary>
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal bPlot As Boolean, ByVal oPlot As CSystemPlotBase)
        Dim i As Integer
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim afRangeUpper() As Single = Nothing
        Dim afRangeLower() As Single = Nothing

        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        ' The record count is nEndRec - nStartRec + 1, so a window of 10 through 19 passes 10. The
        ' upper range uses line settings index 1, matching "Open Range Upper" being second in
        ' asLineNames. If either indicator fails, the sub returns before the loop and no signals
        ' are added.
        If Not CIndicatorOpenRangeUpper.indOpenRangeUpper(oDP, nStartRec, (nEndRec - nStartRec + 1), afClose, afHigh, mafParamValue(0), mafParamValue(1), bPlot, oPlot, manLineColor(1), manLineWidth(1), manLineStyle(1), afRangeUpper) Then
            Exit Sub
        End If

        If Not CIndicatorOpenRangeLower.indOpenRangeLower(oDP, nStartRec, (nEndRec - nStartRec + 1), afClose, afLow, mafParamValue(0), mafParamValue(1), bPlot, oPlot, manLineColor(0), manLineWidth(0), manLineStyle(0), afRangeLower) Then
            Exit Sub
        End If

        For i = nStartRec To nEndRec
            ' A low below and a close above the upper line mean the bar traded through it and
            ' finished above. Upper 50, low 49.8 and close 50.3 give a buy; a bar whose low stayed
            ' above 50 does not.
            If (afClose(i) > afRangeUpper(i)) And (afLow(i) < afRangeUpper(i)) Then
                oSignals.AddSignal(enuSignals.BuyOpen, i)
            ElseIf afClose(i) < afRangeLower(i) And (afHigh(i) > afRangeLower(i)) Then
                oSignals.AddSignal(enuSignals.SellShortOpen, i)
            End If
        Next i
    End Sub

End Class

'********************************************************************************
'Gap Fill Target
'********************************************************************************
Public Class CStopGapFillTarget
    Inherits CStopBase


    ''' <summary>
    ''' Registers one target line and the "Partial Percentage" parameter (default 100, range 1 to
    ''' 200), which GetStop uses to place the target between the prior close and the daily open.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Basic Stop information
        Dim sDescription As String = TL("Gap Fill Target.")
        Dim asLineNames As String() = {"Gap Fill Target"}
        Dim acolDefaultColor As System.Drawing.Color() = {Drawing.Color.Red}

        ' Plotting methods
        Dim anLineWidth As Short() = {1}
        Dim aenuLineStyle(0) As enuLineStyle

        ' Parameters
        Dim asParamNames As String() = {"Partial Percentage"}
        Dim aenuParamTypes(0) As enuParamType
        Dim afParamDefaults As Single() = {100}
        Dim afParamMin As Single() = {1}
        Dim afParamMax As Single() = {200}
        Dim afParamIncrement As Single() = {1}
        Dim abAllowMultiples(0) As Boolean

        ' Optimization Parameters
        Dim afOptMin As Single() = {1}
        Dim afOptMax As Single() = {200}
        Dim afOptStep As Single() = {1}
        Dim abOptimize(0) As Boolean

        ' Now call initializations from base class with the variables we have defined
        MyBase.InitializeStop(False, True, enuPriceUnit.EntryUnitsFixed, False, True, False, INorriVo.enuEntryCalcOptions.EntryPrice, False)
        MyBase.InitializeDescription("Gaps Fill Target", "Gaps Fill Target", sDescription, "GT")
        MyBase.InitializeDisplaySettings(asLineNames.Length, asLineNames, acolDefaultColor, aenuLineStyle, anLineWidth)
        MyBase.InitializeParameters(asParamNames.Length, asParamNames, aenuParamTypes, afParamDefaults)
        MyBase.InitializeParameterDisplaySettings(afParamMin, afParamMax, abAllowMultiples)
        MyBase.InitializeOptimization(afOptMin, afOptMax, afOptStep, abOptimize)

    End Sub

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)

        ' Forwards every argument unchanged to the public CalculateExitEx.
        CalculateExitEx(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, tExitInfo)

    End Sub

    ''' <summary>
    ''' Empty, so the target level is not drawn.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

    End Sub

    Public Overrides ReadOnly Property Summary As String
        Get
            Return "Gap Fill Target"
        End Get
    End Property

    ''' <summary>
    ''' Sets a fixed profit target from the gap at the entry record. It then scans from the entry
    ''' bar up to the incoming tExitInfo.nExitBar and moves nExitBar to the first bar whose price
    ''' reaches the target. Every early return comes before any write, so tExitInfo is left as it
    ''' arrived.
    ''' </summary>
    Public Sub CalculateExitEx(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INorriVo.TypeExitInfo)
        Dim i As Integer

        ' Record 0 has no earlier bar for PrevClose or for the lEntryRec - 1 reads below, so no
        ' target is set for it.
        If lEntryRec <= 0 Then
            Exit Sub
        End If

        If mafParamValue(0) <= 0 Then ' no stop!
            Exit Sub ' tExitInfo.fCurrentProfitLevel will be "0", i.e. no stop
        End If

        ' PrevClose returns 0 where no prior session close is found: no gap, so no target.
        If PrevClose(oDP, lEntryRec) = 0 Then
            Exit Sub
        End If

        Select Case mnEntryCalcOption
            Case INorriVo.enuEntryCalcOptions.EntryPrice
            Case INorriVo.enuEntryCalcOptions.EntryOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INorriVo.enuEntryCalcOptions.PriorClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INorriVo.enuEntryCalcOptions.EntryBar
                If bLong Then
                    fEntryValue = oDP.High(lEntryRec - 1)
                Else
                    fEntryValue = oDP.Low(lEntryRec - 1)
                End If
            Case Else

        End Select

        ' From here on the target is active. It is fixed at the entry, so the next level equals
        ' the current one.
        tExitInfo.bActive = True
        tExitInfo.fCurrentProfitLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue)

        tExitInfo.fNextProfitLevel = tExitInfo.fCurrentProfitLevel

        ' look for exit
        Dim nExitBar As Integer
        Dim afLongPrice() As Single
        Dim afShortPrice() As Single

        ' The caller's nExitBar is the last bar scanned. It is overwritten only when the target is
        ' reached earlier; otherwise it stays as passed in.
        nExitBar = tExitInfo.nExitBar

        ' With bCloseThruStop only a close at or beyond the target counts. Otherwise a long exits
        ' on a bar high and a short on a bar low touching it.
        If bCloseThruStop Then
            afLongPrice = oDP.ArrClose
            afShortPrice = oDP.ArrClose
        Else
            afLongPrice = oDP.ArrHigh
            afShortPrice = oDP.ArrLow
        End If

        ' Check for exits
        If bLong Then

            ' Check for long exit
            For i = lEntryRec To nExitBar

                ' The scan starts at the entry bar itself, so the target can fill on the day of
                ' entry. Example: prior close 100, daily open 96 and 100 percent give a target of
                ' 100, and a long whose bar high reaches 100.2 exits on that bar.
                If afLongPrice(i) >= (tExitInfo.fCurrentProfitLevel) Then
                    ' We got a long exit!
                    tExitInfo.nExitBar = i
                    tExitInfo.nSigExit = enuStops.ProfitTarget
                    Exit For
                End If

            Next i

        Else

            ' Check for short exit
            For i = lEntryRec To nExitBar

                ' A short target sits below an up gap: prior close 50, daily open 52 and 100
                ' percent give 50, which a low of 49.9 meets.
                If afShortPrice(i) <= tExitInfo.fCurrentProfitLevel Then
                    ' We got a short exit!
                    tExitInfo.nExitBar = i
                    tExitInfo.nSigExit = enuStops.ProfitTarget
                    Exit For
                End If

            Next i

        End If

    End Sub

    ''' <summary>
    ''' Blends the two ends of the gap by the percentage p: p percent of the prior close plus (100 -
    ''' p) percent of the daily open. With prior close 100 and daily open 104, p = 100 gives 100, p
    ''' = 50 gives 102, and p = 200 gives 200 - 104 = 96, beyond the prior close.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single) As Single

        Return (mafParamValue(0) * PrevClose(oDP, lEntryRec)) / 100.0F + ((100.0F - mafParamValue(0)) * DailyOpen(oDP, lEntryRec)) / 100.0F

    End Function

End Class

'********************************************************************************
'Gap Distance
'********************************************************************************
Public Class CIndicatorGapDistance
    Inherits CIndicatorBase

    ''' <summary>
    ''' Registers a single line and no parameters, so there is nothing to set or optimise.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Basic Strategy information
        Dim sDescription = "Gap Distance"
        Dim asLineNames() = {"Gap Distance"}
        Dim acolDefaultColor() = {Drawing.Color.Blue}

        'Plotting methods
        Dim aenuLineStyle(0) As enuLineStyle
        Dim anLineWidth() As Short = {1, 1}

        'Parameters
        Dim asParamNames() As String = {}
        Dim aenuParamTypes() As enuParamType = {}
        Dim afParamDefaults() As Single = {}
        Dim afParamMin() As Single = {}
        Dim afParamMax() As Single = {}
        Dim afParamIncrement() As Single = {}
        Dim afOptMin() As Single = {}
        Dim afOptMax() As Single = {}
        Dim afOptStep() As Single = {}

        'parameter array definitions
        Dim abOptimize() As Boolean = {}
        Dim abAllowMultiples() As Boolean = {}

        'Now call base class to set the variables we have defined
        MyBase.InitializeIndicator(enuIndicatorType.Spacing)
        MyBase.InitializeDescription("Gap Distance", "GAP-DIST", sDescription)
        MyBase.InitializeDisplaySettings(asLineNames.Length, asLineNames, acolDefaultColor, aenuLineStyle, anLineWidth)
        MyBase.InitializeParameters(asParamNames.Length, asParamNames, aenuParamTypes, afParamDefaults)
        MyBase.InitializeParameterDisplaySettings(afParamMin, afParamMax, abAllowMultiples)
        MyBase.InitializeOptimization(afOptMin, afOptMax, afOptStep, abOptimize)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        Return 1

    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Return MyBase.ValidParameters(sErrorDescription)

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afGapDist() As Single = Nothing

        ' Computes over all records from 0, so the array length equals NumRec.
        If Not indGapDistance(oDP, 0, (oDP.NumRec), oDP.ArrClose, afGapDist) Then
            Exit Sub
        End If

        ' The same array serves as the plotted line and as both trailing PlotFullIndicator
        ' arguments.
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afGapDist, manLineColor(0), manLineStyle(0), manLineWidth(0), afGapDist, afGapDist)

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim afGapDist() As Single = Nothing

        If Not indGapDistance(oDP, 0, oDP.NumRec, oDP.ArrClose, afGapDist) Then
            Return False
        End If

        ' Long and short filters share one array, hence bSeperateArrays is False.
        afLongIndicator = afGapDist
        afShortIndicator = afGapDist
        bSeperateArrays = False

        Return True

    End Function


    ''' <summary>
    ''' Fills afGapDist with each bar's close minus the prior session close, for indices nStartRec
    ''' through nStartRec + nNumRec - 1. Returns False, leaving afGapDist unchanged, when afClose is
    ''' Nothing or too short to cover that range.
    ''' </summary>
    Private Function indGapDistance(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afClose() As Single, ByRef afGapDist() As Single) As Boolean
        Dim i As Integer

        If afClose Is Nothing Then
            Return False
        End If

        If afClose.Length < nStartRec + nNumRec Then
            Return False
        End If

        ' ReDim without Preserve gives a fresh zeroed array. Indices before nStartRec, the first
        ' bar and bars with no prior close therefore all read 0.
        ReDim afGapDist(nStartRec + nNumRec - 1)

        afGapDist(nStartRec) = 0

        'Calculate GapDistance
        For i = nStartRec + 1 To nStartRec + nNumRec - 1
            ' Prior close 100 and close 103 give 3. Where PrevClose returns 0 the bar is
            ' left at 0.
            If PrevClose(oDP, i) <> 0 Then afGapDist(i) = afClose(i) - PrevClose(oDP, i)
        Next

        Return True

    End Function

End Class

'********************************************************************************
'Gap Trader Utils
'********************************************************************************
Module modGapTraderUtils

    ''' <summary>
    ''' Returns the close of the session before the one holding record nRec. Returns 0 when nRec is
    ''' out of range or no matching record exists.
    ''' </summary>
    Function PrevClose(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Single
        Dim dTrade As Date
        Dim nTradeRec As Integer

        If nRec < 0 OrElse nRec >= oDP.NumRec Then
            Return 0
        End If

        ' On daily bars the prior session is the previous record. Record 0 has none, so the
        ' callers in this code begin at record 1 or later.
        If oDP.Periodicity = enuPeriodicity.Daily Then
            Return oDP.Close(nRec - 1)
        End If

        ' For other periodicities, asks the daily trade period for the trade date before the bar's
        ' date, turns it into a close date, and looks up the record carrying that date.
        dTrade = oDP.TradePeriod(enuPeriodicity.Daily, 1).MakeCloseDate(oDP.TradePeriod(enuPeriodicity.Daily, 1).PrevTradeDate(oDP.Date(nRec)))

        nTradeRec = oDP.FindRecordByDate(dTrade)

        ' A negative or too-large index means no record matched, which is reported as 0.
        If nTradeRec < 0 OrElse nTradeRec >= oDP.NumRec Then
            Return 0
        Else
            Return oDP.Close(nTradeRec)
        End If

    End Function

    ''' <summary>
    ''' Returns the open of the session holding record nRec. On daily bars that is the record's own
    ''' open; otherwise it is the open of the record found for the bar's trade date. Returns 0 when
    ''' nRec is out of range or no record matches.
    ''' </summary>
    Function DailyOpen(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Single
        Dim dTrade As Date
        Dim nTradeRec As Integer

        If nRec < 0 OrElse nRec >= oDP.NumRec Then
            Return 0
        End If

        If oDP.Periodicity = enuPeriodicity.Daily Then
            Return oDP.Open(nRec)
        End If

        dTrade = oDP.TradePeriod(enuPeriodicity.Daily, 1).MakeTradeDate(oDP.Date(nRec))

        nTradeRec = oDP.FindRecordByDate(dTrade)

        If nTradeRec < 0 OrElse nTradeRec >= oDP.NumRec Then
            Return 0
        Else
            Return oDP.Open(nTradeRec)
        End If

    End Function

End Module

'********************************************************************************
'Gap Size
'********************************************************************************
Public Class CIndicatorGapSize
    Inherits CIndicatorBase

    ''' <summary>
    ''' Registers one line and no parameters.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Basic Strategy information
        Dim sDescription = "Gap Size"
        Dim asLineNames() = {"Gap Size"}
        Dim acolDefaultColor() = {Drawing.Color.Blue}

        'Plotting methods
        Dim aenuLineStyle(0) As enuLineStyle
        Dim anLineWidth() As Short = {1}

        'Parameters
        Dim asParamNames() As String = {}
        Dim aenuParamTypes() As enuParamType = {}
        Dim afParamDefaults() As Single = {}
        Dim afParamMin() As Single = {}
        Dim afParamMax() As Single = {}
        Dim afParamIncrement() As Single = {}
        Dim afOptMin() As Single = {}
        Dim afOptMax() As Single = {}
        Dim afOptStep() As Single = {}

        'parameter array definitions
        Dim abOptimize() As Boolean = {}
        Dim abAllowMultiples() As Boolean = {}

        'Now call base class to set the variables we have defined
        InitializeIndicator(enuIndicatorType.Spacing)
        MyBase.InitializeDescription("Gap Size", "GAP-SIZE", sDescription)
        MyBase.InitializeDisplaySettings(asLineNames.Length, asLineNames, acolDefaultColor, aenuLineStyle, anLineWidth)
        MyBase.InitializeParameters(asParamNames.Length, asParamNames, aenuParamTypes, afParamDefaults)
        MyBase.InitializeParameterDisplaySettings(afParamMin, afParamMax, abAllowMultiples)
        MyBase.InitializeOptimization(afOptMin, afOptMax, afOptStep, abOptimize)

    End Sub

    ''' <summary>
    ''' Warm-up is left to the base class.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        Return MyBase.WarmupPeriod(afMaxParam)

    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Return MyBase.ValidParameters(sErrorDescription)

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afGapSize() As Single = Nothing

        If Not indGapSize(oDP, 0, (oDP.NumRec), oDP.ArrOpen, oDP.ArrClose, afGapSize) Then
            Exit Sub
        End If

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afGapSize, manLineColor(0), manLineStyle(0), manLineWidth(0), afGapSize, afGapSize)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim afGapSize() As Single = Nothing

        If Not indGapSize(oDP, 0, oDP.NumRec, oDP.ArrOpen, oDP.ArrClose, afGapSize) Then
            Return False
        End If

        afLongIndicator = afGapSize
        afShortIndicator = afGapSize
        bSeperateArrays = True

        Return True

    End Function

    ''' <summary>
    ''' Fills afGapSize with the gap as a fraction of the prior close, (daily open - prior close) /
    ''' prior close, from nStartRec + 1 onward. Prior close 100 and open 103 give 0.03; open 98
    ''' gives -0.02. Returns False when afClose is Nothing or shorter than nStartRec + nNumRec.
    ''' </summary>
    Private Function indGapSize(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afOpen() As Single, ByVal afClose() As Single, ByRef afGapSize() As Single) As Boolean
        Dim i As Integer
        Dim fPrevClose As Single

        If afClose Is Nothing Then
            Return False
        End If

        If afClose.Length < nStartRec + nNumRec Then
            Return False
        End If

        ' A fresh zeroed array, so index nStartRec and every skipped bar stay 0.
        ReDim afGapSize(nStartRec + nNumRec - 1)

        afGapSize(nStartRec) = 0

        'Calculate GapSize
        For I = nStartRec + 1 To nStartRec + nNumRec - 1
            fPrevClose = PrevClose(oDP, I)
            ' Skipping a zero prior close avoids dividing by zero.
            If (fPrevClose = 0) Then
                Continue For
            End If
            afGapSize(I) = (DailyOpen(oDP, I) - fPrevClose) / fPrevClose
        Next

        Return True

    End Function

End Class
