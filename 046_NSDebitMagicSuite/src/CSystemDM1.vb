Imports CallaRo

''' <summary>
''' Debit system that marks a strong buy where the 8-bar RSI of the close is at or below 20, and a
''' strong sell where it is at or above 90.
''' </summary>
Public Class CSystemDM1
    Inherits CSystemBase
    
    Sub New()
        MyBase.New
        Dim sDescr As String = "Debit Magic 1 system."
          
        'Initialize the system.
        Me.InitializeSystem(enuSystemClass.DEBIT)
        
        Me.InitializeDescription("Debit Magic 1", "DM-1", sDescr)
    End Sub
    
    
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Advisortext = "a DM-1"
        End Get
    End Property

    
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
         ' Same as lRSILen in RunSignals; change both together.
         Return 8 'Longest indicator look back
    End Function
    
    
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub
    
    
    ''' <summary>
    ''' Shared by signal creation and plotting. The RSI is computed from record 0 up to lStartRec +
    ''' lNumBars, which equals lEndRec + 1.
    ''' </summary>
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        'Declare locals.
        Dim afRSI() As Single             'RSI array
        Dim lRSILen As Integer          'RSI time span
        Dim lNumBars As Integer         'Number of bars in x-axis
        Dim lRSILimit As Single         'RSI Sell at/below value
        Dim lRSIRestore As Single       'RSI Buy at/above value
        Dim lRec As Integer             'Current record
        Dim afCL() As Single
        
        'Initialize values.
        'This simulation has run against the DJIA(^DJI) for 06/01/2001 to 07/29/2005.
        'This is what was run 04/11/2005 and should be consistent for the next 3-4 years.
        'The earlier data-run has been optimized and the results should no longer be trusted and is the reason for the new .lic file.
        lRSILen = 8
        ' 20 and 90 are not symmetric around 50, so a sell needs a much more extreme reading than
        ' a buy.
        lRSILimit = 20
        lRSIRestore = 90
        
        'Check that there result of WarmupPeriod() is possible.
        lNumBars = lEndRec - lStartRec + 1
        ' Needs more bars than the RSI length: with length 8, at least 9 bars.
        If (lNumBars <= 0 Or lNumBars <= lRSILen) Then Exit Sub
        
        'Make sure the number of bars and the period are set to execute indicators
        If lNumBars <= 0 Or lRSILen < 1 Then Exit Sub
        
        'Range check parameters before processing.
        If lEndRec < 0 Then Exit Sub
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub
        
        'Load close array for RSI.
        afCL = oDP.ArrClose()
        
        'Get the RSI.
        If Not oIndicators.indRelStrengthIndex(0, lStartRec + lNumBars, afCL, lRSILen, afRSI) Then
            ' If the RSI call fails, no signals are added.
            Exit Sub
        End If
        
        'Create signals.
        For lRec = lStartRec + lRSILen To lEndRec
            ' Testing starts at lStartRec + lRSILen, e.g. record 108 for a start of 100, the first
            ' record with an 8-bar RSI (it needs 8 changes, 9 closes). Buy
            ' is tested first, so a bar gets at most one signal.
            If afRSI(lRec) <= lRSILimit Then
                Call oSignals.AddSignalToPlot(enuSignals.STRongBUY, lRec, afCL(lRec), enuPCDChartZone.XPRICE_ZONE)
                
            ElseIf afRSI(lRec) >= lRSIRestore Then
                Call oSignals.AddSignalToPlot(enuSignals.STRongSELL, lRec, afCL(lRec), enuPCDChartZone.XPRICE_ZONE)
            End If
        Next lRec
    End Sub
End Class
