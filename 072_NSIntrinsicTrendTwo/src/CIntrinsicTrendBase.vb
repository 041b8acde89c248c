' Builds the intrinsic trend indicator. For each bar it fits a least-squares line to typical
' price, running from the latest confirmed swing pivot up to that bar. It returns the line's value
' at that bar, bands at Bandwidth times the residual standard deviation, the correlation
' coefficient, the long/short regime and the anchor bar. CPivots is advanced one bar at a time,
' using a 14-bar Wilder volatility as its scale. When it confirms a pivot, the regression sums are
' rebuilt over the whole window; on other bars the same running sums are extended by one point, so
' state carries between loop iterations.
Imports CallaRo

Public Class CIntrinsicTrendBase

    ' *********************************************************************************
    '  Calculates the Intrinsic Trend
    ' *********************************************************************************
    Public Shared Function CalculateIndicator(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                        ByVal Sens As Single, ByVal Bandwidth As Single, ByRef afCenter() As Single, _
                                        ByRef afUpper() As Single, ByRef afLower() As Single, ByRef abLong() As Boolean, _
                                        ByRef anPivotBar() As Integer, ByRef afR() As Single) As Boolean
        Dim n As Integer, i As Integer, nn As Integer
        Dim dXY As Double, dX As Double, dY As Double, dXX As Double, dYY As Double
        Dim N1 As Integer
        Dim sdReg As Double, a As Double, b As Double
        Dim afTP() As Single

        ' All outputs are reallocated to one slot per bar, so any arrays the caller passes in are
        ' replaced; the loop starts at bar 1, so bar 0 stays at zero/False.
        ReDim afCenter(oDP.NumRec - 1), afUpper(oDP.NumRec - 1), afLower(oDP.NumRec - 1), abLong(oDP.NumRec - 1), anPivotBar(oDP.NumRec - 1)
        ReDim afR(oDP.NumRec - 1)
        Dim afPivot(oDP.NumRec - 1) As Single

        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        Dim afClose() As Single = oDP.ArrClose

        'Series of pivots:
        Dim oPivots As New CPivots(afHigh, afLow, afClose, 0, Sens)

        Dim afATR() As Single = Nothing
        ' A 14-bar Wilder volatility gives CPivots a price scale: a reversal must exceed Sens
        ' times this value.
        oIndicators.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afClose, 14, afATR)

        oIndicators.indTypicalPrice(0, oDP.NumRec, afHigh, afLow, afClose, afTP)

        ' Bar 0 is fed to CPivots only to advance its state, and no fit is made for it; the
        ' CPivots constructor reads bar 1, so at least two bars are needed.
        afPivot(0) = oPivots.bCalculatePivots(afHigh, afLow, afClose, afATR, 0)

        For nn = 1 To oDP.NumRec - 1
            afPivot(nn) = oPivots.bCalculatePivots(afHigh, afLow, afClose, afATR, nn)

            ' A positive result means a swing low was just confirmed, so the fit is rebuilt from
            ' that low's bar (x = 0) to the current bar and the regime is long. Example with
            ' typical prices 10, 12, 14 at x = 0, 1, 2: dX=3, dY=36, dXX=5, dXY=40, N1=3, so
            ' b=(40-36)/(5-3)=2, a=12-2=10, and the center at x=2 is 14.
            If afPivot(nn) > 0 Then
                dX = 0 : dY = 0 : dYY = 0
                dXY = 0 : dXX = 0 : N1 = 0
                i = oPivots.anLowBar(0)
                For n = 0 To nn - i
                    dX += n
                    dY += afTP(i + n)
                    dXX += n * n
                    dYY += afTP(i + n) * afTP(i + n)
                    dXY += afTP(i + n) * n
                    N1 += 1
                Next
                b = (dXY - dX * dY / N1) / (dXX - dX * dX / N1)
                a = dY / N1 - b * dX / N1

                ' Residual sum of squares; its root mean over N1, times Bandwidth, sets the band
                ' half-width.
                sdReg = 0
                For n = 0 To nn - i
                    sdReg += (b * n + a - afTP(i + n)) * (b * n + a - afTP(i + n))
                Next
                afCenter(nn) = b * (nn - i) + a
                afUpper(nn) = afCenter(nn) + Bandwidth * Math.Sqrt(sdReg / N1)
                afLower(nn) = afCenter(nn) - Bandwidth * Math.Sqrt(sdReg / N1)
                ' Pearson correlation of x and typical price over the fit window; in the example
                ' above it is 12/sqrt(6*24)=1.
                afR(nn) = (N1 * dXY - dX * dY) / Math.Sqrt((N1 * dXX - dX * dX) * (N1 * dYY - dY * dY))
                abLong(nn) = True
                anPivotBar(nn) = i
            ElseIf afPivot(nn) < 0 Then
                dX = 0 : dY = 0 : dYY = 0
                dXY = 0 : dXX = 0 : N1 = 0
                i = oPivots.anHighBar(0)
                For n = 0 To nn - i
                    dX += n
                    dY += afTP(i + n)
                    dXX += n * n
                    dYY += afTP(i + n) * afTP(i + n)
                    dXY += afTP(i + n) * n
                    N1 += 1
                Next
                b = (dXY - dX * dY / N1) / (dXX - dX * dX / N1)
                a = dY / N1 - b * dX / N1

                sdReg = 0
                For n = 0 To nn - i
                    sdReg += (b * n + a - afTP(i + n)) * (b * n + a - afTP(i + n))
                Next
                afCenter(nn) = b * (nn - i) + a
                afUpper(nn) = afCenter(nn) + Bandwidth * Math.Sqrt(sdReg / N1)
                afLower(nn) = afCenter(nn) - Bandwidth * Math.Sqrt(sdReg / N1)
                afR(nn) = (N1 * dXY - dX * dY) / Math.Sqrt((N1 * dXX - dX * dX) * (N1 * dYY - dY * dY))
                abLong(nn) = False
                anPivotBar(nn) = i
            Else
                ' No new pivot: i, the sums and sdReg still hold the previous bar's values, so the
                ' window grows by one point instead of being recomputed, which relies on bars
                ' being visited in order. Before the first pivot, i is 0 and the sums start empty.
                abLong(nn) = abLong(nn - 1)
                anPivotBar(nn) = anPivotBar(nn - 1)

                dX += nn - i
                dY += afTP(nn)
                dXX += (nn - i) * (nn - i)
                dYY += afTP(nn) * afTP(nn)
                dXY += afTP(nn) * (nn - i)
                N1 += 1
                ' With a single point the x-variance term is zero, so the slope falls back to 0
                ' and the center equals that bar's typical price.
                If dXX - dX * dX / N1 <> 0 Then
                    b = (dXY - dX * dY / N1) / (dXX - dX * dX / N1)
                Else
                    b = 0
                End If
                a = dY / N1 - b * dX / N1

                ' Only the new bar's residual is added, measured against the updated line; earlier
                ' residuals keep the values computed with older coefficients.
                sdReg += (b * (nn - i) + a - afTP(nn)) * (b * (nn - i) + a - afTP(nn))

                afCenter(nn) = b * (nn - i) + a
                afUpper(nn) = afCenter(nn) + Bandwidth * Math.Sqrt(sdReg / N1)
                afLower(nn) = afCenter(nn) - Bandwidth * Math.Sqrt(sdReg / N1)
                afR(nn) = (N1 * dXY - dX * dY) / Math.Sqrt((N1 * dXX - dX * dX) * (N1 * dYY - dY * dY))
            End If

        Next

        ' The result is always True here, so the caller's failure check does not trigger.
        Return True
    End Function
End Class
