Imports CallaRo

''' <summary>
''' Written for this project from its caller (CSystemBBreakoutSys) and its names: the Basing
''' value, how far in percent the close stands from the base line, the level a Divisor-th of the
''' LookBack range above its lowest low, smoothed by an exponential moving average over Smoothing
''' bars. It is negative while the close lies under the base and turns positive as it breaks out.
''' </summary>
Public Class CIndBasingInd

    ''' <summary>
    ''' afParams: 0 LookBack, 1 Divisor, 2 Smoothing (the system's own parameters). Returns False
    ''' where a lookback fails or the Divisor is 0. Example: over the LookBack the highest high is 120
    ''' and the lowest low 80; a Divisor of 2 gives a base of 100, so a close of 90 gives -10.
    ''' </summary>
    Public Shared Function CalcIndicatorValue(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                              ByVal afParams() As Single, ByRef afBasing() As Single) As Boolean
        Const csThis As String = "CIndBasingInd.CalcIndicatorValue"
        Dim lRec As Integer
        Dim fBase As Single
        Dim afClose() As Single = oDP.ArrClose
        Dim afHighestHigh() As Single = Nothing
        Dim afLowestLow() As Single = Nothing
        Dim afRaw() As Single

        If afParams(1) = 0 Then Return False
        If oIndicators.indHighestHigh(0, oDP.NumRec, oDP.ArrHigh, CInt(afParams(0)), afHighestHigh) = False Then Return False
        If oIndicators.indLowestLow(0, oDP.NumRec, oDP.ArrLow, CInt(afParams(0)), afLowestLow) = False Then Return False

        ReDim afRaw(oDP.NumRec - 1)
        For lRec = 0 To oDP.NumRec - 1
            fBase = afLowestLow(lRec) + (afHighestHigh(lRec) - afLowestLow(lRec)) / afParams(1)
            If fBase > 0 Then afRaw(lRec) = 100 * (afClose(lRec) - fBase) / fBase
        Next lRec

        Return oIndicators.indExpMovAvg(0, oDP.NumRec, afRaw, CInt(afParams(2)), afBasing)
    End Function

End Class
