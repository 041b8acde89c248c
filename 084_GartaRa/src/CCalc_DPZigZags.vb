' Computes zig-zag peaks and valleys from a data provider's high and low arrays and exposes them
' as two integer output arrays. The period count comes from the term default or from parameter 0,
' and the Term setter overwrites it for every term but Bars, so a term must be set before the
' parameter. Calculate reads the highs and lows, stores the record count and passes both arrays to
' indZigZag. ArrayIntegerData and IntegerData then serve the results. The trend-line,
' point-and-figure, Wilder's pivot, single, date, string, boolean and double members all raise
' E_NOTIMPL.
Option Strict On
Option Explicit On

Imports CallaRo
Imports PelviLix

''' <summary>
''' ComClass takes the class GUID and then the interface GUID, which exposes this calculation to COM
''' callers.
''' </summary>
<ComClass("FA75E8AE-E8A1-4D5A-8678-E8576F4E8B98", "D77BDC37-75E4-4E0D-8D07-CFB6F5311965")> _
Public NotInheritable Class CCalc_DPZigZags
    Inherits CCalculationsBase
    Implements IDisposable

    ''' <summary>
    ''' Decides which default period count GetTermDefaultPeriods supplies, both here and as a
    ''' fallback inside Calculate.
    ''' </summary>
    Private mnTerm As enuTerm
    ''' <summary>
    ''' Zig-zag period count passed to indZigZag, and the only value that makes UniqueID differ
    ''' between instances.
    ''' </summary>
    Private mnPeriods As Integer

    ' needed to calculate ATR for mbTempZigZags

    Private mbTempZigZags As Boolean

    ''' <summary>
    ''' Set only by Calculate from oDP.NumRec, and reported for both arrays since ArrayNumRec
    ''' ignores its index.
    ''' </summary>
    Private mnNumRec As Integer
    ''' <summary>
    ''' Handed to indZigZag in Calculate; SetArrayIntegerData and the IntegerData setter can also
    ''' write it.
    ''' </summary>
    Private manZZP() As Integer   ' peaks
    Private manZZV() As Integer   ' valleys

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "PivotPoints"
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueID() As String
        Get
            ' With 7 periods this gives "PivotPoints(7)"; the term is not included, so a Long
            ' instance and a Bars instance set to 16 periods share an id.
            Return Name & "(" & mnPeriods & ")"
        End Get
    End Property

    Public Overrides Property Term() As enuTerm
        Get
            Return mnTerm
        End Get
        Set(ByVal Value As enuTerm)
            ' Setting Long sets mnPeriods to 16, discarding any count set earlier through
            ' ParameterValue; with Bars the earlier count is kept.
            mnTerm = Value
            ' A term in bars (CPivotPoints) has no default: its periods come in the parameter.
            If mnTerm <> enuTerm.Bars Then mnPeriods = GetTermDefaultPeriods(mnTerm)
        End Set
    End Property

    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Return "Number of periods"
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            ' The Integer count widens to Single, and nIndex is ignored here, as it is in
            ' ParameterName.
            Return mnPeriods
        End Get
        Set(ByVal fValue As Single)
            ' Values of 1 or less fall back to the current term's default, but for the Bars term,
            ' which has none and takes the count as given (as the Term setter does). CInt rounds
            ' half to even, so 6.5 becomes 6 and 7.5 becomes 8.
            If fValue <= 1 And mnTerm <> enuTerm.Bars Then
                ' With the Short term, a value of 0.5 gives 3 periods.
                mnPeriods = GetTermDefaultPeriods(mnTerm)
            Else
                mnPeriods = CInt(fValue)
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Select Case nIndex
                Case 0
                    ' Reports Intermediate's 7 whatever the current term is.
                    Return GetTermDefaultPeriods(enuTerm.Intermediate)
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
    End Property

    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Return 2 ' peaks and valleys
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Select Case nArrayIndex
                Case 0
                    Return "Peaks"
                Case 1
                    Return "Valleys"
                Case Else
                    Err.Raise(E_NOTIMPL)
                    Return ""
            End Select
        End Get
    End Property

    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
        Select Case nArrayIndex
            Case 0 ' peaks
                Return enumCalculationArrayType.eOutput
            Case 1 ' valleys
                Return enumCalculationArrayType.eOutput
            Case Else
                ' Unlike the other index switches, which raise E_NOTIMPL through Err.Raise, an
                ' out-of-range index here throws a .NET ArgumentOutOfRangeException.
                Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
        End Select
    End Function

    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            ' The same count serves both arrays, with no check of nArrayIndex.
            Return mnNumRec
        End Get
    End Property

    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Select Case nArrayIndex
            Case 0
                ' Goes through CopyArray, as SetArrayIntegerData does on the way in.
                Return CopyArray(manZZP)
            Case 1
                Return CopyArray(manZZV)
            Case Else
                Err.Raise(E_NOTIMPL)
                Return Nothing
        End Select
    End Function

    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        Select Case nArrayIndex
            Case 0
                manZZP = CopyArray(anData)
            Case 1
                manZZV = CopyArray(anData)
            Case Else
                Err.Raise(E_NOTIMPL)
        End Select
    End Sub

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Select Case nArrayIndex
                Case 0
                    ' Indexes the field directly, so an lRec outside the array throws
                    ' IndexOutOfRangeException, and an array that is Nothing throws
                    ' NullReferenceException.
                    Return manZZP(lRec)
                Case 1
                    Return manZZV(lRec)
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
        Set(ByVal Value As Integer)
            Select Case nArrayIndex
                Case 0
                    ' Writes straight into the stored array, so the value shows up in later
                    ' ArrayIntegerData results.
                    manZZP(lRec) = Value
                Case 1
                    manZZV(lRec) = Value
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Set
    End Property

    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
        Err.Raise(E_NOTIMPL)
        Return Nothing
    End Function

    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
        Get
            Err.Raise(E_NOTIMPL)
            Return Nothing
        End Get
    End Property

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Err.Raise(E_NOTIMPL)
    End Function

    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Err.Raise(E_NOTIMPL)
    End Function

    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Err.Raise(E_NOTIMPL)
        End Get
        Set(ByVal Value As Single)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    ''' <summary>
    ''' Recomputes from record 0 over all oDP.NumRec records and does not read lStartRec.
    ''' </summary>
    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal lStartRec As Integer)
        Dim oCalculations As CIndicatorLib = New CIndicatorLib
        Dim afH() As Single = oDP.ArrHigh
        Dim afL() As Single = oDP.ArrLow
        ' Stored before the computation so that ArrayNumRec matches the data handed to indZigZag.
        mnNumRec = oDP.NumRec
        If mbTempZigZags = True Then
            Dim afATR(mnNumRec - 1) As Single
            For i As Integer = 0 To mnNumRec - 1
                afATR(i) = oDP.ATREx(i, 14)
            Next i
        End If
        ' Catches a count below 1 that ParameterValue let through for Bars. For example, Bars with
        ' 0.4 rounds to 0, and then GetTermDefaultPeriods(Bars) raises "Invalid Term".
        If mnPeriods < 1 Then mnPeriods = GetTermDefaultPeriods(mnTerm)
        ' Starts at 0 with a count of mnNumRec, and passes the high and low arrays and the peak
        ' and valley fields.
        oCalculations.indZigZag(0, mnNumRec, afH, afL, mnPeriods, manZZP, manZZV)
    End Sub

    Public Overrides Function Clone() As CCalculationsBase
        Dim nCalc As CCalculationsBase = New CCalc_DPZigZags
        ' Term is set before the parameter because the Term setter would overwrite a copied count
        ' for any term but Bars. Only these two values carry over, so the clone needs its own
        ' Calculate before its arrays hold anything.
        nCalc.Term = mnTerm
        nCalc.ParameterValue(0) = ParameterValue(0)
        Return nCalc
    End Function

    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Return 5
        End Get
    End Property

    Private Shared Function GetTermDefaultPeriods(ByVal nTerm As enuTerm) As Integer
        ' Long maps to 16 periods, Intermediate to 7 and Short to 3 (as CCalc_DPTrendlines asks for
        ' them). Any other term raises an error that names the term.
        Select Case nTerm
            Case enuTerm.Long
                Return 16
            Case enuTerm.Intermediate
                Return 7
            Case enuTerm.Short
                Return 3
            Case Else
                ' The message appends the numeric value of nTerm, not its name.
                Err.Raise(-2147467263, "CCalc_DPZigZags.GetTermDefaultPeriods", "Invalid Term: " & nTerm)
        End Select
    End Function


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
        Return Nothing
    End Function

    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Err.Raise(E_NOTIMPL)
            Return ""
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

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Drops both arrays; IntegerData then fails on Nothing until SetArrayIntegerData assigns
        ' them again.
        manZZP = Nothing
        manZZV = Nothing
    End Sub

End Class
