' Builds a point-and-figure chart from a bar series and keeps it as column and box arrays that
' callers collect through PointAndFigureData. Calculate feeds the data to CalculatePNF, which
' picks the high/low, close or typical price arrays and walks the bars. Each bar either extends
' the current column or, after a large enough opposite move, starts a reversed column. Box prices
' grow with the square of the box number, and the shared GetBox* functions map between prices and
' box numbers. A later call with a nonzero start record can resume from the stored boxes instead
' of rebuilding.
Option Strict On

Imports CallaRo

<ComClass("F11ADEEE-F04D-49AC-BF19-6F50C2FB5E46", "161ED709-B905-437B-AAA4-D6626F65B235")>
Public NotInheritable Class CCalc_PointAndFigure
    Inherits CCalculationsBase : Implements IDisposable

    ''' <summary>
    ''' The value 1 is shared with mnHIGH, and enuMin aliases it, so CalculatePNF's enuMin case is
    ''' the high/low case.
    ''' </summary>
    Public Enum enuPriceType As Integer
        enuHighLow = mnHIGH
        enuClose = 2
        enuTypical = 3
        enuMin = enuHighLow
        enuMax = enuTypical
    End Enum

    ''' <summary>
    ''' The member order gives the parameter indexes 0 to 3, and enuNumParameters (4) is the count
    ''' that NumParameters and Clone rely on.
    ''' </summary>
    Public Enum enuPNFParam As Integer
        enuPriceType
        enuBoxMultiplier
        enuReversal
        enuNumBarsToRun
        enuNumParameters
    End Enum

    ''' <summary>
    ''' These index the two arrays in mafData. A direction value is also used directly as an index
    ''' into mafData and into a column's anBox.
    ''' </summary>
    Private Const mnHIGH As Integer = 1
    Private Const mnLOW As Integer = 0
    Private Const mnPRECISION As Integer = 2
    ''' <summary>
    ''' The constant factor in GetBoxByNumber, where box price = A × box² × multiplier.
    ''' </summary>
    Private Const A As Single = 0.007F
    ''' <summary>
    ''' Caps both the box count in CalculatePNF and the box number reached while scanning in
    ''' ScanForNextBox.
    ''' </summary>
    Private Const MAX_BOXES As Integer = 100000
    Private mnPriceType As enuPriceType
    Private mfBoxMultiplier As Single
    Private mnReversal As Integer
    Private mnNumBarsToRun As Integer

    ''' <summary>
    ''' These are grown in chunks by AllocColumns and AllocBoxes and trimmed to the used counts at
    ''' the end of CalculatePNF. Box records are kept in chart order, and each column points into
    ''' them by first and last index.
    ''' </summary>
    Private matColumns() As CPNFColumn
    Private mnNumColumns As Integer
    Private matBoxes() As CPNFBox
    Private mnNumBoxes As Integer
    ''' <summary>
    ''' Element 0 holds the low-side prices and element 1 the high-side prices. For close and
    ''' typical both elements refer to the same array.
    ''' </summary>
    Private mafData(1)() As Single


    ''' <summary>
    ''' These starting values match ParameterValueDefault. A bar count of -1 means that all bars are
    ''' processed.
    ''' </summary>
    Public Sub New()
        matColumns = New CPNFColumn() {}
        matBoxes = New CPNFBox() {}
        mnPriceType = enuPriceType.enuClose
        mfBoxMultiplier = 1
        mnReversal = 3
        mnNumBarsToRun = -1
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Name = "Point & Figure"
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueID As String
        Get
            UniqueID = String.Format("{0} ({1},{2},{3}", Name, CInt(mnPriceType), mfBoxMultiplier, mnReversal)
        End Get
    End Property

    Public Overrides ReadOnly Property NumParameters As Short
        Get
            NumParameters = CShort(enuPNFParam.enuNumParameters)
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterName(nIndex As Integer) As String
        Get
            Select Case nIndex
                Case enuPNFParam.enuPriceType
                    ParameterName = "Price Type: High-Low, Close, Typical"
                Case enuPNFParam.enuBoxMultiplier
                    ParameterName = "Box Size Multiplier"
                Case enuPNFParam.enuReversal
                    ParameterName = "Reversal amount (boxes)"
                Case enuPNFParam.enuNumBarsToRun
                    ParameterName = "Number of Bars to Run"
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Values travel as Single. The setter narrows them with CType/CInt, which rounds, so a
    ''' reversal of 2.6 is stored as 3.
    ''' </summary>
    Public Overrides Property ParameterValue(nIndex As Integer) As Single
        Get
            Select Case nIndex
                Case enuPNFParam.enuPriceType
                    Return mnPriceType
                Case enuPNFParam.enuBoxMultiplier
                    Return mfBoxMultiplier
                Case enuPNFParam.enuReversal
                    Return mnReversal
                Case enuPNFParam.enuNumBarsToRun
                    Return mnNumBarsToRun
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
        Set(fValue As Single)
            Select Case nIndex
                Case enuPNFParam.enuPriceType
                    mnPriceType = CType(fValue, enuPriceType)
                Case enuPNFParam.enuBoxMultiplier
                    mfBoxMultiplier = fValue
                Case enuPNFParam.enuReversal
                    mnReversal = CInt(fValue)
                Case enuPNFParam.enuNumBarsToRun
                    mnNumBarsToRun = CInt(fValue)
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select

        End Set
    End Property

    ''' <summary>
    ''' Keep these in step with the constructor's initial values.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterValueDefault(nIndex As Integer) As Single
        Get
            Select Case nIndex
                Case enuPNFParam.enuPriceType
                    Return enuPriceType.enuClose
                Case enuPNFParam.enuBoxMultiplier
                    Return 1
                Case enuPNFParam.enuReversal
                    Return 3
                Case enuPNFParam.enuNumBarsToRun
                    Return -1
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Hands out the stored arrays by reference. They can be longer than the counts only before a
    ''' calculation has trimmed them. A later ReDim Preserve replaces the arrays, so references a
    ''' caller already holds do not follow later results.
    ''' </summary>
    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        atColumns = matColumns
        nNumColumns = mnNumColumns
        atBoxes = matBoxes
        nNumBoxes = mnNumBoxes
        afData = mafData
    End Sub

    Public Overrides Function WildersPivotData(nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Err.Raise(E_NOTIMPL)
    End Function

    ''' <summary>
    ''' Only array 0 exists, which matches NumArrays = 1. Any other index throws.
    ''' </summary>
    Public Overrides Function ArrayType(nArrayIndex As Integer) As enumCalculationArrayType
        Select Case nArrayIndex
            Case 0
                ArrayType = enumCalculationArrayType.enuSingle
            Case Else
                Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
        End Select
    End Function

    ''' <summary>
    ''' Always processes up to the provider's last record. The Boolean result of CalculatePNF is
    ''' dropped here.
    ''' </summary>
    Public Overrides Sub Calculate(oDP As COTDPBase, nStartRec As Integer)
        CalculatePNF(nStartRec, oDP.NumRec, oDP, New CIndicatorLib)
    End Sub

    ''' <summary>
    ''' Builds a fresh instance and copies every numeric parameter through ParameterValue. The
    ''' computed columns and boxes are not carried over.
    ''' </summary>
    Public Overrides Function Clone() As CCalculationsBase
        Dim nI As Integer

        Clone = New CCalc_PointAndFigure

        For nI = 0 To Clone.NumParameters - 1
            Clone.ParameterValue(nI) = ParameterValue(nI)
        Next
    End Function

    Public Overrides ReadOnly Property UpdateOrder As Integer
        Get
            UpdateOrder = 6
        End Get
    End Property

    Public Overrides Property DateData(nArrayIndex As Short, lRec As Integer) As Date
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal dDate As Date)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Sub SetArrayDateData(nArrayIndex As Short, ByRef adData() As Date)
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Function ArrayDateData(nArrayIndex As Integer) As Date()
        Err.Raise(E_NOTIMPL)
        Return Nothing
    End Function

    Public Overrides Property Term As enuTerm
        Get
        End Get
        Set(Value As enuTerm)
        End Set
    End Property

    Public Overrides ReadOnly Property NumArrays As Short
        Get
            NumArrays = 1
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayName(nArrayIndex As Short) As String
        Get
            Select Case nArrayIndex
                Case 0
                    ArrayName = "P&F Data"
                Case Else
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayName()")
            End Select
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayNumRec(nArrayIndex As Short) As Integer
        Get
            Err.Raise(E_NOTIMPL)
        End Get
    End Property

    Public Overrides Function ArraySingleData(nArrayIndex As Integer) As Single()
        Err.Raise(E_NOTIMPL)
        Return Nothing
    End Function

    Public Overrides Sub SetArraySingleData(nArrayIndex As Short, ByRef afData() As Single)
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Property SingleData(nArrayIndex As Short, lRec As Integer) As Single
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Single)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Function ArrayIntegerData(nArrayIndex As Integer) As Integer()
        Err.Raise(E_NOTIMPL)
        Return Nothing
    End Function

    Public Overrides Sub SetArrayIntegerData(nArrayIndex As Short, ByRef anData() As Integer)
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Property IntegerData(nArrayIndex As Short, lRec As Integer) As Integer
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal fData As Integer)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Function TrendLineData(bUpper As Boolean, lTrendLineRec As Integer) As tTrendLine
        Err.Raise(E_NOTIMPL)
    End Function

    Public Overrides Sub SetTrendLineData(bUpper As Boolean, lTrendLineRec As Integer, ByRef nData As tTrendLine)
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides ReadOnly Property TrendLineDataByRecord(bUpper As Boolean, lRec As Integer) As tTrendLine
        Get
            Err.Raise(E_NOTIMPL)
        End Get
    End Property


    Public Overrides Property StringValue(nParam As Integer) As String
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(value As String)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property BooleanValue(nParam As Integer) As Boolean
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(value As Boolean)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overrides Property DateValue(nParam As Integer) As Date
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(value As Date)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property


    Public Overrides Property DoubleValue(nParam As Integer) As Double
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(value As Double)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    ''' <summary>
    ''' Gives the positive root x = √(−a·c)/a of a·x² + c = 0. With a &gt; 0 and c ≤ 0 the root is
    ''' real. If a is zero the result is not a number.
    ''' </summary>
    Private Shared Function QuadraticFormula(fA As Single, fC As Single) As Single
        QuadraticFormula = CSng(System.Math.Sqrt(-fA * fC) / fA)
    End Function

    ''' <summary>
    ''' Returns False when there are too few bars, when the typical price cannot be computed, when a
    ''' resume point cannot be found, or when the box limit is hit. In the limit case all results
    ''' are cleared. Otherwise matColumns, matBoxes and their counts describe the chart through bar
    ''' nNumRec − 1.
    ''' </summary>
    Private Function CalculatePNF(nStartRec As Integer, ByVal nNumRec As Integer, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As Boolean
        Dim nCurColumn As Integer
        Dim nBox As Integer
        Dim nCurBox As Integer
        Dim nDataRec As Integer
        Dim fBoxMultiplier As Single = ResizeMultiplier(mfBoxMultiplier, oDP)
        Dim enuCurDirection As enuDirection
        Dim enuReverseDirection As enuDirection
        Dim fBoxStep As Single
        Dim fPrice As Single
        Dim nBoxIndex As Integer
        Dim nCurBoxColIndex As Integer
        Dim nNextBoxIndex As Integer
        Dim nNewBox As Integer
        Dim afTypical As Single()

        ' Resuming is decided from the start record as passed in, before any bars-to-run
        ' adjustment. It needs boxes left from an earlier run.
        Dim bResume As Boolean = nStartRec > 0 And mnNumBoxes > 0
        ' This limits work to the most recent bars. For example, with 1000 records, a start of 0
        ' and 200 bars to run, processing starts at record 800.
        If mnNumBarsToRun > 0 AndAlso (nNumRec - nStartRec) > mnNumBarsToRun Then
            nStartRec = nNumRec - mnNumBarsToRun
        End If
        ' At least two bars are required, because the first column's direction compares the close
        ' at nStartRec with the close at nStartRec + 1.
        If oDP.NumRec - nStartRec < 2 Then
            Return False
        End If

        'Calculate which datum is going to determine the columns
        Select Case mnPriceType
            Case enuPriceType.enuClose
                mafData(mnHIGH) = oDP.ArrClose
                mafData(mnLOW) = oDP.ArrClose
            Case enuPriceType.enuTypical
                ' The typical-price array is built by the indicator library for the requested
                ' range and then used for both sides.
                If Not oIndicatorLib.indTypicalPrice(nStartRec, nNumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, afTypical) Then
                    Return False
                End If
                mafData(mnHIGH) = afTypical
                mafData(mnLOW) = mafData(mnHIGH)
            ' High/low mode scans up moves against highs and down moves against lows.
            Case enuPriceType.enuMin
                mafData(mnHIGH) = oDP.ArrHigh
                mafData(mnLOW) = oDP.ArrLow
        End Select

        If bResume Then
            ' Calculate into empty box by initializing with previous box
            nNextBoxIndex = DataIndexToBoxIndex(nStartRec, -1, mnNumBoxes - 1)
            ' The search goes backwards from the last box for the box whose bar range covers
            ' nStartRec. If no box covers it, the chart cannot be resumed.
            If nNextBoxIndex < 0 Then
                Return False
            End If
            ' Direction, column, box number and in-column position are restored from the found
            ' box. Writing then continues at the next slot, so boxes stored after it are
            ' overwritten or dropped when mnNumBoxes is reset at the end.
            With matBoxes(nNextBoxIndex)
                enuCurDirection = .nDirection
                nCurColumn = .nColumn
                nCurBox = .nBox
                nCurBoxColIndex = .nBoxColIndex + 1
                fPrice = .fBoxPrice
            End With
            nNextBoxIndex += 1
        Else
            ' Calculate from first bar in data
            'Calculate direction for first column and create first box
            fPrice = GetBoxByPrice(fBoxMultiplier, mafData(mnHIGH)(nStartRec), nNewBox)
            ' A rising close on the second bar makes the first column go up, and an equal or
            ' falling close makes it go down.
            enuCurDirection = DirectCast(IIf((oDP.Close(nStartRec) < oDP.Close(nStartRec + 1)), enuDirection.enuUp, enuDirection.enuDown), enuDirection)

            'Start first column/box
            Call AllocColumns(1)
            ' Both ends of the first column start on the single starting box. nNextBoxIndex is
            ' still 0 here, so the column's first box index is 0.
            matColumns(0).nDirection = enuCurDirection
            matColumns(0).anBox(0) = nNewBox
            matColumns(0).anBox(1) = nNewBox
            matColumns(0).anBox(enuCurDirection) = nNewBox
            matColumns(0).nPriceIndex = 0
            nCurBox = nNewBox
            matColumns(0).nFirstBoxIndex = nNextBoxIndex
            nNextBoxIndex += 1
            nCurColumn = 0

            ' Box 0 is recorded at position 1 in its column, so the next box in this column gets
            ' position 2.
            Call AllocBoxes(1)
            matBoxes(0).nBox = nNewBox
            matBoxes(0).nColumn = 0
            matBoxes(0).nDirection = enuCurDirection
            matBoxes(0).nPriceIndex = nStartRec
            matBoxes(0).nBoxColIndex = 1
            matBoxes(0).fBoxPrice = fPrice

            nCurBoxColIndex = 2
        End If

        ' Each bar first tries to extend the current column. Only when that finds no new box does
        ' it test for a reversal.
        For nDataRec = nStartRec + 1 To nNumRec - 1
            enuCurDirection = matColumns(nCurColumn).nDirection
            enuReverseDirection = ReverseDirection(enuCurDirection)

            ' The step is +1 or −1 box number and is used both to step the box loop and to offset
            ' the reversal column's start.
            fBoxStep = DirectCast(IIf(enuCurDirection = enuDirection.enuUp, 1.0F, -1.0F), Single)

            ' If the number of stored boxes grows past MAX_BOXES, all results are discarded rather
            ' than leaving a partial chart.
            If Math.Abs(nNextBoxIndex) > MAX_BOXES Then
                ReDim matColumns(-1)
                ReDim matBoxes(-1)
                mnNumColumns = 0
                mnNumBoxes = 0
                Return False
            End If

            ' Up columns test the high-side data and down columns test the low-side data, since
            ' the direction value picks the mafData element.
            nNewBox = ScanForNextBox(enuCurDirection, nCurBox, fBoxMultiplier, mafData(enuCurDirection)(nDataRec))

            ' One box record is appended for every box number crossed, starting just past the last
            ' stored box. A bar that jumps three boxes adds three records, all stamped with this
            ' bar.
            If nNewBox <> nCurBox Then
                'Continue current column
                nCurBox = nNewBox
                matColumns(nCurColumn).anBox(enuCurDirection) = nNewBox

                For nBox = matBoxes(nNextBoxIndex - 1).nBox + CInt(fBoxStep) To nNewBox Step CInt(fBoxStep)
                    Call AllocBoxes(nNextBoxIndex + 1)

                    fPrice = GetNextBox(enuCurDirection, fBoxMultiplier, nBox - CInt(fBoxStep), nBoxIndex)
                    With matBoxes(nNextBoxIndex)
                        .fBoxPrice = fPrice
                        .nBox = nBox
                        .nColumn = nCurColumn
                        .nDirection = enuCurDirection
                        .nPriceIndex = nDataRec
                        .nBoxColIndex = nCurBoxColIndex
                    End With
                    ' The previous box ends at this bar. It is flagged empty when it was created
                    ' on this same bar, so of several boxes filled by one bar only the last stays
                    ' non-empty.
                    matBoxes(nNextBoxIndex - 1).nPriceIndexNextBox = nDataRec
                    matBoxes(nNextBoxIndex - 1).bIsEmpty = (matBoxes(nNextBoxIndex - 1).nPriceIndex = nDataRec)
                    nCurBoxColIndex += 1
                    nNextBoxIndex += 1
                Next
            Else
                ' The reversal test scans the opposite side's data from the current extreme box.
                ' For example, with reversal 3 and an up column topped at box 10, a low that
                ' reaches box 7 starts a down column.
                nNewBox = ScanForNextBox(enuReverseDirection, nCurBox, fBoxMultiplier, mafData(enuReverseDirection)(nDataRec))
                If Math.Abs(nNewBox - nCurBox) >= mnReversal Then
                    'Change direction
                    Dim nLastColumn As Integer
                    nLastColumn = nCurColumn
                    nCurColumn += 1
                    Call AllocColumns(nCurColumn + 1)
                    enuCurDirection = enuReverseDirection
                    enuReverseDirection = ReverseDirection(enuCurDirection)
                    fBoxStep = DirectCast(IIf(enuCurDirection = enuDirection.enuUp, 1.0F, -1.0F), Single)

                    matColumns(nCurColumn).nFirstBoxIndex = nNextBoxIndex
                    ' The finished column's size counts both ends inclusively: ends 7 and 10 give
                    ' 4 boxes.
                    matColumns(nLastColumn).nNumBoxes = matColumns(nLastColumn).anBox(1) - matColumns(nLastColumn).anBox(0) + 1
                    matColumns(nCurColumn).nDirection = enuCurDirection
                    nCurBox = nNewBox
                    matColumns(nCurColumn).anBox(enuCurDirection) = nNewBox
                    ' The new column's far end starts one box back from the old column's extreme.
                    ' In the example above, the down column runs from 9 to 7.
                    matColumns(nCurColumn).anBox(enuReverseDirection) = matColumns(nLastColumn).anBox(enuReverseDirection) + CInt(fBoxStep)
                    matColumns(nCurColumn).nPriceIndex = nDataRec
                    matColumns(nLastColumn).nLastBoxIndex = nNextBoxIndex - 1
                    matColumns(nLastColumn).nPriceIndexNextCol = nDataRec
                    nCurBoxColIndex = 1

                    ' Boxes are appended from one step past the last stored box, which is the old
                    ' column's extreme, down to nNewBox. The new column's first box therefore
                    ' lines up with the anBox end set above.
                    For nBox = matBoxes(nNextBoxIndex - 1).nBox + CInt(fBoxStep) To nNewBox Step CInt(fBoxStep)
                        Call AllocBoxes(nNextBoxIndex + 1)

                        fPrice = GetNextBox(enuCurDirection, fBoxMultiplier, nBox - CInt(fBoxStep), nBoxIndex)
                        With matBoxes(nNextBoxIndex)
                            .fBoxPrice = fPrice
                            .nBox = nBox
                            .nColumn = nCurColumn
                            .nDirection = enuCurDirection
                            .nPriceIndex = nDataRec
                            .nBoxColIndex = nCurBoxColIndex
                        End With
                        matBoxes(nNextBoxIndex - 1).nPriceIndexNextBox = nDataRec
                        matBoxes(nNextBoxIndex - 1).bIsEmpty = (matBoxes(nNextBoxIndex - 1).nPriceIndex = nDataRec)
                        nCurBoxColIndex += 1
                        nNextBoxIndex += 1
                    Next
                End If
            End If
        Next

        ' After the loop nDataRec equals nNumRec, so the last column and last box are closed at
        ' one past the final bar.
        matColumns(nCurColumn).nNumBoxes = matColumns(nCurColumn).anBox(1) - matColumns(nCurColumn).anBox(0) + 1
        matColumns(nCurColumn).nLastBoxIndex = nNextBoxIndex - 1
        matColumns(nCurColumn).nPriceIndexNextCol = nDataRec
        mnNumColumns = nCurColumn + 1
        ' ReDim Preserve with upper bound count − 1 trims the spare capacity left by AllocColumns
        ' and AllocBoxes.
        If matColumns.Length <> mnNumColumns Then
            ReDim Preserve matColumns(mnNumColumns - 1)
        End If
        mnNumBoxes = nNextBoxIndex

        ' Initialize nPriceIndexNextBox, but we can't use it
        matBoxes(nNextBoxIndex - 1).nPriceIndexNextBox = nDataRec
        ' The last box gets nNumRec as its end, so a resume search for the final bar finds it.
        matBoxes(nNextBoxIndex - 1).bIsEmpty = (matBoxes(nNextBoxIndex - 1).nPriceIndex = nDataRec)
        If matBoxes.Length <> mnNumBoxes Then
            ReDim Preserve matBoxes(mnNumBoxes - 1)
        End If
    End Function

    'Scans for the next box in the direction being examined.
    'This method will typically return a box number equal to the 
    '    incoming box number in one of two conditions:
    '    a) with a reversal column when we are below the reversal
    '        amount to create a new column.
    '    b) when calculation runs out of data
    '    It could also with non-traditional data feeds if the high equals
    '    the low, such as during day time trading.
    Private Shared Function ScanForNextBox(ByVal nDir As enuDirection, ByVal nCurBox As Integer, ByVal fBoxMultiplier As Single, ByVal fData As Single) As Integer
        Dim nTempBox As Integer
        Dim nNextBox As Integer
        Dim nSign As Single
        ' nSign flips the comparison, so a down scan stops at the first box priced below the data.
        nSign = CSng(IIf(nDir = enuDirection.enuUp, 1.0F, -1.0F))

        nTempBox = nCurBox
        ' The scan advances while the next box price is still reached by fData, meaning at or
        ' below it going up and at or above it going down. It returns the last box reached, or
        ' nCurBox if even the next box is not reached.
        Do While ((GetNextBox(nDir, fBoxMultiplier, nTempBox, nNextBox) - fData) * nSign <= 0) AndAlso Math.Abs(nTempBox) < MAX_BOXES
            nTempBox = nNextBox
        Loop

        ScanForNextBox = nTempBox
    End Function

    ''' <summary>
    ''' Steps from nStartLookingAtBox by nStepDir until it finds the box whose half-open bar range
    ''' [nPriceIndex, nPriceIndexNextBox) contains nDataRec. If the search leaves the array, the
    ''' result is −1 or mnNumBoxes.
    ''' </summary>
    Private Function DataIndexToBoxIndex(nDataRec As Integer, nStepDir As Integer, nStartLookingAtBox As Integer) As Integer
        DataIndexToBoxIndex = nStartLookingAtBox

        ' A start position outside the stored boxes gives −1 at once.
        If DataIndexToBoxIndex >= mnNumBoxes Or DataIndexToBoxIndex < 0 Then
            Return -1
        End If
        ' If the start position is already past the target in the search direction, the search
        ' restarts from the matching end: the first box for forward searches and the last box for
        ' backward ones.
        If nStepDir >= 0 Then
            If matBoxes(DataIndexToBoxIndex).nPriceIndex > nDataRec Then
                DataIndexToBoxIndex = 0
            End If
        Else
            If matBoxes(DataIndexToBoxIndex).nPriceIndexNextBox < nDataRec Then
                DataIndexToBoxIndex = mnNumBoxes - 1
            End If
        End If

        Do While (0 <= DataIndexToBoxIndex And DataIndexToBoxIndex < mnNumBoxes)
            If (matBoxes(DataIndexToBoxIndex).nPriceIndex <= nDataRec And nDataRec < matBoxes(DataIndexToBoxIndex).nPriceIndexNextBox) Then
                Exit Do
            Else
                DataIndexToBoxIndex += nStepDir
            End If
        Loop
    End Function

    ''' <summary>
    ''' Grows capacity only when needed. Because ReDim takes an upper bound, the array ends up with
    ''' nNewSize + 1 slots. From empty, asking for 1 gives bound 5 and 6 slots.
    ''' </summary>
    Private Sub AllocColumns(ByVal nNumColumns As Integer)
        If matColumns.Length >= nNumColumns Then Exit Sub
        Dim i As Integer
        Dim nOldSize As Integer
        Dim nNewSize As Integer

        nOldSize = matColumns.Length
        nNewSize = matColumns.Length * 2 + 5
        If nNumColumns > nNewSize Then
            nNewSize = nNumColumns * 2 + 5
        End If

        ReDim Preserve matColumns(nNewSize)
        For i = nOldSize To matColumns.Length - 1 Step 1
            matColumns(i) = New CPNFColumn
            ' Each new column gets a two-element anBox holding its two end box numbers.
            ReDim matColumns(i).anBox(1)
        Next
    End Sub

    ''' <summary>
    ''' Uses the same growth rule as AllocColumns. CalculatePNF asks for one more box before each
    ''' write, so growth happens in doubling chunks rather than on every box.
    ''' </summary>
    Private Sub AllocBoxes(ByVal nNumBoxes As Integer)
        If matBoxes.Length >= nNumBoxes Then Exit Sub
        Dim i As Integer
        Dim nOldSize As Integer
        Dim nNewSize As Integer

        nOldSize = matBoxes.Length
        nNewSize = matBoxes.Length * 2 + 5
        If nNumBoxes > nNewSize Then
            nNewSize = nNumBoxes * 2 + 5
        End If

        ReDim Preserve matBoxes(nNewSize)
        For i = nOldSize To matBoxes.Length - 1 Step 1
            matBoxes(i) = New CPNFBox
        Next
    End Sub

    Private Shared Function ReverseDirection(ByVal enuDir As enuDirection) As enuDirection
        If enuDir = enuDirection.enuUp Then
            Return enuDirection.enuDown
        Else
            Return enuDirection.enuUp
        End If
    End Function

    Public Property NumBarsToRun As Integer
        Get
            Return mnNumBarsToRun
        End Get
        Set(value As Integer)
            mnNumBarsToRun = value
        End Set
    End Property

    ''' <summary>
    ''' The new box number is returned through nBox, and its price is the function result.
    ''' </summary>
    Public Shared Function GetNextBox(nDir As enuDirection, fBoxMultiplier As Single, nOldBox As Integer, ByRef nBox As Integer) As Single
        ' Given nOldBox, calculate nBox, the next box.
        If nDir = enuDirection.enuUp Then
            nBox = nOldBox + 1
        Else
            nBox = nOldBox - 1
        End If
        Return GetBoxByNumber(fBoxMultiplier, nBox)
    End Function

    ''' <summary>
    ''' Inverts GetBoxByNumber and rounds up to a whole box. With multiplier 1 and a price of 7: √(7
    ''' / 0.007) ≈ 31.62, so the box is 32 and the returned price is 0.007 × 1024 = 7.168.
    ''' </summary>
    Public Shared Function GetBoxByPrice(fBoxMultiplier As Single, fTargetPrice As Single, ByRef nBox As Integer) As Single
        Dim fVal As Single
        fVal = QuadraticFormula(fBoxMultiplier * A, -Math.Abs(fTargetPrice))
        ' Negative prices give negative box numbers. GetBoxByNumber squares the number, so every
        ' box price is zero or positive.
        nBox = CInt(Math.Ceiling(fVal * Math.Sign(fTargetPrice)))
        Return GetBoxByNumber(fBoxMultiplier, nBox)
    End Function

    ''' <summary>
    ''' Box prices grow quadratically, so box widths widen as prices rise. With multiplier 1, box 10
    ''' is 0.7 and box 11 is 0.847.
    ''' </summary>
    Public Shared Function GetBoxByNumber(fBoxMultiplier As Single, nTargetBox As Integer) As Single
        Return A * nTargetBox * nTargetBox * fBoxMultiplier
    End Function

    ''' <summary>
    ''' For daily data the multiplier is scaled by compression × 2 / 420. For example, a multiplier
    ''' of 1 with compression 1 becomes about 0.00476. Other periodicities leave the multiplier
    ''' unchanged.
    ''' </summary>
    Public Shared Function ResizeMultiplier(fMultiplier As Single, oDP As CNSDPBase) As Single
        Select Case oDP.Periodicity
            Case enuPeriodicity.Daily
                Return fMultiplier * oDP.Compression / 420 * 2
            Case Else
                Return fMultiplier
        End Select
    End Function


#Region "IDisposable Support"

    ''' <summary>
    ''' Only drops the array references. Calling PointAndFigureData afterwards hands back Nothing
    ''' for both arrays.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        matColumns = Nothing
        matBoxes = Nothing
    End Sub

#End Region

End Class
