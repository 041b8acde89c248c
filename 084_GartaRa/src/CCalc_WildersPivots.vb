' Finds swing-high and swing-low pivots in a price series. A pivot is confirmed once the close
' moves back from the current extreme by more than a multiple of a Wilder's volatility (ATR)
' value. Callers set parameters through ParameterValue, run Calculate once over the data provider,
' then read one bar at a time through WildersPivotData. Calculate makes a single pass over the
' bars, tracking the current swing direction and its extreme, and pushing each confirmed pivot
' into short most-recent-first histories of highs and lows. Each bar keeps its own copy of those
' histories. The generic array, trend-line, date and typed value accessors all raise E_NOTIMPL.
Imports CallaRo
Imports System.Math

<ComClass("6D0FD602-972C-477D-82A7-C3EA0DE27EDC", "3E4F2084-EBD3-45D8-BAAC-664701FE5C8F")>
Public NotInheritable Class CCalc_WildersPivots
   Inherits CallaRo.CCalculationsBase
   Implements System.IDisposable

   ''' <summary>
   ''' Record count from the last Calculate that got past its guards; it stays 0 before that, and
   ''' ArrayNumRec reports it.
   ''' </summary>
   Private mnNumRec As Integer
   Private mnATRPeriods As Integer
   Private mnPivotCount As Integer
   ''' <summary>
   ''' Multiplier applied to the bar's ATR value to set how far the close must retreat from the
   ''' extreme bar's close before a reversal is confirmed.
   ''' </summary>
   Private mfPivotSense As Single
   ''' <summary>
   ''' Per bar, 1 while a rising swing is tracked (the extreme is a high) and -1 while a falling one
   ''' is tracked; bars before the signal start are never written and stay 0.
   ''' </summary>
   Private manPivotType() As Integer
   ''' <summary>
   ''' Per bar, the price and bar index of the extreme of the swing still in progress, which is not
   ''' yet confirmed as a pivot.
   ''' </summary>
   Private mafNewPivot() As Single
   Private manNewPivotBar() As Integer
   ''' <summary>
   ''' Jagged arrays holding one independent history snapshot per bar, with index 0 the most
   ''' recently confirmed pivot; each snapshot has mnPivotCount + 2 slots.
   ''' </summary>
   Private manLowBar()() As Integer
   Private mafLowPivot()() As Single
   Private manHighBar()() As Integer
   Private mafHighPivot()() As Single
   ''' <summary>
   ''' True only on the bars where a reversal was confirmed, that is, where a new pivot entered one
   ''' of the histories.
   ''' </summary>
   Private mabSignalOK() As Boolean

   ''' <summary>
   ''' Stored and handed on by Clone; Calculate does not read it.
   ''' </summary>
   Private mnTerm As CallaRo.enuTerm

   ''' <summary>
   ''' Drops every result array, so WildersPivotData returns False until Calculate runs again.
   ''' </summary>
   Public Sub Dispose() Implements System.IDisposable.Dispose
      '
      ' Clean up our data
      '-------------------------------------------------------------------------------*
      manPivotType = Nothing
      mafNewPivot = Nothing
      manNewPivotBar = Nothing
      manLowBar = Nothing
      mafLowPivot = Nothing
      manHighBar = Nothing
      mafHighPivot = Nothing
      mabSignalOK = Nothing
   End Sub

   Public Overrides ReadOnly Property Name() As String
      '
      ' Returns the name of this calculation.
      '-------------------------------------------------------------------------------*
      Get
         Return "WildersPivots"
      End Get
   End Property

   Public Overrides ReadOnly Property UniqueID() As String
      '
      ' Returns the unique ID for the calculation, composed of the Name and
      ' all parameter values
      '-------------------------------------------------------------------------------*
      Get
         ' With the default parameters this yields "WildersPivots(14_10_1)", so two instances with
         ' equal parameters share an ID.
         Return Name & "(" & mnATRPeriods & "_" & mnPivotCount & "_" & mfPivotSense & ")"
      End Get
   End Property

   Public Overrides Property Term() As CallaRo.enuTerm
      '
      '-------------------------------------------------------------------------------*
      Get
         Return mnTerm
      End Get
      Set(ByVal Value As CallaRo.enuTerm)
         mnTerm = Value
      End Set
   End Property

   Public Overrides ReadOnly Property NumParameters() As Short
      Get
         Return 3
      End Get
   End Property

   Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
      '
      ' Returns the parameter name
      ' Parameters:
      '    <0> ATR Periods.
      '    <1> Pivot Count.
      '    <2> Pivot Sensitivity.
      '-------------------------------------------------------------------------------*
      Get
         Select Case nIndex
            Case 0 : Return "ATR Periods"
            Case 1 : Return "Pivot Count"
            Case 2 : Return "Pivot Sensitivity"
            Case Else : Throw New ArgumentException("Invalid Parameter Index!")
         End Select
      End Get
   End Property

   Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
      '
      '-------------------------------------------------------------------------------*
      Get
         Select Case nIndex
            Case 0 : Return mnATRPeriods
            Case 1 : Return mnPivotCount
            Case 2 : Return mfPivotSense
            Case Else : Throw New ArgumentException("Invalid Parameter Index!")
         End Select
      End Get
      Set(ByVal fValue As Single)
         Select Case nIndex
            ' CInt rounds to the nearest integer with halves going to the even neighbour, so 14.5
            ' stores 14 and 15.5 stores 16.
            Case 0 : mnATRPeriods = CInt(fValue)
            Case 1 : mnPivotCount = CInt(fValue)
            Case 2 : mfPivotSense = fValue
            Case Else : Throw New ArgumentException("Invalid Parameter Index!")
         End Select
      End Set
   End Property

   Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
      '
      '-------------------------------------------------------------------------------*
      Get
         Select Case nIndex
            Case 0 : Return 14
            Case 1 : Return 10
            Case 2 : Return 1
            Case Else : Throw New ArgumentException("Invalid Parameter Index!")
         End Select
      End Get
   End Property

   Public Overrides ReadOnly Property NumArrays() As Short
      '
      ' Number of arrays this calculation populates
      '-------------------------------------------------------------------------------*
      Get
         ' Results are not published as arrays; callers read them per bar through
         ' WildersPivotData.
         Return 0
      End Get
   End Property

   Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
      '
      ' Names of the arrays. The names are used throughout the system to
      ' identify this array. The names must be meaningful and unique (i.e. do not
      ' start the name with a number, do not have space in the name, uniqueness is CaSe
      ' INSENSITIVE, you cannot use reserved words like "plot" or "and" or "enum").
      '-------------------------------------------------------------------------------*
      Get
         Err.Raise(E_NOTIMPL)
         Return ""
      End Get
   End Property

   Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As CallaRo.CCalculationsBase.enumCalculationArrayType
      '
      ' Returns the array type. Array type is one of the following:
      '    Single
      '    Integer
      '    Date
      '    Single Trend Line
      '    Point and Figure
      '-------------------------------------------------------------------------------*
      Err.Raise(E_NOTIMPL)
   End Function

   Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
      '
      ' Returns the number of records this array contains
      '-------------------------------------------------------------------------------*
      Get
         ' Ignores the index and gives the bar count of the last calculation for any array.
         Return mnNumRec
      End Get
   End Property

   Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
      '
      ' Integer Data -- Get
      '-------------------------------------------------------------------------------*
      Err.Raise(E_NOTIMPL)
      Return Nothing
   End Function

   Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
      '
      ' Integer Data -- Set
      '-------------------------------------------------------------------------------*
      Err.Raise(E_NOTIMPL)
   End Sub

   Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
      '
      ' Integer Data -- By Record
      '-------------------------------------------------------------------------------*
      Get
         Err.Raise(E_NOTIMPL)
      End Get
      Set(ByVal Value As Integer)
         Err.Raise(E_NOTIMPL)
      End Set
   End Property

   Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As CallaRo.tTrendLine
      '
      ' Trend Line Data
      '-------------------------------------------------------------------------------*
      Err.Raise(E_NOTIMPL)
   End Function

   Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As CallaRo.tTrendLine)
      '
      ' Trend Line Data
      '-------------------------------------------------------------------------------*
      Err.Raise(E_NOTIMPL)
   End Sub

   Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As CallaRo.tTrendLine
      '
      ' Trend Line Data
      '-------------------------------------------------------------------------------*
      Get
         Err.Raise(E_NOTIMPL)
      End Get
   End Property

   Public Overrides Sub PointAndFigureData(ByRef atColumns() As CallaRo.CPNFColumn,
                                           ByRef nNumColumns As Integer,
                                           ByRef atBoxes() As CallaRo.CPNFBox,
                                           ByRef nNumBoxes As Integer,
                                           ByRef afData As Single()())
      '
      '  Point And Figure Column Colors
      '-------------------------------------------------------------------------------*
      Err.Raise(E_NOTIMPL)
   End Sub

   ''' <summary>
   ''' Copies one bar's state into the ByRef arguments and returns False when that bar holds no
   ''' pivot data. The arrays handed back are the stored snapshot objects themselves, so a caller
   ''' that writes into them changes what later calls return.
   ''' </summary>
   Public Overrides Function WildersPivotData(ByVal nRec As Integer,
                                              ByRef nPivotType As Integer,
                                              ByRef fNewPivot As Single,
                                              ByRef nNewPivotBar As Integer,
                                              ByRef anLowBar() As Integer, ByRef afLowPivot() As Single,
                                              ByRef anHighBar() As Integer, ByRef afHighPivot() As Single,
                                              ByRef bSignalOK As Boolean) As Boolean
      '
      ' WildersPivot Data
      '-------------------------------------------------------------------------------*
      If manPivotType Is Nothing OrElse nRec < 0 OrElse nRec > manPivotType.Length - 1 OrElse manPivotType(nRec) = 0 Then Return False
      ' Bar 0 is refused here in any case; the signal start is at least 1, so bar 0 never holds
      ' data.
      If manHighBar Is Nothing OrElse nRec <= 0 OrElse nRec > manHighBar.Length - 1 Then Return False
      If manLowBar Is Nothing OrElse nRec <= 0 OrElse nRec > manLowBar.Length - 1 Then Return False
      If manHighBar(nRec) Is Nothing OrElse manLowBar(nRec) Is Nothing Then Return False

      nPivotType = manPivotType(nRec)
      fNewPivot = mafNewPivot(nRec)
      nNewPivotBar = manNewPivotBar(nRec)
      anLowBar = manLowBar(nRec)
      afLowPivot = mafLowPivot(nRec)
      anHighBar = manHighBar(nRec)
      afHighPivot = mafHighPivot(nRec)
      bSignalOK = mabSignalOK(nRec)

      Return True
   End Function

   Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
      '
      ' Single Data -- Get
      '-------------------------------------------------------------------------------*
      Err.Raise(E_NOTIMPL)
      Return Nothing
   End Function

   Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
      '
      ' Single Data -- Set
      '-------------------------------------------------------------------------------*
      Err.Raise(E_NOTIMPL)
   End Sub

   Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
      '
      ' Single Data -- By Record
      '-------------------------------------------------------------------------------*
      Get
         Err.Raise(E_NOTIMPL)
      End Get
      Set(ByVal Value As Single)
         Err.Raise(E_NOTIMPL)
      End Set
   End Property

   ''' <summary>
   ''' Builds the per-bar pivot state. Bars from the signal start onward get values, and earlier
   ''' bars keep the defaults from ReDim.
   ''' </summary>
   Public Overrides Sub Calculate(ByVal oDP As CallaRo.COTDPBase, ByVal nStartRec As Integer)
      '
      ' Calculate this calc
      '-------------------------------------------------------------------------------*
      Dim oIndLib As New GartaRa.CIndicatorLib
      Dim i As Integer
      Dim nSignalRec As Integer
      Dim nPivot As Integer
      Dim nNewPivotBar As Integer
      Dim bOK As Boolean
      Dim anCurrentHighBar() As Integer
      Dim anCurrentLowBar() As Integer
      Dim nCurPivot As Integer
      Dim fCurPivot As Single
      Dim afCurHighPivot() As Single
      Dim afCurLowPivot() As Single
      Dim afATR() As Single
      '
      ' Initialize
      '-------------------------------------------------------------------------------*
      If oDP Is Nothing Then Exit Sub
      If oDP.NumRec <= 0 Then Exit Sub
      If mnPivotCount < 0 Then Exit Sub

      ' First bar to be evaluated, leaving 2 * ATR periods + 1 earlier bars; with the default 14
      ' periods it is bar 29, so at least 30 records are needed to continue.
      nSignalRec = 2 * mnATRPeriods + 1

      If nSignalRec > oDP.NumRec - 1 Then Exit Sub

      mnNumRec = oDP.NumRec
      ReDim mabSignalOK(mnNumRec - 1)
      ReDim manHighBar(mnNumRec - 1)
      ReDim manLowBar(mnNumRec - 1)
      ReDim manNewPivotBar(mnNumRec - 1)
      ReDim manPivotType(mnNumRec - 1)
      ReDim mafHighPivot(mnNumRec - 1)
      ReDim mafLowPivot(mnNumRec - 1)
      ReDim mafNewPivot(mnNumRec - 1)

      ' The histories have mnPivotCount + 2 slots (indices 0 to mnPivotCount + 1); a pivot count
      ' of 10 gives 12 slots.
      ReDim anCurrentLowBar(mnPivotCount + 1)
      ReDim anCurrentHighBar(mnPivotCount + 1)
      ReDim afCurLowPivot(mnPivotCount + 1)
      ReDim afCurHighPivot(mnPivotCount + 1)


      '
      ' Get the ATR array we need
      '-------------------------------------------------------------------------------*
      bOK = oIndLib.indWildersVolatility(0, mnNumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, mnATRPeriods, afATR)
      If bOK = False Then Exit Sub

      ' Seeds slots 1 to mnPivotCount - 1 of both histories with the signal bar's close and index.
      ' The top two slots start at 0 and fill only as shifts push entries upward. With a pivot
      ' count of 0 or 1 the loop does not run.
      For i = 1 To mnPivotCount - 1
         afCurHighPivot(i) = oDP.Close(nSignalRec)
         afCurLowPivot(i) = oDP.Close(nSignalRec)
         anCurrentLowBar(i) = nSignalRec
         anCurrentHighBar(i) = nSignalRec
      Next i

      ' Sets the starting direction: rising if the signal bar's high beats the previous bar's
      ' high, otherwise falling. Only the opposite side's slot 0 is seeded, from this bar, and the
      ' same side's slot 0 stays 0 until its first pivot is confirmed.
      If oDP.High(nSignalRec) > oDP.High(nSignalRec - 1) Then ' was high
         nPivot = 1
         anCurrentLowBar(0) = nSignalRec
         afCurLowPivot(0) = oDP.Low(nSignalRec)
         fCurPivot = oDP.High(nSignalRec)
         nNewPivotBar = nSignalRec
      Else
         nPivot = -1
         anCurrentHighBar(0) = nSignalRec
         afCurHighPivot(0) = oDP.High(nSignalRec)
         fCurPivot = oDP.Low(nSignalRec)
         nNewPivotBar = nSignalRec
      End If
      '
      ' We're ok, calculate all the pivots
      '-------------------------------------------------------------------------------*
      For i = nSignalRec To mnNumRec - 1
         bOK = False
         If nPivot > 0 Then
            ' A higher high extends the rising swing and moves the extreme bar forward. On such a
            ' bar the reversal test is skipped.
            If oDP.High(i) > fCurPivot Then
               fCurPivot = oDP.High(i)
               nNewPivotBar = i
            ElseIf oDP.Close(i) < oDP.Close(nNewPivotBar) - mfPivotSense * afATR(i) Then
               ' Moves every entry one slot older, so the entry in the last slot drops off; the
               ' high history then takes the confirmed extreme at slot 0.
               For nCurPivot = afCurHighPivot.Length - 1 To 1 Step -1
                  afCurHighPivot(nCurPivot) = afCurHighPivot(nCurPivot - 1)
                  anCurrentHighBar(nCurPivot) = anCurrentHighBar(nCurPivot - 1)
               Next nCurPivot
               afCurHighPivot(0) = fCurPivot
               anCurrentHighBar(0) = nNewPivotBar
               '
               nPivot = -1
               fCurPivot = oDP.Low(i)
               nNewPivotBar = i
               bOK = True
            End If
         ElseIf nPivot < 0 Then
            ' A lower low extends the falling swing, mirroring the rising case.
            If oDP.Low(i) < fCurPivot Then
               fCurPivot = oDP.Low(i)
               nNewPivotBar = i
            ElseIf oDP.Close(i) > oDP.Close(nNewPivotBar) + mfPivotSense * afATR(i) Then
               ' Same shift as for highs, applied to the low history, before the confirmed low is
               ' stored at slot 0.
               For nCurPivot = afCurLowPivot.Length - 1 To 1 Step -1
                  afCurLowPivot(nCurPivot) = afCurLowPivot(nCurPivot - 1)
                  anCurrentLowBar(nCurPivot) = anCurrentLowBar(nCurPivot - 1)
               Next nCurPivot
               afCurLowPivot(0) = fCurPivot
               anCurrentLowBar(0) = nNewPivotBar
               '
               nPivot = 1
               fCurPivot = oDP.High(i)
               nNewPivotBar = i
               bOK = True
            End If
         End If
         '
         ' Hold the data
         '-------------------------------------------------------------------------------*
         mabSignalOK(i) = bOK
         manHighBar(i) = anCurrentHighBar.Clone
         manLowBar(i) = anCurrentLowBar.Clone
         mafHighPivot(i) = afCurHighPivot.Clone
         mafLowPivot(i) = afCurLowPivot.Clone
         ' Stores the unconfirmed extreme as it stands at the close of this bar, not the last
         ' confirmed pivot.
         manNewPivotBar(i) = nNewPivotBar
         manPivotType(i) = nPivot
         mafNewPivot(i) = fCurPivot
      Next i
   End Sub

   ''' <summary>
   ''' Copies the term and all three parameters but no computed data, so the copy returns no pivot
   ''' data until its own Calculate runs.
   ''' </summary>
   Public Overrides Function Clone() As CallaRo.CCalculationsBase
      '
      ' Clone
      '-------------------------------------------------------------------------------*
      Dim oCalc As CallaRo.CCalculationsBase

      oCalc = New CCalc_WildersPivots
      oCalc.Term = mnTerm
      ' ParameterValue goes through the same CInt conversion, so the integer parameters come
      ' across unchanged.
      oCalc.ParameterValue(0) = ParameterValue(0)
      oCalc.ParameterValue(1) = ParameterValue(1)
      oCalc.ParameterValue(2) = ParameterValue(2)
      Return oCalc
   End Function

   Public Overrides ReadOnly Property UpdateOrder() As Integer
      '
      Get
         Return 9
      End Get
   End Property

   Private Shared Function GetTermDefaultPeriods(ByVal nTerm As CallaRo.enuTerm) As Integer
      '
      ' Periods Default Per Term
      '-------------------------------------------------------------------------------*
      Err.Raise(E_NOTIMPL)
   End Function

   Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
      '
      ' Date Data -- By Record
      '-------------------------------------------------------------------------------*
      Get
         Err.Raise(E_NOTIMPL)
      End Get
      Set(ByVal dDate As Date)
         Err.Raise(E_NOTIMPL)
      End Set
   End Property

   Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
      '
      ' Date Data -- Set
      '-------------------------------------------------------------------------------*
      Err.Raise(E_NOTIMPL)
   End Sub

   Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
      '
      ' Date Data -- Get
      '-------------------------------------------------------------------------------*
      Err.Raise(E_NOTIMPL)
      Return Nothing
   End Function

   ''' <summary>
   ''' Parameters exist only as Single values through ParameterValue; this typed accessor raises
   ''' E_NOTIMPL in both directions.
   ''' </summary>
   Public Overrides Property StringValue(ByVal nParam As Integer) As String
      '
      '-------------------------------------------------------------------------------*
      Get
         Err.Raise(E_NOTIMPL)
         Return ""
      End Get
      Set(ByVal Value As String)
         Err.Raise(E_NOTIMPL)
      End Set
   End Property

   ''' <summary>
   ''' Raises E_NOTIMPL on get and on set, the same as StringValue.
   ''' </summary>
   Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
      '
      '-------------------------------------------------------------------------------*
      Get
         Err.Raise(E_NOTIMPL)
      End Get
      Set(ByVal Value As Boolean)
         Err.Raise(E_NOTIMPL)
      End Set
   End Property

   Public Overrides Property DateValue(ByVal nParam As Integer) As Date
      '
      '-------------------------------------------------------------------------------*
      Get
         Err.Raise(E_NOTIMPL)
      End Get
      Set(ByVal Value As Date)
         Err.Raise(E_NOTIMPL)
      End Set
   End Property
   ''' <summary>
   ''' Raises E_NOTIMPL on get and on set, matching the other typed value accessors.
   ''' </summary>
   Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
      '
      '-------------------------------------------------------------------------------*
      Get
         Err.Raise(E_NOTIMPL)
      End Get
      Set(ByVal Value As Double)
         Err.Raise(E_NOTIMPL)
      End Set
   End Property
End Class
