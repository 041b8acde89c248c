' Adapts a top and bottom pattern object to the system framework, leaving the parameter and
' display setup to a shared helper in modPatternSystemInit. After the helper runs, the constructor
' passes the system's Name, ShortName and Description back through InitializeDescription.
' CreateSignals and CreatePlot copy the editable system parameter values into the same pattern
' instance, then call RunSignals with the last system parameter as the run value. CreatePlot also
' copies the line settings and plots the results. WarmupPeriod takes its value from the maximum of
' system parameter 5.
Imports TorveRo
Imports CallaRo

''' <summary>
''' Top/bottom system.
''' </summary>
Public Class CSystemPATTBM7
    Inherits CSystemBase

    ''' <summary>
    ''' Pattern instance shared by both run methods; the values written into it persist between
    ''' calls.
    ''' </summary>
    Private moPattern As CPatternTopBottom

    Public Sub New()
        moPattern = New CPatternTopBottom
        ' Sets the system class to pattern before the shared helper configures the parameters.
        InitializeSystem(enuSystemClass.scPattern)
        modPatternSystemInit.InitializePatternSystem(Me, moPattern, "CPS7: Tops and Bottoms Pattern", "PAT7-TBM", "top and bottom")
        InitializeDescription(293, Name, ShortName, Description)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim i As Integer
        Dim j As Integer
        ' k starts at 0 and counts only editable parameters; if pattern parameter 1 is not
        ' editable, pattern parameter 2 takes system parameter 1.
        Dim k As Integer

        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = LineColor(i)
            moPattern.LineStyle(i) = LineStyle(i)
            moPattern.LineWidth(i) = LineWidth(i)
        Next i

        ' Only editable parameters are mapped. Non-editable ones keep whatever the pattern holds,
        ' whereas the scallops system resets them to their fixed values.
        For j = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(j) Then
                If moPattern.ParameterType(j) = enuParamType.etTimeSpan Then
                    moPattern.ParameterValueString(j) = ParameterValueString(k)
                Else
                    moPattern.ParameterValue(j) = ParameterValue(k)
                End If
                k = k + 1
            End If
        Next j

        ' Scans the whole series, from 0 to NumRec - 1, for plotting.
        Dim oResults() As CPatternBase.TypePatternResult = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, Me.ParameterValue(Me.NumParameters - 1), 0, 100000)
        PlotSignals(oResults, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim i As Integer

        Dim j As Integer
        For i = 0 To moPattern.NumParameters - 1
            If moPattern.ParameterEditable(i) Then
                If moPattern.ParameterType(i) = enuParamType.etTimeSpan Then
                    moPattern.ParameterValueString(i) = Me.ParameterValueString(j)
                Else
                    moPattern.ParameterValue(i) = Me.ParameterValue(j)
                End If
                j = j + 1
            End If
        Next i

        Dim oPlot As CSystemPlotBase = Nothing
        ' Scans only nStartRec to nEndRec with no plot object, unlike the whole-series run in
        ' CreatePlot.
        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, oPlot, False, moPattern, Me.ParameterValue(Me.NumParameters - 1), 0, 100000)

    End Sub

    ''' <summary>
    ''' Single to Integer rounds half to even, so a maximum of 20.5 for system parameter 5 gives 20.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        ' afMaxParam needs at least six entries, since index 5 is its sixth.
        Return afMaxParam(5)

    End Function

End Class
