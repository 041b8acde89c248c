' Exposes the range pattern as a system and leaves setup to modPatternSystemInit. CreateSignals
' and CreatePlot both refresh the shared moPattern's editable parameters from the system before
' calling RunSignals with the last system parameter and the bounds 0 and 100000. CreatePlot
' additionally copies line styling beforehand and plots what RunSignals returns.
Imports CallaRo

Public Class CSystemPATRNG7
    Inherits CSystemBase

    Private moPattern As New TorveRo.CPatternRanges

    Public Sub New()
        ' The helper configures the system from the pattern. InitializeDescription then
        ' re-registers the Name, ShortName and Description that the base now exposes.
        InitializeSystem(enuSystemClass.scPattern)
        modPatternSystemInit.InitializePatternSystem(Me, moPattern, "CPS7: Range Pattern", "PAT7-RNG", "range")
        InitializeDescription(293, Name, ShortName, Description)
    End Sub

    ''' <summary>
    ''' Styling goes into the pattern before parameters and the run, so the plotted results use the
    ''' current colours, styles and widths.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim oResult() As CPatternBase.TypePatternResult
        Dim lNIX As Integer
        Dim lNIY As Integer
        Dim lNIZ As Integer

        '+++ Initialize line styles and colors
        For lNIX = 0 To NumLines - 1
            With moPattern
                .LineColor(lNIX) = LineColor(lNIX)
                .LineStyle(lNIX) = LineStyle(lNIX)
                .LineWidth(lNIX) = LineWidth(lNIX)
            End With
        Next lNIX

        '+++ Populate the pattern with parameters from the system
        lNIY = 0
        With moPattern
            For lNIZ = 0 To .NumParameters - 1
                If .ParameterEditable(lNIZ) Then
                    If moPattern.ParameterType(lNIZ) = enuParamType.eDisplayEnum Then
                        moPattern.ParameterValueString(lNIZ) = ParameterValueString(lNIY)
                    Else
                        .ParameterValue(lNIZ) = ParameterValue(lNIY)
                    End If
                    lNIY += 1
                End If
            Next lNIZ
        End With

        '+++ Get the signals
        oResult = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, ParameterValue(NumParameters - 1), 0, 100000)

        '+++ And plot them
        PlotSignals(oResult, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim lNIX As Integer
        Dim lNIY As Integer

        '+++ Populate the pattern with parameters from the system
        lNIX = 0
        ' lNIX follows the editable-only system numbering, while lNIY walks every pattern
        ' parameter.
        With moPattern
            For lNIY = 0 To .NumParameters - 1
                If .ParameterEditable(lNIY) Then
                    If moPattern.ParameterType(lNIY) = enuParamType.eDisplayEnum Then
                        moPattern.ParameterValueString(lNIY) = ParameterValueString(lNIX)
                    Else
                        .ParameterValue(lNIY) = ParameterValue(lNIX)
                    End If
                    lNIX += 1
                End If
            Next lNIY
        End With

        '+++ Now run the signals
        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, ParameterValue(NumParameters - 1), 0, 100000)

    End Sub

    ''' <summary>
    ''' Uses the maximum of system parameter 1 as the warm-up length. The conversion to Integer
    ''' rounds half to even, for example 9.5 becomes 10 and 10.5 becomes 10.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        '+++ Return the maximum lookback period required for valid calculations
        Return afMaxParam(1)

    End Function

End Class
