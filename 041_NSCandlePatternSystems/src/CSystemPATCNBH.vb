''' <summary>
''' Wraps one candle pattern object in a trading system, and the description text names it the belt
''' hold pattern. The constructor reads the pattern's measurement names and description, then
''' registers class, description, one Strength parameter, display lines, optimization ranges and
''' measurements with the base class, in that order. CreateSignals runs
''' modPatternSystemUtils.RunSignals over the requested record range with no plot. CreatePlot first
''' copies the user's line settings into the pattern, runs the same routine over every record with
''' the plot, and passes the results to PlotSignals. CalculateSystemMeasurements delegates to
''' RunSystemMeasurements with the same moPattern, so signals, plot and measurements all share that
''' one pattern instance.
''' </summary>
Public Class CSystemPATCNBH
    Inherits CallaRo.CSystemBase
    '
    Private moPattern As CallaRo.CPatternBase
    '
    '
    Public Sub New()
        ' Visual Basic requires the base constructor call to come first, and the Initialize calls
        ' below then fill in that base object's settings.
        MyBase.New()

        ' The label, color and style arrays each hold two entries in matching order: index 0 is
        ' the short line and index 1 the long line.
        Dim asListBoxDesc() As String = New String(1) {"Shorts", "Longs"}
        ' Shorts start red and longs lime green, and CreatePlot later copies these through the
        ' base LineColor into the pattern.
        Dim alColors() As System.Drawing.Color = New System.Drawing.Color() {Drawing.Color.Red, Drawing.Color.LimeGreen}
        ' Both style entries keep the enumeration's default value because none is assigned.
        Dim aenStyles() As CallaRo.enuLineStyle = New CallaRo.enuLineStyle(1) {}

        ' Only one parameter is declared, and RunSignals later reads it as ParameterValue(0), cast
        ' to the pattern power enumeration.
        Dim asParamNames() As String = {"Strength"}
        Dim apParamTypes() As CallaRo.enuParamType = {CallaRo.enuParamType.WholeNumber}
        ' Default 1, step 1 and stop at 5 give the optimizer the whole numbers 1, 2, 3, 4 and 5.
        Dim afDefaultVals() As Single = {1}
        Dim afStepSizeVals() As Single = {1}
        Dim afStopAt() As Single = {5}
        Dim alValidValues(0) As Boolean
        ' Every slot stays False, since a new Boolean array starts that way.
        Dim alOptimizeOffset(0) As Boolean
        Dim anNumSteps() As Single = {1.0F}
        Dim lWeight As Integer
        Dim asMeasurementStrings() As String
        Dim sDescription As String


        '   instantiate the pattern
        moPattern = New SeldaTia.CPatternCandleBH


        '   define system measurements
        ReDim asMeasurementStrings(moPattern.NumMeasurements - 1)

        ' Copies each pattern measurement name so the system lists the same measurements
        ' RunSystemMeasurements returns; with zero measurements, ReDim to -1 gives an empty array
        ' and this loop is skipped.
        For lWeight = 0 To moPattern.NumMeasurements - 1
            asMeasurementStrings(lWeight) = moPattern.MeasurementName(lWeight)
        Next lWeight
        '
        '   define system description
        sDescription = moPattern.Description & _
                "  The PAT-CN-BH system fires signals when the belt hold " & _
                "candle pattern is recognized.  A Belt-Hold Line is formed " & _
                "by a large body connected to a tail that moves in " & _
                "the direction of the range for the current bar.  The " & _
                "pattern is formed if a market opens low, moves higher, " & _
                "then retraces slightly before the end of the day."

        '
        Call InitializeSystem(CallaRo.enuSystemClass.CustomPatterns)
        '
        Call InitializeDescription("CPS: Belt Hold Candle Pattern", "PAT-CN-BH", sDescription)
        '
        Call InitializeParameters(1, _
            asParamNames, apParamTypes, afDefaultVals)
        '
        Call InitializeDisplaySettings(moPattern.NumLines, _
            asListBoxDesc, alColors, aenStyles, Nothing)
        '
        Call InitializeParameterDisplaySettings(afStepSizeVals, afStopAt)
        '
        Call InitializeOptimization(afStepSizeVals, afStopAt, anNumSteps, _
            alOptimizeOffset)
        '
        Call InitializeSystemMeasurements(asMeasurementStrings.Length, _
            asMeasurementStrings)
    End Sub
    '
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Belt Hold Candle Pattern"
        End Get
    End Property
    '
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' The warmup is a fixed five records, whatever maximum parameter values are passed in.
        Return 5
    End Function
    '
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Accepts every Strength value and leaves sErrorDescription unchanged.
        ValidParameters = True
    End Function
    '
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                                  ByVal oDP As CallaRo.CNSDPBase, _
                                                  ByVal oSignals As CallaRo.CSignalsBase, _
                                                  ByVal oIndicators As CallaRo.CIndicatorLibBase)
        '
        Call modPatternSystemUtils.RunSignals(lStartRec, lEndRec, oDP, oSignals, _
                    oIndicators, Nothing, False, _
                    moPattern, _
                    CType(ParameterValue(0), CallaRo.enuPatternPower), 0, 250)
    End Sub
    '
    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, _
        ByVal oSignals As CallaRo.CSignalsBase, _
        ByVal oIndicators As CallaRo.CIndicatorLibBase, _
        ByVal oPlot As CallaRo.CSystemPlotBase)
        '
        '   this is the function the pattern visual will use to create
        '   the signals and plottables

        Dim lCtr As Integer
        ' Holds the per-record results of the full run from record 0 to NumRec - 1, so PlotSignals
        ' can draw from them without running the pattern again.
        Dim anPatternResults() As CallaRo.CPatternBase.TypePatternResult

        ' The system's line color, style and width must reach the pattern before RunSignals, so
        ' the lines it plots follow the user's current display settings.
        For lCtr = 0 To NumLines - 1
            moPattern.LineColor(lCtr) = Me.LineColor(lCtr)
            moPattern.LineStyle(lCtr) = Me.LineStyle(lCtr)
            moPattern.LineWidth(lCtr) = Me.LineWidth(lCtr)
        Next lCtr
        '
        '   run signals & plottables
        anPatternResults = modPatternSystemUtils.RunSignals(0, oDP.NumRec - 1, oDP, oSignals, _
                    oIndicators, oPlot, True, moPattern, _
                    CType(ParameterValue(0), CallaRo.enuPatternPower), 0, 250)
        '
        '   store results for this plot
        Call modPatternSystemUtils.PlotSignals(anPatternResults, oDP, oSignals, _
                oIndicators, oPlot, True, moPattern)

            '
    End Sub
    '
    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                    ByVal oDP As CallaRo.CNSDPBase, _
                    ByVal oSignals As CallaRo.CSignalsBase, _
                        ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal nIndex As Integer, ByRef afMeasurement() As Single)
        '
        '   just call the patern version of this function. The functions are
        '   identical
        '
        afMeasurement = RunSystemMeasurements(lStartRec, lEndRec, oDP, oIndicators, moPattern, nIndex)
    End Sub
    '

End Class
