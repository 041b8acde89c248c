' Presents one three inside up/down candle pattern object as a trading system with a single
' Strength parameter. In the constructor the pattern is made first, and its measurement names,
' description and line count then feed the base-class initialize calls. CreateSignals runs the
' pattern over a requested record range, CreatePlot copies line display settings onto it and runs
' it over every record before plotting, and CalculateSystemMeasurements gets measurements for one
' index.
Imports System.Drawing
Imports CallaRo
Imports JalmeRo
Imports SeldaTia


Public Class CSystemPATCNTI
    Inherits CSystemBase

    ''' <summary>
    ''' One pattern object for this system, reused by every call below.
    ''' </summary>
    Dim moPattern As CPatternBase
    ''' <summary>
    ''' Three Inside Up/Down system
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim i As Integer
        Dim sMeasurementNames() As String
        Dim sDescription As String

        Dim sLineNames() As String = {"Shorts", "Longs"}
        Dim lLineColors() As Color = {Color.Red, Color.LimeGreen}
        ' Two style slots, upper bound 1, left at the enum's default value.
        Dim eLineStyles(1) As enuLineStyle

        Dim sParameterNames() As String = {"Strength"}
        Dim eParameterTypes() As enuParamType = {enuParamType.None}
        Dim afParameterDefaults() As Single = {1}

        ' Strength is bounded 1 to 5 for display and optimization, stepping by 1.
        Dim afDefaultLo() As Single = {1}
        Dim afDefaultHi() As Single = {5}

        Dim abOptimizeLoParam(0), abOptimizeHiParam(0) As Boolean
        Dim afStepSize() As Single = {1}

        moPattern = New CPatternCandleTI()

        ' Makes exactly NumMeasurements slots; with a count of 2 the loop fills indices 0 and 1.
        ReDim sMeasurementNames(moPattern.NumMeasurements - 1)
        For i = 0 To moPattern.NumMeasurements - 1
            sMeasurementNames(i) = moPattern.MeasurementName(i)
        Next

        sDescription = moPattern.Description & "  The " & _
                "PAT-CN-TI system fires signals when the three inside up/down candle pattern is recognized.   " & _
                " The Three Inside is an extension of the Harami pattern.  A third bar is awaited for and used as confirmation of the " & _
                "actual reversal."

        InitializeSystem(enuSystemClass.DLL)

        InitializeDescription("CPS: Three Inside Candle Pattern", "PAT-CN-TI", sDescription)

        InitializeParameters(1, sParameterNames, eParameterTypes, afParameterDefaults)

        InitializeDisplaySettings(moPattern.NumLines, sLineNames, lLineColors, eLineStyles)

        InitializeParameterDisplaySettings(afDefaultLo, afDefaultHi)

        InitializeOptimization(afDefaultLo, afDefaultHi, afStepSize, abOptimizeHiParam)

        ' sMeasurementNames.Length equals moPattern.NumMeasurements after the ReDim, so name count
        ' and names agree.
        InitializeSystemMeasurements(sMeasurementNames.Length, sMeasurementNames)
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Three Inside Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Fixed 5 whatever afMaxParm contains.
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

        ' Strength comes from ParameterValue(0) cast to enuPatternPower; 0 and 250 are the same
        ' constants used in CreatePlot.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, CType(ParameterValue(0), enuPatternPower), 0, 250)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)
        Dim i As Integer
        Dim oPatternResult As CPatternBase.TypePatternResult()

        ' Each line's current color, style and width reach the pattern before RunSignals runs with
        ' the plot; NumLines was set from moPattern.NumLines.
        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = LineColor(i)
            moPattern.LineStyle(i) = LineStyle(i)
            moPattern.LineWidth(i) = LineWidth(i)
        Next
        ' Results are kept here, unlike in CreateSignals, and handed to PlotSignals with the same
        ' pattern.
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

        ' The returned array replaces the caller's afMeasurement through the ByRef parameter.
        afMeasurement = RunSystemMeasurements(lStartRec, lEndRec, oDP, oIndicators, moPattern, nIndex)
    End Sub


End Class
