' Computes the Coppock curve from closing prices: two rate-of-change series over different periods
' are added bar by bar, and the sum is smoothed with a weighted moving average. GetEntryFilterData
' does all the arithmetic and returns one array as both the long and the short result. Plot calls
' it and draws that array as a single oscillator line with automatic scaling. CSystemCoppock
' builds this class and reads the same entry filter data to find zero crossings.
Imports System.Drawing

'*******************************************************************************
' Coppock
'*******************************************************************************
Public Class CIndicatorCoppock
    Inherits CallaRo.CIndicatorBase


#Region " New "
    ''' <summary>
    ''' All parameter arrays below are index-aligned: the two rate-of-change periods and the weighted
    ''' average period that GetEntryFilterData reads, 14, 11 and 10 by default.
    ''' </summary>
    Public Sub New()

        ' Set To False On Seperate Arrays
        Me.SeparateArrays = False

        ' Initialize Indicator
        MyBase.InitializeIndicator(CallaRo.enuIndicatorType.eOscillator)

        ' Initialize Description
        MyBase.InitializeDescription("Coppock", "COP", "Coppock Curve Indicator.")

        ' Initialize Display Settings
        MyBase.InitializeDisplaySettings(1, New String(0) {"Coppock"}, New Color(0) {Color.Blue}, New CallaRo.enuLineStyle(0) {}, New Short(0) {1})

        ' Initialize Parameters
        MyBase.InitializeParameters(3, New String(2) {"ROC Periods One", "ROC Periods Two", "WMA Periods"}, New CallaRo.enuParamType(2) {CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eInteger, CallaRo.enuParamType.eInteger}, New Single(2) {14, 11, 10})
        ' Initialize parameter Display Settings
        MyBase.InitializeParameterDisplaySettings(New Single(2) {1, 1, 1}, New Single(2) {250, 250, 250}, Nothing, Nothing, Nothing, Nothing)

        ' Initialize Optimization
        MyBase.InitializeOptimization(New Single(2) {2, 2, 2}, New Single(2) {250, 250, 250}, New Single(2) {4, 4, 4}, New Boolean(2) {})

    End Sub
#End Region

#Region " ValidParameters "
    ''' <summary>
    ''' Each of the three periods must be at least one, so a value such as 0.5 fails; the message is
    ''' handed back through the ByRef argument.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' If Valid Parameters
        If Me.ParameterValue(0) >= 1 AndAlso Me.ParameterValue(1) >= 1 AndAlso Me.ParameterValue(2) >= 1 Then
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

        Dim afCOP As Single() = New Single(oDP.NumRec - 1) {}

        ' These buffers are replaced rather than filled: GetEntryFilterData assigns its own result
        ' array to both ByRef arguments, so afterwards both names point at one array.
        Dim afLongBuffer As Single() = New Single(oDP.NumRec - 1) {}
        Dim afShortBuffer As Single() = New Single(oDP.NumRec - 1) {}
        Dim bSeperateArrays As Boolean

        ' Get Entry Filter Data
        If (Not GetEntryFilterData(oDP, oIndicators, afLongBuffer, afShortBuffer, bSeperateArrays)) Then
            ' A failed library call leaves the chart untouched.
            Return
        End If

        ' Diplay Coppock
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongBuffer, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), afLongBuffer, afLongBuffer)

        ' Auto Scale Graph
        oPlot.PlotFullScaleAuto(afLongBuffer, afLongBuffer)

    End Sub
#End Region

#Region " Get Entry Filter Data "
    ''' <summary>
    ''' The sum of the two rates of change is written only from the larger ROC period onward, so
    ''' with the defaults 14 and 11, bars 0 to 13 of the sum stay at zero. The weighted average is
    ''' then requested starting at the index equal to the WMA period, over NumRec minus that many
    ''' records. Any library call that returns False ends the method with False and leaves both
    ''' output arguments as they were passed in.
    ''' </summary>
    Public Overrides Function GetEntryFilterData( _
                                    ByVal oDP As CallaRo.CNSDPBase, _
                                    ByVal oIndicators As CallaRo.CIndicatorLibBase, _
                                    ByRef afLongIndicator As Single(), _
                                    ByRef afShortIndicator As Single(), _
                                    ByRef bSeperateArrays As Boolean _
                                                                     ) As Boolean

        Dim lRecent As Integer = oDP.NumRec - 1

        Dim lCurrent As Integer
        Dim afClosePrice As Single() = oDP.ArrClose
        Dim afSROC1 As Single() = New Single(lRecent) {}
        Dim afSROC2 As Single() = New Single(lRecent) {}
        Dim afPeriodSum As Single() = New Single(lRecent) {}
        Dim afCOP As Single() = New Single(lRecent) {}

        ' Calculate Short Rate Of Change One
        If Not oIndicators.indPriceRateOfChange(0, oDP.NumRec, afClosePrice, Me.ParameterValue(0), afSROC1) Then
            Return False
        End If

        ' Calculate Short Rate Of Change Two
        If Not oIndicators.indPriceRateOfChange(0, oDP.NumRec, afClosePrice, Me.ParameterValue(1), afSROC2) Then
            Return False
        End If

        ' Moving Average Sum
        For lCurrent = Math.Max(Me.ParameterValue(0), Me.ParameterValue(1)) To lRecent
            ' Bars before the loop start keep the zero that a new Single array begins with.
            afPeriodSum(lCurrent) = afSROC1(lCurrent) + afSROC2(lCurrent)
        Next

        ' Calculate Weighted Moving Average
        If Not oIndicators.indWeightedMovAvg(CInt(Me.ParameterValue(2)), oDP.NumRec - CInt(Me.ParameterValue(2)), afPeriodSum, CInt(Me.ParameterValue(2)), afCOP) Then
            Return False
        End If

        ' Fill Output Arrays
        ' Random Long/Short Indicator
        afLongIndicator = afCOP
        ' Long and short share one array, so a change made through either name shows in the other.
        afShortIndicator = afCOP
        bSeperateArrays = False

        Return True

    End Function
#End Region

End Class
