Imports System.Drawing

'*******************************************************************************
' Derivative
'*******************************************************************************
Public Class CIndicatorDerivative
    Inherits CallaRo.CIndicatorBase


#Region " New "
    ''' <summary>
    ''' All parameter arrays below are index-aligned: the RSI period, the two EMA periods and the SMA
    ''' period that GetEntryFilterData reads, 14, 5, 3 and 9 by default.
    ''' </summary>
    Public Sub New()

        ' Set To False On Seperate Arrays
        Me.SeparateArrays = False

        ' Initialize Indicator
        MyBase.InitializeIndicator(CallaRo.enuIndicatorType.eOscillator)

        ' Initialize Description
        MyBase.InitializeDescription("Derivative Oscillator", "DER", "Derivative Oscillator Indicator.")

        ' Initialize Display Settings
        MyBase.InitializeDisplaySettings(1, New String(0) {"Derivative"}, New Color(0) {Color.Purple}, New CallaRo.enuLineStyle(0) {}, New Short(0) {1})

        ' Initialize Parameters
        MyBase.InitializeParameters(4, New String(3) {"RSI Periods", "EMA Periods One", "EMA Periods Two", "SMA Periods"}, New CallaRo.enuParamType(3) {CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eInteger}, New Single(3) {14, 5, 3, 9})
        ' Initialize parameter Display Settings
        MyBase.InitializeParameterDisplaySettings(New Single(3) {1, 1, 1, 1}, New Single(3) {250, 250, 250, 250}, Nothing, Nothing, Nothing, Nothing)

        ' Initialize Optimization
        MyBase.InitializeOptimization(New Single(3) {2, 2, 2, 2}, New Single(3) {250, 250, 250, 250}, New Single(3) {4, 4, 4, 4}, New Boolean(3) {})

    End Sub
#End Region

#Region " Validate Parameters "
    ''' <summary>
    ''' All four periods must be at least one: ParameterValue(0) is the RSI period, (1) and (2) are
    ''' the two EMA periods, and (3) is the SMA period.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' If Valid Parameters
        If Me.ParameterValue(0) >= 1 AndAlso Me.ParameterValue(1) >= 1 AndAlso Me.ParameterValue(2) >= 1 AndAlso Me.ParameterValue(3) >= 1 Then
            ' Return Success
            Return True

        Else
            ' Signal Error
            sErrorDescription = "Parameter value cannot be less than one."
            Return False
        End If

    End Function
#End Region

#Region " Plot "
    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)

        Dim afDer As Single() = New Single(oDP.NumRec - 1) {}

        Dim afLongBuffer As Single() = New Single(oDP.NumRec - 1) {}
        Dim afShortBuffer As Single() = New Single(oDP.NumRec - 1) {}
        Dim bSeperateArrays As Boolean

        ' Get Entry Filter Data
        If (Not GetEntryFilterData(oDP, oIndicators, afLongBuffer, afShortBuffer, bSeperateArrays)) Then
            ' If the calculation fails, nothing is plotted.
            Return
        End If

        ' Display Derivative
        oPlot.PlotFullHistogram(0, oDP.NumRec - 1, 0, afLongBuffer, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), afLongBuffer, afLongBuffer)

        ' Auto Scale Graph
        oPlot.PlotFullScaleAuto(afLongBuffer, afLongBuffer)

    End Sub
#End Region

#Region "Get Entry Filter Data"
    Public Overrides Function GetEntryFilterData(ByVal oDP As CallaRo.CNSDPBase,
                                    ByVal oIndicators As CallaRo.CIndicatorLibBase,
                                    ByRef afLongIndicator As Single(),
                                    ByRef afShortIndicator As Single(),
                                    ByRef bSeperateArrays As Boolean
                                                                     ) As Boolean

        ' This is the last valid index, so every array below holds NumRec elements.
        Dim lRecent As Integer = oDP.NumRec - 1

        Dim lCurrent As Integer
        Dim afClosePrice As Single() = oDP.ArrClose
        Dim afRSIClosePrice As Single() = New Single(lRecent) {}
        Dim afEMA As Single() = New Single(lRecent) {}
        Dim afEMA2 As Single() = New Single(lRecent) {}
        Dim afSMA As Single() = New Single(lRecent) {}
        Dim afDerivative As Single() = New Single(lRecent) {}

        ' Calculate RSI
        If Not oIndicators.indRelStrengthIndex(0, oDP.NumRec, afClosePrice, Me.ParameterValue(0), afRSIClosePrice) Then
            Return False
        End If

        ' Calculate EMA
        If Not oIndicators.indExpMovAvg(Me.ParameterValue(0), oDP.NumRec - CInt(Me.ParameterValue(0)), afRSIClosePrice, Me.ParameterValue(1), afEMA) Then
            Return False
        End If

        ' Calculate EMA 2
        If Not oIndicators.indExpMovAvg(Me.ParameterValue(0), oDP.NumRec - CInt(Me.ParameterValue(0)), afEMA, Me.ParameterValue(2), afEMA2) Then
            Return False
        End If

        ' Calculate SMA of the EMA2
        If Not oIndicators.indSimpleMovAvg(Me.ParameterValue(0), oDP.NumRec - CInt(Me.ParameterValue(0)), afEMA2, Me.ParameterValue(3), afSMA) Then
            Return False
        End If

        ' Calculate the Difference in the EMA2 and SMA
        ' The SMA, started at the RSI period, holds 0 rather than a value before its first full
        ' window there, so the loop starts at that window's end.
        For lCurrent = Math.Max(Math.Max(Me.ParameterValue(0), Me.ParameterValue(1)), Math.Max(Me.ParameterValue(2), Me.ParameterValue(0) + Me.ParameterValue(3) - 1)) To lRecent
            ' A bar where either average has no value yet (Single.MinValue) stays 0.
            If afEMA2(lCurrent) <> Single.MinValue AndAlso afSMA(lCurrent) <> Single.MinValue Then afDerivative(lCurrent) = afEMA2(lCurrent) - afSMA(lCurrent)
        Next

        ' Fill Output Arrays
        ' Random Long/Short Indicator
        afLongIndicator = afDerivative
        afShortIndicator = afDerivative
        bSeperateArrays = False

        Return True

    End Function
#End Region

End Class
