Imports CallaRo

''' <summary>
''' Debit system that signals when the close crosses outside a classic Keltner channel built from
''' high, low and close.
''' </summary>
Public Class CSystemDM2
    Inherits CSystemBase
    
    Sub New()
        MyBase.New
        Dim sDescr As String = "Debit Magic 2 system."
        
        ' Initialize system.
 
        Call Me.InitializeSystem(enuSystemClass.DEBIT)
        
        Me.InitializeDescription("Debit Magic 2", "DM-2", sDescr)
    End Sub
      
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Advisortext = "a DM-2"
        End Get
    End Property

    
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Same as int14 in RunSignals; change both together.
        Return 14 'Longest indicator look back
    End Function
    
    
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub


    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        'Declare locals.
        ' DM2 indicators
        Dim aflower() As Single              'Lower Keltner channel
        Dim afupper() As Single              'Upper Keltner channel
        Dim afCL() As Single
        Dim alNumBars As Integer      'Number of bars in x-axis.
        Dim lRec As Integer            'Current price bar.
        
        'Check that result of WarmupPeriod() is possible.
        alNumBars = lEndRec - lStartRec + 1
        ' Only an empty range is rejected here. With fewer than 14 bars the signal loop never
        ' runs.
        If alNumBars <= 0 Then Exit Sub
        
        'Range check parameters before processing.
        If lEndRec < 0 Then Exit Sub
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        'Load close array.
        afCL = oDP.ArrClose()
        
        'Implement KelterChannels Classic
        Const int14 As Integer = 14
        'Upper and lower keltner channels
        If Not oIndicators.indKeltnerChannelClassic(0, lStartRec + alNumBars, oDP.ArrHigh(), oDP.ArrLow(), _
                        afCL, int14, 10, 2.5F, afupper, aflower) Then
            ' If the channel call fails, no signals are added.
            Exit Sub
        End If
        
        'Buy when price crosses lower keltner channel.
        'Sell when price crosses upper keltner channel.
        For lRec = lStartRec + int14 - 1 To lEndRec
            'Buy at lower keltner
            If afCL(lRec) < aflower(lRec) AndAlso afCL(lRec - 1) > aflower(lRec) Then
                ' A cross compares the previous close with the current bar's band. Testing starts
                ' at lStartRec + 13, so lRec - 1 stays inside the range. A close exactly on the
                ' band gives no signal.
                Call oSignals.AddSignalToPlot(enuSignals.STRongBUY, lRec, afCL(lRec), enuPCDChartZone.XPRICE_ZONE)
            ElseIf afCL(lRec) > afupper(lRec) AndAlso afCL(lRec - 1) < afupper(lRec) Then
                'Sell at upper keltner
                Call oSignals.AddSignalToPlot(enuSignals.STRongSELL, lRec, afCL(lRec), enuPCDChartZone.XPRICE_ZONE)
            End If
        Next lRec
         
    End Sub
End Class
