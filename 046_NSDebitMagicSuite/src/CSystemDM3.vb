Imports CallaRo

''' <summary>
''' Debit system that marks a strong buy where the Ultimate Oscillator is at or below 20, and a
''' strong sell where it is at or above 90.
''' </summary>
Public Class CSystemDM3
    Inherits CSystemBase
    
    Sub New()
        MyBase.New
        Dim sDescr As String = "Debit Magic 3 system"

        Call Me.InitializeSystem(enuSystemClass.DEBIT)
        
        Me.InitializeDescription("Debit Magic 3", "DM-3", sDescr)
    End Sub
    
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Advisortext = "a DM-3"
        End Get
    End Property

    
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Same as the longest of aiLength1 to aiLength3, 9 here; change both together.
        Return 9 'Longest indicator look back
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub
    
    
    ''' <summary>
    ''' The oscillator is computed from record 0 up to lStartRec + alNumBars, which equals lEndRec +
    ''' 1.
    ''' </summary>
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        'Declare locals.
        'DM3 indicators.
        Dim afUltimateOscillator() As Single        'Ultimate Oscillator
        Dim aiLength1 As Integer
        Dim aiLength2 As Integer
        Dim aiLength3 As Integer
        Dim aiSOBuy As Single
        Dim aiSOSell As Single
        Dim alNumBars As Integer             'Number of bars in x-axis.
        Dim lLongest As Integer 'longest array length
        Dim lRec As Integer             'Current price bar.
        Dim afCL() As Single

        'Initialize values.
        'This simulation has run against the DJIA(^DJI) for 06/01/2001 to 07/29/2005.
        'This is what was run 04/11/2005 and should be consistent for the next 3-4 years.
        'The earlier data-run has been optimized and the results should no longer be trusted and is the reason for the new .lic file.
        aiLength1 = 2
        aiLength2 = 4
        aiLength3 = 9
        ' In the loop below, aiSOSell (20) is the buy limit and aiSOBuy (90) the sell limit.
        aiSOSell = 20
        aiSOBuy = 90

        'Check that result of WarmupPeriod() is possible.
        alNumBars = lEndRec - lStartRec + 1
        ' Needs more bars than every length: with 2, 4 and 9, at least 10 bars.
        If alNumBars <= 0 Or _
            alNumBars <= aiLength1 Or _
            alNumBars <= aiLength2 Or _
            alNumBars <= aiLength3 Then Exit Sub

        'Make sure the number of bars and the period are set to execute indicators
        If alNumBars <= 0 Or _
            aiLength1 < 1 Or _
            aiLength2 < 1 Or _
            aiLength3 < 1 Then Exit Sub

        'Range check parameters before processing.
        If lEndRec < 0 Then Exit Sub
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        'Load close array.
        afCL = oDP.ArrClose()

        ' The longest length sets the first bar tested.
        lLongest = System.Math.Max(aiLength1, aiLength2)
        lLongest = System.Math.Max(lLongest, aiLength3)

        'Get the Ultimate Oscillator.
        If Not oIndicators.indUltimateOscillator(0, lStartRec + alNumBars, oDP.ArrHigh(), oDP.ArrLow(), afCL, aiLength1, aiLength2, aiLength3, afUltimateOscillator) Then
            ' If the oscillator call fails, no signals are added.
            Exit Sub
        End If

        'Create signals.
        'Trading rules:
        '1. Ultimate Oscillator <= DM3SOBuy
        '2. Ultimate Oscillator >= DM3SOSell
        For lRec = lStartRec + lLongest - 1 To lEndRec
            ' Testing starts at lStartRec + lLongest - 1, e.g. record 108 for a start of 100. Buy
            ' is tested first, so a bar gets at most one signal.
            If afUltimateOscillator(lRec) <= aiSOSell Then
                Call oSignals.AddSignalToPlot(enuSignals.STRongBUY, lRec, afCL(lRec), enuPCDChartZone.XPRICE_ZONE)
                
            ElseIf afUltimateOscillator(lRec) >= aiSOBuy Then
                Call oSignals.AddSignalToPlot(enuSignals.STRongSELL, lRec, afCL(lRec), enuPCDChartZone.XPRICE_ZONE)
            End If
        Next lRec
    End Sub
End Class
