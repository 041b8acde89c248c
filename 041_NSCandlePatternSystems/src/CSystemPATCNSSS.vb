' Exposes one stick sandwich/side by side white lines candle pattern object as a system with a
' single Strength parameter. The pattern is created in the constructor before anything reads from
' it, and its measurement names, description and line count set up the base class. All three
' working methods share that one instance: signals over a requested record range, a plot over
' every record after display settings are copied across, and measurements by index.
Imports System.Drawing
Imports CallaRo
Imports JalmeRo
Imports SeldaTia


Public Class CSystemPATCNSSS
    Inherits CSystemBase

    ''' <summary>
    ''' One pattern instance per system; CreatePlot pushes line display settings into it before each
    ''' plot run.
    ''' </summary>
    Dim moPattern As CPatternBase
    ''' <summary>
    ''' Stick Sandwich/Side by Side White Lines system
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim i As Integer
        Dim sMeasurementNames() As String
        Dim sDescription As String

        Dim sLineNames() As String = {"Shorts", "Longs"}
        Dim lLineColors() As Color = {Color.Red, Color.LimeGreen}
        ' Two styles with upper bound 1, both at the enum's default value, one per entry in
        ' sLineNames.
        Dim eLineStyles(1) As enuLineStyle

        Dim sParameterNames() As String = {"Strength"}
        Dim eParameterTypes() As enuParamType = {enuParamType.None}
        Dim afParameterDefaults() As Single = {1}

        ' Lo and hi bounds for Strength are 1 and 5; at a step of 1 that is five whole values.
        Dim afDefaultLo() As Single = {1}
        Dim afDefaultHi() As Single = {5}

        ' Each Boolean array has a single element, one per parameter, starting False.
        Dim abOptimizeLoParam(0), abOptimizeHiParam(0) As Boolean
        Dim afStepSize() As Single = {1}

        moPattern = New CPatternCandleSSS

        ' Upper bound is one less than the count, so a count of 4 gives slots 0 to 3, all filled
        ' by the loop.
        ReDim sMeasurementNames(moPattern.NumMeasurements - 1)
        For i = 0 To moPattern.NumMeasurements - 1
            sMeasurementNames(i) = moPattern.MeasurementName(i)
        Next

        sDescription = moPattern.Description & "  The " & _
                "PAT-CN-SSS system fires signals when the stick sandwich/side by side white lines candle pattern is recognized.   " & _
                " The Stick Sandwich is a bullish reversal pattern that entails three consecutive bars of higher opens, indicating that the " & _
                "market is finding a new support price.  The Side by Side White Lines is a bearish continuation pattern.  In a downtrend, two white bars are gapped " & _
                "below a first black bar, meaning that the shorts are covering their positions."

        InitializeSystem(enuSystemClass.DLL)

        InitializeDescription("CPS: Stick Sandwich/Side by Side White Lines Candle Pattern", "PAT-CN-SSS", sDescription)

        InitializeParameters(1, sParameterNames, eParameterTypes, afParameterDefaults)

        InitializeDisplaySettings(moPattern.NumLines, sLineNames, lLineColors, eLineStyles)

        InitializeParameterDisplaySettings(afDefaultLo, afDefaultHi)

        InitializeOptimization(afDefaultLo, afDefaultHi, afStepSize, abOptimizeHiParam)

        InitializeSystemMeasurements(sMeasurementNames.Length, sMeasurementNames)
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Stick Sandwich/Side by Side White Lines Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Returns 5 no matter what afMaxParm holds.
        Return 5
    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Every Strength value is accepted and sErrorDescription is never set.
        Return True
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                             ByVal lEndRec As Integer, _
                             ByVal oDP As CNSDPBase, _
                             ByVal oSignals As CSignalsBase, _
                             ByVal oIndicators As CIndicatorLibBase)

        ' Strength reaches RunSignals as enuPatternPower; the return value is discarded, and no
        ' plot is passed.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, CType(ParameterValue(0), enuPatternPower), 0, 250)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)
        Dim i As Integer
        Dim oPatternResult As CPatternBase.TypePatternResult()

        ' Runs before RunSignals so the pattern carries the current color, style and width of each
        ' line into the plot run.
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

        ' The ByRef afMeasurement receives the array RunSystemMeasurements returns; nIndex passes
        ' straight through.
        afMeasurement = RunSystemMeasurements(lStartRec, lEndRec, oDP, oIndicators, moPattern, nIndex)
    End Sub


End Class
