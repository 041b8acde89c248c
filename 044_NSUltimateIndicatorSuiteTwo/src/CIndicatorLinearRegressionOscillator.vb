' Produces an oscillator that measures how far each close lies from a linear regression curve, in
' units of standard deviation. The curve and the deviation are both taken over the simple moving
' average of closes, whose first SMA-period bars are replaced by raw closes. GetLROData does all
' of this. Plot draws its result directly, and GetEntryFilterData returns it as both the long and
' the short array.
Imports System.Drawing

'*******************************************************************************
' Linear Regression Oscillator
'*******************************************************************************
Public Class CIndicatorLinearRegressionOscillator
    Inherits CallaRo.CIndicatorBase


#Region " New "
    ''' <summary>
    ''' Takes two periods, the SMA length and the regression length, which default to 14 and 11;
    ''' both start at 3 in the display and optimization settings.
    ''' </summary>
    Public Sub New()

        ' Set To False On Seperate Arrays
        Me.SeparateArrays = False

        ' Initialize Indicator
        MyBase.InitializeIndicator(CallaRo.enuIndicatorType.eOscillator)

        ' Initialize Description  
        Dim sDescription As String = _
           "Linear Regression Oscillator Indicator."
        MyBase.InitializeDescription( _
          "Linear Regression Oscillator", "LRO", sDescription)

        ' Initialize Display Settings
        MyBase.InitializeDisplaySettings( _
          1, _
          New String(0) {"Linear Regression Oscillator"}, _
          New Color(0) {Color.Purple}, _
          New CallaRo.enuLineStyle(0) {}, _
          New Short(0) {1})

        ' Initialize Parameters
        MyBase.InitializeParameters( _
          2, _
          New String(1) {"SMA Periods", "Regression Periods"}, _
          New CallaRo.enuParamType(1) {CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eInteger}, _
          New Single(1) {14, 11})
        ' Initialize parameter Display Settings
        MyBase.InitializeParameterDisplaySettings( _
          New Single(1) {3, 3}, _
          New Single(1) {250, 250}, _
          Nothing, _
          Nothing, _
          Nothing, _
          Nothing)

        ' Initialize Optimization
        MyBase.InitializeOptimization( _
          New Single(1) {3, 3}, _
          New Single(1) {250, 250}, _
          New Single(1) {4, 4}, _
          New Boolean(1) {})

    End Sub
#End Region

#Region " Validate Parameters "
    ''' <summary>
    ''' Both periods must be at least one, so any fractional value below one fails.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' If Valid Parameters
        If Me.ParameterValue(0) < 1 OrElse Me.ParameterValue(1) < 1 Then
            sErrorDescription = "Period value cannot be less than one."
            Return False

        Else
            ' Return Success
            Return True
        End If
    End Function
#End Region

#Region " Plot "
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

        ' This allocation is replaced by the ReDim inside GetLROData.
        Dim afLRO As Single() = New Single(oDP.NumRec - 1) {}

        ' Get Linear Regression Oscillator
        If Not GetLROData(oDP, oIndicators, afLRO) Then
            Return
        End If

        ' Display Linear Regression Oscillator
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLRO, Me.ArrLineColor(0), Me.ArrLineStyle(0), Me.ArrLineWidth(0), afLRO, afLRO)

        ' Auto Scale Graph
        oPlot.PlotFullScaleAuto(afLRO, afLRO)

    End Sub
#End Region

#Region " Get Entry Filter Data "
    ''' <summary>
    ''' The separate-arrays flag is set to False before the computation runs, so it stays False even
    ''' when the computation fails.
    ''' </summary>
    Public Overrides Function GetEntryFilterData( _
            ByVal oDP As CallaRo.CNSDPBase, _
            ByVal oIndicators As CallaRo.CIndicatorLibBase, _
    ByRef afLongIndicator As Single(), _
    ByRef afShortIndicator As Single(), _
    ByRef bSeperateArrays As Boolean _
                                                     ) As Boolean

        ' Set Seperate Arrays
        bSeperateArrays = False

        ' Get Linear Regression Oscillator
        If Not GetLROData(oDP, oIndicators, afLongIndicator) Then
            Return False
        End If

        ' Set Short Linear Regression Oscillator
        afShortIndicator = afLongIndicator

        ' Long and short are now the same array.
        Return True

    End Function
#End Region

#Region " Private Functions "
#Region " GetLROData "
    ''' <summary>
    ''' Gives afLRO a fresh zeroed array, then writes (close − regression value) ÷ deviation for
    ''' each bar from the larger of the two periods to the end. Any library call that returns False
    ''' ends the method with False and leaves afLRO zeroed.
    ''' </summary>
    Private Function GetLROData(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByRef afLRO As Single()) As Boolean

        Dim lRecent As Integer = oDP.NumRec - 1

        Dim lCurrent As Integer
        Dim afClosePrice As Single() = oDP.ArrClose
        Dim afEMAClosePrice As Single() = New Single(lRecent) {}
        Dim afSMAClosePrice As Single() = New Single(lRecent) {}
        Dim afTSF As Single() = New Single(lRecent) {}
        Dim afSlope As Single() = New Single(lRecent) {}
        Dim afStdErr As Single() = New Single(lRecent) {}
        Dim fForecast As Single
        Dim fStdErr As Single

        ' Redimension Linear Regression Oscillator Array
        ReDim afLRO(lRecent)

        ' Calculate Simple Moving Average 
        If Not oIndicators.indSimpleMovAvg(0, oDP.NumRec, afClosePrice, Me.ParameterValue(0), afSMAClosePrice) Then
            Return False
        End If

        ' Redefine Calculation Array
        For lCurrent = 0 To CInt(Me.ParameterValue(0)) - 1
            ' Raw closes fill the SMA's warm-up bars, so the regression window has prices there.
            afSMAClosePrice(lCurrent) = afClosePrice(lCurrent)
        Next lCurrent

        ' Calculate Linear Regression Forecast
        If Not oIndicators.indLinearRegressionCurve(0, oDP.NumRec, afSMAClosePrice, Me.ParameterValue(1), afTSF) Then
            Return False
        End If

        ' Calculate Standard Error
        If Not oIndicators.indStdDev(0, oDP.NumRec, afSMAClosePrice, Me.ParameterValue(1), afStdErr) Then
            Return False
        End If

        ' Calculate Linear Regression Oscillator
        For lCurrent = CInt(Math.Max(Me.ParameterValue(0), Me.ParameterValue(1))) To lRecent
            ' For example, a close of 105, a regression value of 100 and a deviation of 2.5 give
            ' 2. A zero deviation, as over a flat window, leaves the bar at 0 instead of dividing
            ' by zero.
            fStdErr = afStdErr(lCurrent)
            If (fStdErr <> 0) Then
                afLRO(lCurrent) = (afClosePrice(lCurrent) - afTSF(lCurrent)) / fStdErr
            End If
        Next lCurrent

        ' Return Success
        Return True

    End Function
#End Region
#End Region

End Class
