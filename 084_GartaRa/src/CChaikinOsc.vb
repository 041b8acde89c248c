''' <summary>
''' Chaikin Oscillator over high, low, close and volume. It takes no parameters.
''' </summary>
Public NotInheritable Class CChaikinOsc
    Inherits CallaRo.CIndicatorBase

    Public Sub New()

        Dim asIO() As String = {"Indicator"} 'Series Names
        Dim aColors() As System.Drawing.Color = {Color.Green} 'Series Colors
        'Initialization
        InitializeIndicator(CallaRo.enuIndicatorType.SeparateWindow)   'Plot in window other than main Price window
        InitializeDescription("Chaikin Oscillator", "CHOSC")                    'Set Indicator Full Name and Short Name
        ' Only names and colors are passed here; no line style or width array is given.
        InitializeDisplaySettings(1, asIO, aColors) 'Series output the indicator generates

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

        Dim afIndicator() As Single 'Indicator output struct

        With oDP

            'Execute the indicator into a local variable
            'In this example, the whole indicator is executed however you may wish to run the indicator
            'from your chosen index to some time index thereafter - this is possible by varying the start
            'and end parameters.
            If oIndicators.indChaikinOsc(0, .NumRec, .ArrHigh(), .ArrLow, .ArrClose(), .ArrVolume(), afIndicator) Then

                'Plot price indicator as a simple line
                '(see CSystemPlotBase for more indicator plotting options)
                oPlot.PlotFullIndicator(0, .NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                ' The scale is taken from the indicator series itself, which is passed as both
                ' high and low.
                oPlot.PlotFullScaleAuto(arrHigh:=afIndicator, arrLow:=afIndicator)

            End If

        End With

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        'No parameters, always valid
        Return True

    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim bResult As Boolean

        'See comments under Indicator.Plot above for further information
        With oDP

            ' Computed over the full range, from 0 to NumRec, directly into the long array.
            bResult = oIndicators.indChaikinOsc(0, .NumRec, .ArrHigh(), .ArrLow(), .ArrClose(), .ArrVolume(), afLongIndicator)
            ' Both sides share one array.
            If bResult Then afShortIndicator = afLongIndicator
            bSeperateArrays = False

        End With

        Return bResult

    End Function

End Class
