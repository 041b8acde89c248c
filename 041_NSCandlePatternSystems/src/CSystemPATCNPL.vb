' Packages one piercing/dark cloud cover candle pattern object as a trading system driven by a
' single Strength parameter. The constructor reads measurement names, description and line count
' from the pattern, then calls the base class's initialize routines in turn. CreateSignals and
' CreatePlot both run the pattern through RunSignals with Strength cast to enuPatternPower,
' CreatePlot first copying line display settings onto it, and CalculateSystemMeasurements runs it
' through RunSystemMeasurements.
Imports System.Drawing
Imports CallaRo
Imports JalmeRo
Imports SeldaTia


Public Class CSystemPATCNPL
    Inherits CSystemBase

    Dim moPattern As CPatternBase
    ''' <summary>
    ''' Piercing/Dark Cloud Cover system
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim i As Integer
        Dim sMeasurementNames() As String
        Dim sDescription As String

        Dim sLineNames() As String = {"Shorts", "Longs"}
        Dim lLineColors() As Color = {Color.Red, Color.LimeGreen}
        Dim eLineStyles(1) As enuLineStyle

        ' A single parameter named Strength with default 1; the count passed to
        ' InitializeParameters is 1 to match.
        Dim sParameterNames() As String = {"Strength"}
        Dim eParameterTypes() As enuParamType = {enuParamType.None}
        Dim afParameterDefaults() As Single = {1}

        ' Strength is shown and optimized between 1 and 5, stepping by 1.
        Dim afDefaultLo() As Single = {1}
        Dim afDefaultHi() As Single = {5}

        Dim abOptimizeLoParam(0), abOptimizeHiParam(0) As Boolean
        Dim afStepSize() As Single = {1}

        moPattern = New CPatternCandlePL

        ' Holds exactly NumMeasurements names; a count of 0 gives an empty array and no loop
        ' passes.
        ReDim sMeasurementNames(moPattern.NumMeasurements - 1)
        For i = 0 To moPattern.NumMeasurements - 1
            sMeasurementNames(i) = moPattern.MeasurementName(i)
        Next

        ' The pattern's description is placed first, followed by two spaces and this system's
        ' text.
        sDescription = moPattern.Description & "  The " & _
                "PAT-CN-PL system fires signals when the piercing/dark cloud cover candle pattern is recognized.  " & _
                " The Piercing Line pattern forms when a market opens in the same direction as a move, often on a gap, and then pulls " & _
                " back to close deep in the range of the prior bar's candle, thereby piercing the prior bar's range."

        InitializeSystem(enuSystemClass.DLL)

        InitializeDescription("CPS: Piercing/Dark Cloud Cover Candle Pattern", "PAT-CN-PL", sDescription)

        InitializeParameters(1, sParameterNames, eParameterTypes, afParameterDefaults)

        InitializeDisplaySettings(moPattern.NumLines, sLineNames, lLineColors, eLineStyles)

        InitializeParameterDisplaySettings(afDefaultLo, afDefaultHi)

        InitializeOptimization(afDefaultLo, afDefaultHi, afStepSize, abOptimizeHiParam)

        InitializeSystemMeasurements(sMeasurementNames.Length, sMeasurementNames)
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Piercing/Dark Cloud Cover Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Constant 5, independent of afMaxParm and of Strength.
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

        ' Results are not kept here; no plot is passed and the flag is False. The 0 and 250 are
        ' the same constants CreatePlot uses.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, CType(ParameterValue(0), enuPatternPower), 0, 250)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)
        Dim i As Integer
        Dim oPatternResult As CPatternBase.TypePatternResult()

        ' NumLines came from moPattern.NumLines in the constructor, so each index i names the same
        ' line in both objects.
        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = LineColor(i)
            moPattern.LineStyle(i) = LineStyle(i)
            moPattern.LineWidth(i) = LineWidth(i)
        Next
        ' Runs over every record, 0 to NumRec - 1, and keeps the results for PlotSignals.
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
