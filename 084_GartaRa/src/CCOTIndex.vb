' Computes a futures COT index. For each report date it takes total long minus spread minus
' unreportable short, places that value within its range over the last Periods reports on a 0 to
' 100 scale, and carries it forward across bars until the next report. GetEntryFilterData and Plot
' both call the shared indCalcCOTIndex, which reads the date-keyed futures calculation and returns
' the per-bar array and its length. Plot adds a red 50% reference to the scale.
Imports System.Drawing
Imports CallaRo

Public NotInheritable Class CCOTIndex
    Inherits CIndicatorBase
    ''' <summary>
    ''' Starting points for the running extremes: the value that takes Math.Min starts at
    ''' FLT_CEILING and the one that takes Math.Max starts at FLT_FLOOR, so the first report
    ''' replaces both.
    ''' </summary>
    Public Const FLT_FLOOR As Single = -1.0E+38F
    Public Const FLT_CEILING As Single = 1.0E+38F
    Public Sub New()
        MyBase.New()

        ' Initialize indicator parameters...
        Dim ParameterNames() As String = New String() {"Periods"}
        ' One integer parameter, Periods, counted in reports, with a default of 10. It is
        ' optimized from 1 toward 20 in steps of 2 and displayed within 1 to 20.
        Dim ParameterTypes() As enuParamType = New enuParamType() {enuParamType.Integer}
        Dim ParameterDefaultValues() As Single = New Single() {10}
        Dim ParameterOptimizeBegin() As Single = New Single() {1}
        Dim ParameterOptimizeEnd() As Single = New Single() {20}
        Dim ParameterOptimizeStep() As Single = New Single() {2}
        Dim ParameterOptimize() As Boolean = New Boolean() {True}
        Dim DisplayMinValue() As Single = New Single() {1}
        Dim DisplayMaxValue() As Single = New Single() {20}

        Dim DisplayLineNames() As String = New String() {"Indicator"}
        Dim DisplayLineDefaultColors() As Color = New Color() {Color.Orange}

        InitializeIndicator(enuIndicatorType.FundamentalData)
        InitializeDescription("COT Index (Futures)", _
                              "COT_INDEX", _
                              "")
        InitializeDisplaySettings(1, _
                                  DisplayLineNames, _
                                  DisplayLineDefaultColors)
        InitializeParameters(ParameterNames.Length, _
                             ParameterNames, _
                             ParameterTypes, _
                             ParameterDefaultValues)
        InitializeParameterDisplaySettings(DisplayMinValue, _
                                           DisplayMaxValue, _
                                           Nothing, _
                                           Nothing, _
                                           Nothing, _
                                           Nothing)
        InitializeOptimization(ParameterOptimizeBegin, _
                               ParameterOptimizeEnd, _
                               ParameterOptimizeStep, _
                               ParameterOptimize)
    End Sub
    ''' <summary>
    ''' The same array goes to both the long and short outputs, so bSeperateArrays is False. The
    ''' record count is not needed here.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, _
                                                 oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, _
                                                 ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim nRecs As Integer
        Dim bRetVal As Boolean = indCalcCOTIndex(CType(oDP, COTDPBase), _
                                                 CInt(ParameterValue(0)), _
                                                 afLongIndicator, _
                                                 nRecs)
        If bRetVal Then afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return bRetVal
    End Function
    Public Overrides Sub Plot(oDP As CallaRo.CNSDPBase, _
                              oIndicators As CallaRo.CIndicatorLibBase, _
                              oPlot As CallaRo.CSystemPlotExBase, _
                              oSignals As CallaRo.CVoteLineBase)

        Dim afIndicator() As Single
        Dim nRecs As Integer

        ' The indicator array serves as its own min and max arrays. nRecs from the calculation,
        ' not the provider's bar count, bounds the plotted range.
        If indCalcCOTIndex(CType(oDP, COTDPBase), CInt(ParameterValue(0)), afIndicator, nRecs) Then
            ' Only entry 0 is filled: a level of 50, the midpoint of the 0 to 100 scale, labelled
            ' 50% and drawn in red.
            Dim afValues(2) As Single
            Dim asLabels(2) As String
            afValues(0) = 50
            asLabels(0) = "50%"
            oPlot.PlotFullIndicator(0, nRecs - 1, _
                                    afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
            oPlot.PlotFullScaleCustom(1, afValues, asLabels, afIndicator, afIndicator, False, ColorTranslator.ToWin32(Color.Red))
        End If
    End Sub
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If ParameterValue(0) < 1 Then
            sErrorDescription = "Periods cannot be less than one (1)."
            Return False
        Else
            Return True
        End If
    End Function
    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Returns False when there is no date-keyed futures calculation, or when it has no records or
    ''' no report dates.
    ''' </summary>
    Private Shared Function indCalcCOTIndex(ByVal oDP As COTDPBase, _
                                            ByVal nPeriods As Integer, _
                                            ByRef afIndicator() As Single, _
                                            ByRef nRecs As Integer) As Boolean
        Dim oCalcs As CCalculationsBase = oDP.GetDPCalculation(enuDPCalculationType.DatabyDate, _
                                                               enuTerm.Futures, _
                                                               New Single(0) {})
        If oCalcs Is Nothing Then Return False

        ' There are four (4) dimensions of data:
        ' ndx 0 = TotalLong (afValue)
        ' ndx 1 = Spread (afValue)
        ' ndx 2 = ShortUnreportable (afValue)
        ' ndx 5 = date (anValue)
        nRecs = oCalcs.ArrayNumRec(0)
        Dim nNumDates As Integer = oCalcs.ArrayNumRec(5)
        Dim afTotalLong() As Single = modMain.CopyArray(oCalcs.ArraySingleData(0))
        Dim afSpread() As Single = modMain.CopyArray(oCalcs.ArraySingleData(1))
        Dim afShortUnreportable() As Single = modMain.CopyArray(oCalcs.ArraySingleData(2))
        Dim anDate() As Integer = modMain.CopyArray(oCalcs.ArrayIntegerData(5))
        If nRecs = 0 Then Return False
        If nNumDates = 0 Then Return False

        Dim nTotal As Integer
        Dim nBegin As Integer
        ' The loop writes up to index anDate(nNumDates - 1), so every report's bar index must be
        ' below nRecs.
        ReDim afIndicator(nRecs - 1)
        Dim nBeginTrailNdx As Integer
        Dim nEndTrailNdx As Integer

        Dim nNdx As Integer
        Dim fHighestOpenInterest As Single
        Dim fLowestOpenInterest As Single
        Dim fRange As Single
        Dim fOpenInterest As Single
        Dim fOpenInterestEnd As Single
        ' fHighestOpenInterest takes Math.Min and so holds the window's lowest value.
        ' fLowestOpenInterest takes Math.Max and holds the highest. The normalization below relies
        ' on this pairing.
        fHighestOpenInterest = FLT_CEILING
        fLowestOpenInterest = FLT_FLOOR
        ' nBeginTrailNdx is the bar of the next report and nTotal its position in anDate.
        ' fOpenInterest starts at 0, and bars before the first report get that value.
        nBeginTrailNdx = anDate(0)
        nTotal = 0
        For nNdx = 0 To anDate(nNumDates - 1) 'nNdx = index of PlotArray
            If (nNdx = nBeginTrailNdx) Then
                'Trading Day
                fOpenInterest = afTotalLong(nBeginTrailNdx) - afSpread(nBeginTrailNdx) - afShortUnreportable(nBeginTrailNdx)
                ' The first nPeriods reports only widen the extremes, because no report has left
                ' the window yet.
                If (nTotal < nPeriods) Then
                    ' continue gathering all History data, till nPeriods
                    'Determine HighestOI, LowestOI by comparison.
                    fHighestOpenInterest = Math.Min(fHighestOpenInterest, fOpenInterest)
                    fLowestOpenInterest = Math.Max(fLowestOpenInterest, fOpenInterest)
                Else
                    'nTotal >= nPeriods
                    'Prepare the trailing subrange for Finding HighestOI, LowestOI
                    nEndTrailNdx = anDate(nTotal - nPeriods)
                    fOpenInterestEnd = afTotalLong(nEndTrailNdx) - afSpread(nEndTrailNdx) - afShortUnreportable(nEndTrailNdx)
                    'if trailing data item is trailing constructed endpoint
                    'then search for HighestOI, LowestOI in trailing subrange
                    If (fOpenInterestEnd = fHighestOpenInterest) Or _
                       (fOpenInterestEnd = fLowestOpenInterest) Then
                        ' Reset HighestOI, LowestOI
                        fHighestOpenInterest = FLT_CEILING
                        fLowestOpenInterest = FLT_FLOOR
                        ' Search for HighestOI, LowestOI throughout Trailing Subrange, from the
                        ' first report after the one that leaves it
                        For nBegin = anDate(nTotal - nPeriods + 1) To nBeginTrailNdx - 1
                            Dim fBegin As Single
                            fBegin = afTotalLong(nBegin) - afSpread(nBegin) - afShortUnreportable(nBegin)
                            fHighestOpenInterest = Math.Min(fHighestOpenInterest, fBegin)
                            fLowestOpenInterest = Math.Max(fLowestOpenInterest, fBegin)
                        Next nBegin
                    End If
                    ' Always search for HighestOI, LowestOI at each iteration,
                    ' utilizing the Redundant Search results from the Trailing Subrange
                    ' .. but incorporate each newly constructed/rolled trailing endpoint.
                    fHighestOpenInterest = Math.Min(fHighestOpenInterest, fOpenInterest)
                    fLowestOpenInterest = Math.Max(fLowestOpenInterest, fOpenInterest)
                End If
                ' Determine LowestOI value as new plot baseline
                fRange = fLowestOpenInterest - fHighestOpenInterest
                If fRange <> 0 Then
                    fOpenInterest = (fOpenInterest - fHighestOpenInterest) / fRange * 100
                Else
                    fOpenInterest = 0
                End If
                ' nTotal stops at the last report, so anDate is never read past its end.
                ' nBeginTrailNdx then stays on the last report's bar, which is also where the loop
                ' ends.
                If nTotal < nNumDates - 1 Then
                    nTotal += 1
                    nBeginTrailNdx = anDate(nTotal)
                End If
            End If
            ' Bars without a report repeat the last computed value.
            afIndicator(nNdx) = fOpenInterest 'Copy to PlotArray Element
        Next nNdx

        Erase afTotalLong, afSpread, afShortUnreportable

        Return True
    End Function
End Class
