' Builds a trading system that signals where a three-white-soldiers or three-black-crows candle
' pattern, found by a CPatternCandleTSC object, completes. The constructor makes that pattern
' object, takes its description, measurement names and line count, and registers a Strength
' parameter limited to 1 to 5. CreateSignals, CreatePlot and CalculateSystemMeasurements pass that
' one pattern object to the module helpers, which find the patterns, filter them by strength and
' bar span, and add a signal at each qualifying end bar.
Imports System.Drawing
Imports CallaRo
Imports CallaRo.CPatternBase
Imports SeldaTia
Imports JalmeRo

''' <summary>
''' SystemPATCNTSC implements a three white soldiers/black crows candle pattern system.
''' </summary>
Public Class CSystemPATCNTSC
    Inherits CSystemBase
    ''' <summary>
    ''' Created in the constructor and reused by all overrides; CreatePlot changes its line
    ''' settings.
    ''' </summary>
    Private moPattern As CPatternBase

    Public Sub New()
        MyBase.New()
        '- Define Directional Systems
        Dim sSignalsTypes As String() = New String() {"Shorts", "Longs"}
        ' Index 0 colors the Shorts line and index 1 the Longs line.
        Dim aSignalsColors As Color() = New Color() {Color.Red, Color.LimeGreen}
        Dim aSignalStyles(1) As enuLineStyle
        '- Define the parameters of the system (strength)
        Dim asParamNames As String() = New String() {"Strength"}
        Dim aeParamTypes As enuParamType() = New enuParamType() {enuParamType.am_EnumList}
        ' A strength of 1 admits results of strength 1 and above; a higher value narrows the
        ' signals.
        Dim afParamValues As Single() = New Single() {1.0F}

        '- Set Parameter Optimization Minimums
        Dim afParamMin As Single() = New Single() {1.0F}
        Dim afParamMax As Single() = New Single() {5.0F}

        '- Set Default Parameter Optimization Flags
        Dim abParamDefaultOptimizeFlag(0) As Boolean

        '- Set Optimization Flags
        Dim abOptimizeFlags(0) As Boolean

        '- Set Optimization Step Values
        Dim afOptStepValues As Single() = New Single() {1.0F}

        '- Set default minimum and maximum parameter optimization values
        '- These values should be optimizeable thus this should be true for most parameters.
        '- Period values and values which have more complicated relationships between 
        '- Parameters should be declared false

        '- Instantiate signal object 
        moPattern = New CPatternCandleTSC()

        Dim lMeasure As Integer
        ' When NumMeasurements is 0 this array is empty and the loop is skipped.
        Dim asMeasurementNames(moPattern.NumMeasurements - 1) As String
        For lMeasure = 0 To moPattern.NumMeasurements - 1
            asMeasurementNames(lMeasure) = moPattern.MeasurementName(lMeasure)
        Next

        Dim sDescription As String = moPattern.Description & _
             "  The PAT-CN-TSC system fires signals when the three whilte sodiers/black crows candle pattern is recognized. " & _
             "   The Three White Sodliers/Black Crows is a reversal pattern identified by three consecutive bars " & _
             "with close prices that suggest future market strength."

        '- Send the data back to the system
        Call InitializeSystem(enuSystemClass.am_CandlePattern)
        Call InitializeDescription("CPS: Three White Sodliers/Black Crows Candle Pattern", "PAT-CN-TSC", sDescription)
        Call InitializeParameters(1, asParamNames, aeParamTypes, afParamValues)
        ' The line count comes from the pattern, and CreatePlot later copies settings for NumLines
        ' lines into it.
        Call InitializeDisplaySettings(moPattern.NumLines, sSignalsTypes, aSignalsColors, aSignalStyles, Nothing)
        Call InitializeParameterDisplaySettings(afParamMin, afParamMax)
        Call InitializeOptimization(afParamMin, afParamMax, afOptStepValues, abOptimizeFlags)
        ' The length of the names array is the measurement count.
        Call InitializeSystemMeasurements(asMeasurementNames.Length, asMeasurementNames)
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Three White Soldiers/Black Crows Candle Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Fixed at five bars whatever afMaxParm holds.
        Return 5
    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, _
                                     ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        ' A bearish result is signalled long instead when a later result ending on the same bar is
        ' bullish and passes the checks, e.g. a short at bar 50 followed by a qualifying long
        ' ending at bar 50.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, _
                   CType(ParameterValue(0), enuPatternPower), 0, 250)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
           ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim lIndex As Integer
        For lIndex = 0 To NumLines - 1
            ' Copies the line settings before RunSignals, so the pattern draws with them.
            moPattern.LineColor(lIndex) = LineColor(lIndex)
            moPattern.LineStyle(lIndex) = LineStyle(lIndex)
            moPattern.LineWidth(lIndex) = LineWidth(lIndex)
        Next
        ' Runs over every record, 0 to NumRec - 1, with oPlot set, and keeps only the results that
        ' produced signals.
        Dim atResults As TypePatternResult() = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, _
            CType(ParameterValue(0), enuPatternPower), 0, 250)
        ' Does nothing when RunSignals returned Nothing.
        PlotSignals(atResults, oDP, oSignals, oIndicators, oPlot, True, moPattern)
    End Sub

    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, _
                                            ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
                                            ByVal nIndex As Integer, ByRef afMeasurement() As Single)
        ' Returns an array of lEndRec + 2 values that is zero except at pattern end bars, which
        ' hold measurement nIndex.
        afMeasurement = RunSystemMeasurements(lStartRec, lEndRec, oDP, oIndicators, moPattern, nIndex)
    End Sub

End Class
