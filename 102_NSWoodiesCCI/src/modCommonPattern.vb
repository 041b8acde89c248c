' Keeps detected chart patterns in a SortedList keyed by start record, end record and type, and
' converts them to and from CPatternBase result and data records. AddNewPattern stamps dates,
' filters by the requested pattern set and skips keys already present. GetResults and GetData copy
' the list into arrays in key order, and RebuildPattern recovers record indices from stored dates.
' The remaining helpers bucket line slopes into signed codes, classify lengths into terms, measure
' distances and percentage moves, grow arrays and build ATR bands.
Imports CallaRo

Public Module modCommonPattern

  '=======================================================================================
  ' Module:  modCommonPattern
  '
  '09/04/2014 - Created to share common functions across VB Studio and the Pattern Library
  '=======================================================================================

  Public Const nLOW As Integer = 0
  Public Const nHIGH As Integer = 1

  Public Enum enuPatterns As Integer
    enuPatternsFormedOnly = -1
    enuPatternsReturnAll = 0
    enuPatternsFormedAndFormingOnly = 1
  End Enum

  Partial Public Structure structPatternKey : Implements IComparer, IComparable
    ''' <summary>
    ''' Two patterns whose keys compare equal cannot both be stored, and AddNewPattern keeps the
    ''' first one.
    ''' </summary>
    Public nStartRec As Integer
    Public nEndRec As Integer
    Public nType As CPatternBase.enuPatternType

    ''' <summary>
    ''' SortedList with no comparer orders and matches keys through IComparable, so this method,
    ''' delegating to the structure's Compare, decides both list order and duplicate detection.
    ''' </summary>
    Public Function CompareTo(y As Object) As Integer Implements IComparable.CompareTo
      Return Compare(Me, y)
    End Function

  End Structure

  Public Structure structPatterns
    Public tKey As structPatternKey
    Public dEndDate As Date
    Public dStartDate As Date
    Public dFormDate As Date
    Public nFormRec As Integer
    Public nDirection As CPatternBase.enuSignalSign
    Public nTerm As enuTerm
    Public sPatternCode As String
    Public sSlopeCode As String
    Public sTimeCode As String
    Public sPatternKey As String
    Public oBlob As Object
    Public anBlobData() As Byte
    Public sDescription As String
    Public sPatternName As String
    Public nMinDistanceBtwPoints As Integer
    Public nMaxDistanceBtwPoints As Integer
    Public afMeasurments() As Single

    ''' <summary>
    ''' Copies dates, direction, term, type, names, blob bytes and measurements. Record indices, the
    ''' three code strings, oBlob and the distance limits are not carried, so RebuildPattern has to
    ''' recover records from the dates.
    ''' </summary>
    Public Function CopyToPatternResult() As CPatternBase.TypePatternResult
      With CopyToPatternResult
        .anBlobData = anBlobData
        .dEndDate = dEndDate
        .dFormDate = dFormDate
        .dStartDate = dStartDate
        .nDirection = nDirection
        .nTerm = nTerm
        .nType = tKey.nType
        .sDescription = sDescription
        .sPatternKey = sPatternKey
        .sPatternName = sPatternName
        .afMeasurements = afMeasurments
      End With
    End Function

    Public Function CopyToPatternData() As CPatternBase.TypePatternData
      With CopyToPatternData
        .dEndDate = dEndDate
        .dStartDate = dStartDate
        .nEndRec = tKey.nEndRec
        .nDirection = nDirection
        .nStartRec = tKey.nStartRec
        .nTerm = nTerm
        .sPatternCode = sPatternCode
        .sSlopeCode = sSlopeCode
        .sTimeCode = sTimeCode
        .nType = tKey.nType
      End With
    End Function

    ''' <summary>
    ''' Maps each of the three dates back to a record index and parses the term and code strings out
    ''' of sPatternKey. It returns True when any date lookup gives -1, so True signals an unmatched
    ''' date. Measurements, oBlob and the distance limits are not restored.
    ''' </summary>
    Function RebuildPattern(tResult As CPatternBase.TypePatternResult, oDP As CNSDPBase) As Boolean

      Dim sPatternKeyComponent As String = Nothing

      dStartDate = tResult.dStartDate
      dEndDate = tResult.dEndDate
      dFormDate = tResult.dFormDate
      tKey.nStartRec = oDP.FindRecordByDate(tResult.dStartDate)
      tKey.nEndRec = oDP.FindRecordByDate(tResult.dEndDate)
      tKey.nType = tResult.nType
      nFormRec = oDP.FindRecordByDate(tResult.dFormDate)
      nDirection = tResult.nDirection
      sDescription = tResult.sDescription
      sPatternKey = tResult.sPatternKey
      sPatternName = tResult.sPatternName

      'RE-CONSTITUTE THE PATTERN COMPONENTS AND THE TERM
      Call ParseThePatternKey(sPatternKey, sPatternKeyComponent, sPatternCode, sSlopeCode, sTimeCode)
      ' A key component other than S, M or L leaves nTerm as it was.
      Select Case sPatternKeyComponent
        Case "S" : nTerm = enuTerm.enuTermShort
        Case "M" : nTerm = enuTerm.enuTermIntermediate
        Case "L" : nTerm = enuTerm.enuTermLong
      End Select

      anBlobData = tResult.anBlobData

      'OUT
      Return (tKey.nStartRec = -1) Or (tKey.nEndRec = -1) Or (nFormRec = -1)

    End Function


  End Structure

  ''' <summary>
  ''' The dates are written through ByRef, so the caller sees them even when the pattern is not
  ''' added. A forming pattern is added under every enuPatterns value. A formed one is added only
  ''' under ReturnAll or FormedAndFormingOnly, and any other type only under ReturnAll. The Contains
  ''' test is needed because SortedList.Add throws on a duplicate key.
  ''' </summary>
  Public Sub AddNewPattern(ByRef tPattern As structPatterns, ByRef slPatternData As SortedList, _
                           ByVal oDP As CallaRo.CNSDPBase, ByVal nPatternsToReturn As enuPatterns)
    tPattern.dStartDate = oDP.Date(tPattern.tKey.nStartRec)
    tPattern.dFormDate = oDP.Date(tPattern.nFormRec)
    tPattern.dEndDate = oDP.Date(tPattern.tKey.nEndRec)
    If slPatternData.Contains(tPattern.tKey) = False AndAlso _
     (((tPattern.tKey.nType = CPatternBase.enuPatternType.enuPatForming) Or (nPatternsToReturn = enuPatterns.enuPatternsReturnAll)) _
       OrElse (nPatternsToReturn = enuPatterns.enuPatternsFormedAndFormingOnly And tPattern.tKey.nType = CPatternBase.enuPatternType.enuPatFormed)) Then
      slPatternData.Add(tPattern.tKey, tPattern)
    End If
  End Sub


  'Overloaded to be identical to the CPatternLibRealTime.AddNewPattern()
  '(being new common version, PL has not been updated yet.)
  '
  Public Sub AddNewPattern(ByVal nTerm As enuTerm, ByVal sPatternCode As String, ByVal sSlopeCode As String, ByVal sTimeCode As String, ByVal sPatternKey As String, _
                           ByVal sPatternDesc As String, ByVal sPatternName As String, ByVal nStartRec As Integer, ByVal nFormRec As Integer, ByVal nEndRec As Integer, _
                         ByVal nType As CPatternBase.enuPatternType, ByVal nDirection As CPatternBase.enuSignalSign, ByVal oBlob As Object, ByVal anBlob() As Byte, _
                           ByRef slPatternData As SortedList, ByVal oDP As CNSDPBase, ByVal afMeasurements As Single(), ByVal nPatternsToReturn As enuPatterns, ByVal nMinDistance As Integer, ByVal nMaxDistance As Integer)

    ' Built field by field from the arguments, then put through the same duplicate test and type
    ' filter as the other overload.
    Dim tPattern As structPatterns

    tPattern.tKey.nStartRec = nStartRec
    tPattern.tKey.nEndRec = nEndRec
    tPattern.tKey.nType = nType
    tPattern.nFormRec = nFormRec
    tPattern.dStartDate = oDP.Date(nStartRec)
    tPattern.dFormDate = oDP.Date(nFormRec)
    tPattern.dEndDate = oDP.Date(nEndRec)
    tPattern.nMinDistanceBtwPoints = nMinDistance
    tPattern.nMaxDistanceBtwPoints = nMaxDistance
    tPattern.nDirection = nDirection
    tPattern.sDescription = sPatternDesc
    tPattern.sPatternName = sPatternName
    tPattern.sPatternKey = sPatternKey
    tPattern.nTerm = nTerm
    tPattern.sPatternCode = sPatternCode
    tPattern.sSlopeCode = sSlopeCode
    tPattern.sTimeCode = sTimeCode
    tPattern.oBlob = oBlob
    tPattern.anBlobData = anBlob
    tPattern.afMeasurments = afMeasurements

    If slPatternData.Contains(tPattern.tKey) = False AndAlso _
     (((tPattern.tKey.nType = CPatternBase.enuPatternType.enuPatForming) OrElse (nPatternsToReturn = enuPatterns.enuPatternsReturnAll)) _
       OrElse (nPatternsToReturn = enuPatterns.enuPatternsFormedAndFormingOnly And tPattern.tKey.nType = CPatternBase.enuPatternType.enuPatFormed)) Then
      slPatternData.Add(tPattern.tKey, tPattern)
    End If
  End Sub

  'Code that can be shared by both VB Studio and the Pattern Libary
  Public Function GetResults(ByRef slPatternData As SortedList) As CPatternBase.TypePatternResult()

    Dim i As Integer
    Dim tPattern As structPatterns

    ' A missing or empty list returns Nothing rather than an empty array.
    If slPatternData Is Nothing OrElse slPatternData.Count = 0 Then Return Nothing

    ReDim GetResults(slPatternData.Count - 1)
    ' atResults refers to the same array as the function result, so filling it fills the return
    ' value in the list's key order.
    Dim atResults() As CPatternBase.TypePatternResult = GetResults

    For i = 0 To slPatternData.Count - 1
      tPattern = DirectCast(slPatternData.GetByIndex(i), structPatterns)
      atResults(i) = tPattern.CopyToPatternResult

    Next i

  End Function

  'Code that can be shared by both VB Studio and the Pattern Libary
  Public Function GetData(ByRef slPatternData As SortedList) As CPatternBase.TypePatternData()

    Dim i As Integer
    Dim tPattern As structPatterns

    If slPatternData Is Nothing OrElse slPatternData.Count = 0 Then Return Nothing

    ReDim GetData(slPatternData.Count - 1)
    ' Same aliasing as in GetResults, producing data records instead.
    Dim atData() As CPatternBase.TypePatternData = GetData

    For i = 0 To slPatternData.Count - 1
      tPattern = DirectCast(slPatternData.GetByIndex(i), structPatterns)
      atData(i) = tPattern.CopyToPatternData

    Next i

  End Function

  '===========================================================================
  ' Function:  NormalizedSlope
  ' Purpose:   Normalizes a line slope for different intervals.
  '===========================================================================
  Public Function NormalizedSlope(ByVal oTLData As CTrendline.structData, ByVal fSlope As Single) As Single

    'Minutes
    If oTLData.oDP.Periodicity = CallaRo.enuPeriodicity.enuMinute Then
      ' Minute bars scale by 5, hour bars by (60 / Compression) × 6.5, and other periodicities are
      ' not scaled; every slope is then multiplied by 250. On hourly bars with compression 1, a
      ' slope of 0.001 becomes 0.001 × 390 × 250 = 97.5. With compression 30 the hourly factor is
      ' 2 × 6.5 = 13.
      fSlope = fSlope * 5
      '...Hours
    ElseIf oTLData.oDP.Periodicity = CallaRo.enuPeriodicity.enuHour Then
      fSlope = fSlope * (60 / oTLData.oDP.Compression) * (6.5)
    End If

    NormalizedSlope = fSlope * 250

  End Function

  'Returns line slope in degrees. 
  'Also returns sign of Pos, Neg or Zero
  Public Function LineSlopeWithSign(ByVal dSlope As Double) As String

    ' The result is the sign letter followed by the magnitude. A slope of -1 (-45°) gives code -20
    ' and returns "M20", while a flat line returns "Z0".
    Dim sSign As String = Nothing
    Dim nSlope As Integer
    Dim sSlope As String

    'Find slope in "normalized" value
    nSlope = LineSlopeAsInteger(dSlope, sSign)

    'Integer value cannot be signed before retrieving the sign,
    '   Only the first character must be a sign!
    sSlope = CStr(System.Math.Abs(nSlope))

    Return sSign & sSlope

  End Function

  ''' <summary>
  ''' The slope is turned into degrees and bucketed: up to 0.05° gives 0, up to 0.25° gives ±1, and
  ''' up to 1° gives ±2. Beyond that the code is round(degrees / 2.5) ± 2, which leaves no gap at
  ''' 1°, since 2° gives 1 + 2 = 3. A slope of 0.1 is about 5.71°, and 5.71 / 2.5 rounds to 2,
  ''' giving 4.
  ''' </summary>
  Public Function LineSlopeAsInteger(ByVal dSlope As Double, ByRef sSign As String) As Integer

    'DERIVE THE SLOPE IN DEGREES
    Dim dDegrees As Double = LineSlopeInDegrees(dSlope)

    'CONVERT TO THE NORMALIZED SLOPE
    Dim nSlope As Integer

    'SIMPLE TEST 1: ZERO SLOPE
    Dim dfAbsDegrees As Double = System.Math.Abs(dDegrees)
    Select Case dfAbsDegrees
      Case Is <= 0.05 : nSlope = 0
      Case Is <= 0.25 : nSlope = 1 * System.Math.Sign(dDegrees)
      Case Is <= 1 : nSlope = 2 * System.Math.Sign(dDegrees)
      Case Else
        ' Math.Round rounds halves to even, so 6.25° (exactly 2.5) gives 2 + 2 = 4, while 8.75°
        ' (3.5) gives 4 + 2 = 6.
        nSlope = (System.Math.Round(dDegrees / 2.5)) + (2 * System.Math.Sign(dDegrees))
    End Select

    ' The letter is taken from the bucketed code, so any slope of 0.05° or less is reported as Z.
    ' CStr is needed because IIf returns Object.
    sSign = CStr(IIf(System.Math.Sign(nSlope) > 0, "P", IIf(System.Math.Sign(nSlope) < 0, "M", "Z")))

    Return nSlope

  End Function

  'Returns line slope in degrees
  Public Function LineSlopeInDegrees(ByVal dSlope As Double) As Double

    Return System.Math.Atan(dSlope) * (180 / System.Math.PI)

  End Function

  '3/3/2014
  '   Also exists in both VB Studio  and VB Pattern Library
  'RETURN NORMAL CODES FOR TERM
  Public Function TermDesc(ByVal nLength As Integer) As enuTerm

    'DERIVE THE TERM
    If nLength <= 16 Then
      ' Lengths up to 16 are short, 17 to 32 intermediate and longer ones long. Zero and negative
      ' lengths count as short.
      Return enuTerm.enuTermShort
    ElseIf nLength <= 32 Then
      Return enuTerm.enuTermIntermediate
    Else
      Return enuTerm.enuTermLong
    End If
  End Function

  'Maps short, intermediate and long terms to pivot det. settings
  'Must also exist in VB Pattern Lib
  Public Function TermAsPivotTerm(ByVal nTerm As enuTerm) As enuTerm
    ' With only a Case Else, every term maps to itself.
    Select Case nTerm
      Case Else : Return nTerm
    End Select
  End Function

  Public Function LengthDescriptor(ByVal nLength As Integer) As String
    'Lengths are reported as the ABS of # divided by 10
    LengthDescriptor = CStr(Math.Abs(CInt(System.Math.Round(nLength / 10))))
  End Function
  ''' <summary>
  ''' Same buckets and sign letters as LineSlopeAsInteger.
  ''' </summary>
  Public Function LineSlopeAsIntegerDescriptor(ByVal dSlope As Double, ByRef sSign As String) As Integer

    'DERIVE THE SLOPE IN DEGREES
    Dim dDegrees As Double = LineSlopeInDegrees(dSlope)

    'CONVERT TO THE NORMALIZED SLOPE
    Dim nSlope As Integer

    'SIMPLE TEST 1: ZERO SLOPE
    Dim dfAbsDegrees As Double = System.Math.Abs(dDegrees)
    Select Case dfAbsDegrees
      Case Is <= 0.05 : nSlope = 0
      Case Is <= 0.25 : nSlope = 1 * System.Math.Sign(dDegrees)
      Case Is <= 1 : nSlope = 2 * System.Math.Sign(dDegrees)
      Case Else
        nSlope = (System.Math.Round(dDegrees / 2.5)) + (2 * System.Math.Sign(dDegrees))
    End Select

    sSign = CStr(IIf(System.Math.Sign(nSlope) > 0, "P", IIf(System.Math.Sign(nSlope) < 0, "M", "Z")))

    Return nSlope

  End Function
  Public Function XDist(ByVal nX1 As Integer, ByVal nX2 As Integer) As Integer
    Return System.Math.Abs(nX2 - nX1)
  End Function
  Public Function YDist(ByVal fY1 As Single, ByVal fY2 As Single) As Single
    Return System.Math.Abs(fY2 - fY1)
  End Function
  Public Function XYDist(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Single
    Return System.Math.Sqrt((fX2 - fX1) ^ 2 + (fY2 - fY1) ^ 2)
  End Function
  ''' <summary>
  ''' Expresses a vertical move as a percentage of fAPS. A move from 10 to 12 with fAPS 4 gives 50.
  ''' </summary>
  Public Function APSY(ByVal fY1 As Single, ByVal fY2 As Single, ByVal fAPS As Single) As Double
    Return ((fY2 - fY1) / fAPS) * 100
  End Function

  'Calc Slope normalized to a value of movement in %
  '  Slope given in movement percent as designated by APS Line
  Public Function APSSlope(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fAPS As Single) As Double
    ' That percentage is divided by the horizontal distance, so 50 over x from 0 to 5 gives 10 per
    ' unit of x. The division is floating point, so equal x values give an infinite or NaN result
    ' rather than an exception.
    APSSlope = APSY(fY1, fY2, fAPS) / (fX2 - fX1)
  End Function

  ''' <summary>
  ''' A Nothing array gets a single slot. An array whose upper bound is exactly nNumItems - 1 grows
  ''' to 0 .. 2 × nNumItems and keeps its values, so a full 4-slot array becomes 9 slots. Any other
  ''' size is left alone.
  ''' </summary>
  Public Sub Alloc(ByRef aItems() As Integer, ByVal nNumItems As Integer)
    'Optimized allocation strategy for large arrays
    If aItems Is Nothing Then
      ReDim aItems(0)
    ElseIf UBound(aItems) = nNumItems - 1 Then 'This is a costly operation
      ReDim Preserve aItems(0 To 2 * nNumItems)
    End If
  End Sub

  'Return x,y only
  Public Sub ATRBands(ByVal fMultiplier As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fCoefA As Double, ByVal fCoefB As Double, _
                      ByRef anXHi() As Integer, ByRef afYHi() As Single, ByRef anXLo() As Integer, ByRef afYLo() As Single, _
                      ByVal oData As CTrendline.structData, ByVal oIndicatorLib As CIndicatorLibBase)
    ' Fills a 14-period ATR on oData on demand before the loop reads oData.afATR.
    If oData.afATR Is Nothing Then Call oData.InitAverageTrueRange(14, oIndicatorLib)
    Dim i As Integer
    Dim nRange As Integer
    Dim nX As Integer
    ' There is one band point per record from nStartRec to nEndRec inclusive, so 10 to 12 gives x
    ' = 10, 11 and 12. Each x passes through CShort, so record indices must fit in a Short.
    nRange = nEndRec - nStartRec
    nX = nStartRec
    ReDim anXHi(0 To nRange)
    ReDim afYHi(0 To nRange)
    ReDim anXLo(0 To nRange)
    ReDim afYLo(0 To nRange)

    For i = 0 To nRange
      anXHi(i) = CShort(nX)
      ' Upper and lower points sit the same ATR multiple either side of CLeastSquares.Value at
      ' this record. For example, value 100, ATR 2 and multiplier 1.5 give 103 and 97.
      afYHi(i) = CLeastSquares.Value(fCoefA, fCoefB, nX) + (oData.afATR(nX) * fMultiplier)
      anXLo(i) = CShort(nX)
      afYLo(i) = CLeastSquares.Value(fCoefA, fCoefB, nX) - (oData.afATR(nX) * fMultiplier)
      nX = nX + 1
    Next i
  End Sub

  'Same as above but using Coefs as single precision values
  Public Sub ATRBands(ByVal fMultiplier As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fCoefA As Single, ByVal fCoefB As Single, _
                      ByRef anXHi() As Short, ByRef afYHi() As Single, ByRef anXLo() As Short, ByRef afYLo() As Single, ByVal oDP As CallaRo.CNSDPBase)
    ' Same construction with Single coefficients, Short x arrays and the ATR read from oDP.ATR
    ' instead of a stored array.
    Dim i As Integer
    Dim nRange As Integer
    Dim nX As Integer
    nRange = nEndRec - nStartRec
    nX = nStartRec
    ReDim anXHi(0 To nRange)
    ReDim afYHi(0 To nRange)
    ReDim anXLo(0 To nRange)
    ReDim afYLo(0 To nRange)

    For i = 0 To nRange
      anXHi(i) = CShort(nX)
      afYHi(i) = CLeastSquares.Value(fCoefA, fCoefB, nX) + (oDP.ATR(nX) * fMultiplier)
      anXLo(i) = CShort(nX)
      afYLo(i) = CLeastSquares.Value(fCoefA, fCoefB, nX) - (oDP.ATR(nX) * fMultiplier)
      nX = nX + 1
    Next i
  End Sub


  'Same as above but using a price for the center of the band.
  Public Sub ATRBands(ByVal fMultiplier As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fPrice As Single, _
                      ByRef anXHi() As Short, ByRef afYHi() As Single, ByRef anXLo() As Short, ByRef afYLo() As Single, ByVal oDP As CallaRo.CNSDPBase)
    ' The band is centred on the fixed fPrice, so only the ATR term changes from point to point.
    Dim i As Integer
    Dim nRange As Integer
    Dim nX As Integer
    nRange = nEndRec - nStartRec
    nX = nStartRec
    ReDim anXHi(0 To nRange)
    ReDim afYHi(0 To nRange)
    ReDim anXLo(0 To nRange)
    ReDim afYLo(0 To nRange)

    For i = 0 To nRange
      anXHi(i) = CShort(nX)
      afYHi(i) = fPrice + (oDP.ATR(nX) * fMultiplier)
      anXLo(i) = CShort(nX)
      afYLo(i) = fPrice - (oDP.ATR(nX) * fMultiplier)
      nX = nX + 1
    Next i
  End Sub

End Module
