' Computes a Tradability Index oscillator from closing, low and high prices, and either plots it
' or hands it to the host as entry-filter data. Plot and GetEntryFilterData both run
' PerformTICalculations. That method takes a short and a long simple moving average of the close
' and marks the records where they cross. It then fetches peak and valley pivots from the data
' provider, sums percentage risk and reward over a pivot span at each crossover, and turns rolling
' window averages of those sums into the index. The inherited parameter array is indexed by
' position throughout, so its order must match the constructor.
Option Strict On

Imports System.Math

Imports CallaRo

''' <summary>
''' implementation of Tradability Index
''' </summary>
Public Class CTradabilityIndex
    Inherits CIndicatorBase
    ''' <summary>
    ''' Final multiplier in the index formula in GetTIValues.
    ''' </summary>
    Private Const BASE_FACTOR As Single = 20
    ''' <summary>
    ''' Single-precision pi, also a multiplier in the index formula.
    ''' </summary>
    Private Const PI As Single = 3.1415927F
    ''' <summary>
    ''' Default for parameter index 3, which serves as both the histogram base and the horizontal
    ''' level line.
    ''' </summary>
    Private Const DEFAULT_TI_LEVEL As Single = 70

    ''' <summary>
    ''' The parameters that the calculations read: the window of the score, the periods of the short
    ''' and long averages whose crossings it counts, and the tradability level; three lines: the
    ''' index, its histogram above the level and the level.
    ''' </summary>
    Public Sub New()
        ' Array positions fix the parameter indices used across the class: 0 is the window, 1 and
        ' 2 the average periods, 3 the level.
        Dim asParamName() As String = {"Periods", "Short Periods", "Long Periods", "Tradability Level"}
        Dim anParamType() As enuParamType = {enuParamType.enuParamTypePeriod, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeFloat}
        Dim afParamValue() As Single = {20, 10, 30, DEFAULT_TI_LEVEL}

        MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        MyBase.InitializeDescription("Tradability Index", "TI", "Tradability Index")
        ' Plot uses the colour, style and width slots 0, 1 and 2 for the index, the histogram and
        ' the level line, in that order.
        MyBase.InitializeDisplaySettings(3, New String() {"TI", "Histogram", "Level"})
        MyBase.InitializeParameters(4, asParamName, anParamType, afParamValue)
    End Sub

    ''' <summary>
    ''' Returns True only when all checks pass. On a failed check it sets the message and falls to
    ''' the end of the function, which returns the Boolean default False. The window (index 0) is
    ''' checked instead by Plot and GetEntryFilterData, which return without output when it is not
    ''' positive or exceeds the record count.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If (mafParamValue(1) < 1) Then
            sErrorDescription = "Short Periods cannot be less than one (1)."
        ElseIf (mafParamValue(2) < 1) Then
            sErrorDescription = "Long Periods cannot be less than one (1)."
        ElseIf (mafParamValue(1) >= mafParamValue(2)) Then
            sErrorDescription = "Short Periods cannot equal or be greater than Long Periods."
        ElseIf (mafParamValue(3) < 1) Or (mafParamValue(3) > 100) Then
            sErrorDescription = "Tradability level must be set between 1 and 100."
        Else
            Return True
        End If
    End Function

    Public Overrides Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)
        Dim lRecNum          As Integer
        Dim lStartRec        As Integer
        Dim lEndRec          As Integer
        Dim afValues()       As Single
        Dim aLeftScaleLine() As Single
        Dim aLeftScaleStr()  As String
        Dim afHistValues()   As Single
        Dim bSuccess         As Boolean

        ' Every period must fit within the loaded records and the window must be positive,
        ' otherwise nothing is drawn.
        If (oDP.NumRec < mafParamValue(1)) Then Return
        If (oDP.NumRec < mafParamValue(2)) Then Return
        If (oDP.NumRec < mafParamValue(0)) Then Return
        If (mafParamValue(0) <= 0) Then Return

        lEndRec = oDP.NumRec - 1
        lStartRec = 0

        ReDim afValues(lEndRec)
        ReDim aLeftScaleLine(6)
        ReDim aLeftScaleStr(6)

        ' Fills afValues in place; a False result means the pivot data could not be obtained, and
        ' nothing is drawn.
        bSuccess = PerformTICalculations(oDP, oIndicators, afValues)
        If Not bSuccess Then Return

        ' afHistValues is allocated inside SetupHistogram, which takes it ByRef.
        SetupHistogram(lStartRec, lEndRec, afValues, afHistValues)

        ' Drawing starts at the record whose index equals the window; GetTIValues leaves every
        ' record before index window-1 at zero.
        Call oPlot.PlotFullIndicator(CInt(mafParamValue(0)), lEndRec, afValues, manLineColor(0), manLineStyle(0), manLineWidth(0), afValues, afValues)
        ' Bars hang from the tradability level, so only the part of the index above it shows.
        Call oPlot.PlotFullHistogram(0, lEndRec, mafParamValue(3), afHistValues, manLineColor(1), manLineStyle(1), manLineWidth(1), afValues, afValues)

        aLeftScaleLine(0) = 100
        aLeftScaleLine(1) = 80
        aLeftScaleLine(2) = 60
        aLeftScaleLine(3) = 40
        aLeftScaleLine(4) = 20
        aLeftScaleLine(5) = 0

        aLeftScaleStr(0) = "100"
        aLeftScaleStr(1) = "80"
        aLeftScaleStr(2) = "60"
        aLeftScaleStr(3) = "40"
        aLeftScaleStr(4) = "20"
        aLeftScaleStr(5) = "0"

        ' A flat line at the level across all records.
        Call oPlot.PlotFullLine(0, mafParamValue(3), lEndRec, mafParamValue(3), manLineColor(2), manLineStyle(2), manLineWidth(2), afValues, afValues)
    End Sub

    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim lEndRec     As Integer
        Dim afTI()      As Single
        Dim bSuccess    As Boolean
        Dim aASTA()     As Object

        ' A failed guard exits with the Boolean default False and leaves the output arrays as
        ' passed.
        If (oDP.NumRec < ParameterValue(1)) Then Exit Function
        If (oDP.NumRec < ParameterValue(2)) Then Exit Function
        If (oDP.NumRec < ParameterValue(0)) Then Exit Function
        If (ParameterValue(0) <= 0) Then Exit Function

        lEndRec = oDP.NumRec - 1
        ReDim afTI(lEndRec)
        ReDim aASTA(lEndRec)

        bSuccess = PerformTICalculations(oDP, oIndicators, afTI)
        afLongIndicator = afTI
        ' afLongIndicator refers to afTI itself, while Clone gives the short side its own array
        ' holding the same values.
        afShortIndicator = CType(afLongIndicator.Clone(), Single())
        bSeperateArrays = False

        Return bSuccess
    End Function

    ''' <summary>
    ''' Runs the pipeline in a fixed order: averages, then crossovers, pivots, risk and reward, and
    ''' finally the index. The crossover and risk/reward arrays are freshly allocated, so records
    ''' without a crossover hold False and 0. Returns False only when GetPivots fails, in which case
    ''' afValues is left as given.
    ''' </summary>
    Private Function PerformTICalculations(oDP As INSDP, oIndicators As INSIndicatorLib, ByRef afValues() As Single) As Boolean
        Dim lEndRec         As Integer
        Dim lStartRec       As Integer
        Dim bCrossOverLong  As Boolean()
        Dim bCrossOverShort As Boolean()
        Dim afPrice()       As Single
        Dim afPctGain()     As Single
        Dim afPctLoss()     As Single
        Dim afLow()         As Single
        Dim afHigh()        As Single
        Dim anPeaks()       As Integer
        Dim anValleys()     As Integer
        Dim bSuccess        As Boolean
        Dim afMovAvg1()     As Single
        Dim afMovAvg2()     As Single

        lEndRec = oDP.NumRec - 1
        lStartRec = 0

        ReDim bCrossOverLong(lEndRec)
        ReDim bCrossOverShort(lEndRec)
        ReDim afPctLoss(lEndRec)
        ReDim afPctGain(lEndRec)
        ReDim afPrice(lEndRec)
        ReDim afLow(lEndRec)
        ReDim afHigh(lEndRec)
        ReDim anPeaks(lEndRec)
        ReDim anValleys(lEndRec)
        ReDim afMovAvg1(lEndRec)
        ReDim afMovAvg2(lEndRec)

        ' These assignments rebind the variables to the arrays the provider returns, replacing the
        ' ones just allocated.
        afPrice = oDP.ArrClose
        afLow = oDP.ArrLow
        afHigh = oDP.ArrHigh

        ' Short (index 1) and long (index 2) simple averages of the close over all records,
        ' passing lEndRec + 1 as the end argument.
        Call oIndicators.indSimpleMovAvg(lStartRec, lEndRec + 1, afPrice, CInt(mafParamValue(1)), afMovAvg1)
        Call oIndicators.indSimpleMovAvg(lStartRec, lEndRec + 1, afPrice, CInt(mafParamValue(2)), afMovAvg2)

        Call GetCrossovers(lStartRec, lEndRec, afMovAvg1, afMovAvg2, bCrossOverLong, bCrossOverShort)

        bSuccess = GetPivots(CType(oDP, CNSDPBase), anPeaks, anValleys)
        If Not bSuccess Then Return False

        ' afPctLoss receives the risk sums and afPctGain the reward sums, matching the parameter
        ' order of GetRewardRisk.
        Call GetRewardRisk(lStartRec, lEndRec, afPrice, afLow, afHigh, bCrossOverLong, bCrossOverShort, anPeaks, anValleys, afPctLoss, afPctGain)

        Call GetTIValues(lEndRec, afPctLoss, afPctGain, bCrossOverLong, bCrossOverShort, afValues)

        Return True
    End Function

    ''' <summary>
    ''' Marks each record where the short average moves strictly above the long one
    ''' (abCrossOverLong) or strictly below it (abCrossOverShort). From the current record it scans
    ''' forward for the opposite relation; on a find it marks that record and sets lRecNum one
    ''' before it, so the outer loop resumes exactly there. Equal averages take the Else side.
    ''' Example: short 1, 2, 3 against long 2, 2, 2 marks a long crossover at record 2 only.
    ''' </summary>
    Private Sub GetCrossovers(lStartRec As Integer, lEndRec As Integer, ByRef afMovAvg1() As Single, ByRef afMovAvg2() As Single, ByRef abCrossOverLong() As Boolean, ByRef abCrossOverShort() As Boolean)
        Dim lRecNum As Integer
        Dim lCnt    As Integer

        For lRecNum = lStartRec To lEndRec
            If (afMovAvg1(lRecNum) < afMovAvg2(lRecNum)) Then
                For lCnt = lRecNum To lEndRec
                    If (afMovAvg1(lCnt) > afMovAvg2(lCnt)) Then
                        abCrossOverLong(lCnt) = True
                        lRecNum = lCnt - 1
                        Exit For
                    End If
                Next
            Else
                For lCnt = lRecNum To lEndRec
                    If (afMovAvg1(lCnt) < afMovAvg2(lCnt)) Then
                        abCrossOverShort(lCnt) = True
                        lRecNum = lCnt - 1
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Requests the short-term peak/valley calculation with parameter 1 and accepts it only when
    ''' both integer arrays exist and each has one element per record. ArrayIntegerData(0) goes to
    ''' anPeaks and ArrayIntegerData(1) to anValleys; any other outcome returns False and leaves the
    ''' ByRef arrays as passed.
    ''' </summary>
    Private Function GetPivots(oDP As CNSDPBase, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean
        Dim oPivotsCalc As CCalculationsBase
        Dim oOTDP As IOTDP
        Dim afCalcParams() As Single = {1}

        ' The cast requires the provider object to implement IOTDP, otherwise it throws.
        oOTDP = CType(oDP, IOTDP)
        oPivotsCalc = CType(oOTDP.GetDPCalculation(enuDPCalculationType.Peaks_Valleys, enuTerm.SHORT_TERM, afCalcParams), CCalculationsBase)

        If (oPivotsCalc Is Nothing) Then
            Return False

        ElseIf (oPivotsCalc.ArrayIntegerData(0) Is Nothing) Or (oPivotsCalc.ArrayIntegerData(1) Is Nothing) Then
            Return False

        ElseIf (Not (oPivotsCalc.ArrayIntegerData(0).Length = oDP.NumRec)) Or (Not (oPivotsCalc.ArrayIntegerData(1).Length = oDP.NumRec)) Then
            Return False

        Else
            anPeaks = oPivotsCalc.ArrayIntegerData(0)
            anValleys = oPivotsCalc.ArrayIntegerData(1)

            Return True
        End If
    End Function

    ''' <summary>
    ''' For each crossover record, sums per-record risk and reward over a span between two pivot
    ''' indices read at that record, and writes the sums there; other records are not written. For a
    ''' long crossover the span runs from anValleys(lCnt) to anPeaks(lCnt), and for a short one from
    ''' anPeaks(lCnt) to anValleys(lCnt), with -1 read as 0. If the start index exceeds the end, the
    ''' loop is skipped and both sums stay 0.
    ''' </summary>
    Private Sub GetRewardRisk(lStartRec As Integer, lEndRec As Integer, ByRef afClose() As Single, ByRef afLow() As Single, ByRef afHigh() As Single, ByRef abCrossOverLong() As Boolean, ByRef abCrossOverShort() As Boolean, ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByRef afRisk() As Single, ByRef afReward() As Single)
        Dim lRecNum         As Integer
        Dim lCnt            As Integer
        Dim lPivotPeak      As Integer
        Dim lPivotValley    As Integer
        Dim fRisk           As Single
        Dim fReward         As Single
        Dim fTotalReward    As Single
        Dim fTotalRisk      As Single

        For lCnt = 0 To lEndRec
            fTotalReward = 0
            fTotalRisk = 0

            If (abCrossOverLong(lCnt)) Then
                lPivotPeak = GetPreviousPivot(lCnt, False, anPeaks, anValleys)
                lPivotValley = GetPreviousPivot(lCnt, True, anPeaks, anValleys)

                For lRecNum = lPivotPeak To lPivotValley
                    ' Each record in the span is measured against the records after it up to the
                    ' span end, with its own close as the reference price.
                    fRisk = GetRisk(lRecNum, lPivotValley, True, afClose(lRecNum), afLow, afHigh)
                    fReward = GetReward(lRecNum, lPivotValley, True, afClose(lRecNum), afLow, afHigh)

                    fTotalReward += fReward
                    fTotalRisk += fRisk
                Next

                afReward(lCnt) = fTotalReward
                afRisk(lCnt) = fTotalRisk

            ElseIf (abCrossOverShort(lCnt)) Then
                lPivotPeak = GetPreviousPivot(lCnt, True, anPeaks, anValleys)
                lPivotValley = GetPreviousPivot(lCnt, False, anPeaks, anValleys)

                For lRecNum = lPivotPeak To lPivotValley
                    fRisk = GetRisk(lRecNum, lPivotValley, False, afClose(lRecNum), afLow, afHigh)
                    fReward = GetReward(lRecNum, lPivotValley, False, afClose(lRecNum), afLow, afHigh)

                    fTotalReward += fReward
                    fTotalRisk += fRisk
                Next

                afReward(lCnt) = fTotalReward
                afRisk(lCnt) = fTotalRisk
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each record from index window-1 onward, sums both arrays over the window ending there
    ''' and counts the crossovers in it. The index is the length of the vector of the two averages
    ''' (sum / window), times pi, divided by the crossover count, times BASE_FACTOR; a window with
    ''' no crossover gives 0. Example: averages 0.3 and 0.4 give length 0.5, times pi 1.571, with
    ''' two crossovers 0.785, times 20 about 15.7.
    ''' </summary>
    Private Sub GetTIValues(lEndRec As Integer, ByRef afRisk() As Single, ByRef afReward() As Single, ByRef abCrossOverLong() As Boolean, ByRef abCrossOverShort() As Boolean, ByRef afValues() As Single)
        Dim fRisk       As Single
        Dim fReward     As Single
        Dim fAvgReward  As Single
        Dim fAvgRisk    As Single
        Dim lRecNum     As Integer
        Dim lCnt        As Integer
        Dim lCtr        As Integer

        For lRecNum = CInt(mafParamValue(0) - 1) To lEndRec
            fReward = 0
            fRisk = 0
            lCtr = 0

            For lCnt = lRecNum To lRecNum - CInt(mafParamValue(0) - 1) Step -1
                fReward += afRisk(lCnt)
                fRisk += afReward(lCnt)

                If (abCrossOverLong(lCnt)) Or (abCrossOverShort(lCnt)) Then lCtr += 1
            Next

            fAvgReward = fReward / mafParamValue(0)
            fAvgRisk = fRisk / mafParamValue(0)

            If (lCtr > 0) Then
                ' Squaring removes the negations, so the value is never negative.
                afValues(lRecNum) = CSng((Sqrt(Pow(-fAvgReward, 2) + Pow(-fAvgRisk, 2)) * PI) / lCtr * BASE_FACTOR)
            Else
                afValues(lRecNum) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the pivot index stored for this record, from anPeaks when bLong is True and from
    ''' anValleys otherwise; -1 becomes 0, so the span starts at the first record.
    ''' </summary>
    Private Function GetPreviousPivot(lCurrentRec As Integer, bLong As Boolean, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Integer
        Dim lPivot As Integer

        If (bLong) Then
            lPivot = anPeaks(lCurrentRec)
        Else
            lPivot = anValleys(lCurrentRec)
        End If

        If (lPivot = -1) Then lPivot = 0

        Return lPivot
    End Function

    ''' <summary>
    ''' Percentage adverse move from fCurrentClose to the extreme in records lStartRec+1 through
    ''' lEndRec: the lowest low for long, the highest high for short. The extreme starts at the
    ''' close, so the result is never negative. Example, long: close 50 and lowest low 45 give 100 -
    ''' 45/50*100 = 10. When the guard fails, the function returns the default 0.
    ''' </summary>
    Private Function GetRisk(lStartRec As Integer, lEndRec As Integer, bLong As Boolean, fCurrentClose As Single, ByRef afLow() As Single, ByRef afHigh() As Single) As Single
        Dim lRecNum             As Integer
        Dim fLowestRiskPoint    As Single
        Dim fHighestRiskPoint   As Single

        fLowestRiskPoint = fCurrentClose
        fHighestRiskPoint = fCurrentClose

        If (bLong) Then
            For lRecNum = lStartRec + 1 To lEndRec
                If (afLow(lRecNum) < fLowestRiskPoint) Then fLowestRiskPoint = afLow(lRecNum)
            Next
        Else
            For lRecNum = lStartRec + 1 To lEndRec
                If (afHigh(lRecNum) > fHighestRiskPoint) Then fHighestRiskPoint = afHigh(lRecNum)
            Next
        End If

        If ((fHighestRiskPoint + fLowestRiskPoint) > 0) And (fCurrentClose > 0) Then
            ' IIf evaluates both divisions before choosing; neither divides by zero here, since
            ' the close is positive and the highest point starts at the close.
            GetRisk = 100 - CSng(IIf(bLong, fLowestRiskPoint / fCurrentClose, fCurrentClose / fHighestRiskPoint)) * 100
        End If
    End Function

    ''' <summary>
    ''' Percentage favourable move from fCurrentClose to the extreme in records lStartRec+1 through
    ''' lEndRec: the highest high for long, the lowest low for short, so the result is never
    ''' negative. Example, long: close 50 and highest high 55 give 100 - 50/55*100 ≈ 9.09. Returns 0
    ''' when the guard fails.
    ''' </summary>
    Private Function GetReward(lStartRec As Integer, lEndRec As Integer, bLong As Boolean, fCurrentClose As Single, ByRef afLow() As Single, ByRef afHigh() As Single) As Single
        Dim lRecNum                 As Integer
        Dim fLowestRewardPoint      As Single
        Dim fHighestRewardPoint     As Single

        fLowestRewardPoint = fCurrentClose
        fHighestRewardPoint = fCurrentClose

        If (bLong) Then
            For lRecNum = lStartRec + 1 To lEndRec
                If (afHigh(lRecNum) > fHighestRewardPoint) Then fHighestRewardPoint = afHigh(lRecNum)
            Next
        Else
            For lRecNum = lStartRec + 1 To lEndRec
                If (afLow(lRecNum) < fLowestRewardPoint) Then fLowestRewardPoint = afLow(lRecNum)
            Next
        End If

        If ((fHighestRewardPoint + fLowestRewardPoint) > 0) And (fCurrentClose > 0) Then
            GetReward = 100 - CSng(IIf(bLong, fCurrentClose / fHighestRewardPoint, fLowestRewardPoint / fCurrentClose)) * 100
        End If
    End Function

    ''' <summary>
    ''' Records up to and including index window are set to the level, and so is any record whose
    ''' index value is at or below the level; the rest keep their value. With level 70, a value of
    ''' 85 stays 85 and 60 becomes 70, a zero-height bar from the level base.
    ''' </summary>
    Private Sub SetupHistogram(lStartRec As Integer, lEndRec As Integer, ByRef afValues() As Single, ByRef afHistValues() As Single)
        Dim lRecNum As Integer

        ' Allocates the caller's array, which Plot passes unallocated.
        ReDim afHistValues(lEndRec)

        For lRecNum = 0 To lEndRec
            If (lRecNum <= mafParamValue(0)) Then
                afHistValues(lRecNum) = mafParamValue(3)
            Else
                If (afValues(lRecNum) <= mafParamValue(3)) Then
                    afHistValues(lRecNum) = mafParamValue(3)
                Else
                    afHistValues(lRecNum) = afValues(lRecNum)
                End If
            End If
        Next
    End Sub
End Class
