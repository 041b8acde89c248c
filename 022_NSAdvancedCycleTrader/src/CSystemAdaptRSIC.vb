' Turns an adaptive RSI of closing prices into buy and short signals for the CallaRo system
' framework, and can also plot it. The constructor registers four parameters with defaults and
' optimization ranges, and ValidParameters checks the period pair before use. CreateSignals and
' CreatePlot both call RunSignals, which needs more records than Max Periods, gets the oscillator
' from CAdaptiveIndicatorLib and passes it to GenerateSignalsRSI. That function blanks the warmup
' records in the shared array and walks the rest with arm-then-cross state, so a plot drawn
' afterwards shows the blanked array.
Imports System.Drawing
Imports CallaRo

Public Class CSystemAdaptRSIC
    Inherits CSystemBase

    ''' <summary>
    ''' Parameter arrays are parallel by index: 0 Min Periods, 1 Max Periods, 2 Low Level, 3 High
    ''' Level, and RunSignals and WarmupPeriod read them by these same indices.
    ''' </summary>
    Public Sub New()
        Const lPARAMS As Integer = 4
        Const lDISPPARAMS As Integer = 1
        Dim lDISPPARAMCHARTS As String() = Nothing
        Dim sDESC As String = "This system trades when the Adaptive Relative Strength Indicator crosses through +30 to the upside (long) and +70 to the downside (short)." & "  The levels and periods for the Adaptive RSI calculation can be optimized."
        Dim alDispColors() As Color = {Color.DarkGray}
        Dim aenDispStyles(0) As enuLineStyle
        Dim sParamNames() As String = {"Min Periods", "Max Periods", "Low Level", "High Level"}
        Dim aenParamTypes() As enuParamType = {enuParamType.Lookback, enuParamType.Lookback, enuParamType.Custom, enuParamType.Custom}
        Dim afCurParamValue() As Single = {6.0!, 50, 30.0!, 70.0!}
        Dim afOptStart() As Single = {5.0!, 10, 1.0!, 1.0!}
        Dim afOptStop() As Single = {21.0!, 100, 30.0!, 70.0!}
        Dim afOptStep() As Single = {4.0!, 8, 5.0!, 10.0!}
        ' A new Boolean array starts all False, so no parameter is checked for optimization by
        ' default.
        Dim abOptChecked() As Boolean = New Boolean(lPARAMS - 1) {}
        Dim afParamStep() As Single = {1.0!, 2, 5.0!, 60.0!}
        Dim afParamStop() As Single = {100, 100, 40.0!, 95.0!}
        InitializeSystem(enuSystemClass.Oscillator)
        InitializeDescription("Adaptive Relative Strength Index Crossover", "ARSI-C", sDESC)
        InitializeDisplaySettings(lDISPPARAMS, lDISPPARAMCHARTS, alDispColors, aenDispStyles, Nothing)
        InitializeParameters(sParamNames.Length, sParamNames, aenParamTypes, afCurParamValue)
        InitializeParameterDisplaySettings(afParamStep, afParamStop, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(afOptStart, afOptStop, afOptStep, abOptChecked)
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "an Adaptive RSI Crossover"
        End Get
    End Property

    ''' <summary>
    ''' Uses element 1, the largest value Max Periods can take, so warmup covers the longest
    ''' lookback tried; with the display stop of 100 that would be 100 records.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return CInt(afMaxParm(1))
    End Function

    ''' <summary>
    ''' Only the two periods are checked, and the levels are taken as given. For example Min 6 with
    ''' Max 50 passes, while Min 50 with Max 50 fails the last test.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim MinPeriods As Integer = CInt(mafParamValue(0))
        Dim MaxPeriods As Integer = CInt(mafParamValue(1))
        If MinPeriods < 1 Then
            sErrorDescription = "Min Periods cannot be less than one (1)."
            Return False
        End If
        If MaxPeriods < 2 Then
            sErrorDescription = "Max Periods cannot be less than two (2)."
            Return False
        End If
        If Not MinPeriods < MaxPeriods Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Signals only over the given record range, with no plotting.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub
    ''' <summary>
    ''' Runs over every record so the plot covers the whole series.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean)
        Dim afARSI() As Single = Nothing
        Dim lBarsAffected As Integer
        Dim lMinPeriods As Integer
        Dim lMaxPeriods As Integer
        Dim lLevel1 As Single
        Dim lLevel2 As Single
        Const lLINES As Integer = 3
        Dim afPlotLevels(lLINES - 1) As Single
        Dim asPlotLabels(lLINES - 1) As String
        lMinPeriods = CInt(mafParamValue(0))
        lMaxPeriods = CInt(mafParamValue(1))
        lLevel1 = mafParamValue(2)
        lLevel2 = mafParamValue(3)
        Dim lNumRec As Integer = (lEndRec - lStartRec) + 1
        ' Nothing is computed or signalled unless the range holds more records than Max Periods;
        ' with Max Periods 50, a 50-record range does nothing.
        If lNumRec <= 0 Or lNumRec <= lMaxPeriods Then
        Else
            Dim oIndLib As New CAdaptiveIndicatorLib
            ' afARSI is filled by the library call, and signals and plotting happen only if the
            ' call returns True.
            If oIndLib.indAdaptRelStrengthIndex(lStartRec, lNumRec, lMinPeriods, lMaxPeriods, oDP.ArrClose, afARSI) Then
                lBarsAffected = GenerateSignalsRSI(lLevel1, lLevel2, afARSI, oSignals, lStartRec, lEndRec, lMaxPeriods)
                If bPlot Then
                    ' Arrays are sized by lEndRec so they can be indexed by absolute record
                    ' number. The upper array is left at zero, and the lower array is set to 100
                    ' within the range.
                    Dim afUpperArr(lEndRec) As [Single]
                    Dim afLowerArr(lEndRec) As [Single]
                    For I As Integer = lStartRec To lEndRec
                        afLowerArr(I) = CSng(100.0)
                    Next
                    afPlotLevels(0) = lLevel1
                    asPlotLabels(0) = lLevel1.ToString
                    afPlotLevels(1) = lLevel2
                    asPlotLabels(1) = lLevel2.ToString
                    oPlot.PlotFullScaleCustom(2, afPlotLevels, asPlotLabels, afUpperArr, afLowerArr, False, oPlot.Palette(enuPCDPalette.SupportsResists))
                    ' The indicator line starts lBarsAffected records after lStartRec, where
                    ' lBarsAffected is the record index returned by GenerateSignalsRSI.
                    oPlot.PlotFullIndicator(lStartRec + lBarsAffected, lEndRec, afARSI, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0), afUpperArr, afLowerArr)
                    oPlot.PlotFullSignals(oSignals, afARSI, afARSI)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Modifies afData in place, writing Single.MinValue into the first lPeriods - 1 records from
    ''' lStartRec so later plotting treats them as blank. Returns the index of the first non-blank
    ''' record at or after lStartRec + lPeriods - 1, or 0 if every record is blank.
    ''' </summary>
    Private Shared Function GenerateSignalsRSI(ByVal lLevel1 As Single, ByVal lLevel2 As Single, ByRef afData() As Single, ByVal oSignals As CSignalsBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer) As Integer
        Dim ii As Integer
        Dim lPrevClose As Single
        Dim bWatchLong As Boolean = False
        Dim bWatchShort As Boolean = False
        Dim bReverseLong As Boolean = False
        Dim bReverseShort As Boolean = False
        Dim lLastSignal As Integer = 0
        Dim lSignals As Integer = 0
        Dim bFirstBarChange As Boolean = True

        lPrevClose = 0
        ii = lStartRec
        lLastSignal = 0
        'fill screened bars with constant value
        While ii <= lEndRec And ii < (lStartRec + lPeriods - 1)
            afData(ii) = Single.MinValue
            ii += 1
        End While
        'ii is the first non-blank line
        For ii = (lStartRec + lPeriods - 1) To lEndRec
            If afData(ii) <> Single.MinValue Then Exit For
        Next
        ' That first valid value seeds lPrevClose, so crosses are measured from the next record
        ' on.
        If ii <= lEndRec Then
            'this will be evaluated next;
            lPrevClose = afData(ii)
            lLastSignal = ii
            ii += 1
        End If
        While ii <= lEndRec
            'long
            If Not bReverseShort And (afData(ii) > lLevel1) And (lPrevClose <= lLevel1) And bWatchLong Then
                bReverseLong = True
                oSignals.AddSignalToPlot(enuSignals.BuyAtMarket, ii, lLevel1, enuPCDChartZone.Hidden)
                lSignals = 1 'new long
                bWatchLong = False
                bWatchShort = True
            ElseIf (Not bReverseShort) And (afData(ii) < lLevel2) And (lPrevClose >= lLevel2) And bWatchShort Then
                bReverseLong = True
                oSignals.AddSignalToPlot(enuSignals.SellShort, ii, lLevel2, enuPCDChartZone.Hidden)
                lSignals = 2 'new short
                bWatchShort = False
                bWatchLong = True
            Else
                'long
                If lPrevClose >= lLevel1 And afData(ii) < lLevel1 Then
                    If lSignals = 1 Or bFirstBarChange Then
                        lSignals = 0
                        bWatchLong = True
                        bFirstBarChange = False
                    End If
                    'short AND oscillator cross Level2 upward
                ElseIf lPrevClose <= lLevel2 And afData(ii) > lLevel2 Then
                    If lSignals = 2 Or bFirstBarChange Then
                        lSignals = 0
                        bWatchShort = True
                        bFirstBarChange = False
                    End If
                End If
            End If
            ' Any signal sets bReverseLong, which turns into bReverseShort for exactly the next
            ' record and blocks both signals there; arming can still happen on that record.
            If bReverseLong Then
                bReverseShort = True
                bReverseLong = False
            Else
                If bReverseShort Then
                    bReverseShort = False
                End If
            End If

            lPrevClose = afData(ii)
            ii += 1
        End While

        ' This is the first valid record index, not a signal count.
        Return lLastSignal

    End Function

End Class
