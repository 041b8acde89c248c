''' <summary>
''' Computes a simple moving average over one price series taken from a data provider, and exposes
''' it through the base class's generic, index-based calculation interface. The period count and
''' price selector are set as parameters 0 and 1 through ParameterValue. Calculate then reads the
''' chosen series, recomputes from an adjusted start record, and stores the result as the only
''' Single array (index 0) together with its record count. Readers get either a copy of the whole
''' array or single records by index. Clone copies the term and both parameters but not the computed
''' values, so a clone returns Nothing from ArraySingleData until it has been calculated.
''' </summary>
<Microsoft.VisualBasic.ComClass("B3CEBCF3-614F-4C7E-B2E8-E8FC8F9F7920", "35C1885D-ED9B-4370-935A-263A643F03EC")> _
Public NotInheritable Class CCalc_SimpleMovAvg
    Inherits CallaRo.CCalculationsBase
    Implements IDisposable
    ''' <summary>
    ''' Window length, stored as parameter 0 and used both to widen the recalculation start in
    ''' Calculate and as the averaging length.
    ''' </summary>
    Private mnNumPeriods As Short
    Private mnPriceType As CallaRo.enuPrice
    ''' <summary>
    ''' Record count reported by ArrayNumRec; it changes only when the library routine in Calculate
    ''' reports success.
    ''' </summary>
    Private mlNumRec As Integer
    ''' <summary>
    ''' Result array; it stays Nothing until the first Calculate or SetArraySingleData, and Dispose
    ''' sets it back to Nothing.
    ''' </summary>
    Private mafMovAvg() As Single
    Private mnTerm As CallaRo.enuTerm
    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "Simple Moving Average"
        End Get
    End Property
    Public Overrides ReadOnly Property UniqueID() As String
        Get
            ' With 14 periods this yields "Simple Moving Average (14)"; the price type is not part
            ' of it.
            UniqueID = Name & " (" & CStr(mnNumPeriods) & ")"
        End Get
    End Property
    Public Overrides Property Term() As CallaRo.enuTerm
        Get
            Term = mnTerm
        End Get
        Set(ByVal Value As CallaRo.enuTerm)
            mnTerm = Value
        End Set
    End Property
    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            NumParameters = 2
        End Get
    End Property
    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Select Case nIndex
                Case 0 : ParameterName = "Number of Periods"
                Case 1 : ParameterName = "Price Type"
                Case Else
                    Throw New ArgumentOutOfRangeException("nIndex", nIndex, "Invalid argument value to ParameterName()")
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Both parameters travel as Single so the base class can handle every calculation's parameters
    ''' the same way.
    ''' </summary>
    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Select Case nIndex
                Case 0 : ParameterValue = mnNumPeriods
                Case 1 : ParameterValue = mnPriceType
                Case Else
                    Throw New ArgumentOutOfRangeException("nIndex", nIndex, "Invalid argument value to ParameterValue()")
            End Select
        End Get
        Set(ByVal fValue As Single)
            Select Case nIndex
                ' CShort rounds to the nearest even value on a tie, so 14.6 becomes 15 and 14.5
                ' becomes 14; values outside the Short range raise an OverflowException.
                Case 0 : mnNumPeriods = CShort(fValue)
                Case 1 : mnPriceType = CInt(fValue)
                Case Else
                    Throw New ArgumentOutOfRangeException("nIndex", nIndex, "Invalid argument value to ParameterValue()")
            End Select
        End Set
    End Property
    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Select Case nIndex
                Case 0 : ParameterValueDefault = 14
                Case 1 : ParameterValueDefault = 4  'Price Close Default
                Case Else
                    Throw New ArgumentOutOfRangeException("nIndex", nIndex, "Invalid argument value to ParameterValueDefault()")
            End Select
        End Get
    End Property
    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            NumArrays = 1
        End Get
    End Property
    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Select Case nArrayIndex
                Case 0 : ArrayName = "Simple Moving Average"
                Case Else
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Tells callers that array 0 holds Single values, which is why only the Single accessors below
    ''' work.
    ''' </summary>
    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As CallaRo.CCalculationsBase.enumCalculationArrayType
        Select Case nArrayIndex
            Case 0 : ArrayType = enumCalculationArrayType.catSingle
            Case Else
                Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
        End Select
    End Function
    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Select Case nArrayIndex
                Case 0 : ArrayNumRec = mlNumRec
                Case Else
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select
        End Get
    End Property
    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Select Case nArrayIndex
            Case 0
                If mafMovAvg Is Nothing Then Return Nothing
                ' A copy is returned, so callers cannot change the stored averages through the
                ' array they receive.
                Return DirectCast(mafMovAvg.Clone, Single())
            Case Else
                Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
        End Select
    End Function
    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Select Case nArrayIndex
            Case 0
                ' Stores a copy of the caller's array; a Nothing argument fails on the Clone call.
                mafMovAvg = DirectCast(afData.Clone, Single())
            Case Else
                Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
        End Select
    End Sub
    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Select Case nArrayIndex
                ' Reads the stored array directly; an lRec outside its bounds raises
                ' IndexOutOfRangeException, and a Nothing array raises NullReferenceException.
                Case 0 : SingleData = mafMovAvg(lRec)
                Case Else
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select
        End Get
        Set(ByVal Value As Single)
            Select Case nArrayIndex
                Case 0 : mafMovAvg(lRec) = Value
                Case Else
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select
        End Set
    End Property
    ''' <summary>
    ''' This calculation keeps no integer, trend line or date arrays, so these members raise
    ''' E_NOTIMPL for any argument.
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
    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As CallaRo.tTrendLine
        Err.Raise(E_NOTIMPL)
    End Function
    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As CallaRo.tTrendLine)
        Err.Raise(E_NOTIMPL)
    End Sub
    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As CallaRo.tTrendLine
        Get
            Err.Raise(E_NOTIMPL)
        End Get
    End Property
    Public Overrides Sub Calculate(ByVal oDP As CallaRo.COTDPBase, ByVal nStartRec As Integer)
        Dim oIndiLib As New CIndicatorLib
        Dim afSrc() As Single

        'Adjust the start by the number of periods
        nStartRec = nStartRec - mnNumPeriods + 1
        ' Near the beginning of the data the adjusted start would be negative, for example 5 - 14
        ' + 1 = -8, so it is clamped to the first record.
        If nStartRec < 0 Then nStartRec = 0
        ' With no earlier result there is nothing to update incrementally, so the whole series is
        ' computed from record 0.
        If mafMovAvg Is Nothing Then nStartRec = 0

        'Calculate Simple Moving Average
        With DirectCast(oDP, CallaRo.CNSDPBase)
            Select Case mnPriceType
                Case CallaRo.enuPrice.Open
                    afSrc = .ArrOpen
                Case CallaRo.enuPrice.High
                    afSrc = .ArrHigh
                Case CallaRo.enuPrice.Low
                    afSrc = .ArrLow
                Case CallaRo.enuPrice.Close
                    afSrc = .ArrClose
                Case CallaRo.enuPrice.Volume
                    afSrc = .ArrVolume
                Case CallaRo.enuPrice.OpenInt
                    afSrc = .ArrOpenInt
                ' Any other price type value reads closing prices, matching the default of
                ' parameter 1.
                Case Else
                    afSrc = .ArrClose
            End Select
            ' The record count passed is counted from the adjusted start to the provider's last
            ' record. ArrayNumRec is updated only when the routine returns True; otherwise it
            ' keeps its previous count.
            If oIndiLib.indSimpleMovAvg(nStartRec, .NumRec - nStartRec, afSrc, mnNumPeriods, mafMovAvg) Then mlNumRec = .NumRec
        End With
    End Sub
    Public Overrides Function Clone() As CallaRo.CCalculationsBase
        ' A new instance starts with mafMovAvg set to Nothing, so the copy has no computed values.
        Dim oCalc As CallaRo.CCalculationsBase = New CCalc_SimpleMovAvg
        oCalc.Term = mnTerm
        ' Goes through ParameterValue on both sides, so the period count passes through the same
        ' Short conversion as any other setter call.
        oCalc.ParameterValue(0) = ParameterValue(0)
        oCalc.ParameterValue(1) = ParameterValue(1)
        Return oCalc
    End Function
    ''' <summary>
    ''' Point-and-figure and pivot data do not apply to a moving average, so these members raise
    ''' E_NOTIMPL.
    ''' </summary>
    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CallaRo.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CallaRo.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Err.Raise(E_NOTIMPL)
    End Sub
    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Err.Raise(E_NOTIMPL)
    End Function
    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            UpdateOrder = 7
        End Get
    End Property
    ''' <summary>
    ''' The typed parameter accessors raise E_NOTIMPL because both parameters are numeric and
    ''' handled through ParameterValue.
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

    Public Sub Dispose()
        ' Drops the result array. Afterwards ArraySingleData returns Nothing, SingleData fails,
        ' and the next Calculate starts again from record 0.
        mafMovAvg = Nothing
    End Sub
    ''' <summary>
    ''' Forwards the interface method to the public Dispose, so disposing through IDisposable and
    ''' calling Dispose directly run the same code.
    ''' </summary>
    Private Sub Dispose_() Implements IDisposable.Dispose
        Dispose()
    End Sub
End Class
