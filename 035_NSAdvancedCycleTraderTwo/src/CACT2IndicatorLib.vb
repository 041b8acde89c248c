' Computes cycle-focused price indicators over Single arrays indexed by record. Each result array
' is resized to lStartRec + lNumRec elements and filled from lStartRec onward. indOptiSmooth is a
' two-pole recursive smoother, and indSmoothD applies it three times: a short smoothing, a long
' smoothing, then a signal smoothing of their difference. indFocusedCCI and
' indFocusedRelStrengthIndex share one pipeline: Focus band-limits the input between the min and
' max periods, and CalculatePeriod estimates a per-record dominant period from that focused
' series. That period sets the exponential weight of the final CCI or RSI loop. The public methods
' return False rather than raising when lNumRec is not positive, and the chained ones also return
' False when a step they call fails.
Option Strict Off
Option Explicit On
Imports System.Math

Public Class CACT2IndicatorLib
#Region " Public Methods "
    ''' <summary>
    ''' Each output is C0 times the mean of the current and previous input, plus B1 and B2 times the
    ''' two previous outputs. Because C0 = 1 - B1 - B2, a constant input settles to that same
    ''' constant. afOptiSmooth is reallocated here, so callers may pass an unallocated array.
    ''' </summary>
    Public Function indOptiSmooth(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal Periods As Integer, ByVal afData() As Single, ByRef afOptiSmooth() As Single) As Boolean

        ' --------------------------------------------------------------------------------------------
        '   OptiSmooth of Data Filter (by reference version)
        ' --------------------------------------------------------------------------------------------
        Dim OptiSmooth() As Double
        ' The recursion runs in Double, and only each finished value is narrowed into the Single
        ' output.
        Dim A1 As Double
        Dim B1 As Double
        Dim B2 As Double
        Dim C0 As Double
        Dim lRecNum As Integer

        If lNumRec <= 0 Then Return False

        ReDim OptiSmooth(lStartRec + lNumRec - 1)
        ReDim afOptiSmooth(lStartRec + lNumRec - 1)

        ' Periods is the divisor in both A1 and the cosine argument. A larger Periods pushes A1
        ' toward 1, which gives the previous outputs more weight and the new input less.
        A1 = Exp(-4.442208259999999 / Periods)
        B1 = 2.0 * A1 * Cos(2.2211041299999996 / Periods)
        B2 = -A1 * A1
        C0 = 1 - B2 - B1


        ' Starts at record 2 at the earliest because each step reads two prior outputs and one
        ' prior input. Records below the start stay 0 and seed the recursion, so the first outputs
        ' ramp up from zero rather than starting at the data value.
        For lRecNum = Max(2, lStartRec) To lStartRec + lNumRec - 1
            OptiSmooth(lRecNum) = C0 * (afData(lRecNum) + afData(lRecNum - 1)) / 2 + B1 * OptiSmooth(lRecNum - 1) + B2 * OptiSmooth(lRecNum - 2)
            afOptiSmooth(lRecNum) = OptiSmooth(lRecNum)
        Next

        Return True

    End Function
    ''' <summary>
    ''' Puts the short-period OptiSmooth minus the long-period OptiSmooth of the same data in
    ''' afSmoothD, then smooths that difference with SigPeriods into afTrigger. AShort, ALong and
    ''' afTrigger are all allocated by indOptiSmooth through its ByRef parameter. Example: a short
    ''' smooth of 10.5 and a long one of 10.0 at a record give afSmoothD = 0.5 there.
    ''' </summary>
    Public Function indSmoothD(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal ShortPeriods As Integer, ByVal LongPeriods As Integer, ByVal SigPeriods As Integer, ByVal afData() As Single, _
    ByRef afSmoothD() As Single, ByRef afTrigger() As Single) As Boolean

        ' --------------------------------------------------------------------------------------------
        '   SmoothD of Data (by reference version)
        ' --------------------------------------------------------------------------------------------
        Dim AShort() As Single
        Dim ALong() As Single
        Dim lRecNum As Integer

        If lNumRec <= 0 Then Return False

        ReDim afSmoothD(lStartRec + lNumRec - 1)

        If indOptiSmooth(lStartRec, lNumRec, ShortPeriods, afData, AShort) = False Then Return False
        If indOptiSmooth(lStartRec, lNumRec, LongPeriods, afData, ALong) = False Then Return False

        For lRecNum = lStartRec To lStartRec + lNumRec - 1
            afSmoothD(lRecNum) = AShort(lRecNum) - ALong(lRecNum)
        Next

        ' Records below lStartRec in afSmoothD are zero and seed this third recursion, so
        ' afTrigger lags and warms up from zero.
        If indOptiSmooth(lStartRec, lNumRec, SigPeriods, afSmoothD, afTrigger) = False Then Return False

        Return True

    End Function
    ''' <summary>
    ''' Builds an adaptive CCI. Typical price is focused, and a dominant period is estimated per
    ''' record. alpha = 2 / (period + 1) then drives two exponential averages: one of the focused
    ''' signal and one of its absolute deviation from that average. The result is the deviation
    ''' divided by 0.015 times the averaged deviation. afHigh, afLow and afClose must hold at least
    ''' lStartRec + lNumRec elements.
    ''' </summary>
    Public Function indFocusedCCI(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nMinPer As Integer, ByVal nMaxPer As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, _
                                ByRef afClose() As Single, ByRef afAdaptCCI() As Single) As Boolean


        ' --------------------------------------------------------------------------------------------
        '   the Focused CCI
        ' --------------------------------------------------------------------------------------------
        Dim afTypPrice() As Single
        Dim afFCCISignal() As Single
        Dim afHP() As Double
        Dim nPeriod() As Single
        Dim Alpha As Single
        Dim x0 As Double
        Dim x1 As Double
        Dim lRecNum As Integer

        If lNumRec <= 0 Then Return False

        ' Prepare arrays
        ReDim afTypPrice(lStartRec + lNumRec - 1)
        ReDim afFCCISignal(lStartRec + lNumRec - 1)
        ReDim afHP(lStartRec + lNumRec - 1)
        ReDim afAdaptCCI(lStartRec + lNumRec - 1)

        For lRecNum = lStartRec To lStartRec + lNumRec - 1
            ' Typical price; for example High 12, Low 8 and Close 10 give (12 + 8 + 10) / 3 = 10.
            afTypPrice(lRecNum) = (afHigh(lRecNum) + afLow(lRecNum) + afClose(lRecNum)) / 3
        Next

        ' Derive FCCISignal by focusing data
        If Focus(afTypPrice, nMinPer, nMaxPer, lStartRec, lNumRec, afFCCISignal) = False Then Return False

        ' Derive Dominant Cycle Period
        If CalculatePeriod(afFCCISignal, nMinPer, nMaxPer, lStartRec, lNumRec, nPeriod) = False Then Return False


        ' A period of 9 gives alpha = 2 / 10 = 0.2. Example: focused value 2 with previous average
        ' 0 gives afHP = 0.4 and deviation 1.6. TrueP is then 0.2 * 1.6 = 0.32, so the CCI is 1.6
        ' / (0.015 * 0.32) ≈ 333.
        For lRecNum = lStartRec To lStartRec + lNumRec - 1
            ' Derive High Pass Filter(HP)
            Alpha = 2 / (nPeriod(lRecNum) + 1)
            afHP(lRecNum) = Alpha * afFCCISignal(lRecNum) + (1 - Alpha) * x0

            ' Derive Average True Price and CCI
            Dim TrueP As Double = Alpha * Abs((afFCCISignal(lRecNum) - afHP(lRecNum))) + (1 - Alpha) * x1

            ' A zero averaged deviation, as on a flat focused signal, would divide by zero, so the
            ' CCI is set to 0 instead.
            If TrueP > 0 Then
                afAdaptCCI(lRecNum) = (afFCCISignal(lRecNum) - afHP(lRecNum)) / (0.015 * TrueP)
            Else
                afAdaptCCI(lRecNum) = 0
            End If

            ' x0 and x1 carry this record's average and deviation into the next iteration. Both
            ' start at 0, so the averages warm up from zero at lStartRec.
            x0 = afHP(lRecNum)
            x1 = TrueP

        Next

        Return True

    End Function
    ''' <summary>
    ''' Computes an RSI whose smoothing adapts per record. The close is focused, a dominant period
    ''' is estimated, and alpha = 2 / (period + 1) exponentially averages the upward and downward
    ''' moves of the focused series. Since the output is 100 * Ups / (Ups + Dns) with both terms
    ''' non-negative, it stays within 0 to 100.
    ''' </summary>
    Public Function indFocusedRelStrengthIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nMinPer As Integer, ByVal nMaxPer As Integer, ByRef afClose() As Single, ByRef afFocusedRSI() As Single) As Boolean

        ' --------------------------------------------------------------------------------------------
        '   Focused Relative Strength Index (FRSI)
        ' --------------------------------------------------------------------------------------------
        Dim afFocusedData() As Single
        Dim nPeriod() As Single
        Dim Alpha As Single
        Dim Ups As Double
        Dim Dns As Double

        Dim Up As Double
        Dim Dn As Double
        Dim lRecNum As Integer

        If lNumRec <= 0 Then Return False

        ReDim afFocusedData(lStartRec + lNumRec - 1)

        ' Checked after afFocusedData is sized but before afFocusedRSI is, so an empty close array
        ' returns False with the output array left as passed.
        If afClose Is Nothing OrElse afClose.Length = 0 Then Return False
        ReDim afFocusedRSI(lStartRec + lNumRec - 1)


        If Focus(afClose, nMinPer, nMaxPer, lStartRec, lNumRec, afFocusedData) = False Then Return False

        ' Derive Dominant Cycle Period
        If CalculatePeriod(afFocusedData, nMinPer, nMaxPer, lStartRec, lNumRec, nPeriod) = False Then Return False

        ' Starts no earlier than record 1 because each step compares the current focused value
        ' with the previous one.
        For lRecNum = System.Math.Max(lStartRec, 1) To lStartRec + lNumRec - 1
            Alpha = 2 / (nPeriod(lRecNum) + 1)

            ' Example: alpha 0.2, a focused rise of 0.5, and previous Up and Dn of 0.1 each. That
            ' gives Ups = 0.1 + 0.08 = 0.18 and Dns = 0.08, so the RSI is 100 * 0.18 / 0.26 ≈
            ' 69.2.
            Ups = Alpha * System.Math.Max((afFocusedData(lRecNum) - afFocusedData(lRecNum - 1)), 0) + (1 - Alpha) * Up
            Dns = Alpha * System.Math.Max((afFocusedData(lRecNum - 1) - afFocusedData(lRecNum)), 0) + (1 - Alpha) * Dn

            If (Ups + Dns) > 0 Then
                afFocusedRSI(lRecNum) = 100 * Ups / (Ups + Dns)
            Else
                ' With no movement in either direction the previous value is carried forward.
                ' While the focused series is still flat at its start, this leaves 0.
                afFocusedRSI(lRecNum) = afFocusedRSI(lRecNum - 1)
            End If

            Up = Ups
            Dn = Dns
        Next

        Return True

    End Function
#End Region
#Region " Private Methods "
    ''' <summary>
    ''' Band-limits afData in two stages. A two-pole high-pass filter, with cutoff set by
    ''' MaxPeriods, removes slower swings. A two-pole smoother set by MinPeriods then removes faster
    ''' ones, leaving FocusedData. Both recursions read two previous records, so output starts at
    ''' record 2 and everything below stays 0.
    ''' </summary>
    Private Shared Function Focus(ByVal afData() As Single, ByVal MinPeriods As Integer, ByVal MaxPeriods As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef FocusedData() As Single) As Boolean

        Dim HP() As Double
        Dim x() As Double

        If lNumRec <= 0 Then Return False

        ' Prepare arrays 
        ReDim HP(lStartRec + lNumRec - 1)
        ReDim x(lStartRec + lNumRec - 1)
        ReDim FocusedData(lStartRec + lNumRec - 1)

        ' Derive the high pass filter cutoff fc based upon the MaxPeriods length
        Dim fc As Double = 4.44284032563 / MaxPeriods

        ' Derive alpha1 coefficient
        Dim Alpha1 As Double = (Math.Cos(fc) + Math.Sin(fc) - 1) / Math.Cos(fc)

        ' Derive the Super Smoothing filter coeffs based upon the MinPeriods
        Dim a1 As Double = Exp(-4.44284032563 / MinPeriods)
        Dim b1 As Double = 2 * a1 * Math.Cos(2.221420162815 / MinPeriods)
        Dim c1 As Double = -a1 * a1
        ' c2 is half of 1 - b1 - c1 because it multiplies the sum of two HP values, so a constant
        ' HP passes through the smoother unchanged.
        Dim c2 As Double = (1 - b1 - c1) / 2

        Dim lRecNum As Integer
        ' return the highpass filtered data
        For lRecNum = Max(2, lStartRec) To lStartRec + lNumRec - 1
            ' This is the second difference of the input, so a straight-line trend in afData adds
            ' nothing to HP.
            HP(lRecNum) = (1 - Alpha1 / 2) * (1 - Alpha1 / 2) * (afData(lRecNum) - 2 * afData(lRecNum - 1) + afData(lRecNum - 2))
            HP(lRecNum) += 2.0 * (1 - Alpha1) * HP(lRecNum - 1) - (1 - Alpha1) * (1 - Alpha1) * HP(lRecNum - 2)

            ' now smooth it with a SuperSmoother
            x(lRecNum) = c2 * (HP(lRecNum) + HP(lRecNum - 1)) + b1 * x(lRecNum - 1) + c1 * x(lRecNum - 2)

            FocusedData(lRecNum) = x(lRecNum)
        Next

        Return True

    End Function
    ''' <summary>
    ''' Estimates a per-record dominant cycle period from afData. The data is weighted-averaged and
    ''' split into in-phase and quadrature parts. The angle between consecutive (I2, Q2) vectors
    ''' then gives the period as 6.28 divided by that angle. Each estimate is held between 0.67 and
    ''' 1.5 times the previous one and within the min/max range, then smoothed. Arrays are sized
    ''' before the argument checks, so afPer is allocated even when False is returned.
    ''' </summary>
    Private Shared Function CalculatePeriod(ByVal afData() As Single, ByVal nMinPeriods As Integer, ByVal nMaxPeriods As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPer() As Single) As Boolean

        Dim SmoothPrice() As Double
        Dim Q1() As Double
        Dim InPhase1() As Double
        Dim I1() As Double
        Dim Q2() As Double
        Dim I2() As Double
        Dim V1() As Double
        Dim V2() As Double
        Dim x1 As Double
        Dim x2 As Double
        Dim x3 As Double
        Dim x4 As Double
        Dim Re() As Double
        Dim Im() As Double
        Dim pd() As Double
        Dim lRecNum As Integer

        ' Prepare arrays 
        ReDim pd(lStartRec + lNumRec - 1)
        ReDim Re(lStartRec + lNumRec - 1)
        ReDim Im(lStartRec + lNumRec - 1)
        ReDim SmoothPrice(lStartRec + lNumRec - 1)
        ReDim Q1(lStartRec + lNumRec - 1)
        ReDim InPhase1(lStartRec + lNumRec - 1)
        ReDim I1(lStartRec + lNumRec - 1)
        ReDim Q2(lStartRec + lNumRec - 1)
        ReDim I2(lStartRec + lNumRec - 1)
        ReDim V1(lStartRec + lNumRec - 1)
        ReDim V2(lStartRec + lNumRec - 1)
        ReDim afPer(lStartRec + lNumRec - 1)

        ' Rejects a minimum below 2 and a maximum below 3. It also rejects any range whose last
        ' index is below 6, because the main loop reads six records back.
        If nMinPeriods < 2 Then
            Return False
        ElseIf nMaxPeriods < 3 Then
            Return False
        ElseIf lStartRec + lNumRec - 1 < 6 Then
            Return False
        End If


        ' Records up to 6 get a placeholder period of 6; index 6 itself is overwritten by the main
        ' loop.
        For lRecNum = lStartRec To 6
            afPer(lRecNum) = 6
        Next

        ' Compute Hilbert Transform Dominant Cycle Period. Limit Period volatility.
        For lRecNum = Max(lStartRec, 6) To lStartRec + lNumRec - 1
            ' Smooth and detrend the price data.
            SmoothPrice(lRecNum) = (4 * afData(lRecNum) + 3 * afData(lRecNum - 1) + 2 * afData(lRecNum - 2) + afData(lRecNum - 3)) / 10

            ' The weights 0.25, 0.75, -0.75 and -0.25 look back 0, 2, 4 and 6 records. The result
            ' is scaled by 0.046 times the previous period plus 0.332; pd starts at 0, so the
            ' first records are scaled by 0.332 alone.
            Q1(lRecNum) = (0.25 * SmoothPrice(lRecNum) + 0.75 * SmoothPrice(lRecNum - 2) - 0.75 * SmoothPrice(lRecNum - 4) - 0.25 * SmoothPrice(lRecNum - 6)) * (0.046 * pd(lRecNum - 1) + 0.332)
            InPhase1(lRecNum) = (0.25 * Q1(lRecNum) + 0.75 * Q1(lRecNum - 2) - 0.75 * Q1(lRecNum - 4) - 0.25 * Q1(lRecNum - 6)) * (0.046 * pd(lRecNum - 1) + 0.332)

            ' Compute InPhase and Quadrature components.
            V1(lRecNum) = Q1(lRecNum - 3)
            I1(lRecNum) = 0.25 * V1(lRecNum) + 0.75 * V1(lRecNum - 2) - 0.75 * V1(lRecNum - 4) - 0.25 * V1(lRecNum - 6)
            V2(lRecNum) = 0.25 * InPhase1(lRecNum) + 0.75 * InPhase1(lRecNum - 2) - 0.75 * InPhase1(lRecNum - 4) - 0.25 * InPhase1(lRecNum - 6)
            ' Apply Exponential Smoothing to form I2 and Q2
            I2(lRecNum) = V1(lRecNum) - V2(lRecNum)
            I2(lRecNum) = 0.15 * I2(lRecNum) + 0.85 * I2(lRecNum - 1)
            Q2(lRecNum) = InPhase1(lRecNum) + I1(lRecNum)
            Q2(lRecNum) = 0.15 * Q2(lRecNum) + 0.85 * Q2(lRecNum - 1)

            ' Compute Diff = (I2[0] * I2[1]) + (Q2[0] * Q2[1]) and Sum = (I2[0] * Q2[1]) - (Q2[0] * I2[1])
            x1 = I2(lRecNum) * I2(lRecNum - 1)
            x2 = I2(lRecNum) * Q2(lRecNum - 1)
            x3 = Q2(lRecNum) * Q2(lRecNum - 1)
            x4 = Q2(lRecNum) * I2(lRecNum - 1)

            Re(lRecNum) = x1 + x3
            Im(lRecNum) = x2 - x4
            Re(lRecNum) = 0.2 * Re(lRecNum) + 0.8 * Re(lRecNum - 1)
            Im(lRecNum) = 0.2 * Im(lRecNum) + 0.8 * Im(lRecNum - 1)

            ' When either component is zero, pd keeps its 0 from allocation and the limits below
            ' decide the value. Atan returns an angle between -π/2 and π/2, so a negative angle
            ' yields a negative period, which the minimum clamp lifts to nMinPeriods.
            If Im(lRecNum) <> 0 And Re(lRecNum) <> 0 Then
                pd(lRecNum) = 6.28 / Atan(Im(lRecNum) / Re(lRecNum))
            End If

            ' At the first computed record pd(lRecNum - 1) is 0, so any positive estimate is cut
            ' to 0 here, then raised to nMinPeriods and smoothed to 0.2 * nMinPeriods.
            If pd(lRecNum) > 1.5 * pd(lRecNum - 1) Then
                pd(lRecNum) = 1.5 * pd(lRecNum - 1)
            End If
            If pd(lRecNum) < 0.67 * pd(lRecNum - 1) Then
                pd(lRecNum) = 0.67 * pd(lRecNum - 1)
            End If
            If pd(lRecNum) < nMinPeriods Then
                pd(lRecNum) = nMinPeriods
            End If
            If pd(lRecNum) > nMaxPeriods Then
                pd(lRecNum) = nMaxPeriods
            End If

            ' Example: a clamped estimate of 20 and a previous value of 15 give 0.2 * 20 + 0.8 *
            ' 15 = 16.
            pd(lRecNum) = 0.2 * pd(lRecNum) + 0.8 * pd(lRecNum - 1)

            ' The smoothed pd can sit below nMinPeriods during warm-up, so the output is clamped
            ' to the range again.
            afPer(lRecNum) = Min(nMaxPeriods, Max(nMinPeriods, CSng(pd(lRecNum))))

        Next


        Return True

    End Function
#End Region
End Class
