' Drives one tasuki candle pattern object as a trading system controlled by a single Strength
' parameter. The constructor builds the pattern and then calls the base class's initialize
' routines for system class, description, parameters, display lines, optimization and
' measurements, reading names, description and line count from the pattern. Later calls pass that
' same pattern to RunSignals, PlotSignals or RunSystemMeasurements, with Strength cast to
' enuPatternPower on the signal paths.
Imports System.Drawing
Imports CallaRo
Imports JalmeRo
Imports SeldaTia


Public Class CSystemPATCNTAS
    Inherits CSystemBase

    ''' <summary>
    ''' Shared by every method; CreatePlot writes the current line settings into it before each plot
    ''' run.
    ''' </summary>
    Dim moPattern As CPatternBase
    ''' <summary>
    ''' Tasuki system
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim i As Integer
        Dim sMeasurementNames() As String
        Dim sDescription As String

        ' Index 0 is Shorts (red), index 1 is Longs (lime green).
        Dim sLineNames() As String = {"Shorts", "Longs"}
        Dim lLineColors() As Color = {Color.Red, Color.LimeGreen}
        Dim eLineStyles(1) As enuLineStyle

        ' One parameter, matching the count of 1 given to InitializeParameters.
        Dim sParameterNames() As String = {"Strength"}
        Dim eParameterTypes() As enuParamType = {enuParamType.None}
        Dim afParameterDefaults() As Single = {1}

        Dim afDefaultLo() As Single = {1}
        Dim afDefaultHi() As Single = {5}

        Dim abOptimizeLoParam(0), abOptimizeHiParam(0) As Boolean
        Dim afStepSize() As Single = {1}

        ' Must come before the measurement-name loop, the description and
        ' InitializeDisplaySettings, which all read from it.
        moPattern = New CPatternCandleTAS

        ReDim sMeasurementNames(moPattern.NumMeasurements - 1)
        For i = 0 To moPattern.NumMeasurements - 1
            sMeasurementNames(i) = moPattern.MeasurementName(i)
        Next

        ' Begins with the pattern's description, then two spaces and this system's own text.
        sDescription = moPattern.Description & "  The " & _
                "PAT-CN-TAS system fires signals when the tasuki candle pattern is recognized.  The Tasuki Gaps are continuation patterns.  " & _
                "Upside Tasuki Gaps occur in an uptrend: a gap is observed after the first bar, followed by a black bar caused by temporary profit taking.  " & _
                "The uptrend is expected to continue.  Similarly, a Downside Tasuki Gap is the result of investors taking advantage of the low buying price and " & _
                "should confirm an ongoing downtrend."

        InitializeSystem(enuSystemClass.DLL)

        InitializeDescription("CPS: Tasuki Candle Pattern", "PAT-CN-TAS", sDescription)

        InitializeParameters(1, sParameterNames, eParameterTypes, afParameterDefaults)

        ' Takes the line count from the pattern, while sLineNames, lLineColors and eLineStyles
        ' each hold two entries.
        InitializeDisplaySettings(moPattern.NumLines, sLineNames, lLineColors, eLineStyles)

        InitializeParameterDisplaySettings(afDefaultLo, afDefaultHi)

        InitializeOptimization(afDefaultLo, afDefaultHi, afStepSize, abOptimizeHiParam)

        InitializeSystemMeasurements(sMeasurementNames.Length, sMeasurementNames)
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Tasuki Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return 5
    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Always True, with sErrorDescription left untouched.
        Return True
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                             ByVal lEndRec As Integer, _
                             ByVal oDP As CNSDPBase, _
                             ByVal oSignals As CSignalsBase, _
                             ByVal oIndicators As CIndicatorLibBase)

        ' Strength arrives as ParameterValue(0) and is cast to enuPatternPower; no plot, flag
        ' False, and the result is ignored.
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
        ' Covers all records, 0 to NumRec - 1, rather than a caller-given range, and passes the
        ' plot with the flag True.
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

        ' Because afMeasurement is ByRef, the caller's variable ends up holding the returned
        ' array.
        afMeasurement = RunSystemMeasurements(lStartRec, lEndRec, oDP, oIndicators, moPattern, nIndex)
    End Sub


End Class
