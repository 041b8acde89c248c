' Builds the RTX-3C signal set by combining three library systems with a Donchian-channel rule,
' all appending BUY/SELL signals to one shared oSignals collection. CreateSignals passes the
' caller's record range without plotting. CreatePlot runs RunSignals over records 0 to NumRec - 1
' and afterwards marks every signal in the collection at its record's close on the price chart.
' RunSignals first runs two BraveLor.CSystemRSIC instances with different parameters and one
' BraveLor.CSystemTXMP, then scans a 5-period channel for moves back inside its edges. If the
' channel cannot be computed, the library systems' signals are kept and plotting still happens.
Imports System.Drawing
Imports CallaRo
Imports CallaRo.modOTMath
Imports CallaRo.modOTDateTime
Imports CallaRo.GardaRixHandler

''' <summary>
''' RTX-3 system.
''' </summary>
Public Class CSystemRTX3C
    Inherits CallaRo.CSystemBase

    Public Sub New()
        MyBase.New()

        Const cDescription As String = "RTX-3C system."
        Dim aclrPlots() As Color = {Color.DarkGray}
        Dim aenuPlotLineStyles(0) As enuLineStyle

        ' Registers the system as SWING; the next call gives "RTX-3C" for both name arguments and
        ' cDescription as the description.
        InitializeSystem(enuSystemClass.SWING)
        InitializeDescription("RTX-3C", "RTX-3C", cDescription)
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
        Dim oSignalsEx As CallaRo.CSignalsExBase
        ' Two independent RSIC instances with separate parameter sets plus one TXMP instance; all
        ' three write into the caller's oSignals.
        Dim oRSIP1 As BraveLor.CSystemRSIC
        Dim oRSIP2 As BraveLor.CSystemRSIC
        Dim oTXMP As BraveLor.CSystemTXMP

        Dim l As Integer
        Dim lRec As Integer
        Dim f As Single

        ' cRSIV1 and cRSIV2 feed slots 1 and 2 of the first RSIC instance; cTXM below is the only
        ' parameter set on TXMP.
        Const cRSIV1 As Single = 25
        Const cRSIV2 As Single = 75

        Const cTXM As Integer = 11

        ' Used by the second RSIC instance: slot 0 gets cRSID (4), slot 1 cRSIV3 (5) and slot 2
        ' cRSIE (95).
        Const cRSIV3 As Single = 5
        Const cRSIE As Single = 95
        Const cRSID As Integer = 4

        ' Bail on bad range
        If lEndRec < lStartRec Then Exit Sub

        ' Initialize the buy system
        oRSIP1 = New BraveLor.CSystemRSIC
        oRSIP2 = New BraveLor.CSystemRSIC
        oTXMP = New BraveLor.CSystemTXMP

        ' First RSIC instance: slot 0 = 9, slot 1 = 25, slot 2 = 75.
        oRSIP1.ParameterValue(0) = 9
        oRSIP1.ParameterValue(1) = cRSIV1
        oRSIP1.ParameterValue(2) = cRSIV2

        oRSIP2.ParameterValue(0) = cRSID
        oRSIP2.ParameterValue(1) = cRSIV3
        oRSIP2.ParameterValue(2) = cRSIE

        oTXMP.ParameterValue(0) = cTXM

        ' Create the signals
        oRSIP1.CreateSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators)
        ' Signals are appended in call order: first RSIC, then second RSIC, then TXMP, with the
        ' channel rule's signals last. Records flagged by more than one source are not merged
        ' here.
        oRSIP2.CreateSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators)
        oTXMP.CreateSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators)

        ' ---------------------------------------------------------------------------------------------------
        ' Donchian channel signals
        ' ---------------------------------------------------------------------------------------------------
        Dim lDP As Integer = 5
        ' lDP is the channel period. fDP divides the channel width, so the buy and sell thresholds
        ' lie a tenth of the width inside each edge.
        Dim fDP As Single = 10
        Dim fLow() As Single
        Dim fHigh() As Single
        Dim fClose() As Single
        Dim fDP_Low() As Single
        Dim fDP_High() As Single

        Dim fBuy As Single
        Dim fSell As Single
        Dim fMid As Single

        ' Computes channel high and low arrays for the inclusive record count. When this does not
        ' return True, the channel rule adds nothing and the method goes straight on to plotting.
        If (oIndicators.indDonchianChannels(lStartRec, lEndRec - lStartRec + 1, oDP.ArrHigh, oDP.ArrLow, lDP, 0, fDP_High, fDP_Low)) = True Then
            fClose = oDP.ArrClose
            fLow = oDP.ArrLow
            fHigh = oDP.ArrHigh
            ' Starts no lower than record 1 because each test also reads record l - 1. All arrays
            ' are indexed by absolute record number.
            For l = Math.Max(lStartRec, 1) To lEndRec
                ' fMid holds the channel width. With a high of 110 and a low of 100 it is 10,
                ' giving fBuy = 100 + 10 / 10 = 101 and fSell = 110 - 1 = 109. A flat channel
                ' (width 0) puts fBuy on the low and fSell on the high.
                fMid = fDP_High(l) - fDP_Low(l)
                fBuy = fDP_Low(l) + fMid / fDP
                fSell = fDP_High(l) - fMid / fDP
                'D: Near BL
                If (fLow(l - 1) <= fDP_Low(l - 1)) And (fLow(l) > fDP_Low(l)) And (fClose(l) > fBuy) Then
                    ' A BUY needs three things: the previous low at or below the previous channel
                    ' low, the current low back above the current channel low, and a close above
                    ' fBuy. With the numbers above, a close of 101.5 qualifies and 100.8 does not.
                    oSignals.AddSignal(enuSignals.BUY, l)
                'D: Near SS
                ElseIf (fHigh(l - 1) >= fDP_High(l - 1)) And (fHigh(l) < fDP_High(l)) And (fClose(l) < fSell) Then
                    ' A SELL mirrors this on the high side and needs a close below fSell. As an
                    ' ElseIf, it is tested only when the BUY test fails, so each record gets at
                    ' most one channel signal.
                    oSignals.AddSignal(enuSignals.SELL, l)
                End If
            Next l
        End If

        ' Plot time
        If bPlot Then

            ' oSignals must really be a CSignalsExBase, or this implicit narrowing assignment
            ' fails at run time.
            oSignalsEx = oSignals
            ' Covers every signal in the collection, whichever of the four sources added it, plus
            ' any already present before this call.
            For l = 0 To oSignalsEx.NumberOfSignals - 1
                lRec = oSignalsEx.ArrRecordNumbers(l)
                ' Each marker is drawn at its record's close in the price zone.
                f = oDP.Close(lRec)
                oSignalsEx.AddSignalToPlot(oSignalsEx.ArrSignals(l), lRec, f, enuPCDChartZone.Price)
            Next

        End If
    End Sub

#End Region

End Class
