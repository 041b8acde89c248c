' Turns an inverted hammer/shooting star candle pattern object into a trading system with one
' Strength parameter. The constructor creates the pattern first and then feeds its measurement
' names, description and line count into the base class's initialize calls. CreateSignals,
' CreatePlot and CalculateSystemMeasurements all hand that same pattern instance to base-class
' routines, the first two with Strength cast to enuPatternPower.
Imports System.Drawing
Imports CallaRo
Imports JalmeRo
Imports SeldaTia


Public Class CSystemPATCNIHM
    Inherits CSystemBase

    ''' <summary>
    ''' Single pattern instance shared by every method below; CreatePlot writes the current line
    ''' display settings into it before each plot run.
    ''' </summary>
    Dim moPattern As CPatternBase
    ''' <summary>
    ''' Inverted Hammer/Shooting Star system
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim i As Integer
        Dim sMeasurementNames() As String
        Dim sDescription As String

        Dim sLineNames() As String = {"Shorts", "Longs"}
        Dim lLineColors() As Color = {Color.Red, Color.LimeGreen}
        Dim eLineStyles(1) As enuLineStyle

        Dim sParameterNames() As String = {"Strength"}
        Dim eParameterTypes() As enuParamType = {enuParamType.None}
        Dim afParameterDefaults() As Single = {1}

        Dim afDefaultLo() As Single = {1}
        Dim afDefaultHi() As Single = {5}

        Dim abOptimizeLoParam(0), abOptimizeHiParam(0) As Boolean
        Dim afStepSize() As Single = {1}

        ' Created before anything else reads it, because the measurement names, description and
        ' line count below all come from this object.
        moPattern = New CPatternCandleIHM

        ' An upper bound of NumMeasurements - 1 gives exactly NumMeasurements slots; with a count
        ' of 0 the array is empty and the loop never runs.
        ReDim sMeasurementNames(moPattern.NumMeasurements - 1)
        For i = 0 To moPattern.NumMeasurements - 1
            sMeasurementNames(i) = moPattern.MeasurementName(i)
        Next

        sDescription = moPattern.Description & "  The " & _
                "PAT-CN-IHM system fires signals when the inverted hammer/shooting star candle pattern is recognized.  The " & _
                "Inverted Hammer pattern is formed by a short body at lower end of a bar's trading range, with a long tail above the body.  The pattern generates " & _
                "buy signals when found at the bottom of an intermediate downtrend (Inverted Hammer), and sell signals when found at the top of intermediate uptrend (Shooting Star)."

        InitializeSystem(enuSystemClass.DLL)

        InitializeDescription("CPS: Inverted Hammer/Shooting Star Candle Pattern", "PAT-CN-IHM", sDescription)

        InitializeParameters(1, sParameterNames, eParameterTypes, afParameterDefaults)

        InitializeDisplaySettings(moPattern.NumLines, sLineNames, lLineColors, eLineStyles)

        InitializeParameterDisplaySettings(afDefaultLo, afDefaultHi)

        InitializeOptimization(afDefaultLo, afDefaultHi, afStepSize, abOptimizeHiParam)

        InitializeSystemMeasurements(sMeasurementNames.Length, sMeasurementNames)
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "an Inverted Hammer/Shooting Star Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return 5
    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                             ByVal lEndRec As Integer, _
                             ByVal oDP As CNSDPBase, _
                             ByVal oSignals As CSignalsBase, _
                             ByVal oIndicators As CIndicatorLibBase)

        ' Passes Nothing for the plot and False for the flag, and ignores what RunSignals returns;
        ' the trailing 0 and 250 match the values CreatePlot passes.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, CType(ParameterValue(0), enuPatternPower), 0, 250)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)
        Dim i As Integer
        Dim oPatternResult As CPatternBase.TypePatternResult()

        ' Copies the current color, style and width of each line onto the pattern before it runs,
        ' so the plot run sees them; NumLines was set from moPattern.NumLines, so the indices
        ' match.
        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = LineColor(i)
            moPattern.LineStyle(i) = LineStyle(i)
            moPattern.LineWidth(i) = LineWidth(i)
        Next
        ' Always scans from record 0 to NumRec - 1, whatever range CreateSignals is given, and
        ' keeps the results so PlotSignals can draw them.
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

        afMeasurement = RunSystemMeasurements(lStartRec, lEndRec, oDP, oIndicators, moPattern, nIndex)
    End Sub


End Class
