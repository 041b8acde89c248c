' Fits straight trendlines to one side of a price series (highs or lows), then walks them forward
' or backward bar by bar to find where price breaks away or bounces. The nested structData owns
' the bar arrays and everything precomputed from them: per-record pivot tables built by
' InitPivotPoints through CalcPivotTables, an ATR series from InitAverageTrueRange, and
' multi-order min/max pivots from InitMinMaxData. The trendline methods receive structData ByRef
' and only read it. A CTrendline needs DataSelection, StepDir and IndexFoundAt set; then a fitting
' method (ReverseFitPivots, MMPivot, SimpleFit or ReduceDataNBars) sets the A + B·x coefficients,
' touches and validity, after which ExtendToBreak can project the line once afATR exists. Shared
' helpers map between the 0/1 side codes, ±1 signs and the Xor masks that let one comparison serve
' both High and Low lines.
Imports CallaRo
Imports CallaRo.CPatternBase
Imports BraveLor

Public Class CTrendline
    ' DOES NOT REQUIRE A VALID COMMON CARD (CStockCard)!!! 
    ' need a list of pivot indeces, greatest minimum, least maximum, line params
    Public Structure structData
        Public NumRec As Integer 'read-only
        ''' <summary>
        ''' Jagged array with two slots indexed by enuDataSelection (Low = 0, High = 1); Close has
        ''' no slot here, and closes live in ArrClose instead.
        ''' </summary>
        Public ArrData()() As Single   ' Pointer to Field data Array
        Public ArrClose() As Single
        ''' <summary>
        ''' Filled by InitPivotPoints; GetCurPivot, GetPrevSSPivot, GetNextPivot and
        ''' GetAvgPivotSwing read these tables.
        ''' </summary>
        Public Pivots As structPivots
        ''' <summary>
        ''' Term last passed to the term overload of InitPivotPoints; the periods overload leaves it
        ''' unchanged.
        ''' </summary>
        Public nPivotTerm As CallaRo.enuTerm
        Public oDP As CallaRo.CNSDPBase
        ''' <summary>
        ''' One smoothed true-range value per record, written by InitAverageTrueRange; ExtendToBreak
        ''' and ATRBands index it by record, so it must exist before they run.
        ''' </summary>
        Public afATR() As Single
        Public bIsIndicator As Boolean
        ''' <summary>
        ''' Indexed by order; InitMinMaxData fills entries 1 through nOrder and leaves entry 0
        ''' without tables.
        ''' </summary>
        Public MM() As structPivots   ' Min(Order) and Max(Order)

        ''' <summary>
        ''' Stores the arrays by reference, not as copies, and takes NumRec from oDP, so each array
        ''' is expected to hold at least oDP.NumRec values.
        ''' </summary>
        Public Sub New(ArrLow() As Single, ArrHigh() As Single, ArrClose() As Single, oDP As CallaRo.CNSDPBase, bIsIndicator As Boolean)
            ReDim ArrData(1)
            ArrData(enuDataSelection.High) = ArrHigh
            ArrData(enuDataSelection.Low) = ArrLow
            Me.ArrClose = ArrClose
            NumRec = oDP.NumRec
            Me.oDP = oDP
            Me.bIsIndicator = bIsIndicator
        End Sub

        ''' <summary>
        ''' Builds per-record pivot rows for the requested term, from the data provider's
        ''' high/low-points calculation for price data or from the zigzag indicator when
        ''' bIsIndicator is set, then derives the lookup tables; returns False when a row's length
        ''' differs from NumRec.
        ''' </summary>
        Public Function InitPivotPoints(nTerm As CallaRo.enuTerm, ByVal oIndicatorLib As CallaRo.CIndicatorLibBase) As Boolean
            Dim pnWeights() As Single = {1}
            If bIsIndicator = False Then
                ' Assigning oDP to a COTDPBase variable is a runtime conversion, so on this path
                ' oDP must actually be a COTDPBase.
                Dim oOTDP As CallaRo.COTDPBase = oDP
                oOTDP.UpdateCalculations(0)
                Dim oCalcPivots As CallaRo.CCalculationsBase = oOTDP.GetDPCalculation(CallaRo.enuDPCalculationType.calcHiLoPts,
                                                                                     nTerm, pnWeights)
                ReDim Pivots.PivotFoundAt(1)
                Pivots.PivotFoundAt(enuDataSelection.Low) = oCalcPivots.ArrayIntegerData(enuDataSelection.High)
                Pivots.PivotFoundAt(enuDataSelection.High) = oCalcPivots.ArrayIntegerData(enuDataSelection.Low)
                nPivotTerm = nTerm
            Else
                Dim nPeriods As Integer
                ' Maps the term to zigzag periods 2, 7 and 16; any other term leaves nPeriods at 0
                ' for indZigZag.
                Select Case nTerm
                    Case CallaRo.enuTerm.nShort
                        nPeriods = 2
                    Case CallaRo.enuTerm.nIntermediate
                        nPeriods = 7
                    Case CallaRo.enuTerm.nLongTerm
                        nPeriods = 16
                End Select
                Dim anPivotsLo() As Integer, anPivotsHi() As Integer
                ' indZigZag is expected to fill anPivotsHi and anPivotsLo with one entry per
                ' record, because CalcPivotTables rejects rows of any other length.
                Call oIndicatorLib.indZigZag(0, NumRec, ArrData(enuDataSelection.High), ArrData(enuDataSelection.Low),
                                        nPeriods, anPivotsHi, anPivotsLo)
                ReDim Pivots.PivotFoundAt(1)
                Pivots.PivotFoundAt(enuDataSelection.Low) = anPivotsLo
                Pivots.PivotFoundAt(enuDataSelection.High) = anPivotsHi
                nPivotTerm = nTerm
            End If
            Return CalcPivotTables(Pivots.PivotFoundAt, Pivots.PivotIndex, Pivots.TablePivots, Pivots.TableFoundAt,
                                   Pivots.NumPivots)
        End Function

        ''' <summary>
        ''' Same as the indicator path of the term overload but with an explicit zigzag period;
        ''' nPivotTerm is not updated here.
        ''' </summary>
        Public Function InitPivotPoints(nPeriods As Integer, ByVal oIndicatorLib As CallaRo.CIndicatorLibBase) As Boolean
            Dim anPivotsLo() As Integer, anPivotsHi() As Integer
            Call oIndicatorLib.indZigZag(0, NumRec, ArrData(enuDataSelection.High), ArrData(enuDataSelection.Low), nPeriods,
                                    anPivotsHi, anPivotsLo)
            ReDim Pivots.PivotFoundAt(1)
            Pivots.PivotFoundAt(enuDataSelection.Low) = anPivotsLo
            Pivots.PivotFoundAt(enuDataSelection.High) = anPivotsHi
            Return CalcPivotTables(Pivots.PivotFoundAt, Pivots.PivotIndex, Pivots.TablePivots, Pivots.TableFoundAt,
                                   Pivots.NumPivots)
        End Function

        ''' <summary>
        ''' Converts per-record rows of latest-known pivot records into lookup tables. Per side,
        ''' PivotIndex maps each record to the ordinal of the latest pivot at or before it,
        ''' TablePivots lists each pivot's record in order, TableFoundAt the record at which the row
        ''' first showed it, and NumPivots counts them. Example: row [-1,-1,1,1,1,4] gives
        ''' PivotIndex [-1,0,0,0,1,1], TablePivots [1,4], TableFoundAt [2,5] and NumPivots 2. Rows
        ''' are expected to hold -1 until the first pivot and valid records afterwards.
        ''' </summary>
        Public Function CalcPivotTables(ByVal aPivotFoundAt()() As Integer, ByRef aPivotIndex()() As Integer,
                                        ByRef aTablePivots()() As Integer,
                                        ByRef aTableFoundAt()() As Integer, ByRef aNumPivots() As Integer) As Boolean
            Dim nRec As Integer, nPvtNdx As Integer, nPrevRec As Integer, nCurrRec As Integer
            Dim nMaxPivots As Integer
            Dim nCurrType As enuDataSelection, nCurrPivot As Integer
            With oDP
                ReDim aPivotIndex(1)
                ReDim aTablePivots(1)
                ReDim aTableFoundAt(1)
                ReDim aNumPivots(1)
                ' PivotIndex is resized to one slot per record on both sides before the length
                ' check, so a False return leaves the ByRef outputs partly reset.
                ReDim aPivotIndex(enuDataSelection.Low)(.NumRec - 1) ' LOW FIRST
                ReDim aPivotIndex(enuDataSelection.High)(.NumRec - 1)
                For nCurrType = enuDataSelection.Low To enuDataSelection.High
                    If Not UBound(aPivotFoundAt(nCurrType)) = .NumRec - 1 Then
                        Return False
                    Else
                        ' Per-side state: nPrevRec is the last row value seen, nCurrPivot the
                        ' ordinal being written, and nCurrRec the next PivotIndex slot to fill.
                        nPrevRec = -1
                        nCurrPivot = -1
                        nCurrRec = 0
                        For nRec = 0 To .NumRec - 1
                            If Not aPivotFoundAt(nCurrType)(nRec) = nPrevRec Then
                                nPrevRec = aPivotFoundAt(nCurrType)(nRec)
                                ' When a new pivot appears, the slots up to the record before it
                                ' still belong to the previous pivot, or -1 before the first one.
                                For nPvtNdx = nCurrRec To nPrevRec - 1
                                    aPivotIndex(nCurrType)(nPvtNdx) = nCurrPivot
                                Next
                                nCurrPivot = nCurrPivot + 1
                                ' nCurrRec moves back to the new pivot's own record, which usually
                                ' lies before the record where it was found, so PivotIndex is
                                ' keyed by pivot record; in the example the pivot at 1, found at
                                ' record 2, rewrites slot 1 to ordinal 0.
                                nCurrRec = nPrevRec
                            End If
                            aPivotIndex(nCurrType)(nCurrRec) = nCurrPivot
                            nCurrRec = nCurrRec + 1
                        Next
                        ' Slots past the last one written take the final ordinal, so the tail of
                        ' PivotIndex points at the latest pivot.
                        For nPvtNdx = nCurrRec To NumRec - 1
                            aPivotIndex(nCurrType)(nPvtNdx) = CShort(nCurrPivot)
                        Next
                        ' nCurrPivot is the last ordinal used, so the count is one more; a row
                        ' that never changes from -1 gives 0.
                        aNumPivots(nCurrType) = nCurrPivot + 1
                    End If
                Next
                ' Both sides' tables share the longer side's length; with no pivots at all
                ' nMaxPivots is 0 and the tables come out empty.
                nMaxPivots = System.Math.Max(aNumPivots(enuDataSelection.Low), aNumPivots(enuDataSelection.High))
                ' LOW FIRST
                ReDim aTablePivots(enuDataSelection.Low)(nMaxPivots - 1)
                ReDim aTablePivots(enuDataSelection.High)(nMaxPivots - 1)
                ReDim aTableFoundAt(enuDataSelection.Low)(nMaxPivots - 1)
                ReDim aTableFoundAt(enuDataSelection.High)(nMaxPivots - 1)
                ' Second pass: each change in the row appends the pivot record to TablePivots and
                ' the record where it appeared to TableFoundAt.
                For nCurrType = enuDataSelection.Low To enuDataSelection.High
                    nPrevRec = -1
                    nCurrPivot = -1
                    nCurrRec = 0
                    For nRec = 0 To .NumRec - 1
                        If Not aPivotFoundAt(nCurrType)(nRec) = nPrevRec Then
                            nPrevRec = aPivotFoundAt(nCurrType)(nRec)
                            nCurrPivot = nCurrPivot + 1
                            aTablePivots(nCurrType)(nCurrPivot) = nPrevRec
                            aTableFoundAt(nCurrType)(nCurrPivot) = nRec
                            nCurrRec = nPrevRec
                        End If
                        nCurrRec = nCurrRec + 1
                    Next
                Next
                ' The shorter side is padded with NumRec in both tables; GetAvgPivotSwing looks
                ' for this value to detect a padded last slot.
                For nRec = aNumPivots(enuDataSelection.Low) To nMaxPivots - 1
                    aTablePivots(enuDataSelection.Low)(nRec) = NumRec
                    aTableFoundAt(enuDataSelection.Low)(nRec) = NumRec
                Next
                For nRec = aNumPivots(enuDataSelection.High) To nMaxPivots - 1
                    aTablePivots(enuDataSelection.High)(nRec) = NumRec
                    aTableFoundAt(enuDataSelection.High)(nRec) = NumRec
                Next
            End With
            Return True
        End Function

        ''' <summary>
        ''' Fills afATR with a Wilder-smoothed true range over nPeriod bars; a period below 2 or an
        ''' empty series returns without touching afATR, leaving it unset.
        ''' </summary>
        Public Sub InitAverageTrueRange(nPeriod As Integer, oIndicatorLib As CallaRo.CIndicatorLibBase)
            Dim afHigh As Single() = ArrData(enuDataSelection.High)
            Dim afLow As Single() = ArrData(enuDataSelection.Low)
            ' Without closes, the highs stand in for the prior close in the true-range distances.
            Dim afClose As Single() = IIf(ArrClose Is Nothing, afHigh, ArrClose)
            Dim afWVI(0 To NumRec - 1) As Single
            If nPeriod < 2 Then Exit Sub
            If NumRec <= 0 Then Exit Sub
            ' afATR is passed ByRef and reassigned inside, and since this is a Structure member,
            ' the field of this instance receives the new array.
            Call indWildersVolatility(0, NumRec, afHigh, afLow, afClose, nPeriod, afATR)
        End Sub

        ''' <summary>
        ''' Computes the true range per record and smooths it; entries before index lPeriods - 1
        ''' remain 0, and the result is True only when the series was processed.
        ''' </summary>
        Public Function indWildersVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single,
                                             ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer,
                                             ByRef afWVI() As Single) As Boolean
            If lNumRec > 0 Then
                Dim afTR() As Single
                Dim fSum As Single
                Dim lLastRec As Integer = lStartRec + lNumRec - 1
                If lLastRec < 0 Then Exit Function
                ' afTR and afWVI are resized before the bounds and period checks, so an early exit
                ' still hands back a zero-filled afWVI of lLastRec + 1 entries and returns False.
                ReDim afTR(lLastRec)
                ReDim afWVI(lLastRec)
                ' Every input array must reach lLastRec, and lPeriods must lie between 1 and
                ' lLastRec, or the function returns False.
                If lLastRec > UBound(afClose) Or lLastRec > UBound(afHigh) Or lLastRec > UBound(afLow) Then Exit Function
                If lPeriods <= 0 Or lPeriods > lLastRec Then Exit Function
                ' Record 0 has no prior close, so its true range is just high minus low.
                afTR(0) = Math.Abs(afHigh(0) - afLow(0))
                fSum = afTR(0)
                Dim lRec As Integer
                Dim fDistance1 As Single, fDistance2 As Single, fDistance3 As Single
                For lRec = 1 To lPeriods - 1
                    fDistance1 = Math.Abs(afHigh(lRec) - afLow(lRec))
                    fDistance2 = Math.Abs(afClose(lRec - 1) - afHigh(lRec))
                    fDistance3 = Math.Abs(afClose(lRec - 1) - afLow(lRec))
                    afTR(lRec) = AverageTrueRange(fDistance1, fDistance2, fDistance3)
                    fSum += afTR(lRec)
                Next
                ' The first smoothed value is the plain mean of the first lPeriods true ranges; 3
                ' periods with ranges 1, 2 and 3 give 2 at index 2.
                afWVI(lPeriods - 1) = fSum / lPeriods
                For lRec = lPeriods To lLastRec
                    fDistance1 = Math.Abs(afHigh(lRec) - afLow(lRec))
                    fDistance2 = Math.Abs(afClose(lRec - 1) - afHigh(lRec))
                    fDistance3 = Math.Abs(afClose(lRec - 1) - afLow(lRec))
                    afTR(lRec) = AverageTrueRange(fDistance1, fDistance2, fDistance3)
                    ' Wilder smoothing: with lPeriods 14, previous value 2.0 and true range 3.4,
                    ' the new value is (13 × 2.0 + 3.4) / 14 = 2.1.
                    afWVI(lRec) = ((lPeriods - 1) * afWVI(lRec - 1) + afTR(lRec)) / lPeriods
                Next
                indWildersVolatility = True
            End If
        End Function

        ''' <summary>
        ''' Returns the largest of the three distances, which is the bar's true range; ties yield
        ''' the same value whichever branch takes them.
        ''' </summary>
        Private Shared Function AverageTrueRange(ByVal fDistance1 As Single, ByVal fDistance2 As Single,
                                                 ByVal fDistance3 As Single) As Single
            If fDistance1 >= fDistance2 And fDistance1 >= fDistance3 Then
                Return fDistance1
            ElseIf fDistance2 >= fDistance1 And fDistance2 >= fDistance3 Then
                Return fDistance2
            Else
                Return fDistance3
            End If
        End Function

        ''' <summary>
        ''' Builds min/max pivot rows for orders 1 to nOrder. Each order keeps only the extrema of
        ''' the previous order's values, and each kept candidate is confirmed once a later value at
        ''' the previous order lies on the other side of it. The resulting rows go through
        ''' CalcPivotTables so the next order can jump between pivots.
        ''' </summary>
        Public Sub InitMinMaxData(ByVal nOrder As Integer)
            Dim nLastData As Integer
            nLastData = UBound(ArrData(0))
            ' Runs only while MM is Nothing, so once MM exists a later call, even with a higher
            ' order, does nothing.
            If MM Is Nothing Then
                ' afMM(order)(side)(record) holds the values that survive thinning at each order.
                Dim afMM()()() As Single = New Single(nOrder)()() {}
                ReDim MM(nOrder)
                afMM(0) = New Single(1)() {}
                ' Order 0 is the raw Low and High arrays themselves; each higher order thins a
                ' fresh copy, so ArrData is not modified.
                afMM(0)(enuDataSelection.Low) = ArrData(enuDataSelection.Low)
                afMM(0)(enuDataSelection.High) = ArrData(enuDataSelection.High)
                For i As Integer = 1 To nOrder
                    afMM(i) = New Single(1)() {}
                    ReDim afMM(i)(enuDataSelection.Low)(nLastData)
                    afMM(i - 1)(enuDataSelection.Low).CopyTo(afMM(i)(enuDataSelection.Low), 0)
                    ' modCommonMinMax marks the records that are not extrema; the code below
                    ' treats FLT_FLOOR as that mark.
                    modCommonMinMax.FindMinimaFirstEq(afMM(i)(enuDataSelection.Low))
                    ReDim afMM(i)(enuDataSelection.High)(nLastData)
                    afMM(i - 1)(enuDataSelection.High).CopyTo(afMM(i)(enuDataSelection.High), 0)
                    modCommonMinMax.FindMaximaFirstEq(afMM(i)(enuDataSelection.High))
                Next
                Dim nCurrNdx As Integer, nCurrType As Integer, nPrevNdx As Integer, nCurrPivot As Integer
                Dim nCurrRec As Integer, nPrevRec As Integer, nSign As Integer
                Dim nNdx As Integer, nNextCurrRec As Integer
                ' Orders are processed in ascending sequence because order i reads the tables
                ' CalcPivotTables built for order i - 1.
                For i As Integer = 1 To nOrder
                    ReDim MM(i).PivotFoundAt(1)
                    ' LOW FIRST
                    For nCurrType = enuDataSelection.Low To enuDataSelection.High
                        ReDim MM(i).PivotFoundAt(nCurrType)(nLastData)
                        ' nSign is -1 for Low and +1 for High, so one inequality serves both
                        ' sides.
                        nSign = nCurrType * 2 - 1
                        nPrevRec = -1
                        For nCurrRec = 0 To nLastData
                            ' Each record first receives the last confirmed pivot record (-1
                            ' before any); CShort requires record numbers within the Short range,
                            ' and larger ones raise an overflow error.
                            MM(i).PivotFoundAt(nCurrType)(nCurrRec) = CShort(nPrevRec)
                            ' A surviving extremum at this order is a candidate; the For variable
                            ' is then advanced by hand to inspect the following record, and Next
                            ' moves one further.
                            If Not afMM(i)(nCurrType)(nCurrRec) = FLT_FLOOR Then
                                nPrevNdx = nCurrRec
                                nCurrRec = nCurrRec + 1
                                If Not nCurrRec > nLastData Then
                                    ' If the next record was already thinned out at order i - 1
                                    ' and that order has tables, the scan jumps to the record
                                    ' where the next order-(i - 1) pivot was found, carrying the
                                    ' current pivot record across the skipped slots. For order 1,
                                    ' MM(0) has no tables, so this branch is not taken.
                                    If afMM(i - 1)(nCurrType)(nCurrRec) = FLT_FLOOR And Not MM(i - 1).PivotIndex Is Nothing Then
                                        nCurrNdx = MM(i - 1).PivotIndex(nCurrType)(nPrevNdx) + 1
                                        If nCurrNdx < MM(i - 1).NumPivots(nCurrType) Then
                                            nNextCurrRec = MM(i - 1).TableFoundAt(nCurrType)(nCurrNdx)
                                            If Not nNextCurrRec > nLastData Then
                                                nCurrPivot = MM(i - 1).TablePivots(nCurrType)(nCurrNdx)
                                                For nNdx = nCurrRec To nNextCurrRec - 1
                                                    MM(i).PivotFoundAt(nCurrType)(nNdx) = CShort(nPrevRec)
                                                Next
                                                nCurrRec = nNextCurrRec
                                                ' The candidate is confirmed when that next pivot
                                                ' lies on the far side; for High (nSign +1), a next
                                                ' value of 98 against a candidate of 100 gives (98 −
                                                ' 100) × 1 < 0.
                                                If (afMM(i - 1)(nCurrType)(nCurrPivot) - afMM(i)(nCurrType)(nPrevNdx)) * nSign < 0 Then
                                                    nPrevRec = nPrevNdx
                                                End If
                                            End If
                                        End If
                                        MM(i).PivotFoundAt(nCurrType)(nCurrRec) = CShort(nPrevRec)
                                    Else
                                        ' Without a jump, the adjacent record's value at order i -
                                        ' 1 decides, using the same sign test.
                                        If (afMM(i - 1)(nCurrType)(nCurrRec) - afMM(i)(nCurrType)(nPrevNdx)) * nSign < 0 Then
                                            nPrevRec = nPrevNdx
                                        End If
                                        MM(i).PivotFoundAt(nCurrType)(nCurrRec) = CShort(nPrevRec)
                                    End If
                                End If
                            End If
                        Next
                    Next
                    ' Order i needs its tables before order i + 1 is processed; the Boolean result
                    ' is not checked here.
                    CalcPivotTables(MM(i).PivotFoundAt, MM(i).PivotIndex, MM(i).TablePivots, MM(i).TableFoundAt,
                                    MM(i).NumPivots)
                Next
            End If
        End Sub

    End Structure

    ''' <summary>
    ''' Every field is indexed first by side (Low 0, High 1); CalcPivotTables fills TableFoundAt
    ''' with the record at which each pivot first appears in PivotFoundAt.
    ''' </summary>
    Public Structure structPivots
        Public PivotFoundAt()() As Integer ' Record at which pivot was first established
        Public PivotIndex()() As Integer ' Index in the TablePivots and TableFoundAt arrays of each pivot
        Public TablePivots()() As Integer ' Table that holds pivot values so don't need to look them up
        Public TableFoundAt()() As Integer ' Record where pivot was last found
        Public NumPivots() As Integer 'Number of pivots found for this pattern
    End Structure

    ''' <summary>
    ''' Bit flags: Short 1, Medium 2 and Long 4, with each combined member being the sum of its
    ''' parts.
    ''' </summary>
    Public Enum enuPivotTerms
        nShort = 1
        nMedium = 2
        nLong = 4
        nShortMedium = 3
        nShortLong = 5
        nMediumLong = 6
        nAll = 7
    End Enum

    ''' <summary>
    ''' Low and High double as indexes 0 and 1 into ArrData and the pivot tables, and as inputs to
    ''' MakeSign, giving -1 and +1.
    ''' </summary>
    Public Enum enuDataSelection
        Low
        High
        Close
    End Enum

    Public Enum enuConstraint
        FreeFit
    End Enum

    Public Enum enuExtendConstraint
        FitTheBreak
        SimpleForwardExtension
        SimpleReverseExtension
    End Enum

    Public Enum enuExtendStop
        StopAtBreak
        StopAtBreakOrBounce
        StopAtBounce
    End Enum

    Public Enum enuStopCondition
        StopAtR2Failure
        AllowOneSkippedPivot
    End Enum

    Public Const nATR_PERIOD As Integer = 14

    ''' <summary>
    ''' Value marking records removed by the min/max thinning in InitMinMaxData.
    ''' </summary>
    Private Const FLT_FLOOR As Single = Single.MinValue
    Private Const CONSTRUCTIONLINE1 As Integer = 0
    ''' <summary>
    ''' Fraction of the line's length that removing an end touch in CarefullyTestPivots may give up;
    ''' a gap of half the length or more keeps the end point.
    ''' </summary>
    Private Const nMAXSPACE As Single = 0.5

    ''' <summary>
    ''' Required correlation threshold compared with each fit; the RSquared property reads and
    ''' writes this threshold, not the fitted value.
    ''' </summary>
    Private mfReqCorrelation As Single
    Private mnMinPoints As Integer
    Private mnDataSelection As enuDataSelection
    ''' <summary>
    ''' -1 for a Low-based line and +1 for High, set through DataSelection; multiplying a distance
    ''' from the line by it makes positive mean outside the line for either side.
    ''' </summary>
    Private mnDataSign As Integer
    Private mbIsValid As Boolean
    Private mbIsRightDir As Boolean
    ''' <summary>
    ''' Direction of record order, 1 or -1; it is 0 until set, and ExtendToBreak exits immediately
    ''' while it is 0.
    ''' </summary>
    Private mnStepDir As Integer
    Private mnNdxFirst As Integer
    Private mnNdxLast As Integer
    ''' <summary>
    ''' A value of 0 is treated as unset by the Length properties, which then fall back to
    ''' mnNdxFirst.
    ''' </summary>
    Private mnNdxFirstFound As Integer
    Private mnNdxLastFound As Integer
    ''' <summary>
    ''' Record the caller sets as the current bar; ReverseFitPivots and MMPivot copy it into
    ''' mnNdxLast, and ExtendToBreak starts its forward walk just after it.
    ''' </summary>
    Private mnNdxFoundAt As Integer
    ''' <summary>
    ''' Set to -1 when ExtendToBreak starts, then to the record where a break, a bounce or the end
    ''' of the walk was detected.
    ''' </summary>
    Private mnNdxBreakBounce As Integer
    ''' <summary>
    ''' Limit of the ExtendToBreak walk, clamped to the data range for the chosen direction; the
    ''' constructor sets it to -1.
    ''' </summary>
    Private mnNdxLastSearch As Integer
    Private mbFoundBreak As Boolean
    Private mbFoundBounce As Boolean
    Private mbFoundReverseBreak As Boolean
    Private moTLClone As CTrendline ' holder for separate line found in extension process
    Private mnType As enuPatternType
    Private mfCoefA As Double, mfCoefB As Double ' coefficients of linear fit
    Private mfCorrelationCoef As Single
    ''' <summary>
    ''' ReduceDataNBars writes this list by index, so it must already hold enough entries;
    ''' InitReportVars guarantees at least mnMinPoints.
    ''' </summary>
    Private manTouches As List(Of Integer) ' Keeps track of pivots involved in trendline
    Private mnNumTouches As Integer
    Private mnNumPivots As Integer ' Total number of pivots, including non-trending pivots
    Private mbDataSelectionInitialized As Boolean
    Private mbConstructionLines As Boolean
    Private moConstructionLines As CMultiLines

    ''' <summary>
    ''' Pre-sizes the touch list with mnMinPoints zeros so that index writes have slots; first, last
    ''' and search indices start at -1, meaning unset.
    ''' </summary>
    Public Sub New(ByVal fReqCorrelation As Single, ByVal nMinPoints As Integer)
        mfReqCorrelation = fReqCorrelation
        mnMinPoints = nMinPoints
        manTouches = New List(Of Integer) ' Keeps track of pivots involved in trendline
        For i As Integer = 0 To mnMinPoints - 1
            manTouches.Add(0)
        Next
        mbFoundBreak = False
        mbFoundBounce = False
        mbIsValid = False
        mbIsRightDir = False
        mnNdxLast = -1
        mnNdxFirst = -1
        mnNdxLastSearch = -1
    End Sub

    ''' <summary>
    ''' Releases nothing; it returns Nothing so a caller can clear its reference in one statement,
    ''' as in oLine = oLine.Dispose().
    ''' </summary>
    Public Function Dispose() As CTrendline
        Return Nothing
    End Function

    ''' <summary>
    ''' MemberwiseClone copies every field shallowly; the touch list is rebuilt so the clone's
    ''' touches can change independently, while moTLClone and moConstructionLines remain shared
    ''' references.
    ''' </summary>
    Public Function Clone() As CTrendline
        Dim oClone As CTrendline = MemberwiseClone()
        oClone.manTouches = New List(Of Integer)
        For i As Integer = 0 To manTouches.Count - 1
            oClone.manTouches.Add(manTouches.Item(i))
        Next
        Return oClone
    End Function

    Public ReadOnly Property Dir() As enuDirection
        Get
            ' A flat line with slope 0 counts as Up.
            Return IIf(mfCoefB >= 0, enuDirection.Up, enuDirection.Down)
        End Get
    End Property

    Public ReadOnly Property DirSign() As Integer
        Get
            Return MakeSign(Dir)
        End Get
    End Property

    Public Property DataSelection() As enuDataSelection
        Get
            Return mnDataSelection
        End Get
        Set(ByVal nDataSelection As enuDataSelection)
            mnDataSelection = nDataSelection
            ' MakeSign turns Low into -1 and High into +1.
            mnDataSign = MakeSign(mnDataSelection)
            mbDataSelectionInitialized = True
        End Set
    End Property
    Public ReadOnly Property DataSign() As Integer
        Get
            Return mnDataSign
        End Get
    End Property

    Public Property StepDir() As Integer
        Get
            Return mnStepDir
        End Get
        Set(ByVal nStepDir As Integer)
            ' Only 1 and -1 are accepted; any other value raises a runtime error and leaves the
            ' old direction in place.
            Select Case nStepDir
                Case 1, -1
                    mnStepDir = nStepDir
                Case Else
                    Err.Raise(vbObjectError + 513, "CTrendline", "StepDir must be 1 or -1.")
            End Select
        End Set
    End Property

    Public Property IndexFirstData() As Integer
        Get
            Return mnNdxFirst
        End Get
        Set(ByVal nIndexFirst As Integer)
            ' A negative first index is clamped to 0.
            If nIndexFirst < 0 Then
                nIndexFirst = 0
            End If
            mnNdxFirst = nIndexFirst
        End Set
    End Property
    Public Property IndexFoundAt() As Integer
        Get
            Return mnNdxFoundAt
        End Get
        Set(ByVal nIndexFoundAt As Integer)
            mnNdxFoundAt = nIndexFoundAt
        End Set
    End Property

    Public Property IndexLastData() As Integer
        Get
            Return mnNdxLast
        End Get
        Set(ByVal nIndexLast As Integer)
            mnNdxLast = nIndexLast
        End Set
    End Property
    Public Property IndexFirstFound() As Integer
        Get
            Return mnNdxFirstFound
        End Get
        Set(ByVal nIndex As Integer)
            mnNdxFirstFound = nIndex
        End Set
    End Property
    Public Property IndexLastFound() As Integer
        Get
            Return mnNdxLastFound
        End Get
        Set(ByVal nIndex As Integer)
            mnNdxLastFound = nIndex
        End Set
    End Property

    Public Property IndexLastSearchBar() As Integer
        Get
            Return mnNdxLastSearch
        End Get
        Set(ByVal nIndex As Integer)
            mnNdxLastSearch = nIndex
        End Set
    End Property

    Public Property IndexBreakBounce() As Integer
        Get
            Return mnNdxBreakBounce
        End Get
        Set(ByVal nIndexBreakBounce As Integer)
            mnNdxBreakBounce = nIndexBreakBounce
        End Set
    End Property

    Public Property MinPoints() As Integer
        Get
            Return mnMinPoints
        End Get
        Set(ByVal nMinPoints As Integer)
            mnMinPoints = nMinPoints
        End Set
    End Property

    Public Property RSquared() As Single
        Get
            Return mfReqCorrelation
        End Get
        Set(ByVal fReqCorrelation As Single)
            mfReqCorrelation = fReqCorrelation
        End Set
    End Property

    ''' <summary>
    ''' Returns the fitted line's value at nRec while the line is valid; otherwise the Get ends
    ''' without a Return and yields the Double default of 0.
    ''' </summary>
    Public ReadOnly Default Property Value(ByVal nRec As Integer) As Double
        Get
            If mbIsValid Then
                Return CLeastSquares.Value(mfCoefA, mfCoefB, nRec)
            Else

            End If
        End Get
    End Property

    Public Property CoefA() As Double
        Get
            Return mfCoefA
        End Get
        Set(ByVal fCoefA As Double)
            mfCoefA = fCoefA
        End Set
    End Property

    Public Property CoefB() As Double
        Get
            Return mfCoefB
        End Get
        Set(ByVal fCoefB As Double)
            mfCoefB = fCoefB
        End Set
    End Property

    Public Property CorrelationCoef() As Single
        Get
            Return mfCorrelationCoef
        End Get
        Set(ByVal fCorrelationCoef As Single)
            mfCorrelationCoef = fCorrelationCoef
        End Set
    End Property
    Public Property Type() As enuPatternType
        Get
            Return mnType
        End Get
        Set(ByVal value As enuPatternType)
            mnType = value
        End Set
    End Property
    Public ReadOnly Property ExpiredLine() As CTrendline
        Get
            Return moTLClone
        End Get
    End Property
    Public Property FoundBreak() As Boolean
        Get
            Return mbFoundBreak
        End Get
        Set(ByVal bFoundBreak As Boolean)
            mbFoundBreak = bFoundBreak
        End Set
    End Property
    Public ReadOnly Property FoundReverseBreak() As Boolean
        Get
            Return mbFoundReverseBreak
        End Get
    End Property
    Public Property FoundBounce() As Boolean
        Get
            Return mbFoundBounce
        End Get
        Set(ByVal bFoundBounce As Boolean)
            mbFoundBounce = bFoundBounce
        End Set
    End Property
    Public Property IsValid() As Boolean
        Get
            Return mbIsValid
        End Get
        Set(ByVal bIsValid As Boolean)
            mbIsValid = bIsValid
        End Set
    End Property
    ''' <summary>
    ''' True when the slope points toward the data side: a High line needs a falling slope (CoefB
    ''' -0.2 × sign +1 &lt; 0), and a Low line needs a rising one.
    ''' </summary>
    Public ReadOnly Property IsRightSlope() As Boolean
        Get
            If mbIsValid Then
                Return mfCoefB * mnDataSign < 0
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Compares the last fitted correlation with the required threshold.
    ''' </summary>
    Public ReadOnly Property PassedR2() As Boolean
        Get
            Return mfCorrelationCoef >= mfReqCorrelation
        End Get
    End Property
    Public Property NumPivots() As Integer
        Get
            Return mnNumPivots
        End Get
        Set(ByVal value As Integer)
            mnNumPivots = value
        End Set
    End Property
    ''' <summary>
    ''' The setter keeps the caller's list instance, so later changes through either reference are
    ''' shared, and it refreshes the touch count.
    ''' </summary>
    Public Property TouchingPivots() As List(Of Integer)
        Get
            Return manTouches
        End Get
        Set(ByVal value As List(Of Integer))
            manTouches = value
            mnNumTouches = manTouches.Count
        End Set
    End Property

    ''' <summary>
    ''' Copies the array into the existing list instead of keeping a reference to it.
    ''' </summary>
    Public Sub SetTouchingPivots(ByVal anPivots() As Integer)
        manTouches.Clear()
        For nNdx As Integer = 0 To anPivots.Length - 1
            manTouches.Add(anPivots(nNdx))
        Next
        mnNumTouches = manTouches.Count
    End Sub

    ''' <summary>
    ''' Inclusive bar counts measured along StepDir: first 10, last found 20 and step 1 give (20 −
    ''' 10 + 1) × 1 = 11; first 20, last 10 and step -1 also give 11.
    ''' </summary>
    Public ReadOnly Property LengthFirstFoundLastFound() As Integer
        Get
            If mnNdxFirstFound = 0 Then
                Return (mnNdxLastFound - mnNdxFirst + mnStepDir) * mnStepDir
            Else
                Return (mnNdxLastFound - mnNdxFirstFound + mnStepDir) * mnStepDir
            End If
        End Get
    End Property
    Public ReadOnly Property LengthFirstFoundFoundAt() As Integer
        Get
            If mnNdxFirstFound = 0 Then
                Return (mnNdxFoundAt - mnNdxFirst + mnStepDir) * mnStepDir
            Else
                Return (mnNdxFoundAt - mnNdxFirstFound + mnStepDir) * mnStepDir
            End If
        End Get
    End Property
    Public ReadOnly Property LengthFromFirstFound() As Integer
        Get
            If mnNdxFirstFound = 0 Then
                Return (mnNdxLast - mnNdxFirst + mnStepDir) * mnStepDir
            Else
                Return (mnNdxLast - mnNdxFirstFound + mnStepDir) * mnStepDir
            End If
        End Get
    End Property

    Public ReadOnly Property LengthFromFirstData() As Integer
        Get
            Return (mnNdxLast - mnNdxFirst + mnStepDir) * mnStepDir
        End Get
    End Property

    Public Property DrawConstructionLines() As Boolean
        Get
            Return mbConstructionLines
        End Get
        Set(ByVal bValue As Boolean)
            mbConstructionLines = bValue
        End Set
    End Property

    Public Property ConstructionLines() As CMultiLines
        Get
            Return moConstructionLines
        End Get
        Set(ByVal oValue As CMultiLines)
            moConstructionLines = oValue
        End Set
    End Property

    ''' <summary>
    ''' Starting at the pivot current at nCurrRec, walks back one same-side pivot at a time and
    ''' refits through all accepted pivots, keeping the newest fit that meets the correlation
    ''' threshold. The walk ends at the first rejection, or at the second rejection in a row when
    ''' AllowOneSkippedPivot is set.
    ''' </summary>
    Public Sub ReverseFitPivots(ByVal tStopCondition As enuStopCondition, ByVal nCurrRec As Integer,
                                ByRef oData As structData, ByVal bConsolidation As Boolean)
        ' finds the check point and moves backwards until it finds a fit and then extends the fit
        ' as much as possible by moving backwards until the end is as far left as it can go.
        Dim nPivot As Integer, nConstructionLine1 As Integer
        Dim afData() As Single = oData.ArrData(mnDataSelection)
        Dim nNdx As Integer ' index in afPivotRecs
        Dim nNdxPivotRec As Integer
        Dim afCoefA As Double, afCoefB As Double, fCorrelationCoef As Single
        Dim bDone As Boolean
        Dim afPivotRecs As New List(Of Integer)
        ' afPivotRecs is pre-filled so that accepted pivots can be written by index.
        For i As Integer = 0 To nCurrRec
            afPivotRecs.Add(0)
        Next
        InitReportVars()
        nNdx = 0
        nNdxPivotRec = nCurrRec
        nPivot = nCurrRec
        ' GetCurPivot turns nCurrRec into the current pivot's record (nPivot) and the record where
        ' that pivot was found (nNdxPivotRec); on failure the loop is skipped and the line ends
        ' invalid unless mnMinPoints is 1 or less.
        bDone = Not GetCurPivot(oData, mnDataSelection, nPivot, nNdxPivotRec, bConsolidation)
        mnNdxLastFound = nPivot
        afPivotRecs(nNdx) = mnNdxLastFound
        Do While Not bDone
            If GetPrevSSPivot(oData, mnDataSelection, nPivot, nNdxPivotRec) Then
                nNdx = nNdx + 1
                afPivotRecs(nNdx) = nPivot
                Call CLeastSquares.LinearFit(afData, afPivotRecs, nNdx, afCoefA, afCoefB, fCorrelationCoef)
                ' A fit is accepted when the correlation passes and, if a pivot is being skipped,
                ' the new line stays on the outside of that pivot's value; for a High line, a line
                ' value of 50.2 against a skipped high of 49.8 gives (50.2 − 49.8) × 1 ≥ 0.
                If fCorrelationCoef >= mfReqCorrelation AndAlso (nConstructionLine1 = 0 OrElse
                    (CLeastSquares.Value(afCoefA, afCoefB, nConstructionLine1) - afData(nConstructionLine1)) * mnDataSign >= 0) Then
                    nConstructionLine1 = 0
                    mfCoefB = afCoefB
                    mfCoefA = afCoefA
                    mfCorrelationCoef = fCorrelationCoef
                Else
                    ' The rejected pivot's slot is reused by the next candidate, so afPivotRecs
                    ' keeps only accepted pivots.
                    nNdx = nNdx - 1
                    If tStopCondition = enuStopCondition.AllowOneSkippedPivot Then
                        ' Record 0 doubles as the no-skip marker, so only one skipped pivot is
                        ' held at a time; another rejection while one is held ends the walk.
                        If nConstructionLine1 = 0 Then
                            nConstructionLine1 = nPivot
                        Else
                            bDone = True
                        End If
                    Else
                        bDone = True
                    End If
                End If
            Else
                bDone = True
            End If
        Loop
        ' afPivotRecs(nNdx) is the earliest accepted pivot and becomes the line's start. The line
        ' is valid with at least mnMinPoints pivots, so a minimum of 3 needs nNdx ≥ 2; if no fit
        ' was accepted, the coefficients keep their previous values.
        mnNumPivots = nNdx + 1
        mnNdxFirst = afPivotRecs(nNdx)
        mnNdxFirstFound = mnNdxFirst
        mnNdxLast = mnNdxFoundAt
        If nNdx < mnMinPoints - 1 Then
            mbIsValid = False
        Else
            mbIsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Builds a two-point line from an order-nMMOrder pivot to the bar at nCurrRec; InitMinMaxData
    ''' must have filled MM up to at least that order.
    ''' </summary>
    Public Sub MMPivot(ByVal nMMOrder As Integer, ByVal nPivotRec As Integer, ByVal nCurrRec As Integer,
                       ByRef oData As structData)
        Dim afData() As Single = oData.ArrData(mnDataSelection)
        InitReportVars()
        ' Takes the pivot known at nCurrRec; if it is not before nPivotRec, the pivot known at
        ' nPivotRec is used instead, and -1 at either step leaves the line invalid.
        Dim nRec As Integer = oData.MM(nMMOrder).PivotFoundAt(mnDataSelection)(nCurrRec)
        If nRec < 0 Then Exit Sub
        If nRec >= nPivotRec Then
            nRec = oData.MM(nMMOrder).PivotFoundAt(mnDataSelection)(nPivotRec)
            If nRec < 0 Then Exit Sub
        End If
        ' The line passes through both records' values on the selected side, which is why
        ' mnNumPivots is fixed at 2.
        CLeastSquares.PointSlope(nRec, afData(nRec), nCurrRec, afData(nCurrRec), mfCoefA, mfCoefB, mfCorrelationCoef)
        mnNumPivots = 2
        mnNdxFirst = nRec
        mnNdxFirstFound = nRec
        ' mnNdxLastFound becomes nPivotRec, even though the second fitted point is nCurrRec.
        mnNdxLastFound = nPivotRec
        mnNdxLast = mnNdxFoundAt
        mbIsValid = True
    End Sub

    ''' <summary>
    ''' Fits every record between the first and last index, accepting them in either order.
    ''' </summary>
    Public Sub SimpleFit(ByVal afData() As Single)
        Dim nRecLo As Integer, nRecHi As Integer, nRecStep As Integer
        InitReportVars()
        nRecLo = IIf(mnNdxLast >= mnNdxFirst, mnNdxFirst, mnNdxLast)
        nRecHi = IIf(mnNdxLast >= mnNdxFirst, mnNdxLast, mnNdxFirst)
        nRecStep = 1
        ' The span counts gaps, not records: indices 5 and 9 give 4, which fails a minimum of 5
        ' although five records lie between them.
        If Math.Abs(mnNdxLast - mnNdxFirst) < mnMinPoints Then
            mbIsValid = False
        Else
            mbIsValid = True
            Call CLeastSquares.LinearFit(afData, nRecLo, nRecHi, mfCoefA, mfCoefB, mfCorrelationCoef)
        End If
    End Sub

    ''' <summary>
    ''' Starts from every record between the first and last index, then repeatedly refits and drops
    ''' inside points (below a High line, above a Low line). It then keeps one extreme per run of
    ''' consecutive survivors as the touches and refits through them. nPartialLo is a running touch
    ''' count that the test helpers raise or lower, and they refuse removals once it reaches
    ''' mnMinPoints.
    ''' </summary>
    Public Sub ReduceDataNBars(ByRef oData As structData)
        Dim nFitNdx As Integer, nNewFitNdx As Integer
        Dim nRecLoNdx As Integer, nRecHiNdx As Integer, nStep As Integer, nRecStep As Integer
        Dim nPartialLo As Integer
        Dim afData() As Single = oData.ArrData(mnDataSelection)
        Dim nFitPnt As Integer
        Dim fDist As Double, fWorstFit As Double
        Dim nWorstFitNdx As Integer, nNumTouches As Integer
        Dim anWorstFitNdx() As Integer
        Dim nConverting As Integer, nNumRecAtLastPivot As Integer
        ' True for a Low line; ComputeDirectionalErrors uses it to flip distances.
        Dim bDataSign As Boolean = SignToXORBool(mnDataSign)
        Dim anFit As New List(Of Integer)
        ' anFit is sized to NumRec so it can hold every record of the span and be written by
        ' index.
        For i As Integer = 0 To oData.NumRec - 1
            anFit.Add(0)
        Next
        InitReportVars()
        nRecLoNdx = IIf(mnNdxLast >= mnNdxFirst, mnNdxFirst, mnNdxLast)
        nRecHiNdx = IIf(mnNdxLast >= mnNdxFirst, mnNdxLast, mnNdxFirst)
        nRecStep = 1
        ' nNumTouches serves as the last index into anFit, one less than the number of points.
        nNumTouches = Math.Abs(mnNdxLast - mnNdxFirst)
        If nNumTouches < mnMinPoints Then
            mbIsValid = False
            Exit Sub
        End If
        ' The initial points are consecutive records; first 10 and last 14 give 10, 11, 12, 13 and
        ' 14.
        For nFitPnt = 0 To nNumTouches
            anFit(nFitPnt) = nRecLoNdx + nFitPnt
        Next
        nPartialLo = 1
        nStep = 1
        ' The quick pass stops once the last index is at most max(8, 2 × mnMinPoints + 1), which
        ' is 11 for a minimum of 5, or when a pass removes nothing.
        Dim nLastRec As Integer = Math.Max(8, 2 * mnMinPoints + 1)
        Do While nNumTouches > nLastRec AndAlso nStep > 0
            nStep = 0
            Call CLeastSquares.LinearFit(afData, anFit, nNumTouches, mfCoefA, mfCoefB, mfCorrelationCoef)
            nNewFitNdx = -1
            For nFitNdx = 0 To nNumTouches
                nFitPnt = anFit(nFitNdx)
                ' Signed distance from the A + B·x line; mnDataSign makes it positive outside the
                ' line for either side.
                fDist = (afData(nFitPnt) - (mfCoefA + mfCoefB * nFitPnt)) * mnDataSign
                ' Only inside points are candidates for removal, and the first point of a pass is
                ' kept because there is no earlier survivor to compare it with.
                If fDist < 0 And Not nNewFitNdx = -1 Then
                    ' anFit is compacted in place: nNewFitNdx is the write index, so a removed
                    ' point is simply not copied, and nStep counts the removals.
                    If QuicklyTestPivots(mnMinPoints, nFitNdx, nNewFitNdx, anFit, nNumTouches, nPartialLo) Then
                        nStep = nStep + 1
                    Else
                        nNewFitNdx = nNewFitNdx + 1
                        anFit(nNewFitNdx) = anFit(nFitNdx)
                    End If
                Else
                    nNewFitNdx = nNewFitNdx + 1
                    anFit(nNewFitNdx) = anFit(nFitNdx)
                End If
            Next
            ' The survivors' last index becomes the count for the next pass.
            nNumTouches = nNewFitNdx
        Loop
        Call CLeastSquares.LinearFit(afData, anFit, nNumTouches, mfCoefA, mfCoefB, mfCorrelationCoef)
        ' The careful pass runs unless the running count has settled exactly at mnMinPoints.
        If Not nPartialLo = mnMinPoints Then
            ' Point indices ordered from furthest inside to furthest outside the current fit.
            anWorstFitNdx = ComputeDirectionalErrors(anFit, nNumTouches, afData, mfCoefA, mfCoefB, bDataSign)
            ' Length in records from the first to the last survivor plus one step, used by
            ' CarefullyTestPivots to judge end gaps.
            nNumRecAtLastPivot = anFit(nNumTouches) - anFit(0) + mnStepDir
            nConverting = 0
            ' Continues while the count is above the minimum or still at its starting value of 1,
            ' and more than two points remain.
            Do While (nPartialLo > mnMinPoints OrElse nPartialLo = 1) AndAlso nNumTouches > 1
                nFitNdx = anWorstFitNdx(nConverting)
                If CarefullyTestPivots(mnMinPoints, nFitNdx, nNumRecAtLastPivot, anFit, nNumTouches, nPartialLo) Then
                    ' Removing a point shifts the later points left by one, so the worst-fit
                    ' indices beyond it are decremented below to keep pointing at the same
                    ' records.
                    For nWorstNdx As Integer = 0 To nNumTouches - nFitNdx - 1
                        anFit(nFitNdx + nWorstNdx) = anFit(nFitNdx + nWorstNdx + 1)
                    Next
                    nNumTouches = nNumTouches - 1
                    For nNdx As Integer = nConverting + 1 To UBound(anWorstFitNdx)
                        If anWorstFitNdx(nNdx) > nFitNdx Then
                            anWorstFitNdx(nNdx) -= 1
                        End If
                    Next
                End If
                nConverting = nConverting + 1
            Loop
        End If
        ' Groups consecutive records into runs and keeps, for each run, the record furthest
        ' outside the line. For a High line, records 10, 11, 12, 20 and 21 with distances -0.1,
        ' 0.3, 0.2, 0.0 and 0.5 give touches 11 and 21.
        nWorstFitNdx = -1
        fWorstFit = Single.MinValue
        nNewFitNdx = -1
        For nFitNdx = 0 To nNumTouches
            nFitPnt = anFit(nFitNdx)
            fDist = (afData(nFitPnt) - (mfCoefA + mfCoefB * nFitPnt)) * mnDataSign
            If fWorstFit < fDist Then
                nWorstFitNdx = nFitNdx
                fWorstFit = fDist
            End If
            ' OrElse stops before anFit(nFitNdx + 1) is read for the last point.
            If Not nWorstFitNdx = -1 And (nFitNdx = nNumTouches OrElse Not anFit(nFitNdx) + 1 = anFit(nFitNdx + 1)) Then
                nNewFitNdx = nNewFitNdx + 1
                manTouches(nNewFitNdx) = anFit(nWorstFitNdx)
                nWorstFitNdx = -1
                fWorstFit = Single.MinValue
            End If
        Next
        ' The final fit runs through the chosen touches only.
        Call CLeastSquares.LinearFit(afData, manTouches, nNewFitNdx, mfCoefA, mfCoefB, mfCorrelationCoef)
        If nNewFitNdx = -1 Then
            mbIsValid = False
        Else
            mnNumTouches = nNewFitNdx + 1
            mnNdxFirstFound = manTouches(0)
            mnNdxLastFound = manTouches(nNewFitNdx)
            ' mnNumPivots is set here only if no earlier step filled it.
            If mnNumPivots = 0 Then
                mnNumPivots = mnNumTouches
            End If
            If mnNumTouches < mnMinPoints Then
                mbIsValid = False
            Else
                mbIsValid = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Projects the fitted line bar by bar, from just after IndexFoundAt (or just before
    ''' IndexFirstData in reverse) toward IndexLastSearchBar, using ATR bands to detect bounces and
    ''' breaks. In FitTheBreak mode, a crossing within one ATR that still fits becomes a tentative
    ''' construction line. When price later pulls back beyond the band, the old line is saved as
    ''' ExpiredLine and the construction line replaces it.
    ''' </summary>
    Public Sub ExtendToBreak(ByVal tConstraint As enuExtendConstraint, ByVal tStopCondition As enuExtendStop,
                             ByRef oData As structData)
        Dim bBelow As Boolean, nNdxLastPivot As Integer = mnNumTouches - 1, nConstructionLine1 As Integer
        Dim fConstructionLine1 As Double, fCoefB As Double, fCorrelationCoef As Single, nCurrRec As Integer, fTL As Double
        Dim fConstructionLine2 As Double, fCurrTL As Double, afData() As Single, bReverseFG As Boolean
        Dim bDataSign As Boolean = SignToXORBool(mnDataSign), fAvgRange As Single, fCurrData As Single
        Dim fStep As Double, nStep As Integer
        ' Closes are tested when available, otherwise the selected side's own values.
        Dim afCloseData() As Single = IIf(oData.ArrClose Is Nothing, oData.ArrData(mnDataSelection), oData.ArrClose)
        If mnStepDir = 0 Then
            Exit Sub
        End If
        InitReportVars()
        mnNdxBreakBounce = -1
        ' anFit holds the current touches plus one spare slot for a candidate break record.
        Dim anFit As New List(Of Integer)(mnMinPoints + 1)
        For nFitNdx As Integer = 0 To manTouches.Count - 1
            anFit.Add(manTouches(nFitNdx))
        Next
        anFit.Add(0)
        ' Determines direction to project fit.  Either from current end to the right or from left end to left
        If tConstraint = enuExtendConstraint.SimpleReverseExtension Then
            ' Reverse extension steps opposite to StepDir from the first record; the other modes
            ' step with StepDir from the found-at record.
            nStep = -mnStepDir
            nCurrRec = mnNdxFirst + nStep
            If mnNdxLastSearch < 0 Then mnNdxLastSearch = 0
        Else
            nStep = +mnStepDir
            nCurrRec = mnNdxFoundAt + nStep
            If mnNdxLastSearch >= oData.NumRec Then mnNdxLastSearch = oData.NumRec - 1
        End If
        ' True when stepping toward lower records; it inverts the bound test in the loop
        ' condition.
        bReverseFG = SignToXORBool(nStep)
        fStep = mfCoefB * nStep
        ' fTL starts one step back and is advanced by slope × step each bar, giving the line value
        ' at nCurrRec without re-evaluating the line.
        fTL = mfCoefA + mfCoefB * (nCurrRec - nStep)
        ' Not binds before Xor: stepping up, the loop runs while nCurrRec ≤ mnNdxLastSearch;
        ' stepping down, it runs while nCurrRec > mnNdxLastSearch.
        Do While Not nCurrRec > mnNdxLastSearch Xor bReverseFG
            fTL = fTL + fStep
            fAvgRange = oData.afATR(nCurrRec)
            fCurrData = afCloseData(nCurrRec)
            ' nConstructionLine1 is a record number used as a Boolean, where 0 means no
            ' construction line is active.
            If nConstructionLine1 Then
                ' The band sits one ATR inside the active line: below it for High (sign +1) and
                ' above it for Low.
                fConstructionLine2 = CLeastSquares.Value(fConstructionLine1, fCoefB, nCurrRec) + fAvgRange * -mnDataSign
            Else
                fConstructionLine2 = fTL + fAvgRange * -mnDataSign
            End If
            ' Comparison binds before Xor, so the test is close > band for High and close ≤ band
            ' for Low. Example: a High line at 50 with ATR 2 puts the band at 48, and a close of
            ' 49 marks price as near the line.
            If fCurrData > fConstructionLine2 Xor bDataSign Then
                bBelow = True
            ElseIf bBelow Then
                bBelow = False
                mnNumPivots += 1
                If nConstructionLine1 Then
                    ' The line as it stood is kept as ExpiredLine, marked Bounce at the previous
                    ' bar, and the construction line takes over, with its break record replacing
                    ' the last touch.
                    moTLClone = Clone()
                    moTLClone.IndexBreakBounce = nCurrRec - nStep
                    moTLClone.Type = enuPatternType.Bounce
                    moTLClone.IsValid = True
                    mfCoefA = fConstructionLine1
                    mfCoefB = fCoefB
                    mfCorrelationCoef = fCorrelationCoef
                    manTouches(nNdxLastPivot) = nConstructionLine1
                    mnNdxLastFound = nConstructionLine1
                    mnNdxFoundAt = nCurrRec
                    mnNdxLast = nCurrRec
                End If
                ' StopAtBreak is 0 and keeps walking; StopAtBreakOrBounce and StopAtBounce are
                ' nonzero and end the walk here with the bounce recorded.
                If CInt(tStopCondition) Then
                    mnNdxBreakBounce = nCurrRec
                    mnNdxLast = nCurrRec - nStep
                    mbFoundBounce = True
                    Exit Do
                End If
            End If
            ' Close at or beyond the line on the outside: close ≥ line for High, close < line for
            ' Low.
            If fCurrData >= fTL Xor bDataSign Then
                Select Case tConstraint
                    Case enuExtendConstraint.FitTheBreak
                        ' Evaluated when no construction line exists, or when price is also beyond
                        ' the construction line.
                        If nConstructionLine1 = 0 OrElse
                            (fCurrData > CLeastSquares.Value(fConstructionLine1, fCoefB, nCurrRec) Xor bDataSign) Then
                            ' Tolerance of one ATR outside the line, 50 + 2 = 52 in the High
                            ' example.
                            fCurrTL = fTL + IIf(bDataSign, -fAvgRange, +fAvgRange)
                            anFit(nNdxLastPivot) = manTouches(nNdxLastPivot)
                            ' The candidate is fitted as one extra point after the original
                            ' touches.
                            anFit(mnNumTouches) = nCurrRec
                            afData = oData.ArrData(mnDataSelection)
                            CLeastSquares.LinearFit(afData, anFit, mnNumTouches, fConstructionLine1, fCoefB,
                                                    fCorrelationCoef)
                            ' If the extra point fits and the close stays within the tolerance (51
                            ' ≤ 52), it becomes the new last touch, and the refit with the
                            ' original touch count becomes the construction line; otherwise the
                            ' walk ends with a break at this bar.
                            If fCorrelationCoef >= mfReqCorrelation AndAlso
                                (fCurrData <= fCurrTL Xor bDataSign) Then
                                anFit(nNdxLastPivot) = nCurrRec
                                CLeastSquares.LinearFit(afData, anFit, nNdxLastPivot, fConstructionLine1, fCoefB,
                                                        fCorrelationCoef)
                                nConstructionLine1 = nCurrRec
                            Else
                                mnNdxBreakBounce = nCurrRec
                                mnNdxLast = nCurrRec - nStep
                                mbFoundBreak = True
                                Exit Do
                            End If
                        End If
                    ' Reverse mode ends at the first crossing and moves the line's start to the
                    ' bar before it.
                    Case enuExtendConstraint.SimpleReverseExtension
                        mnNdxBreakBounce = nCurrRec
                        mnNdxFirst = nCurrRec - nStep
                        mbFoundReverseBreak = True
                        Exit Do
                    ' Simple forward mode ends at the first crossing, recording the break and the
                    ' last bar still on the line.
                    Case enuExtendConstraint.SimpleForwardExtension
                        mnNdxBreakBounce = nCurrRec
                        mnNdxLast = nCurrRec - nStep
                        mbFoundBreak = True
                        Exit Do
                End Select
            End If
            nCurrRec = nCurrRec + nStep
        Loop
        ' A position still inside the search range means the loop ended by Exit Do, and the line
        ' is Trending. Running past the data marks it InProgress at the last record; otherwise the
        ' search limit was reached and the line is marked Bounce there.
        If Not nCurrRec > mnNdxLastSearch Xor bReverseFG Then
            mnType = enuPatternType.Trending
        ElseIf nCurrRec >= oData.NumRec Then
            mnType = enuPatternType.InProgress
            mnNdxBreakBounce = oData.NumRec - 1
        Else
            mnType = enuPatternType.Bounce
            mnNdxBreakBounce = mnNdxLastSearch
        End If
        ' The line is marked valid once the walk completes, whatever the outcome.
        mbIsValid = True
    End Sub

    ''' <summary>
    ''' These casts keep the numeric value, so they rely on enuDirection sharing the 0/1 values of
    ''' Low and High.
    ''' </summary>
    Public Shared Function ToData(ByVal nDir As Integer) As enuDataSelection
        Return CType(nDir, enuDataSelection)
    End Function

    Public Shared Function ToData(nDir As enuDirection) As enuDataSelection
        Return CType(nDir, enuDataSelection)
    End Function

    Public Shared Function ToDir(nDataSelection As Integer) As enuDirection
        Return CType(nDataSelection, enuDirection)
    End Function

    Public Shared Function ToDir(nDataSelection As enuDataSelection) As enuDirection
        Return CType(nDataSelection, enuDirection)
    End Function

    ''' <summary>
    ''' 1 − n swaps 0 and 1, turning Low into High and High into Low.
    ''' </summary>
    Public Shared Function ReverseData(ByVal nDir As Integer) As enuDataSelection
        Return CType(-(nDir - 1), enuDataSelection)
    End Function
    Public Shared Function ReverseData(ByVal nDir As enuDirection) As enuDataSelection
        Return CType(-(nDir - 1), enuDataSelection)
    End Function
    Public Shared Function ReverseData(ByVal nDir As enuDataSelection) As enuDataSelection
        Return CType(-(nDir - 1), enuDataSelection)
    End Function
    Public Shared Function ReverseDir(ByVal nDir As Integer) As Integer
        Return -(nDir - 1)
    End Function
    Public Shared Function ReverseDir(ByVal nDir As enuDirection) As enuDirection
        Return CType(-(nDir - 1), enuDirection)
    End Function

    ''' <summary>
    ''' Maps 0 to -1 and 1 to +1.
    ''' </summary>
    Public Shared Function MakeSign(ByVal nDir As Integer) As Integer
        Return nDir * 2 - 1
    End Function
    Public Shared Function MakeSign(ByVal nDir As enuDirection) As Integer
        Return nDir * 2 - 1
    End Function
    Public Shared Function MakeSign(ByVal nDir As enuDataSelection) As Integer
        Return nDir * 2 - 1
    End Function

    ''' <summary>
    ''' Inverse of MakeSign using integer division: -1 gives 0 and +1 gives 1.
    ''' </summary>
    Public Shared Function SignToData(ByVal nDir As Integer) As Integer
        Return (nDir + 1) \ 2
    End Function
    Public Shared Function SignToData(ByVal nDir As enuDirection) As Integer
        Return (nDir + 1) \ 2
    End Function


    ''' <summary>
    ''' True for negative signs; used as an Xor mask so that a comparison written for High or for
    ''' forward stepping is inverted for Low or backward stepping.
    ''' </summary>
    Public Shared Function SignToXORBool(ByVal nSign As Integer) As Boolean
        Return nSign < 0
    End Function
    ''' <summary>
    ''' True for code 0 (Low) and False for any nonzero code.
    ''' </summary>
    Public Shared Function ToXORBool(ByVal nDir As enuDirection) As Boolean
        Return Not CBool(nDir)
    End Function
    Public Shared Function ToXORBool(ByVal nData As enuDataSelection) As Boolean
        Return Not CBool(nData)
    End Function

    ''' <summary>
    ''' Returns points on two bands at the line value plus and minus fMultiplier × ATR for each
    ''' record from nStartRec to nEndRec inclusive; a line value of 100, ATR 2 and multiplier 1.5
    ''' give 103 and 97.
    ''' </summary>
    Public Sub ATRBands(ByVal fMultiplier As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer,
                        ByRef anXHi() As Short, ByRef afYHi() As Single, ByRef anXLo() As Short,
                        ByRef afYLo() As Single, ByRef oData As structData)
        Dim nCnt As Integer
        Dim nLength As Integer = nEndRec - nStartRec, nRec As Integer = nStartRec
        ReDim anXHi(nLength)
        ReDim afYHi(nLength)
        ReDim anXLo(nLength)
        ReDim afYLo(nLength)
        For nCnt = 0 To nLength
            ' Record numbers are stored as Short, so they must fit that range.
            anXHi(nCnt) = nRec
            afYHi(nCnt) = CLeastSquares.Value(mfCoefA, mfCoefB, nRec) + oData.afATR(nRec) * fMultiplier
            anXLo(nCnt) = nRec
            afYLo(nCnt) = CLeastSquares.Value(mfCoefA, mfCoefB, nRec) - oData.afATR(nRec) * fMultiplier
            nRec = nRec + 1
        Next
    End Sub

    Public Sub ToPolyLine(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef anX() As Short,
                          ByRef afY() As Single)
        ' returns records and values for start and end points of polyline.
        ' polyline must extend from starting rec to ending rec.
        ReDim anX(1)
        ReDim afY(1)
        anX(0) = nStartRec
        anX(1) = nEndRec
        afY(0) = CLeastSquares.Value(mfCoefA, mfCoefB, nStartRec)
        afY(1) = CLeastSquares.Value(mfCoefA, mfCoefB, nEndRec)
    End Sub

    ''' <summary>
    ''' Decides whether a point already known to lie inside the line may be dropped during the quick
    ''' pass, adjusting the running touch count nNumTouches; nFitPrev is the last point kept in the
    ''' compacted list.
    ''' </summary>
    Private Shared Function QuicklyTestPivots(ByVal nMinPoints As Integer, ByVal nFitNdx As Integer,
                                              ByVal nFitPrev As Integer, ByVal anFitPoints As List(Of Integer),
                                              ByVal nNumPointsRemaining As Integer, ByRef nNumTouches As Integer) As Boolean

        ' Tests removed point to see if it is a possible touching point or needs to be reinstated
        ' If current test point is the last point before the final point then it must be tested against the most recent pivot
        ' It is assumed that pivots that have not been tested yet are not included as part of the touch count
        ' unless they are consecutive; in which case the next test will remove them.   This eliminates cases where that pivot
        ' is near the trend line at that point in time, but not as close at a later time.   Most of the time the sequence
        ' out of order, but still could occur.
        If (nFitNdx = 0 AndAlso Not anFitPoints(nFitNdx) + 1 = anFitPoints(nFitNdx + 1)) OrElse
            (nFitNdx = nNumPointsRemaining AndAlso Not anFitPoints(nFitPrev) = anFitPoints(nFitNdx) - 1) Then
            ' An end point, or a point with no consecutive neighbour on either side, counts as an
            ' isolated touch: it is removed with the count lowered, unless the count is already at
            ' nMinPoints, in which case it is kept.
            If nNumTouches <= nMinPoints Then Return False
            nNumTouches -= 1 ' this is checked by the calling program, so reduce counter here so it doesn't become invalid
        ElseIf (nFitPrev < 0 OrElse anFitPoints(nFitPrev) <> anFitPoints(nFitNdx) - 1) AndAlso
            Not anFitPoints(nFitNdx) + 1 = anFitPoints(nFitNdx + 1) Then
            ' if current pivot is not consecutive on either side and previous point was 
            ' is not valid pivot
            If nNumTouches <= nMinPoints Then Return False
            nNumTouches -= 1
        ElseIf nFitPrev >= 0 AndAlso anFitPoints(nFitPrev) = anFitPoints(nFitNdx) - 1 AndAlso
            anFitPoints(nFitNdx) + 1 = anFitPoints(nFitNdx + 1) Then
            ' A point with consecutive neighbours on both sides sits inside a run; removing it
            ' raises the count, as when testing 11 between kept 10 and 12.
            nNumTouches += 1
        Else

        End If
        ' Reached by every removing case, including a neighbour on one side only, which leaves the
        ' count unchanged.
        Return True
    End Function

    ''' <summary>
    ''' Careful-pass counterpart of QuicklyTestPivots, applied in worst-fit order; end points are
    ''' additionally kept when the gap to their neighbour is at least nMAXSPACE of the line length
    ''' nLength.
    ''' </summary>
    Private Shared Function CarefullyTestPivots(ByVal nMinPoints As Integer, ByVal nFitNdx As Integer,
                                                ByVal nLength As Integer, ByVal anFitPoints As List(Of Integer),
                                                ByVal nNumPointsRemaining As Integer, ByRef nNumTouches As Integer) As Boolean

        ' Tests removed point to see if it is a possible touching point or needs to be reinstated
        ' If current test point is the last point before the final point then it must be tested against the most recent pivot
        ' It is assumed that pivots that have not been tested yet are not included as part of the touch count
        ' unless they are consecutive; in which case the next test will remove them.   This eliminates cases where that pivot
        ' is near the trend line at that point in time, but not as close at a later time.   Most of the time thesre will be more 

        ' points remaining than minimum number of points
        ' process points in their current order - no sorting or reordering

        If nFitNdx = 0 Then
            ' A first point adjacent to the next one is removed without changing the count.
            If anFitPoints(nFitNdx) + 1 = anFitPoints(nFitNdx + 1) Then
                Return True
            Else
                If nNumTouches <= nMinPoints Then Return False
                ' Division here is floating point: a gap of 30 over a length of 50 gives 0.6 ≥
                ' 0.5, so the end point is kept rather than shortening the line that much.
                If (anFitPoints(nFitNdx + 1) - anFitPoints(nFitNdx)) / nLength >= nMAXSPACE Then Return False
                nNumTouches -= 1
            End If
        ElseIf nFitNdx = nNumPointsRemaining Then
            ' The last remaining point follows the same rules, checked against its predecessor.
            If anFitPoints(nFitNdx - 1) = anFitPoints(nFitNdx) - 1 Then
                Return True
            Else
                If nNumTouches <= nMinPoints Then Return False
                If (anFitPoints(nFitNdx) - anFitPoints(nFitNdx - 1)) / nLength >= nMAXSPACE Then Return False
                nNumTouches -= 1
            End If
        Else
            ' A middle point with no consecutive neighbour is removed with the count lowered,
            ' unless the count is already at the minimum.
            If anFitPoints(nFitNdx - 1) <> anFitPoints(nFitNdx) - 1 And
                anFitPoints(nFitNdx) + 1 <> anFitPoints(nFitNdx + 1) Then
                If nNumTouches <= nMinPoints Then Return False
                nNumTouches -= 1
            ElseIf anFitPoints(nFitNdx - 1) = anFitPoints(nFitNdx) - 1 And
                anFitPoints(nFitNdx) + 1 = anFitPoints(nFitNdx + 1) Then
                ' A middle point inside a run is removed with the count raised; one-sided
                ' adjacency removes it with the count unchanged.
                nNumTouches += 1
            Else

            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns point indices 0 to nLastPointIndex sorted ascending by signed distance from the
    ''' line, so the points furthest inside come first.
    ''' </summary>
    Private Shared Function ComputeDirectionalErrors(ByVal anFitPoints As List(Of Integer),
                                                     ByVal nLastPointIndex As Integer, ByVal afData() As Single,
                                                     ByVal fCoefA As Single, ByVal fCoefB As Single,
                                                     ByVal bDataSign As Boolean) As Integer()
        Dim fDist As Single, nWcnt As Integer, rec As Integer

        Dim afDist(0 To nLastPointIndex) As Single
        Dim nWorstFitNdx(0 To nLastPointIndex) As Integer
        For nWcnt = 0 To nLastPointIndex
            rec = anFitPoints(nWcnt)
            ' For a Low line the distance is negated, so inside points (above a Low line, below a
            ' High line) are negative on both sides.
            If bDataSign Then
                fDist = -(afData(rec) - (fCoefA + fCoefB * rec))
            Else
                fDist = afData(rec) - (fCoefA + fCoefB * rec)
            End If
            afDist(nWcnt) = fDist
            nWorstFitNdx(nWcnt) = nWcnt
        Next
        ' Array.Sort reorders the index array together with the distance keys.
        Array.Sort(afDist, nWorstFitNdx, 0, nLastPointIndex + 1)
        Return nWorstFitNdx
    End Function


    ''' <summary>
    ''' Scans records forward from nPivotNdx for the first one whose known pivot on either side lies
    ''' after nPivotRec. It returns that pivot's record and side and leaves nPivotNdx at the record
    ''' where it was seen, or returns False at the end of the rows.
    ''' </summary>
    Public Shared Function GetNextPivot(ByVal oData As structData, ByRef nPivotDataSelection As enuDataSelection,
                                 ByRef nPivotRec As Integer, ByRef nPivotNdx As Integer) As Boolean
        Do While nPivotNdx < Math.Min(oData.NumRec, oData.Pivots.PivotFoundAt(enuDataSelection.Low).Length)
            ' If both sides have a newer pivot, the earlier record wins, and ties go to High.
            If oData.Pivots.PivotFoundAt(enuDataSelection.Low)(nPivotNdx) > nPivotRec And
                oData.Pivots.PivotFoundAt(enuDataSelection.High)(nPivotNdx) > nPivotRec Then
                If oData.Pivots.PivotFoundAt(enuDataSelection.Low)(nPivotNdx) <
                    oData.Pivots.PivotFoundAt(enuDataSelection.High)(nPivotNdx) Then
                    nPivotRec = oData.Pivots.PivotFoundAt(enuDataSelection.Low)(nPivotNdx)
                    nPivotDataSelection = ToData(enuDataSelection.Low)
                    Return True
                Else
                    nPivotRec = oData.Pivots.PivotFoundAt(enuDataSelection.High)(nPivotNdx)
                    nPivotDataSelection = ToData(enuDataSelection.High)
                    Return True
                End If
            Else
                If oData.Pivots.PivotFoundAt(enuDataSelection.Low)(nPivotNdx) > nPivotRec Then
                    nPivotRec = oData.Pivots.PivotFoundAt(enuDataSelection.Low)(nPivotNdx)
                    nPivotDataSelection = ToData(enuDataSelection.Low)
                    Return True
                ElseIf oData.Pivots.PivotFoundAt(enuDataSelection.High)(nPivotNdx) > nPivotRec Then
                    nPivotRec = oData.Pivots.PivotFoundAt(enuDataSelection.High)(nPivotNdx)
                    nPivotDataSelection = ToData(enuDataSelection.High)
                    Return True
                End If
            End If
            ' Only records with no newer pivot on either side advance the scan.
            nPivotNdx += 1
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Resolves the current pivot on one side: directly from record nPivotRec when bConsolidation
    ''' is set, otherwise from the pivot known at record nPivotNdx. On success, nPivotRec becomes
    ''' the pivot's record and nPivotNdx the record where it first appeared.
    ''' </summary>
    Public Shared Function GetCurPivot(ByVal oData As structData, ByVal nPivotDataSelection As enuDataSelection,
                                ByRef nPivotRec As Integer, ByRef nPivotNdx As Integer, ByVal bConsolidation As Boolean) As Boolean
        Dim nTableNdx As Integer, nFoundAt As Integer
        If nPivotNdx < 0 Then Return False
        ' Read before the bConsolidation test, so nPivotNdx must be a valid record in both modes.
        nFoundAt = oData.Pivots.PivotFoundAt(nPivotDataSelection)(nPivotNdx)
        ' if consolidation bar then search the entire chart for pivot points from ndx
        ' else search just after the last pivot found to now
        If bConsolidation Then
            If nPivotRec < 0 Or nPivotRec >= oData.NumRec Then
                Return False
            End If
            nTableNdx = oData.Pivots.PivotIndex(nPivotDataSelection)(nPivotRec)
            ' -1 means the record precedes the side's first pivot.
            If nTableNdx < 0 Then
                Return False
            End If
        Else
            If nFoundAt < 0 Then
                Return False
            End If
            nTableNdx = oData.Pivots.PivotIndex(nPivotDataSelection)(nFoundAt)
            If nTableNdx < 0 Then
                Return False
            End If
        End If
        ' Fails while the tables have not been built.
        If oData.Pivots.TablePivots(nPivotDataSelection) Is Nothing Or
            oData.Pivots.TableFoundAt(nPivotDataSelection) Is Nothing Then
            Return False
        Else
            nPivotRec = oData.Pivots.TablePivots(nPivotDataSelection)(nTableNdx)
            nPivotNdx = oData.Pivots.TableFoundAt(nPivotDataSelection)(nTableNdx)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Steps from the pivot at record nPivotRec to the previous pivot on the same side through
    ''' PivotIndex − 1. With PivotIndex [-1,0,0,0,1,1], TablePivots [1,4] and TableFoundAt [2,5],
    ''' record 4 gives record 1 found at 2, and record 1 gives False.
    ''' </summary>
    Public Shared Function GetPrevSSPivot(ByVal oData As structData, ByVal nPivotDataSelection As enuDataSelection,
                                   ByRef nPivotRec As Integer, ByRef nPivotNdx As Integer) As Boolean
        ' since repeated pivots are searched for in the direction opposite of the CPV, this will always be the same
        ' as GetPreviousPivot().
        ' Since nPivotRec = mnNdxFound, nPivotNdx can be invalid if this is the first time pivots are searched.
        ' in which case nPivotNdx = 0
        ' We have to use nPivotRec to get nTableNdx and then use nTableNdx to get nPivotNdx
        Dim nTableNdx As Integer
        If nPivotRec < 0 Then Return False
        nTableNdx = oData.Pivots.PivotIndex(nPivotDataSelection)(nPivotRec) - 1
        If nTableNdx < 0 Then
            Return False
        Else
            nPivotRec = oData.Pivots.TablePivots(nPivotDataSelection)(nTableNdx)
            nPivotNdx = oData.Pivots.TableFoundAt(nPivotDataSelection)(nTableNdx)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Starting from the pivot at nPivotRec, moves back to the nearest earlier pivot on the same
    ''' side, repeating until that pivot's record is at or before nCurrRec; returns False once no
    ''' earlier pivot exists or when either input is -1.
    ''' </summary>
    Public Shared Function GetPrevSameSidePivot(ByVal nCurrRec As Integer, ByRef nPivotRec As Integer,
                                         ByRef nPivotNdx As Integer, ByVal oData As structData,
                                         ByVal nPivotDataSelection As enuDataSelection) As Boolean
        ' if current rec is a pivot, this pivot implies the was a pivot NUM_PIVOTS ago on the same side
        ' this function finds that pivot given if the current pivot rec (= nPivotRec) is given
        ' since this can't happen the first time inasmuch as nPivotRec = mnNdxFound we don't have to worry about processing extra records
        ' if nPivotNdx is invalid just assume it is zero - first time condition.
        Do
            If nPivotRec = -1 OrElse nPivotNdx = -1 Then
                nPivotRec = -1
            Else
                ' The search starts at the ordinal covering nPivotRec and walks down until a table
                ' record strictly before nPivotRec is found.
                nPivotNdx = oData.Pivots.PivotIndex(nPivotDataSelection)(nPivotRec)
                Do While Not nPivotNdx < 0
                    If oData.Pivots.TablePivots(nPivotDataSelection)(nPivotNdx) < nPivotRec Then
                        nPivotRec = oData.Pivots.TablePivots(nPivotDataSelection)(nPivotNdx)
                        nPivotNdx = oData.Pivots.TableFoundAt(nPivotDataSelection)(nPivotNdx)
                        Exit Do
                    End If
                    nPivotNdx -= 1
                Loop
            End If
            If nPivotRec = -1 OrElse nPivotNdx = -1 Then
                Return False
            End If
        Loop While nPivotRec > nCurrRec
        Return True
    End Function

    ''' <summary>
    ''' Averages the absolute price distance between alternating High and Low pivots, walking back
    ''' from the pivot at nPivotRec for up to nNumPivots swings. Example: High 110 at record 20, Low
    ''' 100 at 15 and High 108 at 10, with nNumPivots 2, give (10 + 8) / 2 = 9.
    ''' </summary>
    Public Shared Function GetAvgPivotSwing(ByVal oData As structData, ByVal nPivotRec As Integer,
                                     ByVal nPivotDataSelection As enuDataSelection,
                                     ByVal nNumPivots As Integer) As Single
        Dim nPvt As Integer, nNdx1 As Integer, nNdx2 As Integer, nTemp As Integer, fSwing As Single
        Dim nSideA As enuDataSelection, nSideB As enuDataSelection
        If nPivotRec < 0 Then Return 0
        nSideA = nPivotDataSelection
        Dim nCnt As Integer = 0
        ' nPivotRec equal to NumRec asks for the latest swing overall; the padding value NumRec in
        ' a side's last slot shows that side has one pivot fewer.
        If nPivotRec = oData.NumRec Then
            nNdx1 = UBound(oData.Pivots.TablePivots(0))
            ' If Low's last slot is padding, the walk starts at High's last pivot paired with the
            ' previous Low, and the next branch handles the mirror case.
            If oData.Pivots.TablePivots(0)(nNdx1) = oData.NumRec Then
                nSideA = enuDataSelection.High
                nSideB = enuDataSelection.Low
                nNdx2 = nNdx1 - 1
                Do While nNdx2 >= oData.NumRec
                    nNdx2 = nNdx1 - 1
                Loop
            ElseIf oData.Pivots.TablePivots(1)(nNdx1) = oData.NumRec Then
                nSideA = enuDataSelection.Low
                nSideB = enuDataSelection.High
                nNdx2 = nNdx1 - 1
                Do While nNdx2 >= oData.NumRec
                    nNdx2 = nNdx1 - 1
                Loop
            Else
                ' When neither side is padded, both last pivots are real and the walk starts from
                ' the side whose last pivot is later.
                nNdx2 = nNdx1
                If oData.Pivots.TablePivots(0)(nNdx1) > oData.Pivots.TablePivots(1)(nNdx2) Then
                    nSideA = enuDataSelection.Low
                    nSideB = enuDataSelection.High
                Else
                    nSideA = enuDataSelection.High
                    nSideB = enuDataSelection.Low
                End If
            End If
        Else
            nSideB = ReverseData(nSideA)
            nNdx1 = oData.Pivots.PivotIndex(nSideA)(nPivotRec)
            If nNdx1 < 0 Or oData.Pivots.TablePivots(nSideB) Is Nothing Then Return 0
            ' The paired opposite pivot uses the same ordinal when it lies before nPivotRec,
            ' otherwise the ordinal before it.
            nNdx2 = IIf(oData.Pivots.TablePivots(nSideB)(nNdx1) < nPivotRec, nNdx1, nNdx1 - 1)
            If nNdx2 < 0 Then Return 0
        End If
        ' Each step pairs the current pivot with the opposite one, moves the current side's
        ' ordinal back one, then swaps sides, stopping early when that ordinal would go below 0.
        For nPvt = 1 To nNumPivots
            fSwing += Math.Abs(oData.ArrData(nSideA)(oData.Pivots.TablePivots(nSideA)(nNdx1)) -
                               oData.ArrData(nSideB)(oData.Pivots.TablePivots(nSideB)(nNdx2)))
            nCnt += 1
            nNdx1 -= 1
            If nNdx1 < 0 Then Exit For
            nTemp = nNdx1
            nNdx1 = nNdx2
            nNdx2 = nTemp
            nSideA = nSideB
            nSideB = ReverseData(nSideA)
        Next
        ' nNumPivots below 1 leaves nCnt at 0, and the Single division 0 / 0 yields NaN.
        Return fSwing / nCnt
    End Function

    ''' <summary>
    ''' Clears the outcome flags, validity and ExpiredLine before a new fit, leaving coefficients
    ''' and indices as they were. The touch list is replaced with mnMinPoints zeros only when it is
    ''' missing or shorter than that.
    ''' </summary>
    Private Sub InitReportVars()
        mbFoundBreak = False
        mbFoundBounce = False
        mbFoundReverseBreak = False
        mbIsValid = False
        moTLClone = Nothing
        If manTouches Is Nothing OrElse manTouches.Count < mnMinPoints Then
            manTouches = New List(Of Integer)     ' Keeps track of pivots involved in trendline
            For i As Integer = 0 To mnMinPoints - 1
                manTouches.Add(0)
            Next
        End If
    End Sub
End Class
