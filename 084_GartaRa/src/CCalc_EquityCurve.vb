' Holds an equity-curve result as four arrays that callers fill and read through the base class's
' generic accessors, selected by array index: 0 is dates, 1 is equity, 2 is percent invested and 3
' is option hedge. Data comes in through SetArrayDateData and SetArraySingleData, which store what
' CopyArray returns. It goes out through ArrayDateData and ArraySingleData, which return clones,
' so a caller never holds the stored array through those paths. The single numeric parameter, the
' simulation method, feeds UniqueID and is carried over by Clone along with Term. The method name
' and three flags sit behind the StringValue and BooleanValue slots.
Option Strict On

Imports CallaRo

<ComClass("E6DC1559-BE13-43CA-8CEE-93B788C40730", "19721D4D-4094-4796-AF3C-459CBE7C58D2")>
Public NotInheritable Class CCalc_EquityCurve
  Inherits CCalculationsBase
  Implements IDisposable

  ''' <summary>
  ''' The arrays start empty rather than Nothing, so ArrayNumRec reports 0 and the array getters
  ''' return empty clones before any data is set. Nothing here keeps their lengths equal, so one
  ''' record per date holds only if the caller sets all four consistently.
  ''' </summary>
  Private madDateRange() As Date = New Date() {}
  Private mafEquity() As Single = New Single() {}
  Private mafPercentInvested() As Single = New Single() {}
  Private mafOptionHedge() As Single = New Single() {}

  Private mnMethod As Integer
  Private msMethodName As String
  Private mbEnabled As Boolean
  Private mbConstraintsMet As Boolean
  Private mbDisplayHedgeLevel As Boolean
  Private mnNumRec As Integer
  Private mnTerm As enuTerm

  Public Overrides ReadOnly Property Name() As String
    Get
      Return "EquityCurveData"
    End Get
  End Property

  Public Overrides ReadOnly Property UniqueID() As String
    Get
      ' Two instances with the same method share an ID, while different methods give distinct IDs;
      ' for example, method 2 gives "EquityCurveData (2)".
      Return Name & " (" & mnMethod & ")"
    End Get
  End Property

  Public Overrides Property Term() As enuTerm
    Get
      Return mnTerm
    End Get
    Set(ByVal nTerm As enuTerm)
      mnTerm = nTerm
    End Set
  End Property

  Public Property MethodName() As String
    Get
      Return msMethodName
    End Get
    Set(value As String)
      msMethodName = value
    End Set
  End Property

  Public Overrides ReadOnly Property NumParameters() As Short
    Get
      Return 1
    End Get
  End Property

  ''' <summary>
  ''' Only index 0 exists, matching NumParameters; any other index throws ArgumentException here and
  ''' in the other parameter properties.
  ''' </summary>
  Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
    Get
      Select Case nIndex
        Case 0 : Return "Simulation Method"
        Case Else : Throw New System.ArgumentException("Parameter " & CStr(nIndex) & " does not exist!")
      End Select
    End Get
  End Property

  Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
    Get
      Select Case nIndex
        Case 0 : Return mnMethod
        Case Else : Throw New System.ArgumentException("Parameter " & CStr(nIndex) & " does not exist!")
      End Select
    End Get
    Set(ByVal fValue As Single)
      Select Case nIndex
        ' The Single is rounded by CInt to the nearest integer, with halves going to even, so 2.5
        ' stores 2 and 3.5 stores 4; a fractional value does not read back unchanged.
        Case 0 : mnMethod = CInt(fValue)
        Case Else : Throw New System.ArgumentException("Parameter " & CStr(nIndex) & " does not exist!")
      End Select
    End Set
  End Property

  Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
    Get
      Select Case nIndex
        Case 0 : Return 0
        Case Else : Throw New System.ArgumentException("Parameter " & CStr(nIndex) & " does not exist!")
      End Select
    End Get
  End Property

  Public Overrides ReadOnly Property NumArrays() As Short
    Get
      Return 4
    End Get
  End Property

  Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
    Get
      ' An index outside 0 to 3 raises E_NOTIMPL; Err.Raise throws, so the Return that follows is
      ' never reached.
      Select Case nArrayIndex
        Case 0 : Return "Date Range"
        Case 1 : Return "Equity Curve"
        Case 2 : Return "Percent Invested"
        Case 3 : Return "Option Hedge"
        Case Else
          Err.Raise(E_NOTIMPL)
          Return Nothing
      End Select
    End Get
  End Property

  Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
    Get
      ' Each array reports its own length, so the four counts can differ.
      Select Case nArrayIndex
        Case 0 : Return madDateRange.Length
        Case 1 : Return mafEquity.Length
        Case 2 : Return mafPercentInvested.Length
        Case 3 : Return mafOptionHedge.Length
        ' mnNumRec is not assigned anywhere in this class, so any other index returns its default
        ' of 0.
        Case Else : Return mnNumRec
      End Select
    End Get
  End Property

  Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
    ' Callers use this to choose a typed accessor: index 0 goes through the Date methods and 1 to
    ' 3 through the Single methods. Unlike ArrayName, a bad index here throws
    ' ArgumentOutOfRangeException.
    Select Case nArrayIndex
      Case 0 : Return enumCalculationArrayType.DATE_DATA
      Case 1 : Return enumCalculationArrayType.SINGLE_DATA
      Case 2 : Return enumCalculationArrayType.SINGLE_DATA
      Case 3 : Return enumCalculationArrayType.SINGLE_DATA
      Case Else : Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
    End Select
  End Function

  Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
    ' A shallow clone is returned, so edits to the result do not reach the stored array. Index 0
    ' is date data and raises E_NOTIMPL here.
    Select Case nArrayIndex
      Case 1 : Return CType(mafEquity.Clone, Single())
      Case 2 : Return CType(mafPercentInvested.Clone, Single())
      Case 3 : Return CType(mafOptionHedge.Clone, Single())
      Case Else
        Err.Raise(E_NOTIMPL)
        Return Nothing
    End Select
  End Function

  Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
    ' Passing Nothing empties the target with ReDim to -1, which gives length 0 rather than
    ' Nothing, so the Length-based counts keep working. Otherwise the array is replaced by
    ' CopyArray's result; the caller's ByRef variable is not reassigned.
    Select Case nArrayIndex
      Case 1
        If (afData Is Nothing) Then
          ReDim mafEquity(-1)
        Else
          mafEquity = CType(CopyArray(afData), Single())
        End If
      Case 2
        If (afData Is Nothing) Then
          ReDim mafPercentInvested(-1)
        Else
          mafPercentInvested = CType(CopyArray(afData), Single())
        End If
      Case 3
        If (afData Is Nothing) Then
          ReDim mafOptionHedge(-1)
        Else
          mafOptionHedge = CType(CopyArray(afData), Single())
        End If
      Case Else
        Err.Raise(E_NOTIMPL)
    End Select
  End Sub

  Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal nRec As Integer) As Single
    Get
      ' Reads and writes index straight into the stored array, so an nRec outside 0 to Length - 1
      ' throws IndexOutOfRangeException. Unlike SetArraySingleData, a write changes the stored
      ' array in place.
      Select Case nArrayIndex
        Case 1 : Return mafEquity(nRec)
        Case 2 : Return mafPercentInvested(nRec)
        Case 3 : Return mafOptionHedge(nRec)
        Case Else : Err.Raise(E_NOTIMPL)
      End Select
    End Get
    Set(ByVal fValue As Single)
      Select Case nArrayIndex
        Case 1 : mafEquity(nRec) = fValue
        Case 2 : mafPercentInvested(nRec) = fValue
        Case 3 : mafOptionHedge(nRec) = fValue
        Case Else : Err.Raise(E_NOTIMPL)
      End Select
    End Set
  End Property

  Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
    Err.Raise(E_NOTIMPL)
    Return Nothing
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
    End Get
  End Property

  Public Overrides Function Clone() As CCalculationsBase
    Dim oClone As CCalc_EquityCurve
    Dim nParam As Integer

    oClone = New CCalc_EquityCurve
    ' Only Term and the parameters are copied. The arrays, method name and flags are not, so the
    ' clone starts with empty arrays and default flags.
    With oClone
      .Term = mnTerm
      ' Looping to NumParameters copies every parameter through ParameterValue, so a parameter
      ' added there is cloned without changing this loop.
      For nParam = 0 To Me.NumParameters - 1
        .ParameterValue(nParam) = Me.ParameterValue(nParam)
      Next nParam
    End With

    Return oClone
  End Function

  Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Int32)

  End Sub

  Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
    Err.Raise(E_NOTIMPL)
  End Sub

  Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
    Err.Raise(E_NOTIMPL)
    Return Nothing
  End Function

  Public Overrides ReadOnly Property UpdateOrder() As Integer
    Get
      Return 8
    End Get
  End Property


  Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal nRec As Integer) As Date
    Get
      ' Only index 0 holds dates; nRec follows the same bounds as the array itself.
      Select Case nArrayIndex
        Case 0
          Return madDateRange(nRec)
        Case Else
          Err.Raise(E_NOTIMPL)
      End Select
    End Get
    Set(ByVal dDate As Date)
      Select Case nArrayIndex
        Case 0
          madDateRange(nRec) = dDate
        Case Else
          Err.Raise(E_NOTIMPL)
      End Select
    End Set
  End Property

  Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
    ' Follows the same rule as SetArraySingleData: Nothing leaves an empty date array, and
    ' otherwise CopyArray's result replaces it.
    Select Case nArrayIndex
      Case 0
        If (adData Is Nothing) Then
          ReDim madDateRange(-1)
        Else
          madDateRange = CType(CopyArray(adData), Date())
        End If
      Case Else
        Err.Raise(E_NOTIMPL)
    End Select
  End Sub

  Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
    Select Case nArrayIndex
      Case 0
        ' The clone keeps callers from changing the stored dates through the returned array.
        Return CType(madDateRange.Clone(), Date())
      Case Else
        Err.Raise(E_NOTIMPL)
        Return Nothing
    End Select
  End Function

  Public Overrides Property StringValue(ByVal nParam As Integer) As String
    Get
      ' Slot 0 is the same field as MethodName, so a change through either path is seen by the
      ' other.
      Select Case nParam
        Case 0
          Return msMethodName

        Case Else
          Call Err.Raise(E_NOTIMPL)

      End Select
    End Get
    Set(sValue As String)
      Select Case nParam
        Case 0
          msMethodName = sValue

        Case Else
          Call Err.Raise(E_NOTIMPL)

      End Select
    End Set
  End Property

  Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
    Get
      ' Slot 0 maps to the enabled flag, slot 1 to constraints met and slot 2 to display hedge
      ' level. These are plain storage and nothing in this class reads them; any other slot raises
      ' E_NOTIMPL.
      Select Case nParam
        Case 0
          Return mbEnabled

        Case 1
          Return mbConstraintsMet

        Case 2
          Return mbDisplayHedgeLevel

        Case Else
          Call Err.Raise(E_NOTIMPL)

      End Select
    End Get
    Set(ByVal bValue As Boolean)
      Select Case nParam
        Case 0
          mbEnabled = bValue

        Case 1
          mbConstraintsMet = bValue

        Case 2
          mbDisplayHedgeLevel = bValue

        Case Else
          Call Err.Raise(E_NOTIMPL)

      End Select
    End Set
  End Property

  Public Overrides Property DateValue(ByVal nParam As Integer) As Date
    Get
      Call Err.Raise(E_NOTIMPL)

    End Get
    Set(ByVal Value As Date)
      Call Err.Raise(E_NOTIMPL)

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
  ''' The array fields become Nothing, so after Dispose the length, clone and element accessors
  ''' throw NullReferenceException; the instance must not be used afterward.
  ''' </summary>
  Public Shadows Sub Dispose() Implements IDisposable.Dispose
    madDateRange = Nothing
    mafEquity = Nothing
    mafPercentInvested = Nothing
    mafOptionHedge = Nothing
  End Sub

End Class
