' Provides a one-parameter volatility indicator. The host reads its name, parameter and array
' descriptions, sets the period count through ParameterValue(0), then calls Calculate. Calculate
' hands the data provider's high, low and close arrays to a library Wilder's volatility routine,
' which fills the single Single result array. The host reads the results as a copy through
' ArraySingleData or one record at a time through SingleData, and can restore saved results
' through SetArraySingleData. Every integer, date, trend line, point-and-figure, pivot and
' named-parameter member raises E_NOTIMPL.
Option Strict On

Imports CallaRo

'''=========================================================================
''' <summary>
''' This class or module supplies an indicator.  See the description below
''' for more information.  It is intended as an example of how to implement
''' a calculation class that the host applications will recognize and present
''' to the user for historical data viewing.
''' </summary>
'''=========================================================================
<ComClass("30684588-F223-496D-AC96-BA966B8E4D2B", _
  "797CB8BB-69E8-435C-A7EA-6417945F9A0B")> _
Public NotInheritable Class CCalc_DPVolatility
  Inherits CCalculationsBase
  Implements IDisposable

  ''' <summary>
  ''' Period length, set through ParameterValue(0). A value of zero or less makes Calculate return
  ''' without computing anything.
  ''' </summary>
  Private mnNumPeriods As Short
  ''' <summary>
  ''' Record count copied from the data provider in Calculate and reported by ArrayNumRec(0). It
  ''' keeps its old value when Calculate exits early.
  ''' </summary>
  Private mlNumRec As Integer
  ''' <summary>
  ''' Result array. It starts as Nothing, is handed to the library routine in Calculate, and is
  ''' replaced as a whole by SetArraySingleData.
  ''' </summary>
  Private mafVolatility() As Single
  ''' <summary>
  ''' Stored for the host and copied by Clone. The calculation does not read it.
  ''' </summary>
  Private mnTerm As enuTerm


#Region "CCalculationsBase Functions"
#Region "Properties"
  '---- These functions must be implemented.
  '..... .Name() -
  Public Overrides ReadOnly Property Name() As String
    Get
      Name = "Volatility"
    End Get
  End Property

  '..... .UniqueID() -
  Public Overrides ReadOnly Property UniqueID() As String
    Get
      ' Adds the period so that instances with different settings differ, for example "Volatility
      ' (14)".
      UniqueID = Name & " (" & CStr(mnNumPeriods) & ")"
    End Get
  End Property

  '..... .Term() -
  Public Overrides Property Term() As enuTerm
    Get
      Term = mnTerm
    End Get
    Set(ByVal Value As enuTerm)
      mnTerm = Value
    End Set
  End Property

  '..... .NumParameters() -
  Public Overrides ReadOnly Property NumParameters() As Short
    Get
      NumParameters = 1
    End Get
  End Property

  '..... .ParameterName() -
  Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
    Get
      ' Only index 0 exists. Any other index raises E_NOTIMPL, and the Return that follows only
      ' gives the other path a value.
      Select Case nIndex
        Case 0
          Return "Number of Periods"
        Case Else
          Err.Raise(E_NOTIMPL)
          Return ""
      End Select
    End Get
  End Property

  '..... .ParameterValue() - Supplies value of nIndex-th parameter.
  Public Overrides Property ParameterValue( _
        ByVal nIndex As Integer) As Single
    Get
      Select Case nIndex
        Case 0
          ' The Short period widens to Single without loss.
          ParameterValue = mnNumPeriods
        Case Else
          Err.Raise(E_NOTIMPL)
      End Select
    End Get
    Set(ByVal fValue As Single)
      Select Case nIndex
        Case 0
          ' CShort rounds to the nearest whole number, with halves going to the even number, so
          ' 14.6 becomes 15 and 14.5 becomes 14. Values outside the Short range raise an overflow
          ' error.
          mnNumPeriods = CShort(fValue)
        Case Else
          Err.Raise(E_NOTIMPL)
      End Select
    End Set
  End Property

  '..... .ParameterValueDefault() - Supplies default value of nIndex-th parameter.
  Public Overrides ReadOnly Property ParameterValueDefault( _
        ByVal nIndex As Integer) As Single
    Get
      Select Case nIndex
        Case 0
          ' A host that uses this default gets a 14-period volatility.
          ParameterValueDefault = 14
        Case Else
          Err.Raise(E_NOTIMPL)
      End Select
    End Get
  End Property

  '..... .NumArrays() -
  Public Overrides ReadOnly Property NumArrays() As Short
    Get
      NumArrays = 1
    End Get
  End Property

  '..... .ArrayName() -
  Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
    Get
      Select Case nArrayIndex
        Case 0
          Return "Volatility"
        Case Else
          Err.Raise(E_NOTIMPL)
          Return ""
      End Select
    End Get
  End Property

  '..... .ArrayNumRec() -
  Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
    Get
      Select Case nArrayIndex
        Case 0
          ' Gives 0 until a Calculate call gets past its early exits.
          ArrayNumRec = mlNumRec
        Case Else
          Err.Raise(E_NOTIMPL)
      End Select
    End Get
  End Property

  '..... .ArrayType() - COULD ROLL THESE INTO NAMED CALCULATIONS ITSELF
  Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
    Select Case nArrayIndex
      Case 0
        ArrayType = enumCalculationArrayType.CalculationArraySingle
      Case Else
        ' Unlike the other members, this one throws ArgumentOutOfRangeException rather than
        ' raising E_NOTIMPL.
        Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, _
                                              "Invalid argument value to ArrayType()")
    End Select
  End Function

  '..... .ArraySingleData() - Supplies mafVolatility() so that it can be written
  '  into the tstudy file.
  Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
    Select Case nArrayIndex
      Case 0
        If mafVolatility Is Nothing Then
          Return Nothing
        Else
          ' Returns a copy, so changes the caller makes to it do not reach the stored results. It
          ' returns Nothing before any results exist.
          Return DirectCast(mafVolatility.Clone, Single())
        End If
      Case Else
        Err.Raise(E_NOTIMPL)
        Return Nothing
    End Select
  End Function

  '..... SetArraySingleData() - Sets mafVolatility() from data from a tstudy file.
  Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
    Select Case nArrayIndex
      Case 0
        ' Stores a copy, so later changes to the caller's array do not alter the stored results.
        mafVolatility = DirectCast(afData.Clone, Single())
      Case Else
        Err.Raise(E_NOTIMPL)
    End Select
  End Sub

  '..... .SingleData() -
  Public Overrides Property SingleData( _
        ByVal nArrayIndex As Short, _
        ByVal lRec As Integer _
      ) As Single
    Get
      Select Case nArrayIndex
        Case 0
          ' lRec must lie inside the stored array, which must already exist from Calculate or
          ' SetArraySingleData. Neither the getter nor the setter checks bounds.
          SingleData = mafVolatility(lRec)
        Case Else
          Err.Raise(E_NOTIMPL)
      End Select
    End Get
    Set(ByVal Value As Single)
      Select Case nArrayIndex
        Case 0
          mafVolatility(lRec) = Value
        Case Else
          Err.Raise(E_NOTIMPL)
      End Select
    End Set
  End Property

  '..... Integer data - These functions must be implemented but
  ' they won't be called since there is no integer array.
  Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
    ' NumArrays reports only the Single array, so the integer, trend line and date members below
    ' are not expected to be reached for this indicator.
    Err.Raise(E_NOTIMPL)
  End Function
  Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
    Err.Raise(E_NOTIMPL)
  End Sub
  Public Overrides Property IntegerData( _
        ByVal nArrayIndex As Short, _
        ByVal lRec As Integer _
      ) As Integer
    Get
      Err.Raise(E_NOTIMPL)
    End Get
    Set(ByVal Value As Integer)
      Err.Raise(E_NOTIMPL)
    End Set
  End Property

  '..... .TrendLineData() -
  Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
    Err.Raise(E_NOTIMPL)
  End Function

  Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
    Err.Raise(E_NOTIMPL)
  End Sub

  Public Overrides ReadOnly Property TrendLineDataByRecord( _
        ByVal bUpper As Boolean, _
        ByVal lRec As Integer _
      ) As tTrendLine
    Get
      Err.Raise(E_NOTIMPL)
    End Get
  End Property

#End Region

#Region "Methods"
  Public Overrides Function Clone() As CCalculationsBase
    ' Copies only the settings, not the computed array, so the clone has no results until its own
    ' Calculate runs.
    Dim oCalc As New CCalc_DPVolatility
    oCalc.Term = mnTerm
    oCalc.ParameterValue(0) = Me.ParameterValue(0)
    Return oCalc
  End Function

  '..... .Calculate() -
  Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)
    ' A new library object is created on each call, so no library state carries over between
    ' calculations.
    Dim oIndi As New CIndicatorLib

    'Return if there is no data or no period length.
    If oDP.NumRec <= 0 Then Exit Sub
    ' Returning here leaves both the previous results and mlNumRec unchanged.
    If mnNumPeriods <= 0 Then Exit Sub

    'Don't start more than one period length before the requested start.
    nStartRec -= mnNumPeriods - 1
    ' The preceding step moves the start back by period minus one so that every recalculated
    ' value's window is rebuilt. For example, a start of 100 with 14 periods becomes 87, while a
    ' start of 5 becomes -8 and is clamped to 0 here.
    If nStartRec < 0 Then nStartRec = 0
    ' When no earlier results exist, everything is computed from the first record. The library
    ' call then processes mlNumRec minus the start records; for example, 500 records starting at
    ' 87 gives 413.
    If mafVolatility Is Nothing Then nStartRec = 0

    'Sync the number of records with the underlying list.
    mlNumRec = oDP.NumRec

    ' Call library function to do the work.
    oIndi.indWildersVolatility(nStartRec, mlNumRec - nStartRec, _
      oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, _
      CInt(mnNumPeriods), mafVolatility)
  End Sub

  '..... .PointAndFigureData() -
  Public Overrides Sub PointAndFigureData( _
        ByRef atColumns() As CallaRo.CPNFColumn, _
        ByRef nNumColumns As Integer, _
        ByRef atBoxes() As CallaRo.CPNFBox, _
        ByRef nNumBoxes As Integer, _
        ByRef afData()() As Single)
    ' Point-and-figure output does not apply to this indicator.
    Err.Raise(E_NOTIMPL)
  End Sub

  '..... .WildersPivotData() -
  Public Overrides Function WildersPivotData( _
        ByVal nRec As Integer, _
        ByRef nPivotType As Integer, _
        ByRef fNewPivot As Single, _
        ByRef nNewPivotBar As Integer, _
        ByRef anLowBar() As Integer, _
        ByRef afLowPivot() As Single, _
        ByRef anHighBar() As Integer, _
        ByRef afHighPivot() As Single, _
        ByRef bSignalOK As Boolean _
      ) As Boolean
    ' Pivot detection is not offered by this indicator.
    Err.Raise(E_NOTIMPL)
  End Function

  '..... .UpdateOrder() -
  Public Overrides ReadOnly Property UpdateOrder() As Integer
    Get
      'Not much sense in replicating this--just here so you can see how.
      UpdateOrder = CCalculationsBase.enuUpdateOrder.Volatility
    End Get
  End Property
#End Region
#End Region

#Region "Name Arrays"

  '..... .DateData() -
  Public Overrides Property DateData( _
          ByVal nArrayIndex As Short, _
          ByVal lRec As Integer) As Date
    Get
      ' The indicator holds no date array, so both accessors raise E_NOTIMPL.
      Err.Raise(E_NOTIMPL)
    End Get
    Set(ByVal dDate As Date)
      Err.Raise(E_NOTIMPL)
    End Set
  End Property

  '..... .SetArrayDateData()
  Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
    Err.Raise(E_NOTIMPL)
  End Sub

  '..... .ArrayDateData()
  Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
    Err.Raise(E_NOTIMPL)
  End Function

  '=========================== NAMED PARAMETERS ===========================

  Public Overrides Property StringValue(ByVal nParam As Integer) As String
    Get
      ' The only parameter is numeric and is served through ParameterValue, so the typed
      ' named-parameter accessors here and below all raise E_NOTIMPL.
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

  Public Sub Dispose() Implements IDisposable.Dispose
    ' After this, ArraySingleData returns Nothing, and the next Calculate starts from record 0
    ' because no earlier results remain.
    mafVolatility = Nothing
  End Sub
#End Region
End Class
