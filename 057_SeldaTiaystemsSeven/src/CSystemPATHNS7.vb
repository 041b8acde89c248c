' Exposes the head-and-shoulders pattern as a system, with setup delegated to the shared
' modPatternSystemInit helper. CreateSignals and CreatePlot each copy the editable system
' parameters into the single moPattern instance. They then call RunSignals with the last system
' parameter and the bounds 0 and 100000. CreatePlot also copies line styling first and plots the
' returned results. WarmupPeriod takes its length from one parameter's maximum.
Imports CallaRo

Public Class CSystemPATHNS7
    Inherits CSystemBase

    Private moPattern As New TorveRo.CPatternHeadShoulders

    Public Sub New()
        ' InitializeSystem runs first, then the helper fills in names and parameters from the
        ' pattern. InitializeDescription then registers the Name, ShortName and Description values
        ' read back from the base.
        InitializeSystem(enuSystemClass.scPattern)
        modPatternSystemInit.InitializePatternSystem(Me, moPattern, "CPS7: Head and Shoulders Pattern", "PAT7-HNS", "head and shoulders")
        InitializeDescription(293, Name, ShortName, Description)
    End Sub

    ''' <summary>
    ''' Copies line styling, then parameters, then runs over records 0 to oDP.NumRec - 1 with
    ''' plotting enabled, and draws the returned results.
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
        ' Maps the system's editable-parameter list back onto pattern indices. Enum-typed
        ' parameters are passed as strings and the rest as Singles.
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
    ''' Returns the maximum allowed for system parameter 5. The Single is converted to Integer by
    ''' rounding to nearest with ties to even, so 20.5 gives 20 and 21.5 gives 22.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        '+++ Return the maximum lookback period required for valid calculations
        Return afMaxParam(5)

    End Function

End Class
