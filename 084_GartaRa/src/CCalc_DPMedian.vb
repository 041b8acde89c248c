' Holds a "Median" series of Single values and one parameter, "Number of Periods", which defaults
' to 14, so that callers can store, read and copy those values through the shared calculation
' interface. Calculate does nothing here, so the series is filled only by a caller, through
' SetArraySingleData or the SingleData setter. ArrayNumRec reports the length recorded by the most
' recent SetArraySingleData call. ArraySingleData returns a clone of the stored array. Clone
' copies the term and the period count but not the series. The integer, date, trend-line and
' scalar-value members all raise E_NOTIMPL.
Option Strict Off
Option Explicit On

Imports CallaRo.SharedMain

<ComClass("48F17D7C-017A-4FAB-87B3-27717C45B443", "82EE624B-D150-4088-B60D-DF4FA863D414")>
Public NotInheritable Class CCalc_DPMedian
    Inherits CallaRo.CCalculationsBase
    Implements IDisposable

    ''' <summary>
    ''' Starts at zero, not at the reported default of 14, until ParameterValue(0) is assigned. It
    ''' is used in UniqueID and is copied by Clone.
    ''' </summary>
    Private mnNumPeriods As Short
    ''' <summary>
    ''' This changes only in SetArraySingleData: it is the stored array's length, or 0 for Nothing.
    ''' Writes through the SingleData setter and calls to Dispose leave it unchanged.
    ''' </summary>
    Private mlNumRec As Integer

    ''' <summary>
    ''' This is the only array that array index 0 exposes, and it is Nothing until
    ''' SetArraySingleData supplies data.
    ''' </summary>
    Private mafMedian() As Single
    Private mafMAMedian() As Single
    Private mnTerm As CallaRo.enuTerm

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "Median MovAvg"
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueID() As String
        Get
            ' The result depends only on the period count, not on the term. For example, 14
            ' periods give "Median MovAvg (14)".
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
            NumParameters = 1
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Select Case nIndex
                Case 0
                    ParameterName = "Number of Periods"
                Case Else
                    ' Index 0 is the only valid index here, which agrees with NumParameters
                    ' returning 1.
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Select Case nIndex
                Case 0
                    ParameterValue = mnNumPeriods
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
        Set(ByVal fValue As Single)
            Select Case nIndex
                Case 0
                    ' With Option Strict Off, the Single is converted to Short implicitly and
                    ' rounded to the nearest whole number, so 14.6 becomes 15. A value outside the
                    ' Short range raises an overflow error.
                    mnNumPeriods = fValue
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Set
    End Property


    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Select Case nIndex
                Case 0
                    ' This value is only reported to callers. Nothing in this class copies it into
                    ' mnNumPeriods.
                    ParameterValueDefault = 14
                Case Else
                    Err.Raise(E_NOTIMPL)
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
                Case 0
                    ArrayName = "Median"
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Select Case nArrayIndex
                Case 0
                    ArrayNumRec = mlNumRec
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
    End Property

    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As CCalculationsBase.enumCalculationArrayType
        Select Case nArrayIndex
            Case 0
                Return enumCalculationArrayType.CalcArray_Single
            Case Else
                ' For a bad index this throws ArgumentOutOfRangeException, whereas the other
                ' accessors raise E_NOTIMPL.
                Throw New System.ArgumentOutOfRangeException(NameOf(nArrayIndex), nArrayIndex, "Invalid argument value to ArrayType()")
        End Select
    End Function

    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Select Case nArrayIndex
            Case 0
                ' A caller gets Nothing when no array has been set, or after Dispose has run.
                If mafMedian Is Nothing Then Return Nothing
                ' Clone copies the Single elements into a new array, so changes the caller makes
                ' to the result do not reach mafMedian.
                Return CType(mafMedian.Clone(), Single())

            Case Else
                Err.Raise(E_NOTIMPL)
        End Select
    End Function    'ArraySingleData

    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Select Case nArrayIndex
            Case 0
                mafMedian = CopyArray(afData)
                ' The record count is set from whatever CopyArray returns, so a Nothing input
                ' leaves both the array and the count empty.
                If mafMedian Is Nothing Then mlNumRec = 0 Else mlNumRec = mafMedian.Length
            Case Else
                Err.Raise(E_NOTIMPL)
        End Select
    End Sub

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Select Case nArrayIndex
                Case 0
                    ' The record is read by direct indexing, so lRec must lie between 0 and the
                    ' array length minus 1. If the array is Nothing, the read raises a
                    ' null-reference error.
                    SingleData = mafMedian(lRec)
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Get
        Set(ByVal Value As Single)
            Select Case nArrayIndex
                Case 0
                    ' Writes go into the existing array, which cannot grow this way.
                    ' SetArraySingleData must therefore be called first to give the array its
                    ' size.
                    mafMedian(lRec) = Value
                Case Else
                    Err.Raise(E_NOTIMPL)
            End Select
        End Set
    End Property

    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Err.Raise(E_NOTIMPL)
    End Function    'ArrayIntegerData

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

    ''' <summary>
    ''' The clone gets the same term and period count, but it has no Median array and its
    ''' ArrayNumRec is 0 until data is set on it.
    ''' </summary>
    Public Overrides Function Clone() As CallaRo.CCalculationsBase
        Dim oCalc As New CCalc_DPMedian

        oCalc.Term = mnTerm
        oCalc.ParameterValue(0) = Me.ParameterValue(0)

        Clone = oCalc
    End Function    'Clone

    ''' <summary>
    ''' Because this body is empty, the instance never derives values from oDP or nStartRec. The
    ''' values that ArraySingleData returns are exactly those a caller stored.
    ''' </summary>
    Public Overrides Sub Calculate(ByVal oDP As CallaRo.COTDPBase, ByVal nStartRec As Integer)
        'NOT SUPPORTED
    End Sub

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CallaRo.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CallaRo.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Err.Raise(E_NOTIMPL)
    End Function

    Public Overrides ReadOnly Property UpdateOrder As Integer
        Get
            Return 2
        End Get
    End Property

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
    End Function    'ArrayDateData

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

    ''' <summary>
    ''' Both arrays are released here, but mlNumRec keeps its last value. After this call,
    ''' SingleData raises, and ArraySingleData returns Nothing until SetArraySingleData is called
    ''' again.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mafMedian = Nothing
        mafMAMedian = Nothing
    End Sub

End Class
