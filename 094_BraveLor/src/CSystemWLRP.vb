' Signals turns in the Williams %R oscillator: a buy when %R forms a valley below the lower level,
' and a sell when it forms a peak above the upper level. Both public entry points go through
' RunSignals, which builds %R from the library, scans it once for one-bar turns and adds each
' signal to oSignals. In plot mode it then shifts %R in place from its negative scale to 0 to 100
' and draws level lines, the shifted indicator and the signals. The shift must come after the
' scan, because the level tests use the negative values.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
'********************************************************************************
' System: Williams %R Peaks
'********************************************************************************

Public Class CSystemWLRP
    Inherits CallaRo.CSystemBase

    ''' <summary>
    ''' Parameters 1 and 2 are positive levels, 20 and 80 by default, which RunSignals negates. Only
    ''' the period is enabled for optimization.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Dim sDescription As String
        Dim alLColor(0) As System.Drawing.Color
        Dim alLStyle(0) As CallaRo.enuLineStyle
        Dim astrLName(2) As String
        Dim aenmLParam(2) As CallaRo.enuParamType
        Dim alLParamInitial(2), alLParamStart(2), alLParamLimit(2), alLParamIncrem(2) As Single
        Dim abLParamEnabled(2) As Boolean
        Dim alDisplayParamStart(2), alDisplayParamLimit(2) As Single

        sDescription = "The Williams %R Peaks system measures reversals in the Williams %R oscillator.  A buy signal is generated at the bottom of a valley, and a sell signal is generated at the top of a peak."

        ' Colors
        alLColor(0) = System.Drawing.Color.DarkGray

        ' Parameter Names
        astrLName(0) = "Periods"
        astrLName(1) = "Upper"
        astrLName(2) = "Lower"

        ' Parame types
        aenmLParam(0) = CallaRo.enuParamType.LENGTH

        alLParamInitial(0) = 13 ' SETS INITIAL VALUE OF PARAMETER
        alLParamStart(0) = 5 ' SETS LOW RANGE FOR OPTIMIZATION TO OCCUR 
        alLParamLimit(0) = 21 ' SETS HIGH RANGE FOR OPTIMIZATION TO OCCUR 
        alLParamIncrem(0) = 4 ' SETS STEP
        abLParamEnabled(0) = True ' ENABLES THE PARAMATER

        ' The upper level of 20 becomes -20 in RunSignals, so a peak must lie above -20 to sell.
        alLParamInitial(1) = 20 ' SETS INITIAL VALUE OF PARAMETER
        alLParamStart(1) = 0 ' SETS LOW RANGE FOR OPTIMIZATION TO OCCUR 
        alLParamLimit(1) = 20 ' SETS HIGH RANGE FOR OPTIMIZATION TO OCCUR 
        alLParamIncrem(1) = 5 ' SETS STEP
        abLParamEnabled(1) = False ' ENABLES THE PARAMATER

        ' The lower level of 80 becomes -80, so a valley must lie below -80 to buy.
        alLParamInitial(2) = 80 ' SETS INITIAL VALUE OF PARAMETER
        alLParamStart(2) = 80 ' SETS LOW RANGE FOR OPTIMIZATION TO OCCUR 
        alLParamLimit(2) = 100 ' SETS HIGH RANGE FOR OPTIMIZATION TO OCCUR 
        alLParamIncrem(2) = 5 ' SETS STEP
        abLParamEnabled(2) = False ' ENABLES THE PARAMATER

        alDisplayParamStart(0) = 3
        alDisplayParamStart(1) = 5
        alDisplayParamStart(2) = 55

        alDisplayParamLimit(0) = 100
        alDisplayParamLimit(1) = 45
        alDisplayParamLimit(2) = 95

        InitializeSystem(CallaRo.enuSystemClass.COUNTER_TREND)
        InitializeDescription("Williams %R Peaks", "WLR-P", sDescription)
        InitializeDisplaySettings(1, Nothing, alLColor, alLStyle, Nothing)
        InitializeParameters(3, astrLName, aenmLParam, alLParamInitial)
        InitializeParameterDisplaySettings(alDisplayParamStart, alDisplayParamLimit, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(alLParamStart, alLParamLimit, alLParamIncrem, abLParamEnabled)

    End Sub


    Public Overrides ReadOnly Property AdvisorText() As String
        Get

            Return "a Williams %R peak"

        End Get
    End Property


    ''' <summary>
    ''' The warmup equals the longest %R period.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return CInt(afMaxParm(0))

    End Function


    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub


    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)

        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub


    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase, ByVal bPlot As Boolean)

        Dim lLookbackPeriod, lPeriods, lCurrRec, lStart As Integer
        Dim fUpper, fLower As Single
        Dim afWR() As Single
        Dim afArray(1) As Single
        Dim astrLabel(1) As String

        lPeriods = CInt(mafParamValue(0))
        ' Negating puts the levels on the negative %R scale: the defaults give fUpper = -20 and
        ' fLower = -80.
        fUpper = -mafParamValue(1)
        fLower = -mafParamValue(2)

        lLookbackPeriod = lEndRec - lStartRec + 1

        ' Negative bounds, an empty range or a period below 1 return before any indicator work.
        If lEndRec < 0 Or lStartRec < 0 Then Exit Sub

        If lLookbackPeriod <= 0 Or lPeriods < 1 Then Exit Sub

        '** Create Williams %R
        If Not oIndicators.indWillR(lStartRec, lLookbackPeriod, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, lPeriods, afWR) Then
            Exit Sub
        End If

        '* Find peaks and valleys
        For lCurrRec = lStartRec + lPeriods To lEndRec

            ' Valley test: the previous bar is below fLower and no higher than the bar before it,
            ' and the current bar is higher. Example: -92, -95, -90 has a middle value of -95,
            ' below -80, so a buy is made on the bar at -90.
            If (afWR(lCurrRec - 1) < fLower) AndAlso (afWR(lCurrRec) > afWR(lCurrRec - 1)) AndAlso (afWR(lCurrRec - 1) <= afWR(lCurrRec - 2)) Then
                ' The signal value is the turning bar's %R shifted by 100, here -95 + 100 = 5, on
                ' the same 0 to 100 scale the plot uses.
                oSignals.AddSignalToPlot(CallaRo.enuSignals.BUY, lCurrRec, 100.0! + afWR(lCurrRec - 1), CallaRo.enuPCDChartZone.FULL_SCALE)
            ElseIf (afWR(lCurrRec - 1) > fUpper) AndAlso (afWR(lCurrRec) < afWR(lCurrRec - 1)) AndAlso (afWR(lCurrRec - 1) >= afWR(lCurrRec - 2)) Then
                ' Peak test, the mirror of the valley: the previous bar is above fUpper and at
                ' least as high as the bar before it, and the current bar is lower. While fUpper
                ' is above fLower, a bar cannot pass both tests.
                oSignals.AddSignalToPlot(CallaRo.enuSignals.SELL, lCurrRec, 100.0! + afWR(lCurrRec - 1), CallaRo.enuPCDChartZone.FULL_SCALE)
            End If
        Next lCurrRec

        If bPlot Then
            '** Plot Signals
            afArray(0) = -fUpper : astrLabel(0) = CStr(-fUpper)
            afArray(1) = -fLower : astrLabel(1) = CStr(-fLower)

            ' GetStartIndex is called on the unshifted array. Its result offsets the first plotted
            ' bar from lStartRec.
            lStart = GetStartIndex(afWR)
            ' Shifts in place so that -100 to 0 becomes 0 to 100, for example -95 becomes 5. Only
            ' lStartRec to lEndRec is shifted, and afterwards afWR no longer compares with fUpper
            ' or fLower.
            For lCurrRec = lStartRec To lEndRec
                afWR(lCurrRec) = 100.0! + afWR(lCurrRec)
            Next lCurrRec

            '* Plot Support/Resistance Lines
            oPlot.PlotFullScaleCustom(2, afArray, astrLabel, afWR, afWR, True, oPlot.Palette(CallaRo.enuPCDPalette.RESISTANCE_SUPPORT))
            '* Plot Williams' %R
            oPlot.PlotFullIndicator(lStartRec + lStart, lEndRec, afWR, manLineColor(0), manLineStyle(0), manLineWidth(0), afWR, afWR)

            '* Plot signals
            oPlot.PlotFullSignals(oSignals, afWR, afWR)

        End If

    End Sub

End Class
