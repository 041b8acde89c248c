Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
'********************************************************************************
' System: Williams %R Crossover
'********************************************************************************
''' <summary>
''' Williams %R crossover system, counter-trend. It signals on the bar where %R reaches a level.
''' </summary>
Public Class CSystemWLRC
    Inherits CallaRo.CSystemBase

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

        sDescription = "This system trades long when the Williams %R oscillator crosses 80 to the upside, and short when the oscillator crosses 20 to the downside.  The values for period and crossover levels are both optimizable in this system. (Note: Dalriza's implementation of Williams %R uses +80 & +20 instead of the traditional -80 and -20 values)."

        ' Colors
        alLColor(0) = System.Drawing.Color.DarkGray

        ' Parameter names
        astrLName(0) = "Periods"
        ' Upper (index 1) becomes fLower in RunSignals, and Lower (index 2) becomes fUpper.
        astrLName(1) = "Upper"
        astrLName(2) = "Lower"

        ' Parameters
        aenmLParam(0) = CallaRo.enuParamType.LENGTH

        alLParamInitial(0) = 13 ' SETS INITIAL VALUE OF PARAMETER
        alLParamStart(0) = 5 ' SETS LOW RANGE FOR OPTIMIZATION TO OCCUR 
        alLParamLimit(0) = 21 ' SETS HIGH RANGE FOR OPTIMIZATION TO OCCUR 
        alLParamIncrem(0) = 4 ' SETS STEP
        abLParamEnabled(0) = True ' ENABLES THE PARAMATER

        alLParamInitial(1) = 20 ' SETS INITIAL VALUE OF PARAMETER
        alLParamStart(1) = 0 ' SETS LOW RANGE FOR OPTIMIZATION TO OCCUR 
        alLParamLimit(1) = 20 ' SETS HIGH RANGE FOR OPTIMIZATION TO OCCUR 
        alLParamIncrem(1) = 5 ' SETS STEP
        abLParamEnabled(1) = False ' ENABLES THE PARAMATER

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
        InitializeDescription("Williams %R Crossover", "WLR-C", sDescription)
        InitializeDisplaySettings(1, Nothing, alLColor, alLStyle, Nothing)
        InitializeParameters(3, astrLName, aenmLParam, alLParamInitial)
        InitializeParameterDisplaySettings(alDisplayParamStart, alDisplayParamLimit, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(alLParamStart, alLParamLimit, alLParamIncrem, abLParamEnabled)

    End Sub

#Region "Create Settings"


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

        Dim lLookbackPeriod, lPeriods, lCurrRec As Integer
        Dim afWR() As Single
        Dim fUpper, fLower As Single
        Dim alArray(2) As Single
        Dim astrLabel(2) As String

        lLookbackPeriod = lEndRec - lStartRec + 1
        lPeriods = CInt(mafParamValue(0))
        ' For example, Upper 20 gives fLower -20, and Lower 80 gives fUpper -80.
        fLower = -mafParamValue(1)
        fUpper = -mafParamValue(2)

        ' Needs more than lPeriods records.
        If lLookbackPeriod <= 0 Or lEndRec < lStartRec + lPeriods Then Exit Sub

        '** Create Williams %R
        If Not oIndicators.indWillR(lStartRec, lLookbackPeriod, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, lPeriods, afWR) Then
            Exit Sub
        End If

        '* Loop through and generate signals
        For lCurrRec = lStartRec + lPeriods To lEndRec
            ' Sell when %R falls to or through fLower from above. For example, -15 then -22 with
            ' fLower -20.
            If (afWR(lCurrRec - 1) > fLower) AndAlso (afWR(lCurrRec) <= fLower) Then
                ' The marker uses the prior bar's unshifted %R.
                oSignals.AddSignalToPlot(CallaRo.enuSignals.SELL, lCurrRec, afWR(lCurrRec - 1), CallaRo.enuPCDChartZone.FULL_SCALE)
            ElseIf (afWR(lCurrRec - 1) < fUpper) AndAlso (afWR(lCurrRec) >= fUpper) Then
                ' Buy when %R rises to or through fUpper from below. For example, -85 then -78
                ' with fUpper -80.
                oSignals.AddSignalToPlot(CallaRo.enuSignals.BUY, lCurrRec, afWR(lCurrRec - 1), CallaRo.enuPCDChartZone.FULL_SCALE)
            End If
        Next lCurrRec
        '** Generate Plot
        If bPlot = True Then
            '** Plot Signals
            alArray(0) = -80 : astrLabel(0) = "-80"
            ' These reference lines stay at -80 and -20 whatever fUpper and fLower are.
            alArray(1) = -20 : astrLabel(1) = "-20"
            oPlot.PlotFullScaleCustom(2, alArray, astrLabel, afWR, afWR, False, oPlot.Palette(CallaRo.enuPCDPalette.RESISTANCE_SUPPORT))
            '* Plot Williams' %R
            oPlot.PlotFullIndicator(lStartRec + lPeriods - 1, lEndRec, afWR, manLineColor(0), manLineStyle(0), manLineWidth(0), afWR, afWR)

            '* Plot signals
            oPlot.PlotFullSignals(oSignals, afWR, afWR)

        End If


    End Sub

#End Region

End Class
