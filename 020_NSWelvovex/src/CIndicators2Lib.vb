''' <summary>
''' The library's second set of indicators, built on the platform's indicator library (oIndicators):
''' the Know Sure Thing and a smoothed RSI. Output arrays are indexed by record number, as the
''' platform's own indicators are; records before the first settled value hold 0.
''' </summary>
Public Class CIndicators2Lib

    ''' <summary>
    ''' Know Sure Thing: 1 x SMA(ROC(P1), S1) + 2 x SMA(ROC(P2), S1) + 3 x SMA(ROC(P3), S1) +
    ''' 4 x SMA(ROC(P4), S2), ROC in percent. The first value falls on nStartRec + max(Pn + Sn) - 1.
    ''' </summary>
    Public Function indKnowSureThing(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afClose() As Single,
                                     ByVal nPeriod1 As Integer, ByVal nPeriod2 As Integer, ByVal nPeriod3 As Integer, ByVal nPeriod4 As Integer,
                                     ByVal nSigPeriod1 As Integer, ByVal nSigPeriod2 As Integer,
                                     ByRef afKST() As Single, ByVal oIndicators As CallaRo.CIndicatorLibBase) As Boolean
        Dim anPeriods() As Integer = {nPeriod1, nPeriod2, nPeriod3, nPeriod4}
        Dim anSigPeriods() As Integer = {nSigPeriod1, nSigPeriod1, nSigPeriod1, nSigPeriod2}
        Dim nEndRec As Integer = nStartRec + nNumRec - 1
        Dim nFirst As Integer = nStartRec

        If afClose Is Nothing OrElse nStartRec < 0 OrElse nNumRec <= 0 OrElse nEndRec >= afClose.Length Then Return False
        ReDim afKST(afClose.Length - 1)
        Dim aafSmoothed(3)() As Single
        For n As Integer = 0 To 3
            If anPeriods(n) < 1 OrElse anSigPeriods(n) < 1 OrElse anPeriods(n) + anSigPeriods(n) > nNumRec Then Return False
            Dim afROC() As Single = Nothing
            If Not oIndicators.indPriceRateOfChange(nStartRec, nNumRec, afClose, anPeriods(n), afROC) Then Return False
            ' The average starts where the rate of change has its first value.
            If Not oIndicators.indSimpleMovAvg(nStartRec + anPeriods(n), nNumRec - anPeriods(n), afROC, anSigPeriods(n), aafSmoothed(n)) Then Return False
            nFirst = Math.Max(nFirst, nStartRec + anPeriods(n) + anSigPeriods(n) - 1)
        Next
        For nRec As Integer = nFirst To nEndRec
            afKST(nRec) = aafSmoothed(0)(nRec) + 2 * aafSmoothed(1)(nRec) + 3 * aafSmoothed(2)(nRec) + 4 * aafSmoothed(3)(nRec)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Simple moving average over nMovPeriods of the nRSIPeriods RSI. The first value falls on
    ''' nStartRec + nRSIPeriods + nMovPeriods - 1.
    ''' </summary>
    Public Function indRelativeStrengthIndexMovingAverage(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afClose() As Single,
                                                          ByVal nRSIPeriods As Integer, ByVal nMovPeriods As Integer,
                                                          ByRef afRSIMovAvg() As Single, ByVal oIndicators As CallaRo.CIndicatorLibBase) As Boolean
        If afClose Is Nothing OrElse nStartRec < 0 OrElse nNumRec <= 0 OrElse nStartRec + nNumRec > afClose.Length Then Return False
        If nRSIPeriods < 1 OrElse nMovPeriods < 1 OrElse nRSIPeriods + nMovPeriods > nNumRec Then Return False
        Dim afRSI() As Single = Nothing
        If Not oIndicators.indRelStrengthIndex(nStartRec, nNumRec, afClose, nRSIPeriods, afRSI) Then Return False
        ReDim afRSIMovAvg(afClose.Length - 1)
        ' The average starts where the RSI has its first value.
        Return oIndicators.indSimpleMovAvg(nStartRec + nRSIPeriods, nNumRec - nRSIPeriods, afRSI, nMovPeriods, afRSIMovAvg)
    End Function

End Class
