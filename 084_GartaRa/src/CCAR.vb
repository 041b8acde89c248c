''' <summary>
''' CAR series computed from the close prices alone and drawn in its own window. It has no
''' parameters to check.
''' </summary>
Public NotInheritable Class CCAR
    Inherits CallaRo.CIndicatorBase

    Public Sub New()

        Dim asIO() As String = {"Indicator"} 'Series Names
        Dim aColors() As System.Drawing.Color = {Color.DarkRed} 'Series Colors
        ' An upper bound of 0 declares one element holding the enum's zero value. Any later series
        ' take their style from this item.
        Dim aLineStyle(0) As CallaRo.enuLineStyle                 'Series Styles -shorter array results in 
        '                                                         'remaining series being filled with the
        '                                                         'first item within the array.
        'Initialization
        InitializeIndicator(CallaRo.enuIndicatorType.SeparateWindow)   'Plot in window other than main Price window
        InitializeDescription("CAR", "CAR")                    'Set Indicator Full Name and Short Name
        InitializeDisplaySettings(1, asIO, aColors, aLineStyle) 'Series output the indicator generates

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

        Dim afIndicator() As Single 'Indicator output struct

        With oDP

            'Execute the indicator into a local variable
            'In this example, the whole indicator is executed however you may wish to run the indicator
            'from your chosen index to some time index thereafter - this is possible by varying the start
            'and end parameters.
            If oIndicators.indCAR(0, .NumRec, .ArrClose(), afIndicator) Then

                'Plot price indicator as a simple line
                '(see CSystemPlotBase for more indicator plotting options)
                oPlot.PlotPriceIndicator(0, .NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0))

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

            ' The full range, from index 0 to NumRec, is written into the long array.
            bResult = oIndicators.indCAR(0, .NumRec, .ArrClose(), afLongIndicator)
            ' The short side gets an element-by-element copy, not the same array. When the
            ' calculation fails, it is not assigned.
            If bResult Then afShortIndicator = CType(afLongIndicator.Clone, Single())
            bSeperateArrays = False

        End With

        Return bResult

    End Function

End Class
