' Draws a linear regression forecast of a smoothed close series, with bands above and below it.
' GetLRFData does the work: it smooths closes with a simple moving average, then fits a regression
' curve, slope and standard deviation over the regression period. It projects the curve ahead by
' the forecast offset and adds or subtracts the deviation times a multiplier. GetEntryFilterData
' calls it with bands on, giving the upper band as the long array and the lower band as the short
' array. Plot draws those two bands, then calls GetLRFData again with bands off; that zeroes the
' multiplier, so the long array becomes the bare forecast line.
Imports System.Drawing


'*******************************************************************************
' Linear Regression Forecast
'*******************************************************************************
Public Class CIndicatorLinearRegressionForecast
    Inherits CallaRo.CIndicatorBase

#Region " New "
    ''' <summary>
    ''' All parameter arrays below are index-aligned: the SMA and regression periods, the forecast
    ''' offset in bars and the band multiplier that GetLRFData reads. Line 0 is the forecast, lines 1
    ''' and 2 the upper and lower bands.
    ''' </summary>
    Public Sub New()

        ' Set To False On Seperate Arrays
        Me.SeparateArrays = False

        ' Initialize Indicator
        MyBase.InitializeIndicator(CallaRo.enuIndicatorType.enuIndicatorTypePriceEnvelope)

        ' Initialize Description
        MyBase.InitializeDescription("Linear Regression Forecast", "LRF", "Linear Regression Forecast Indicator.")

        ' Initialize Display Settings
        MyBase.InitializeDisplaySettings(3, New String(2) {"Linear Regression Forecast", "Upper Band", "Lower Band"}, New Color(2) {Color.Purple, Color.Blue, Color.Red}, New CallaRo.enuLineStyle(2) {}, New Short(2) {1, 1, 1})

        ' Initialize Parameters
        MyBase.InitializeParameters(4, New String(3) {"SMA Periods", "Regression Periods", "Forecast Periods", "Band Multiplier"}, New CallaRo.enuParamType(3) {CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eSingle}, New Single(3) {14, 11, 1, 2})
        ' Initialize parameter Display Settings
        MyBase.InitializeParameterDisplaySettings(New Single(3) {1, 1, 0, 0}, New Single(3) {250, 250, 50, 10}, Nothing, Nothing, Nothing, Nothing)

        ' Initialize Optimization
        MyBase.InitializeOptimization(New Single(3) {3, 3, 0, 0}, New Single(3) {250, 250, 50, 10}, New Single(3) {4, 4, 1, 0.5}, New Boolean(3) {})

    End Sub
#End Region

#Region " Validate Parameters "
    ''' <summary>
    ''' The two periods must be at least one, while the forecast offset and the band multiplier may
    ''' be zero but not negative; a negative value in either of the latter gets the multiplier
    ''' message.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' If Valid Parameters
        If Me.ParameterValue(0) < 1 OrElse Me.ParameterValue(1) < 1 Then
            sErrorDescription = "Period value cannot be less than one."
            Return False

        ElseIf Me.ParameterValue(2) < 0 OrElse Me.ParameterValue(3) < 0 Then
            sErrorDescription = "Multiplier value cannot be less than zero."
            Return False

        Else
            ' Return Success
            Return True
        End If
    End Function
#End Region

#Region "Plot"
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

        Dim afLR As Single() = New Single(oDP.NumRec - 1) {}
        Dim afLRUpper As Single() = New Single(oDP.NumRec - 1) {}
        Dim afLRLower As Single() = New Single(oDP.NumRec - 1) {}

        Dim afLongBuffer As Single() = New Single(oDP.NumRec - 1) {}
        Dim afShortBuffer As Single() = New Single(oDP.NumRec - 1) {}
        Dim bSeperateArrays As Boolean

        ' Get Entry Filter Data
        If (Not GetEntryFilterData(oDP, oIndicators, afLongBuffer, afShortBuffer, bSeperateArrays)) Then
            Return
        End If

        ' Display Bands
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afLongBuffer, ArrLineColor(1), ArrLineStyle(1), ArrLineWidth(1))
        ' The lower band comes from the short buffer and the upper band from the long one, each
        ' with its own line settings.
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afShortBuffer, ArrLineColor(2), ArrLineStyle(2), ArrLineWidth(2))

        ' Display Linear Regression Forecast
        If (Not GetLRFData(oDP, oIndicators, False, afLR, Nothing, bSeperateArrays)) Then
            Return
        End If
        ' With bBands False the multiplier is zero, so afLR holds only the forecast; the Nothing
        ' passed for the short array is replaced by the ReDim inside GetLRFData and then dropped.
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afLR, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0))

    End Sub
#End Region

#Region " Get Entry Filter Data "
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator As Single(), ByRef afShortIndicator As Single(), ByRef bSeperateArrays As Boolean) As Boolean

        Return GetLRFData(oDP, oIndicators, True, afLongIndicator, afShortIndicator, bSeperateArrays)

    End Function

    ''' <summary>
    ''' bBands decides both the multiplier and whether the short array is written. True gives the
    ''' forecast plus and minus the deviation times parameter 3. False gives the forecast alone in
    ''' afLongIndicator and leaves afShortIndicator all zeros.
    ''' </summary>
    Private Function GetLRFData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal bBands As Boolean, ByRef afLongIndicator As Single(), ByRef afShortIndicator As Single(), ByRef bSeperateArrays As Boolean) As Boolean

        Dim lRecent As Integer = oDP.NumRec - 1

        Dim lCurrent As Integer
        Dim lPlotStart As Integer
        Dim afClosePrice As Single() = oDP.ArrClose
        Dim afSMAClosePrice As Single() = New Single(lRecent) {}
        Dim afTSF As Single() = New Single(lRecent) {}
        Dim afSlope As Single() = New Single(lRecent) {}
        Dim afStdErr As Single() = New Single(lRecent) {}
        Dim afIntercept As Single() = New Single(lRecent) {}
        Dim fForecast As Single
        Dim fMultiplier As Single

        ' Redimension Arrays
        If (bBands) Then
            fMultiplier = Me.ParameterValue(3)
        Else
            fMultiplier = 0
        End If
        ' ReDim gives the caller two new zeroed arrays of NumRec elements whatever was passed in,
        ' which is why Plot can pass Nothing; bars before the start index stay at zero.
        ReDim afLongIndicator(lRecent)
        ReDim afShortIndicator(lRecent)

        ' Calculate Simple Moving Average 
        If Not oIndicators.indSimpleMovAvg(0, oDP.NumRec, afClosePrice, Me.ParameterValue(0), afSMAClosePrice) Then
            Return False
        End If

        ' Redefine Calculation Array
        For lCurrent = 0 To CInt(Me.ParameterValue(0)) - 1
            ' The first SMA-period bars are overwritten with raw closes, so the regression, slope
            ' and deviation calls see prices there rather than whatever the SMA call left in its
            ' warm-up.
            afSMAClosePrice(lCurrent) = afClosePrice(lCurrent)
        Next lCurrent

        ' Calculate Linear Regression Forecast
        If Not oIndicators.indLinearRegressionCurve(0, oDP.NumRec, afSMAClosePrice, Me.ParameterValue(1), afTSF) Then
            Return False
        End If

        ' Calculate Slope 
        If Not oIndicators.indLinearRegressionSlope(0, oDP.NumRec, Me.ParameterValue(1), afSMAClosePrice, afSlope, afIntercept) Then
            Return False
        End If

        ' Calculate Standard Error
        If Not oIndicators.indStdDev(0, oDP.NumRec, afSMAClosePrice, Me.ParameterValue(1), afStdErr) Then
            Return False
        End If

        ' Calculate Projection 
        lPlotStart = CInt(Math.Max(Math.Max(Me.ParameterValue(0), Me.ParameterValue(1)), fMultiplier))
        ' The start is the largest of the SMA period, the regression period and the multiplier,
        ' converted by CInt. With the defaults 14, 11 and 2 it is 14; in forecast-only mode the
        ' multiplier term is 0.
        For lCurrent = lPlotStart To lRecent
            ' The forecast moves the regression value along the slope by the forecast offset. A
            ' curve value of 100, a slope of 0.5 and an offset of 1 give 100.5; with a deviation
            ' of 2 and a multiplier of 2 the bands are 104.5 and 96.5.
            fForecast = afTSF(lCurrent) + (afSlope(lCurrent) * Me.ParameterValue(2))
            afLongIndicator(lCurrent) = fForecast + (afStdErr(lCurrent) * fMultiplier)
            If (bBands) Then
                afShortIndicator(lCurrent) = fForecast - (afStdErr(lCurrent) * fMultiplier)
            End If
        Next lCurrent

        ' Fill Output Arrays
        bSeperateArrays = False

        Return True

    End Function
#End Region

End Class
