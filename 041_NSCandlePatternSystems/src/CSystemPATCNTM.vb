' Builds a trading system that signals on the bar where a three-methods candle pattern, found by a
' CPatternCandleTM object, completes. The constructor creates that pattern once, copies its
' measurement names and description, and registers one Strength parameter (1 to 5) and two signal
' lines through the base Initialize calls. The signal, plot and measurement overrides all pass
' that same pattern object to the shared RunSignals, PlotSignals and RunSystemMeasurements
' helpers.
Imports System.Drawing
Imports CallaRo
Imports CallaRo.CPatternBase
Imports SeldaTia
Imports JalmeRo

''' <summary>
''' SystemPATCNTM implements a three methods candle pattern system.
''' </summary>
Public Class CSystemPATCNTM
    Inherits CSystemBase
    ''' <summary>
    ''' Set once in the constructor and used by every override; CreatePlot rewrites its line
    ''' settings on each call.
    ''' </summary>
    Private moPattern As CPatternBase

    Public Sub New()
        MyBase.New()
        '- Define Directional Systems
        Dim sSignalsTypes As String() = New String() {"Shorts", "Longs"}
        ' Paired by index with sSignalsTypes, so shorts are red and longs lime green.
        Dim aSignalsColors As Color() = New Color() {Color.Red, Color.LimeGreen}
        Dim aSignalStyles(1) As enuLineStyle
        '- Define the parameters of the system (strength)
        Dim asParamNames As String() = New String() {"Strength"}
        Dim aeParamTypes As enuParamType() = New enuParamType() {enuParamType.am_EnumList}
        ' Default strength 1; RunSignals drops any result whose strength is below the chosen
        ' value.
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
        moPattern = New CPatternCandleTM()

        Dim lMeasure As Integer
        ' An upper bound of NumMeasurements - 1 gives an empty array when the pattern has no
        ' measurements, and the loop then does nothing.
        Dim asMeasurementNames(moPattern.NumMeasurements - 1) As String
        For lMeasure = 0 To moPattern.NumMeasurements - 1
            asMeasurementNames(lMeasure) = moPattern.MeasurementName(lMeasure)
        Next

        Dim sDescription As String = moPattern.Description & _
            "  The PAT-CN-TM system fires signals when the three methods candle pattern is recognized. " & _
            "   The Three Methods is a five-bar continuation pattern.  The pattern’s three middle bars identify " & _
            "a small temporary reversal in trend, revealing that investors are taking a break, while the last bar " & _
            "indicates that the initial trend is expected to resume."

        '- Send the data back to the system
        Call InitializeSystem(enuSystemClass.am_CandlePattern)
        Call InitializeDescription("CPS: Three Methods Candle Pattern", "PAT-CN-TM", sDescription)
        Call InitializeParameters(1, asParamNames, aeParamTypes, afParamValues)
        Call InitializeDisplaySettings(moPattern.NumLines, sSignalsTypes, aSignalsColors, aSignalStyles, Nothing)
        Call InitializeParameterDisplaySettings(afParamMin, afParamMax)
        Call InitializeOptimization(afParamMin, afParamMax, afOptStepValues, abOptimizeFlags)
        Call InitializeSystemMeasurements(asMeasurementNames.Length, asMeasurementNames)
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Three Methods Candle Pattern"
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
        ' Scans lStartRec to lEndRec with no plot. With Strength 3, a result of strength 2 is
        ' skipped, while one of strength 4 whose end bar minus start bar lies in 0 to 250 gives a
        ' signal at its end bar, priced at that bar's close; only one signal is added per end bar.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, _
                   CType(ParameterValue(0), enuPatternPower), 0, 250)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
           ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim lIndex As Integer
        For lIndex = 0 To NumLines - 1
            ' The pattern gets the system's line settings before it draws, so PlotSpecificPattern
            ' uses them.
            moPattern.LineColor(lIndex) = LineColor(lIndex)
            moPattern.LineStyle(lIndex) = LineStyle(lIndex)
            moPattern.LineWidth(lIndex) = LineWidth(lIndex)
        Next
        ' Unlike CreateSignals, covers every record from 0 to NumRec - 1 and passes oPlot. It
        ' returns only the results that produced a signal, or Nothing when none did.
        Dim atResults As TypePatternResult() = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, _
            CType(ParameterValue(0), enuPatternPower), 0, 250)
        ' Returns at once when atResults or oPlot is Nothing.
        PlotSignals(atResults, oDP, oSignals, oIndicators, oPlot, True, moPattern)
    End Sub

    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, _
                                            ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
                                            ByVal nIndex As Integer, ByRef afMeasurement() As Single)
        ' The array has lEndRec + 2 slots. Each found pattern writes its nIndex-th measurement at
        ' its end bar, and no strength filter applies; other slots stay 0. With lEndRec 99, a
        ' pattern ending at bar 40 sets afMeasurement(40).
        afMeasurement = RunSystemMeasurements(lStartRec, lEndRec, oDP, oIndicators, moPattern, nIndex)
    End Sub
End Class
