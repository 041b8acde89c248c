Imports CallaRo.enuSignals
Imports CallaRo.enuPCDChartZone

Module modSystemSignals

    Public Const VOLUMELIBRARY As Short = 200

    Public Const SIG_LONG = 1
    Public Const SIG_SHORT = 2
    Public Const MINDAYS = 5
    Public Const BREAKOUT_LEVEL = 50
    Public Const MFI_MIDPOINT As Single = 50
    Public Const DEFAULT_DPZ As Single = 25

    ''' <summary>
    ''' Level-based signals on afDest. A long needs the series first to cross below fLevel1, then
    ''' turn up while the previous value is still under fLevel1; a short mirrors this above fLevel2.
    ''' Signals never fall on two consecutive bars.
    ''' </summary>
    Public Sub GenerateSignalsRSIP(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fLevel1 As Single, ByRef fLevel2 As Single, ByRef afDest() As Single, ByVal oSignals As CallaRo.IOTSignals, ByVal sSymbol As String)

        Dim bSignalOccured As Boolean
        Dim bSignalOccuredOnPrevBar As Boolean
        Dim fPrevSystem2 As Single
        Dim lLastTrade As Integer
        Dim bWasBelow As Boolean
        Dim bWasAbove As Boolean
        Dim lCnt As Integer
        Dim bContinue As Boolean = True

        bWasBelow = False
        bWasAbove = False


        ' The first bar only seeds the previous value; an empty range adds nothing.
        lCnt = lStartRec
        If lCnt <= lEndRec Then
            fPrevSystem2 = afDest(lCnt)
            lCnt = lCnt + 1
        End If

        For lCnt = lCnt To lEndRec
            If Not bSignalOccuredOnPrevBar And afDest(lCnt) > fPrevSystem2 And fPrevSystem2 < fLevel1 And bWasBelow Then
                bSignalOccured = True
                oSignals.AddSignalToPlot(OT_SIG_LONG, lCnt, afDest(lCnt), OT_ZONE_AUTO_CALCULATED)
                lLastTrade = SIG_LONG
                bWasBelow = False
                bWasAbove = True
            ElseIf Not bSignalOccuredOnPrevBar And afDest(lCnt) < fPrevSystem2 And fPrevSystem2 > fLevel2 And bWasAbove Then
                bSignalOccured = True
                oSignals.AddSignalToPlot(OT_SIG_SHORT, lCnt, afDest(lCnt), OT_ZONE_AUTO_CALCULATED)
                lLastTrade = SIG_SHORT
                bWasBelow = True
                bWasAbove = False
            ElseIf fPrevSystem2 > fLevel1 And afDest(lCnt) < fLevel1 Then
                ' Re-arms only after a long or before any arming has happened; after a short, the
                ' short branch has already set bWasBelow.
                If lLastTrade = SIG_LONG Or bContinue Then
                    lLastTrade = 0
                    bWasBelow = True
                    bContinue = False
                End If
            ElseIf fPrevSystem2 < fLevel2 And afDest(lCnt) > fLevel2 Then
                If lLastTrade = SIG_SHORT Or bContinue Then
                    lLastTrade = 0
                    bWasAbove = True
                    bContinue = False
                End If
            End If

            ' One-bar lockout: the flag set here blocks both signal branches on the next bar, then
            ' clears.
            If bSignalOccured Then
                bSignalOccuredOnPrevBar = True
                bSignalOccured = False
            ElseIf bSignalOccuredOnPrevBar Then
                bSignalOccuredOnPrevBar = False
            End If

            fPrevSystem2 = afDest(lCnt)
        Next lCnt

    End Sub

    'The following routine will generate a long signal when the first series in passed data crosses the
    'second series from below. It will generate a short signal when the first series crosses the
    'second series from above.
    'Parameters:
    'lStartRec (R)   - The first record to test.
    'lEndRec(R)      - The last record to test.
    'afData1(R)      - Array of Indicator Values (i.e, MACD, moving average values, etc...)
    'afData2(R)      - Array of Indicator Values (i.e, MACD, moving average values, etc...)
	'oSignals(IO)    - Reference to the signals object
	'
    Public Sub CrossoverSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByVal oSignals As CallaRo.IOTSignals)

        Dim lCnt As Integer

        ' Starts one bar in so lCnt - 1 never precedes lStartRec.
        For lCnt = lStartRec + 1 To lEndRec
 		
            ' Only afData1 is checked against the float limits.
            If Not (afData1(lCnt) = FLT_FLOOR Or afData1(lCnt) = FLT_CEILING Or afData1(lCnt - 1) = FLT_FLOOR Or afData1(lCnt - 1) = FLT_CEILING) Then
                If Not (afData1(lCnt) = 0 Or afData2(lCnt) = 0 Or afData1(lCnt - 1) = 0 Or afData2(lCnt - 1) = 0) Then
                    ' The previous bar may touch (<=) but the current one must be strictly above.
                    ' For example, previous 50 vs 50 and now 51 vs 50 gives a long.
                    If afData1(lCnt) > afData2(lCnt) And afData1(lCnt - 1) <= afData2(lCnt - 1) Then
                        oSignals.AddSignalToPlot(OT_SIG_LONG, lCnt, afData1(lCnt), OT_ZONE_AUTO_CALCULATED)
                    ElseIf afData1(lCnt) < afData2(lCnt) And afData1(lCnt - 1) >= afData2(lCnt - 1) Then
                        oSignals.AddSignalToPlot(OT_SIG_SHORT, lCnt, afData1(lCnt), OT_ZONE_AUTO_CALCULATED)
                    End If
                End If
            End If
        Next

    End Sub



End Module
