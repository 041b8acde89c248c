' Builds a trading system around one kicking candle pattern object, tuned by a single Strength
' parameter. The constructor sets up the pattern, copies its measurement names and description,
' and registers parameters, display lines, optimization range and measurements with the base class
' in that order. Every later call passes the same pattern instance to a base-class routine:
' RunSignals for signals and plots, PlotSignals for the plot and RunSystemMeasurements for
' measurements.
Imports System.Drawing
Imports CallaRo
Imports JalmeRo
Imports SeldaTia


Public Class CSystemPATCNKCK
    Inherits CSystemBase

    Dim moPattern As CPatternBase
    ''' <summary>
    ''' Kicking system
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim i As Integer
        Dim sMeasurementNames() As String
        Dim sDescription As String

        Dim sLineNames() As String = {"Shorts", "Longs"}
        Dim lLineColors() As Color = {Color.Red, Color.LimeGreen}
        ' Upper bound 1 gives two styles, one per line, both left at the enum's default value.
        Dim eLineStyles(1) As enuLineStyle

        ' One parameter, so each parameter array holds one element to match the count of 1 passed
        ' to InitializeParameters.
        Dim sParameterNames() As String = {"Strength"}
        Dim eParameterTypes() As enuParamType = {enuParamType.None}
        Dim afParameterDefaults() As Single = {1}

        ' Strength runs from 1 to 5; with the step size of 1, the whole values in that range are
        ' 1, 2, 3, 4 and 5.
        Dim afDefaultLo() As Single = {1}
        Dim afDefaultHi() As Single = {5}

        Dim abOptimizeLoParam(0), abOptimizeHiParam(0) As Boolean
        Dim afStepSize() As Single = {1}

        moPattern = New CPatternCandleKCK

        ReDim sMeasurementNames(moPattern.NumMeasurements - 1)
        For i = 0 To moPattern.NumMeasurements - 1
            sMeasurementNames(i) = moPattern.MeasurementName(i)
        Next

        ' The pattern's own description comes first, then two spaces and the system-specific text.
        sDescription = moPattern.Description & "  The " & _
                "PAT-CN-KCK system fires signals when the kicking candle pattern is recognized.  The Kicking Pattern is characterized by an evident gap and it is a strong sign of enhanced momentum in market movement."

        InitializeSystem(enuSystemClass.DLL)

        InitializeDescription("CPS: Kicking Candle Pattern", "PAT-CN-KCK", sDescription)

        InitializeParameters(1, sParameterNames, eParameterTypes, afParameterDefaults)

        InitializeDisplaySettings(moPattern.NumLines, sLineNames, lLineColors, eLineStyles)

        InitializeParameterDisplaySettings(afDefaultLo, afDefaultHi)

        InitializeOptimization(afDefaultLo, afDefaultHi, afStepSize, abOptimizeHiParam)

        InitializeSystemMeasurements(sMeasurementNames.Length, sMeasurementNames)
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Kicking Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Fixed at 5; afMaxParm is not read, so the Strength value does not change the warm-up.
        Return 5
    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Accepts every parameter value and leaves sErrorDescription as it was.
        Return True
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                             ByVal lEndRec As Integer, _
                             ByVal oDP As CNSDPBase, _
                             ByVal oSignals As CSignalsBase, _
                             ByVal oIndicators As CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, CType(ParameterValue(0), enuPatternPower), 0, 250)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)
        Dim i As Integer
        Dim oPatternResult As CPatternBase.TypePatternResult()

        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = LineColor(i)
            moPattern.LineStyle(i) = LineStyle(i)
            moPattern.LineWidth(i) = LineWidth(i)
        Next
        oPatternResult = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, CType(ParameterValue(0), enuPatternPower), 0, 250)
        PlotSignals(oPatternResult, oDP, oSignals, oIndicators, oPlot, True, moPattern)
    End Sub

    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, _
                                            ByVal lEndRec As Integer, _
                                            ByVal oDP As CNSDPBase, _
                                            ByVal oSignals As CSignalsBase, _
                                            ByVal oIndicators As CIndicatorLibBase, _
                                            ByVal nIndex As Integer, _
                                            ByRef afMeasurement() As Single)

        ' afMeasurement is ByRef, so the caller gets the array RunSystemMeasurements returns in
        ' place of the one it passed.
        afMeasurement = RunSystemMeasurements(lStartRec, lEndRec, oDP, oIndicators, moPattern, nIndex)
    End Sub


End Class
