' Builds the RTX-3B signals from zero crossings of a 9-period CCI computed by the indicator
' library. CreateSignals and CreatePlot both call RunSignals. CreateSignals passes the caller's
' record range with no plotting. CreatePlot runs over records 0 to NumRec - 1 and also marks each
' signal in the indicator zone as it is found. RunSignals skips the first 2 * 9 records of the
' range and exits without signals when the range is too short or the CCI cannot be computed. It
' emits at most one signal per record.
Imports System.Drawing
Imports CallaRo
Imports CallaRo.modOTMath
Imports CallaRo.modOTDateTime
Imports CallaRo.GardaRixHandler

''' <summary>
''' RTX-3 system.
''' </summary>
Public Class CSystemRTX3B
    Inherits CallaRo.CSystemBase

    Public Sub New()
        MyBase.New()

        Const cDescription As String = "RTX-3B system."
        Dim aclrPlots() As Color = {Color.DarkGray}
        Dim aenuPlotLineStyles(0) As enuLineStyle

        ' Registers the system as SWING; the next call gives "RTX-3B" for both name arguments and
        ' cDescription as the description.
        InitializeSystem(enuSystemClass.SWING)
        InitializeDescription("RTX-3B", "RTX-3B", cDescription)
    End Sub


    '------------------------------------------------------------------------------------------------------------
    ' Purpose       : Returns the warm-up period needed for this system
    ' Inputs        : 
    ' Returns       : number of days the system requires to warm-up
    ' ---------------------------------------------------------------------------------------------------
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        '------------------------------------------------------------------------------------------------------------

        ' ---------------------------------------------------------------------------------------------------
        'Highest lookback for indicators plus one extra (us1 of a vector is 1, not 0!)
        ' ---------------------------------------------------------------------------------------------------
        WarmupPeriod = 9

    End Function


#Region "Signal Creation"


    '------------------------------------------------------------------------------------------------------------
    ' Purpose       : Creates the Buy / Sell signals
    ' ---------------------------------------------------------------------------------------------------
    Public Overrides Sub CreateSignals( _
        ByVal lStartRec As Integer, _
        ByVal lEndRec As Integer, _
        ByVal oDP As CallaRo.CNSDPBase, _
        ByVal oSignals As CallaRo.CSignalsBase, _
        ByVal oIndicators As CallaRo.CIndicatorLibBase)
        '------------------------------------------------------------------------------------------------------------
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub


    '------------------------------------------------------------------------------------------------------------
    ' Purpose       : Creates the Buy / Sell signals and plots them
    ' ---------------------------------------------------------------------------------------------------
    Public Overrides Sub CreatePlot( _
        ByVal oDP As CallaRo.CNSDPBase, _
        ByVal oSignals As CallaRo.CSignalsBase, _
        ByVal oIndicators As CallaRo.CIndicatorLibBase, _
        ByVal oPlot As CallaRo.CSystemPlotBase)
        '------------------------------------------------------------------------------------------------------------

        ' The call does ALL for this system
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub


    '------------------------------------------------------------------------------------------------------------
    ' Purpose       : Creates the Buy / Sell signals
    ' ---------------------------------------------------------------------------------------------------
    Private Sub RunSignals( _
        ByVal lStartRec As Integer, _
        ByVal lEndRec As Integer, _
        ByVal oDP As CallaRo.CNSDPBase, _
        ByVal oSignals As CallaRo.CSignalsBase, _
        ByVal oIndicators As CallaRo.CIndicatorLibBase, _
        ByVal oPlot As CallaRo.CSystemPlotBase, _
        ByVal bPlot As Boolean)
        '------------------------------------------------------------------------------------------------------------

        Dim l As Integer
        ' Starts out as Nothing and is filled by indCCI; it is read only after indCCI returns
        ' True.
        Dim oCCI() As Single

        ' CCI lookback; twice this value is also the number of leading records skipped before
        ' crossings are checked.
        Const cLB As Integer = 9

        Dim lStart As Integer
        Dim lNoOfRecs As Integer

        ' Inclusive record count passed to indCCI: a range of 0 to 100 gives 101.
        lNoOfRecs = lEndRec - lStartRec + 1
        ' First record whose CCI is used: with lStartRec = 0, lStart = 18. The crossing loop
        ' starts at 19 because it also reads the previous value. Any lEndRec of 18 or less makes
        ' the method exit.
        lStart = lStartRec + 2 * cLB

        ' No can do
        If lStart >= lEndRec Then Exit Sub

        ' Create the CCI
        If Not oIndicators.indCCI(lStartRec, lNoOfRecs, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, cLB, oCCI) Then Exit Sub

        ' Zeroes every CCI entry from index 0 up to lStart - 1, not only those from lStartRec on.
        ' oCCI must therefore hold at least lStart elements indexed by absolute record number, the
        ' same indexing used by the loop below and by AddSignal.
        For l = 0 To lStart - 1
            oCCI(l) = 0
        Next

        ' ---------------------------------------------------------------------------------------------------
        ' Run loop
        ' ---------------------------------------------------------------------------------------------------
        For l = lStart + 1 To lEndRec

            ' A crossing needs strict signs on both sides. A CCI going from 35 to -12 gives a
            ' SELL, and -40 to 15 gives a BUY. A step through exactly 0, as in 10, 0, -5, gives no
            ' signal on either record.
            If oCCI(l - 1) > 0 And oCCI(l) < 0 Then

                ' Create a SELL signal
                oSignals.AddSignal(enuSignals.SELL, l)
                ' SELL markers sit 20 above the CCI value, so a CCI of -12 is drawn at 8.
                If bPlot Then oSignals.AddSignalToPlot(enuSignals.SELL, l, oCCI(l) + 20, enuPCDChartZone.Indicator)

            ElseIf oCCI(l - 1) < 0 And oCCI(l) > 0 Then

                ' Create a BUY signal
                oSignals.AddSignal(enuSignals.BUY, l)
                ' BUY markers sit 20 below the CCI value, so a CCI of 15 is drawn at -5.
                If bPlot Then oSignals.AddSignalToPlot(enuSignals.BUY, l, oCCI(l) - 20, enuPCDChartZone.Indicator)
            End If

        Next l

    End Sub

#End Region

End Class
