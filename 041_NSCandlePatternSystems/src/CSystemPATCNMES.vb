' Adapts one morning/evening stars candle pattern object to the system base class, exposing a
' single Strength setting. Construction order matters: the pattern is made first because the
' measurement names, description and display line count are read from it before the base-class
' initialize calls. Afterwards the same instance serves three paths: signal creation over a given
' record range, plotting over all records, and measurement calculation for a chosen index.
Imports System.Drawing
Imports CallaRo
Imports JalmeRo
Imports SeldaTia


Public Class CSystemPATCNMES
    Inherits CSystemBase

    ''' <summary>
    ''' Owned by this system and reused by every call; CreatePlot overwrites its line settings each
    ''' time it runs.
    ''' </summary>
    Dim moPattern As CPatternBase
    ''' <summary>
    ''' Morning/Evening Stars system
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

        moPattern = New CPatternCandleMES

        ' ReDim to NumMeasurements - 1 makes room for exactly NumMeasurements names; for example a
        ' count of 3 gives indices 0, 1 and 2, all filled by the loop.
        ReDim sMeasurementNames(moPattern.NumMeasurements - 1)
        For i = 0 To moPattern.NumMeasurements - 1
            sMeasurementNames(i) = moPattern.MeasurementName(i)
        Next

        sDescription = moPattern.Description & "  The " & _
                "PAT-CN-MES system fires signals when the morning/evening stars candle pattern is recognized.  The Morning Star is a bullish pattern " & _
                "formed when a small body is located below two surrounding candles.  The Evening Star is a bearish pattern formed when a small body is located " & _
                "above two surrounding candles."

        InitializeSystem(enuSystemClass.DLL)

        InitializeDescription("CPS: Morning/Evening Stars Candle Pattern", "PAT-CN-MES", sDescription)

        InitializeParameters(1, sParameterNames, eParameterTypes, afParameterDefaults)

        ' The line count comes from the pattern, while the name, color and style arrays each hold
        ' two entries.
        InitializeDisplaySettings(moPattern.NumLines, sLineNames, lLineColors, eLineStyles)

        InitializeParameterDisplaySettings(afDefaultLo, afDefaultHi)

        InitializeOptimization(afDefaultLo, afDefaultHi, afStepSize, abOptimizeHiParam)

        ' sMeasurementNames.Length equals NumMeasurements after the ReDim above.
        InitializeSystemMeasurements(sMeasurementNames.Length, sMeasurementNames)
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Morning/Evening Star Candle Pattern"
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

        ' ParameterValue(0) is the Strength value, cast to enuPatternPower; with no plot and the
        ' flag False, the returned results are dropped.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, CType(ParameterValue(0), enuPatternPower), 0, 250)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)
        Dim i As Integer
        Dim oPatternResult As CPatternBase.TypePatternResult()

        ' Copies each line's current color, style and width onto the pattern so the run below uses
        ' them.
        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = LineColor(i)
            moPattern.LineStyle(i) = LineStyle(i)
            moPattern.LineWidth(i) = LineWidth(i)
        Next
        ' Same constants as CreateSignals, but over records 0 to NumRec - 1 with the plot and the
        ' flag True; the results go to PlotSignals.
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

        ' nIndex is forwarded unchanged, and the ByRef afMeasurement is replaced by the returned
        ' array.
        afMeasurement = RunSystemMeasurements(lStartRec, lEndRec, oDP, oIndicators, moPattern, nIndex)
    End Sub


End Class
