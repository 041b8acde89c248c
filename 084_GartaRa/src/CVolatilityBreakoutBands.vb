' Draws two price-overlay bands from the indicator library's volatility breakout range, which
' takes high, low and close, an integer Periods count and a percentage Range. Plot and
' GetEntryFilterData make the same library call. Plot draws each band as its own price line,
' starting just after the first Periods bars, while the entry filter returns the two bands as
' distinct long and short arrays. ValidParameters requires at least 2 periods and a Range that is
' not negative.
Option Strict On
Option Explicit On

Public NotInheritable Class CVolatilityBreakoutBands
    Inherits CallaRo.CIndicatorBase

    Public Sub New()
        Dim sDescription As String = "The indicator calculates volatility bands based on a percentage of the market's average true range."
        Call MyBase.InitializeIndicator(CallaRo.enuIndicatorType.iPass)
        Call MyBase.InitializeDescription( _
            "Volatility Breakout Bands", _
            "VTYB_BANDS", _
            sDescription)
        ' Two lines with no line names; the colour and style arrays hold one entry per band, index
        ' 0 for the long band and index 1 for the short.
        Call MyBase.InitializeDisplaySettings( _
            2, _
            Nothing, _
            New Color() {Color.Green, Color.Green}, _
            New CallaRo.enuLineStyle(1) {}, _
            Nothing)
        ' Range is a percent field defaulting to 80, and it is passed to the library as a Single
        ' without rounding, unlike Periods.
        Call MyBase.InitializeParameters( _
            2, _
            New String() {"Periods", "Range"}, _
            New CallaRo.enuParamType() {CallaRo.enuParamType.FldNumeric, CallaRo.enuParamType.FldPercent}, _
            New Single() {4, 80})
        Call MyBase.InitializeParameterDisplaySettings( _
            New Single() {3, 40}, _
            New Single() {30, 200}, _
            Nothing, Nothing, Nothing, Nothing)
        ' Optimization tries Periods 3, 5, 7 and 9 and Range 40 to 140 in steps of 20.
        Call MyBase.InitializeOptimization( _
            New Single() {3, 40}, _
            New Single() {9, 140}, _
            New Single() {2, 20}, _
            New Boolean() {True, True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        ' Drawing begins at Periods + 1, so with the default of 4 the first bar drawn is bar 5 and
        ' earlier bars are left blank.
        Dim lMinPeriods As Integer = CInt(mafParamValue(0)) + 1
        Dim afLong() As Single
        Dim afShort() As Single
        With oDP
            ' The last argument is passed as Nothing in both library calls of this class.
            If oIndicators.indVolatilityBreakoutRange( _
                0, .NumRec, _
                .ArrHigh, .ArrLow, .ArrClose, _
                CInt(mafParamValue(0)), mafParamValue(1), afLong, afShort, Nothing) Then
                Call oPlot.PlotPriceIndicator(lMinPeriods, _
                                              .NumRec - 1, _
                                              afLong, _
                                              manLineColor(0), manLineStyle(0), manLineWidth(0))
                Call oPlot.PlotPriceIndicator(lMinPeriods, _
                                              .NumRec - 1, _
                                              afShort, _
                                              manLineColor(1), manLineStyle(1), manLineWidth(1))
            End If
        End With
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) < 2 Then
            sErrorDescription = "ATR Periods cannot be less than two (2)."
        Else
            ' A Range of 0 is accepted here even though the display settings start at 40.
            If mafParamValue(1) < 0 Then
                sErrorDescription = "Range cannot be less than zero (0)."
            Else
                ValidParameters = True
            End If
        End If
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        With oDP
            GetEntryFilterData = oIndicators.indVolatilityBreakoutRange( _
             0, .NumRec, _
             .ArrHigh, .ArrLow, .ArrClose, _
             CInt(mafParamValue(0)), mafParamValue(1), afLongIndicator, afShortIndicator, Nothing)
            ' Unlike the single-line indicators, the long and short outputs are distinct arrays
            ' filled by the library, so bSeperateArrays is True; it is set to True even if the
            ' call fails.
            bSeperateArrays = True
        End With
    End Function


End Class
