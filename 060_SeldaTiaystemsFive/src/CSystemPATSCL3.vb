' Adapts a scallop pattern recognizer into a system that InitializePatternSystem sets up. Before
' each run, CreatePlot and CreateSignals copy this system's parameter values onto the recognizer's
' editable parameters, then call RunSignals with the last system parameter as the strength.
' CreatePlot also pushes line settings first, covers every record with plotting on, and draws
' through PlotSignals.
Imports CallaRo
Imports TorveRo
Imports SeldaTiaThree
Imports JalmeRo

Public Class CSystemPATSCL3
    Inherits CSystemBase
    ''' <summary>
    ''' The shared recognizer, which receives parameter values and line settings on every call.
    ''' </summary>
    Dim moPattern As New CPatternScallops()

    Public Sub New()
        InitializeSystem(enuSystemClass.Pattern)
        modPatternSystemInit.InitializePatternSystem(Me, moPattern, "CPS3: Scallop Pattern", "PAT3-SCL", "scallop")
    End Sub
    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)
        Dim naSignals() As CPatternBase.TypePatternResult, i As Integer, j As Integer, nParamCount As Integer
        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = LineColor(i)
            moPattern.LineStyle(i) = LineStyle(i)
            moPattern.LineWidth(i) = LineWidth(i)
        Next i
        ' nParamCount walks this system's parameter list while j walks the recognizer's, and
        ' non-editable recognizer parameters consume no system value. For example, if only
        ' recognizer parameters 0, 2 and 4 are editable, system values 0, 1 and 2 land on 0, 2 and
        ' 4. TEXT parameters go through the string accessors.
        For j = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(j) Then
                If moPattern.ParameterType(j) = enuParamType.TEXT Then
                    moPattern.ParameterValueString(j) = ParameterValueString(nParamCount)
                Else
                    moPattern.ParameterValue(j) = ParameterValue(nParamCount)
                End If
                nParamCount += 1
            End If
        Next j
        ' The last system parameter supplies the strength, and 0 and 100000 fill the remaining
        ' RunSignals arguments. The run spans all records.
        naSignals = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, ParameterValue(NumParameters - 1), 0, 100000)
        PlotSignals(naSignals, oDP, oSignals, oIndicators, oPlot, True, moPattern)
    End Sub
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)
        Dim naSignals() As CPatternBase.TypePatternResult, i As Integer, j As Integer, nParamCount As Integer
        ' Uses the same editable-only mapping as CreatePlot, so the two loops must stay identical.
        For j = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(j) Then
                If moPattern.ParameterType(j) = enuParamType.TEXT Then
                    moPattern.ParameterValueString(j) = ParameterValueString(nParamCount)
                Else
                    moPattern.ParameterValue(j) = ParameterValue(nParamCount)
                End If
                nParamCount += 1
            End If
        Next j
        ' No plot is attached and the requested range is used. The returned results are not used
        ' afterwards.
        naSignals = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, ParameterValue(NumParameters - 1), 0, 100000)
    End Sub

    ''' <summary>
    ''' Warm-up is entry 1 of afMaxParam as passed in, converted to Integer on return.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return afMaxParam(1)
    End Function
End Class
