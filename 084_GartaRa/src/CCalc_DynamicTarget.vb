' Computes, for each bar, a price target and a band step from the pivot cycles of a Wilders_Pivot
' calculation. Calculate gets that pivot calculation from the data provider and runs it first if
' its record count lags the data. It then walks the bars from 2*ATR periods+1 onward, averaging
' swing sizes between high and low pivots, and shifts a reference price by a percentage of that
' average. The six parameters are read and written by index through ParameterValue; UniqueID and
' Clone both depend on those same indices. Results are two Single arrays exposed as arrays 0 and
' 1, and the other typed accessors raise E_NOTIMPL.
Imports CallaRo
Imports PelviLix

<ComClass("B877BE9C-EE9A-4354-9E9E-6CCAC24FDBB6", "151430BD-04D9-4C02-AAE0-67A4B9BBB86E")> _
Public NotInheritable Class CCalc_DynamicTarget
    Inherits CCalculationsBase
    Implements IDisposable

    '   Parameters
    Private mnTerm As enuTerm
    ''' <summary>
    ''' ATR period count, passed first to Wilders_Pivot; it also fixes the first bar computed, which
    ''' is 2 * value + 1.
    ''' </summary>
    Private mnATRPeriods As Integer
    ''' <summary>
    ''' Number of pivot cycles; a negative value makes Calculate return without output. It is
    ''' doubled to size the pivot arrays when mbAllCycles is False.
    ''' </summary>
    Private mnPivotCount As Integer
    ''' <summary>
    ''' Pivot sensitivity, passed as the third Wilders_Pivot parameter.
    ''' </summary>
    Private mfPivotSense As Single
    ''' <summary>
    ''' True averages swings across all cycles; False works only from the first cycle and recomputes
    ''' only on bars whose pivot type matches the side chosen by mbShortTarget.
    ''' </summary>
    Private mbAllCycles As Boolean
    ''' <summary>
    ''' True puts the target below the reference price and uses highest highs; False puts it above
    ''' and uses lowest lows.
    ''' </summary>
    Private mbShortTarget As Boolean
    ''' <summary>
    ''' Percent of the average swing added to or subtracted from the reference price; for example,
    ''' 50 moves the target by half the average swing.
    ''' </summary>
    Private mfTargetPercent As Single

    '   Results
    Private mnNumRec As Integer
    ''' <summary>
    ''' One entry per record, indices 0 to mnNumRec - 1; bars before the first computed bar stay 0.
    ''' </summary>
    Private mafTarget() As Single
    ''' <summary>
    ''' In both branches of Calculate this works out to -(mfTargetPercent * average swing) / 800, so
    ''' it is never positive when both inputs are nonnegative.
    ''' </summary>
    Private mafEights() As Single

#Region "RequiredByCCalculationsBase"

    ''' <summary>
    ''' Releases both result arrays but leaves mnNumRec as it is, so ArrayNumRec keeps reporting the
    ''' last computed count.
    ''' </summary>
    Public Sub Dispose()
        mafTarget = Nothing
        mafEights = Nothing
    End Sub
    ''' <summary>
    ''' The interface call is routed to the public Dispose so both paths clear the same state.
    ''' </summary>
    Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
        Me.Dispose()
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "DynamicTarget"
        End Get
    End Property
    ''' <summary>
    ''' Joins Name with the five numeric and boolean parameters, but not Term. With the defaults
    ''' this gives "DynamicTarget(14_10_1_True_False_50)".
    ''' </summary>
    Public Overrides ReadOnly Property UniqueID() As String
        Get
            UniqueID = Name & "(" & CStr(mnATRPeriods) & "_" & _
                CStr(mnPivotCount) & "_" & _
                CStr(mfPivotSense) & "_" & _
                CStr(mbAllCycles) & "_" & _
                CStr(mbShortTarget) & "_" & _
                CStr(mfTargetPercent) & ")"
        End Get
    End Property

    '   Parameters
    Public Overrides Property Term() As enuTerm
        Get
            Term = mnTerm
        End Get
        Set(ByVal Value As enuTerm)
            mnTerm = Value
        End Set
    End Property

    ''' <summary>
    ''' Must match the number of cases handled by ParameterName, ParameterValue and
    ''' ParameterValueDefault, which are indices 0 to 5.
    ''' </summary>
    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            NumParameters = 6
        End Get
    End Property
    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Select Case nIndex
                Case 0
                    ParameterName = "ATR Periods"
                Case 1
                    ParameterName = "Pivot Count"
                Case 2
                    ParameterName = "Pivot Sensitivity"
                Case 3
                    ParameterName = "All Cycles"
                Case 4
                    ParameterName = "Short Target"
                Case 5
                    ParameterName = "Target Percentage"
                Case Else
                    Throw New ArgumentException("Invalid Parameter Index!")
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Booleans are returned through CSng, so True reads back as -1. The setter treats any nonzero
    ''' value as True, so the value round-trips. Integer parameters are rounded by CInt, so 2.5
    ''' becomes 2.
    ''' </summary>
    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Select Case nIndex
                Case 0
                    ParameterValue = mnATRPeriods
                Case 1
                    ParameterValue = mnPivotCount
                Case 2
                    ParameterValue = mfPivotSense
                Case 3
                    ParameterValue = CSng(mbAllCycles)
                Case 4
                    ParameterValue = CSng(mbShortTarget)
                Case 5
                    ParameterValue = mfTargetPercent
                Case Else
                    Throw New ArgumentException("Invalid Parameter Index!")
            End Select
        End Get
        Set(ByVal fValue As Single)
            Select Case nIndex
                Case 0
                    mnATRPeriods = CInt(fValue)
                Case 1
                    mnPivotCount = CInt(fValue)
                Case 2
                    mfPivotSense = fValue
                Case 3
                    mbAllCycles = (fValue <> 0.0)
                Case 4
                    mbShortTarget = (fValue <> 0.0)
                Case 5
                    mfTargetPercent = fValue
                Case Else
                    Throw New ArgumentException("Invalid Parameter Index!")
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Defaults: 14 ATR periods, 10 pivots, sensitivity 1, all cycles on, long target, 50 percent.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Select Case nIndex
                Case 0
                    ParameterValueDefault = 14
                Case 1
                    ParameterValueDefault = 10
                Case 2
                    ParameterValueDefault = 1
                Case 3
                    ParameterValueDefault = 1
                Case 4
                    ParameterValueDefault = 0
                Case 5
                    ParameterValueDefault = 50
                Case Else
                    Throw New ArgumentException("Invalid Parameter Index!")
            End Select
        End Get
    End Property

    '   Arrays
    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            NumArrays = 2
        End Get
    End Property
    ''' <summary>
    ''' An unknown index raises E_NOTIMPL here, while ArrayType throws ArgumentOutOfRangeException
    ''' for the same input.
    ''' </summary>
    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Select Case nArrayIndex
                Case 0
                    ArrayName = "Target"
                Case 1
                    ArrayName = "Eights"
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
    End Property
    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
        Select Case nArrayIndex
            Case 0
                ArrayType = enumCalculationArrayType.CalcArray_Single
            Case 1
                ArrayType = enumCalculationArrayType.CalcArray_Single
            Case Else
                Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
        End Select
    End Function

    ''' <summary>
    ''' Both arrays share one length, so the index is ignored; the value is 0 until Calculate
    ''' allocates the arrays.
    ''' </summary>
    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            ArrayNumRec = mnNumRec
        End Get
    End Property

    ''' <summary>
    ''' This calculation produces no integer arrays.
    ''' </summary>
    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Err.Raise(E_NOTIMPL)
    End Function
    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        Err.Raise(E_NOTIMPL)
    End Sub
    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Integer)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    ''' <summary>
    ''' Trend line, point-and-figure and pivot queries belong to other calculation types and are not
    ''' served here.
    ''' </summary>
    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
        Err.Raise(E_NOTIMPL)
    End Function
    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
        Err.Raise(E_NOTIMPL)
    End Sub
    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
        Get
            Err.Raise(E_NOTIMPL)
        End Get
    End Property

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData As Single()())
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Err.Raise(E_NOTIMPL)
    End Function

    ''' <summary>
    ''' Hands out whatever CopyArray returns for the selected result array.
    ''' </summary>
    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Select Case nArrayIndex
            Case 0
                ArraySingleData = CopyArray(mafTarget)
            Case 1
                ArraySingleData = CopyArray(mafEights)
            Case Else
                Err.Raise(E_NOTIMPL)
        End Select
    End Function
    ''' <summary>
    ''' Stores the caller's array reference as the result array; its length is not checked against
    ''' mnNumRec.
    ''' </summary>
    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData As Single())
        Select Case nArrayIndex
            Case 0
                mafTarget = afData
            Case 1
                mafEights = afData
            Case Else
                Err.Raise(E_NOTIMPL)
        End Select
    End Sub
    ''' <summary>
    ''' Indexes the arrays directly, so an lRec outside 0 to mnNumRec - 1 throws, and both arrays
    ''' are Nothing before Calculate or after Dispose.
    ''' </summary>
    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Select Case nArrayIndex
                Case 0
                    SingleData = mafTarget(lRec)
                Case 1
                    SingleData = mafEights(lRec)
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
        Set(ByVal fValue As Single)
            Select Case nArrayIndex
                Case 0
                    mafTarget(lRec) = fValue
                Case 1
                    mafEights(lRec) = fValue
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds both arrays from bar n to the end on every call. Per bar, a True result from
    ''' WildersPivotData either recomputes the target or copies the previous bar, depending on
    ''' bOutOfData.
    ''' </summary>
    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal lStartRec As Integer)

        Dim oIndicator As New CIndicatorLib

        '    Default value of mnPivotCount is -1, so if it's still
        '   -1 then the user hasn't set it yet.  In general a
        '   value of -1 can be used to indicate a parameter
        '   hasn't been defined: that means any set of parameters
        '   is valid until actually used for something.

        If mnPivotCount < 0 Then Exit Sub

        '   Easier to deal with cycles.

        '   We need the size of the returned pivot arrays.

        Dim nOSCArraySize As Integer

        ' Sizes the pivot arrays requested from Wilders_Pivot; with 10 pivots this is 20 for
        ' first-cycle mode and 10 for all cycles.
        If mbAllCycles = False Then
            nOSCArraySize = 2 * mnPivotCount
        Else
            nOSCArraySize = mnPivotCount
        End If

        '   Get a handle to the Wilders_Pivot calculation
        Dim oWPC As CCalculationsBase = oDP.GetDPCalculation(enuDPCalculationType.CalcType_Wilders_Pivot, enuTerm.NotDefined_Term, _
                                                    New Single() {mnATRPeriods, nOSCArraySize, mfPivotSense})
        ' A pivot calculation whose record count differs from the provider's is recalculated from
        ' record 0 before its data is read.
        If oWPC.ArrayNumRec(0) <> oDP.NumRec Then
            oWPC.Calculate(oDP, 0)
        End If

        ' If the pivot calculation still does not cover every record, return and leave any
        ' previous results untouched.
        If oWPC.ArrayNumRec(0) <> oDP.NumRec Then
            Exit Sub
        End If

        '   Make sure there's plenty of data

        Dim n As Integer = 2 * mnATRPeriods + 1

        ' Requires at least 2 * ATR periods + 2 records. With 14 periods n is 29, so 29 records
        ' exits (29 > 28) while 30 records proceeds.
        If n > oDP.NumRec - 1 Then
            Exit Sub
        End If

        '   Initialize local consts

        mnNumRec = oDP.NumRec

        ' ReDim without Preserve zero-fills, so bars below n read 0 and the first copy at bar n
        ' takes that 0.
        ReDim mafTarget(mnNumRec - 1)
        ReDim mafEights(mnNumRec - 1)

        '   Local variables.  

        Dim nPivotType As Integer
        Dim fNewPivot As Single
        Dim nNewPivotBar As Integer
        ' These four pivot arrays are filled ByRef by WildersPivotData for each bar and indexed by
        ' cycle, up to nOSCArraySize - 1.
        Dim anLowBarCycle() As Integer
        Dim afLowPivotCycle() As Single
        Dim anHighBarCycle() As Integer
        Dim afHighPivotCycle() As Single
        ' Filled by the indicator library calls below and read only at index i.
        Dim afHighestHigh() As Single
        Dim afLowestLow() As Single
        Dim bSignalOK As Boolean
        Dim fDIOff As Single
        Dim nSignOffsetNum As Integer
        Dim fTargetAverage As Single
        Dim n2 As Integer
        Dim nCycleIndex As Integer
        Dim i As Integer
        ' Keeps its value across bars and starts False, so the first True result copies the
        ' previous bar and sets it. Consecutive True results then alternate between recomputing
        ' and copying; a False result writes nothing and keeps the flag as it is.
        Dim bOutOfData As Boolean
        Dim bCalculatingForDisplay As Boolean
        Dim bLastSetFirstHalfCycle As Boolean
        ' Keeps its value across bars, so a bar where no cycle sets it reuses the previous
        ' reference price.
        Dim fThisTarget As Single

        For i = n To mnNumRec - 1

            bCalculatingForDisplay = False
            fDIOff = 0.0
            nSignOffsetNum = 0

            '   Get the pivots and loop through the data
            '   looking for the highest/lowest price following
            '   the previous pivots, up to the next pivot

            If oWPC.WildersPivotData(i, nPivotType, fNewPivot, nNewPivotBar, _
                                     anLowBarCycle, afLowPivotCycle, _
                                     anHighBarCycle, afHighPivotCycle, bSignalOK) Then
                ' Reached only after an earlier bar took the copy branch.
                If bOutOfData = True Then

                    '   We've passed a change of pivot.

                    If mbAllCycles = False Then
                        ' In first-cycle mode, cycle 0 is processed at once only when the pivot
                        ' type matches the side: -1 for short, 1 for long.
                        If mbShortTarget = True Then
                            If nPivotType = -1 Then
                                bCalculatingForDisplay = True
                            End If
                        Else
                            If nPivotType = 1 Then
                                bCalculatingForDisplay = True
                            End If
                        End If
                    End If

                    '   Loop through all cycles just once.

                    For nCycleIndex = 0 To nOSCArraySize - 1
                        ' A zero high or low pivot marks the end of the available cycles and ends
                        ' the loop.
                        If afHighPivotCycle(nCycleIndex) <> 0.0 AndAlso afLowPivotCycle(nCycleIndex) <> 0.0 Then

                            If mbAllCycles = True OrElse bCalculatingForDisplay = True Then

                                If nCycleIndex = 0 Then

                                    ' TIIf picks the test by side: for short, the pivot type is
                                    ' not -1; for long, it is not 1.
                                    If TIIf(mbShortTarget = True, nPivotType <> -1, nPivotType <> 1) Then
                                        '   New trend is opposite to the
                                        '   trend of interest, so we use the extreme
                                        '   price since the pivot.

                                        If mbShortTarget = True Then
                                            '   Must be a highest high now

                                            oIndicator.indHighestHigh(anLowBarCycle(nCycleIndex), _
                                                                      i - anLowBarCycle(nCycleIndex) + 1, _
                                                                      oDP.ArrHigh(), _
                                                                      i - anLowBarCycle(nCycleIndex), _
                                                                      afHighestHigh)

                                            ' The highest high read at bar i, taken from the span
                                            ' that starts at the cycle's low-pivot bar, becomes
                                            ' the reference price; the swing counted is its
                                            ' distance from that low pivot.
                                            fThisTarget = afHighestHigh(i)
                                            fDIOff = fDIOff + Math.Abs(afLowPivotCycle(nCycleIndex) - fThisTarget)

                                        Else
                                            oIndicator.indLowestLow(anHighBarCycle(nCycleIndex), _
                                                                    i - anHighBarCycle(nCycleIndex) + 1, _
                                                                    oDP.ArrLow(), _
                                                                    i - anHighBarCycle(nCycleIndex), _
                                                                    afLowestLow)

                                            ' Mirror of the short case: the lowest low since the
                                            ' high-pivot bar becomes the reference, and the swing
                                            ' is measured from the high pivot.
                                            fThisTarget = afLowestLow(i)
                                            fDIOff = fDIOff + Math.Abs(fThisTarget - afHighPivotCycle(nCycleIndex))

                                        End If
                                    Else
                                        '   New trend is the same as the
                                        '   trend of interest, carry on the old swing

                                        fThisTarget = TIIf(mbShortTarget = True, _
                                                           afHighPivotCycle(nCycleIndex), _
                                                           afLowPivotCycle(nCycleIndex))
                                        ' The reference is the cycle's high pivot for short or its
                                        ' low pivot for long, and the swing counted is that
                                        ' cycle's high-to-low distance.
                                        fDIOff = fDIOff + Math.Abs(afLowPivotCycle(nCycleIndex) - afHighPivotCycle(nCycleIndex))

                                    End If

                                    '   Record which pivot of the first cycle came last
                                    nSignOffsetNum = nSignOffsetNum + 1
                                    ' True when the high pivot came after the low in cycle 0; this
                                    ' chooses how later cycles pair their pivots.
                                    bLastSetFirstHalfCycle = (anHighBarCycle(nCycleIndex) > anLowBarCycle(nCycleIndex))
                                Else
                                    '   Accumulate the swings of the later cycles,
                                    '   then average.
                                    If mbAllCycles = True Then
                                        ' Each later cycle adds up to two swings: the previous
                                        ' cycle's own high-low distance, then its link to this
                                        ' cycle's opposite pivot. For example, a count of 1 after
                                        ' cycle 0 becomes 3 after cycle 1.
                                        If bLastSetFirstHalfCycle Then
                                            fDIOff = fDIOff + Math.Abs(afHighPivotCycle(nCycleIndex - 1) - _
                                                                       afLowPivotCycle(nCycleIndex - 1))
                                            nSignOffsetNum = nSignOffsetNum + 1
                                            ' Reaching the array size after the first swing stops
                                            ' the loop before the second swing is added.
                                            If nSignOffsetNum = nOSCArraySize Then
                                                '   This one counts, but is OOD
                                                Exit For
                                            End If
                                            fDIOff = fDIOff + Math.Abs(afLowPivotCycle(nCycleIndex - 1) - _
                                                                       afHighPivotCycle(nCycleIndex))
                                            nSignOffsetNum = nSignOffsetNum + 1
                                        Else
                                            fDIOff = fDIOff + Math.Abs(afLowPivotCycle(nCycleIndex - 1) - _
                                                                       afHighPivotCycle(nCycleIndex - 1))
                                            nSignOffsetNum = nSignOffsetNum + 1
                                            ' Same early stop as the other pairing, applied after
                                            ' this pairing's first swing.
                                            If nSignOffsetNum = nOSCArraySize Then
                                                '   This one counts, but is OOD
                                                Exit For
                                            End If
                                            fDIOff = fDIOff + Math.Abs(afHighPivotCycle(nCycleIndex - 1) - _
                                                                       afLowPivotCycle(nCycleIndex))
                                            nSignOffsetNum = nSignOffsetNum + 1
                                        End If
                                    Else
                                        ' First-cycle mode counts one swing per processed cycle:
                                        ' that cycle's own high-low distance.
                                        fDIOff = fDIOff + Math.Abs(afLowPivotCycle(nCycleIndex) - afHighPivotCycle(nCycleIndex))
                                        nSignOffsetNum = nSignOffsetNum + 1
                                    End If
                                End If

                                bCalculatingForDisplay = False

                                ' Stops once the swing count reaches the array size; with all
                                ' cycles and size 10 that means ten swings.
                                If nSignOffsetNum = nOSCArraySize Then
                                    Exit For
                                End If
                            Else
                                bCalculatingForDisplay = True
                            End If
                        Else
                            '   We have gone out of data.
                            Exit For
                        End If
                    Next

                    '   Average the swings accumulated across the cycles.

                    If nSignOffsetNum > 0 Then
                        ' With no swings counted, fTargetAverage keeps the previous bar's value,
                        ' which starts at 0.
                        fTargetAverage = fDIOff / nSignOffsetNum
                    End If

                    '   The target is shifted a percentage of the average
                    '   swing above/below, depending on whether or not
                    '   we're a long or short trader.

                    If mbShortTarget = True Then
                        ' Short example: reference 100, 50 percent and average 4 give a target of
                        ' 98 and eights of (98 - 100) / 8 = -0.25.
                        mafTarget(i) = fThisTarget - mfTargetPercent * fTargetAverage / 100
                        mafEights(i) = (mafTarget(i) - fThisTarget) / 8
                    Else
                        ' Long example: reference 100, 50 percent and average 4 give a target of
                        ' 102 and eights of (100 - 102) / 8 = -0.25.
                        mafTarget(i) = fThisTarget + mfTargetPercent * fTargetAverage / 100
                        mafEights(i) = (fThisTarget - mafTarget(i)) / 8
                    End If

                    ' Clearing the flag makes the next True bar take the copy branch.
                    bOutOfData = False

                Else

                    '   Just extend the targets horizontally

                    mafTarget(i) = mafTarget(i - 1)
                    ' i - 1 is always a valid index here, because i starts at n, which is at least
                    ' 1 for nonnegative ATR periods.
                    mafEights(i) = mafEights(i - 1)

                    ' Setting the flag lets the next bar with a True pivot result recompute the
                    ' target.
                    If bOutOfData = False Then
                        bOutOfData = True
                    End If

                End If
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Copies Term and all six parameters through ParameterValue, so booleans pass through CSng and
    ''' back. Results are not copied, so the clone must run Calculate before its arrays can be read.
    ''' </summary>
    Public Overrides Function Clone() As CCalculationsBase
        Dim oCalc As CCalculationsBase = New CCalc_DynamicTarget

        '   Set parameters

        oCalc.Term = Me.mnTerm
        oCalc.ParameterValue(0) = Me.ParameterValue(0)
        oCalc.ParameterValue(1) = Me.ParameterValue(1)
        oCalc.ParameterValue(2) = Me.ParameterValue(2)
        oCalc.ParameterValue(3) = Me.ParameterValue(3)
        oCalc.ParameterValue(4) = Me.ParameterValue(4)
        oCalc.ParameterValue(5) = Me.ParameterValue(5)

        Clone = oCalc

    End Function

    ''' <summary>
    ''' A fixed order value, the same for every parameter set.
    ''' </summary>
    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            '   This should be calculated after the ATR.
            '   Standard calculations come first, all fake ATRs
            '   have a higher calc order, then special calculations
            '   like this one where one calculation uses the output
            '   of another.
            UpdateOrder = 10
        End Get
    End Property

    ''' <summary>
    ''' Date, string, boolean and double accessors are not used by this calculation and raise
    ''' E_NOTIMPL.
    ''' </summary>
    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal dDate As Date)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property
    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        Err.Raise(E_NOTIMPL)
    End Sub
    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Err.Raise(E_NOTIMPL)
    End Function

    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As String)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Date)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Double)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property
#End Region

End Class
