' Collects detected chart patterns into a SortedList keyed by structPatternKey, applies a
' formed/forming filter as each one is added, and later reads the list back, in key order, as
' result or data arrays. Dates are derived from record numbers through the data provider when a
' pattern is added, and RebuildPattern maps a stored result's dates back to record numbers. The
' rest of the module holds shared geometry helpers: slope bucketing into signed integer codes,
' term and length descriptors, distances, and ATR bands around a least-squares line or a flat
' price.
Imports CallaRo.CPatternBase

Public Module modCommonPattern
    Public Const nLOW As Integer = 0
    Public Const nHIGH As Integer = 1
    ''' <summary>
    ''' Filter modes for AddNewPattern: FormedOnly keeps only enuTypeFormed, ReturnAll keeps every
    ''' type, and FormedAndFormingOnly keeps Formed and Forming.
    ''' </summary>
    Public Enum enuPatterns
        enuPatternsFormedOnly = -1
        enuPatternsReturnAll = CInt(0)
        enuPatternsFormedAndFormingOnly = 1
    End Enum

    ''' <summary>
    ''' One detected pattern; tKey is both its identity and its sort position in the SortedList, and
    ''' the three dates mirror the key's record numbers plus nFormRec.
    ''' </summary>
    Public Structure structPatterns
        Public tKey As structPatternKey
        Public dEndDate As Date
        Public dStartDate As Date
        Public dFormDate As Date
        Public nFormRec As Integer
        Public nDirection As enuSignalSign
        Public nTerm As CallaRo.enuTerm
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
        ''' Copies only the reported fields; the arrays are reference types, so the result shares
        ''' anBlobData and afMeasurments with this structure rather than owning copies.
        ''' </summary>
        Public Function CopyToPatternResult() As TypePatternResult
            Dim tPatResult As TypePatternResult

            tPatResult.anBlobData = anBlobData
            tPatResult.dEndDate = dEndDate
            tPatResult.dFormDate = dFormDate
            tPatResult.dStartDate = dStartDate
            tPatResult.nDirection = nDirection
            tPatResult.nTerm = nTerm
            tPatResult.nType = tKey.nType
            tPatResult.sDescription = sDescription
            tPatResult.sPatternKey = sPatternKey

            tPatResult.sPatternName = sPatternName

            tPatResult.afMeasurements = afMeasurments

            Return tPatResult
        End Function

        ''' <summary>
        ''' The record range comes from tKey; form record, description and blob are not carried
        ''' over.
        ''' </summary>
        Public Function CopyToPatternData() As TypePatternData
            Dim tData As TypePatternData

            tData.dEndDate = dEndDate
            tData.dStartDate = dStartDate
            tData.nEndRec = tKey.nEndRec
            tData.nDirection = nDirection
            tData.nStartRec = tKey.nStartRec
            tData.nTerm = nTerm
            tData.sPatternCode = sPatternCode
            tData.sSlopeCode = sSlopeCode
            tData.sTimeCode = sTimeCode
            tData.nType = tKey.nType

            Return tData
        End Function

        ' Only date and key stuff is restored.
        ' returns true if error
        Public Function RebuildPattern(ByVal tResult As TypePatternResult, ByVal oDP As CallaRo.CNSDPBase) As Boolean
            ' Modifies this structure in place, so it must be called on a variable, not on a copy
            ' unboxed from the list; measurements, distances and oBlob keep whatever they held
            ' before.
            Dim sTermCode As String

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

            modPatternUtils.ParseThePatternKey(sPatternKey, sTermCode, sPatternCode, sSlopeCode, sTimeCode)

            ' A term code other than S, M or L leaves nTerm unchanged.
            Select Case sTermCode
                Case "S"
                    nTerm = CallaRo.enuTerm.enuTermShort
                Case "M"
                    nTerm = CallaRo.enuTerm.enuTermMed
                Case "L"
                    nTerm = CallaRo.enuTerm.enuTermLong
            End Select
            anBlobData = tResult.anBlobData
            ' True when any of the three date lookups returned -1; all three are evaluated because
            ' Or does not short-circuit.
            Return tKey.nStartRec = -1 Or tKey.nEndRec = -1 Or nFormRec = -1
        End Function
    End Structure

    ' Share to RTG Run time engine
    Partial Public Structure structPatternKey
        Implements IComparer, IComparable

        Public nStartRec As Integer
        Public nEndRec As Integer
        Public nType As enuPatternType

        ''' <summary>
        ''' Delegates to Compare with itself as the first argument, so the SortedList's ordering and
        ''' its Contains duplicate check both follow Compare.
        ''' </summary>
        Public Function CompareTo(y As Object) As Integer Implements IComparable.CompareTo
            Return Compare(Me, y)
        End Function
    End Structure

    ''' <summary>
    ''' Fills the three dates into the caller's structure even when the pattern is then rejected;
    ''' the first pattern added for a key wins and later ones with an equal key are dropped
    ''' silently.
    ''' </summary>
    Public Sub AddNewPattern(ByRef tPattern As structPatterns, ByRef slPatternData As SortedList, ByVal oDP As CallaRo.CNSDPBase, ByVal nPatternsToReturn As enuPatterns)
        tPattern.dStartDate = oDP.Date(tPattern.tKey.nStartRec)
        tPattern.dFormDate = oDP.Date(tPattern.nFormRec)
        tPattern.dEndDate = oDP.Date(tPattern.tKey.nEndRec)
        If not slPatternData.Contains(tPattern.tKey) Then
            ' We only check it here for efficiency so we don't re-check for every call.
            ' May cause a race condition.
            If Not(tPattern.tKey.nType <> enuPatternType.enuTypeFormed And nPatternsToReturn <> enuPatterns.enuPatternsReturnAll)  Then
                ' Reached when the type is Formed or the mode is ReturnAll, e.g. a Breakout-style
                ' forming type under ReturnAll is kept here.
                slPatternData.Add(tPattern.tKey, tPattern)
            ElseIf nPatternsToReturn = enuPatterns.enuPatternsFormedAndFormingOnly And tPattern.tKey.nType = enuPatternType.enuTypeForming Then
                ' The only other accepted case: a Forming pattern under FormedAndFormingOnly; any
                ' other non-formed type under that mode, and every non-formed type under
                ' FormedOnly, is not added.
                slPatternData.Add(tPattern.tKey, tPattern)
            End If
        End If
    End Sub
    
    ''' <summary>
    ''' Builds a structPatterns from loose parameters and applies the same duplicate check and
    ''' filter as the overload above; anBlob and afMeasurements are stored by reference.
    ''' </summary>
    Public Sub AddNewPattern(ByVal nTerm As CallaRo.enuTerm, ByVal sPatternCode As String, ByVal sSlopeCode As String, ByVal sTimeCode As String, ByVal sPatternKey As String, ByVal sPatternDesc As String, ByVal sPatternName As String, ByVal nStartRec As Integer, ByVal nFormRec As Integer, ByVal nEndRec As Integer, ByVal nType As CallaRo.CPatternBase.enuPatternType, ByVal nDirection As CallaRo.CPatternBase.enuSignalSign, ByVal oBlob As Object, ByVal anBlob() As Byte, ByRef slPatternData As SortedList, ByVal oDP As CallaRo.CNSDPBase, ByVal afMeasurements() As Single, ByVal nPatternsToReturn As enuPatterns, ByVal nMinDistance As Integer, ByVal nMaxDistance As Integer)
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
        If not slPatternData.Contains(tPattern.tKey) Then
            ' We only check it here for efficiency so we don't re-check for every call.
            ' May cause a race condition.
            If Not(tPattern.tKey.nType <> enuPatternType.enuTypeFormed And nPatternsToReturn <> enuPatterns.enuPatternsReturnAll)  Then
                slPatternData.Add(tPattern.tKey, tPattern)
            ElseIf nPatternsToReturn = enuPatterns.enuPatternsFormedAndFormingOnly And tPattern.tKey.nType = enuPatternType.enuTypeForming Then
                slPatternData.Add(tPattern.tKey, tPattern)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing, not an empty array, for a missing or empty list; otherwise one result per
    ''' entry in the list's key order.
    ''' </summary>
    Public Function GetResults(ByRef slPatternData As SortedList) As TypePatternResult()
        Dim atPatResult() As TypePatternResult
        Dim tPattern As structPatterns
        Dim n As Integer

        If slPatternData Is Nothing OrElse slPatternData.Count = 0 Then Return Nothing

        ReDim atPatResult(slPatternData.Count - 1)

        For n = 0 To slPatternData.Count - 1
            ' GetByIndex yields a boxed value, so CType produces a copy; changes to tPattern do
            ' not reach the list.
            tPattern = CType(slPatternData.GetByIndex(n), structPatterns)
            atPatResult(n) = tPattern.CopyToPatternResult()
        Next n

        Return atPatResult
    End Function

    ''' <summary>
    ''' Same contract as GetResults: Nothing for a missing or empty list, else entries in key order.
    ''' </summary>
    Public Function GetData(ByRef slPatternData As SortedList) As TypePatternData()
        Dim atPatData() As TypePatternData
        Dim tPattern As structPatterns
        Dim n As Integer

        If slPatternData Is Nothing OrElse slPatternData.Count = 0 Then Return Nothing

        ReDim atPatData(slPatternData.Count - 1)

        For n = 0 To slPatternData.Count - 1
            tPattern = CType(slPatternData.GetByIndex(n), structPatterns)
            atPatData(n) = tPattern.CopyToPatternData()
        Next n

        Return atPatData
    End Function

    ''' <summary>
    ''' Intraday slopes are multiplied by 5 and minute slopes by (60 / Compression) * 6.5 before the
    ''' common factor of 250; e.g. 0.001 at 15-minute compression gives 0.001 * 4 * 6.5 * 250 = 6.5,
    ''' while other periodicities just get 0.001 * 250 = 0.25.
    ''' </summary>
    Public Function NormalizedSlope(ByVal oTLData As CTrendline.structData, ByVal fSlope As Single) As Single
        If oTLData.oDP.Periodicity = CallaRo.enuPeriodicity.enuPeriodicityIntraDay Then
            fSlope = fSlope * 5
        ElseIf oTLData.oDP.Periodicity = CallaRo.enuPeriodicity.enuPeriodicityMinutes Then
            fSlope = fSlope * (60 / oTLData.oDP.Compression) * 6.5
        End If
        NormalizedSlope = fSlope * 250
    End Function

    ''' <summary>
    ''' Produces sign letter plus magnitude, e.g. slope 0.1 is about 5.71 degrees, which buckets to
    ''' 4 and gives "P4"; -0.1 gives "M4" and 0 gives "Z0".
    ''' </summary>
    Public Function LineSlopeWithSign(ByVal dSlope As Double) As String
        Dim sSlope As String
        Dim nSlope As Integer

        nSlope = LineSlopeAsInteger(dSlope, sSlope)

        LineSlopeWithSign = sSlope & Math.Abs(nSlope)
    End Function

    ''' <summary>
    ''' Buckets by degrees: up to 0.05 is 0, up to 0.25 is 1, up to 1 is 2, beyond that Round(deg /
    ''' 2.5) + 2, all carrying the sign; 1.1 degrees gives Round(0.44) + 2 = 2 and 2 degrees gives 1
    ''' + 2 = 3.
    ''' </summary>
    Public Function LineSlopeAsInteger(ByVal dSlope As Double, ByRef sSign As String) As Integer
        Dim dDegrees As Double

        dDegrees = LineSlopeInDegrees(dSlope)
        If Math.Abs(dDegrees) <= 0.05 Then
            LineSlopeAsInteger = 0
        ElseIf Math.Abs(dDegrees) <= 0.25 Then
            LineSlopeAsInteger = 1 * Math.Sign(dDegrees)
        ElseIf Math.Abs(dDegrees) <= 1 Then
            LineSlopeAsInteger = 2 * Math.Sign(dDegrees)
        Else
            ' Math.Round rounds halves to even, so 3.75 degrees (1.5) becomes 2 + 2 = 4 and 6.25
            ' degrees (2.5) also becomes 2 + 2 = 4.
            LineSlopeAsInteger = CInt(Math.Round(dDegrees / 2.5)) + 2 * Math.Sign(dDegrees)
        End If

        ' The letter follows the bucketed integer, not the raw angle, so a tiny nonzero slope that
        ' buckets to 0 is reported as "Z".
        sSign = CStr(IIf(System.Math.Sign(LineSlopeAsInteger) > 0, "P", IIf(System.Math.Sign(LineSlopeAsInteger) < 0, "M", "Z")))
    End Function

    Public Function LineSlopeInDegrees(ByVal dSlope As Double) As Double
        Dim dAngle As Double

        ' Atan keeps the result strictly between -90 and 90 degrees for any finite slope.
        dAngle = Math.Atan(dSlope) * (180 / Math.PI)
        LineSlopeInDegrees = dAngle
    End Function

    ''' <summary>
    ''' Lengths up to 16 are Short, 17 to 32 Medium and 33 or more Long; zero and negative lengths
    ''' are Short.
    ''' </summary>
    Public Function TermDesc(ByVal nLength As Integer) As CallaRo.enuTerm
        If nLength <= 16 Then
            TermDesc = CallaRo.enuTerm.enuTermShort
        ElseIf nLength <= 32 Then
            TermDesc = CallaRo.enuTerm.enuTermMed
        Else
            TermDesc = CallaRo.enuTerm.enuTermLong
        End If
    End Function

    Public Function TermAsPivotTerm(ByVal nTerm As CallaRo.enuTerm) As CallaRo.enuTerm
        TermAsPivotTerm = nTerm
    End Function

    ''' <summary>
    ''' Divides by 10 in floating point, rounds halves to even and drops the sign, e.g. 25 gives
    ''' "2", 35 gives "4" and -26 gives "3".
    ''' </summary>
    Public Function LengthDescriptor(ByVal nLength As Integer) As String
        Return CStr(Math.Abs(CInt(Math.Round(nLength / 10))))
    End Function

    ''' <summary>
    ''' Uses the same buckets and sign letters as LineSlopeAsInteger; the two are independent
    ''' copies, so a change to one does not affect the other.
    ''' </summary>
    Public Function LineSlopeAsIntegerDescriptor(ByVal dSlope As Double, ByRef sSign As String) As Integer
        Dim dDegrees As Double

        dDegrees = LineSlopeInDegrees(dSlope)
        If Math.Abs(dDegrees) <= 0.05 Then
            LineSlopeAsIntegerDescriptor = 0
        ElseIf Math.Abs(dDegrees) <= 0.25 Then
            LineSlopeAsIntegerDescriptor = 1 * Math.Sign(dDegrees)
        ElseIf Math.Abs(dDegrees) <= 1 Then
            LineSlopeAsIntegerDescriptor = 2 * Math.Sign(dDegrees)
        Else
            LineSlopeAsIntegerDescriptor = CInt(Math.Round(dDegrees / 2.5)) + 2 * Math.Sign(dDegrees)
        End If

        sSign = CStr(IIf(System.Math.Sign(LineSlopeAsIntegerDescriptor) > 0, "P", IIf(System.Math.Sign(LineSlopeAsIntegerDescriptor) < 0, "M", "Z")))
    End Function

    ' All of these assume units are  1 day for each unit.
    Public Function XDist(ByVal nX1 As Integer, ByVal nX2 As Integer) As Integer
        Return Math.Abs(nX2 - nX1)
    End Function

    ' All of these assume units are  1 day for each unit.
    Public Function YDist(ByVal fY1 As Single, ByVal fY2 As Single) As Single
        Return Math.Abs(fY2 - fY1)
    End Function

    ' All of these assume units are  1 day for each unit.
    Public Function XYDist(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Single
        ' Computed in Double by Sqrt, then narrowed to Single on return.
        Return Math.Sqrt((fX2 - fX1) ^ 2 + (fY2 - fY1) ^ 2)
    End Function

    ' All of these assume units are  1 day for each unit.
    Public Function APSY(ByVal fY1 As Single, ByVal fY2 As Single, ByVal fAPS As Single) As Double
        ' Rise expressed as a percentage of fAPS, e.g. Y1 10, Y2 12, fAPS 4 gives 50; a zero fAPS
        ' yields infinity or NaN rather than an exception.
        Return (fY2 - fY1) / fAPS * 100.0!
    End Function

    ' All of these assume units are  1 day for each unit.
    Public Function APSSlope(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fAPS As Single) As Double
        Dim dAPSY As Double

        dAPSY = (fY2 - fY1) / fAPS * 100.0!
        ' The percentage rise per X unit, e.g. 50 over X 0 to 5 gives 10; equal X values yield
        ' infinity or NaN.
        Return dAPSY / (fX2 - fX1)
    End Function

    ''' <summary>
    ''' nNumItems is the count of slots already used; a Nothing array gets one slot, and a full one
    ''' (UBound 3 for 4 items) grows to UBound 8 with contents kept; otherwise the array is left
    ''' unchanged.
    ''' </summary>
    Public Sub Alloc(ByRef aItems() As Integer, ByVal nNumItems As Integer)
        If aItems Is Nothing Then
            ReDim aItems(0)
        ElseIf UBound(aItems) = nNumItems - 1 Then
            ReDim Preserve aItems(nNumItems * 2)
        End If
    End Sub

    ''' <summary>
    ''' Builds upper and lower bands at a distance of ATR times fMultiplier from the least-squares
    ''' line, one point per record from nStartRec to nEndRec inclusive, e.g. records 100 to 104 give
    ''' five points in each array.
    ''' </summary>
    Public Sub ATRBands(ByVal fMultiplier As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fCoefA As Double, ByVal fCoefB As Double, ByRef anXHi() As Integer, ByRef afYHi() As Single, ByRef anXLo() As Integer, ByRef afYLo() As Single, ByVal oData As CTrendline.structData, oIndicatorLib As CallaRo.CIndicatorLibBase)
        Dim n As Integer
        Dim nLength As Integer
        Dim nCurr As Integer

        If oData.afATR Is Nothing Then
            ' The 14-period ATR is only computed when oData has none yet, so an existing ATR of
            ' another period is reused as is.
            Call oData.InitAverageTrueRange(14, oIndicatorLib)
        End If

        nLength = nEndRec - nStartRec
        nCurr = nStartRec
        ReDim anXHi(nLength)
        ReDim afYHi(nLength)
        ReDim anXLo(nLength)
        ReDim afYLo(nLength)
        For n = 0 To nLength
            ' Record numbers are stored as Integer, with no 16-bit limit.
            anXHi(n) = nCurr
            afYHi(n) = CLeastSquares.Value(fCoefA, fCoefB, nCurr) + oData.afATR(nCurr) * fMultiplier
            anXLo(n) = nCurr
            afYLo(n) = CLeastSquares.Value(fCoefA, fCoefB, nCurr) - oData.afATR(nCurr) * fMultiplier
            nCurr += 1
        Next n
    End Sub

    ''' <summary>
    ''' Same band construction with Single coefficients and ATR taken from the data provider; CShort
    ''' raises an overflow error for record numbers above 32767.
    ''' </summary>
    Public Sub ATRBands(ByVal fMultiplier As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fCoefA As Single, ByVal fCoefB As Single, ByRef anXHi() As Short, ByRef afYHi() As Single, ByRef anXLo() As Short, ByRef afYLo() As Single, ByVal oDP As CallaRo.CNSDPBase)
        Dim n As Integer
        Dim nLength As Integer
        Dim nCurr As Integer

        nLength = nEndRec - nStartRec
        nCurr = nStartRec
        ReDim anXHi(nLength)
        ReDim afYHi(nLength)
        ReDim anXLo(nLength)
        ReDim afYLo(nLength)
        For n = 0 To nLength
            anXHi(n) = CShort(nCurr)
            afYHi(n) = CLeastSquares.Value(fCoefA, fCoefB, nCurr) + oDP.ATR(nCurr) * fMultiplier
            anXLo(n) = CShort(nCurr)
            afYLo(n) = CLeastSquares.Value(fCoefA, fCoefB, nCurr) - oDP.ATR(nCurr) * fMultiplier
            nCurr += 1
        Next n
    End Sub

    ''' <summary>
    ''' Flat variant: bands sit at ATR times fMultiplier around a constant fPrice instead of a
    ''' fitted line, with the same inclusive record range and Short record limit.
    ''' </summary>
    Public Sub ATRBands(ByVal fMultiplier As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fPrice As Single, ByRef anXHi() As Short, ByRef afYHi() As Single, ByRef anXLo() As Short, ByRef afYLo() As Single, ByVal oDP As CallaRo.CNSDPBase)
        Dim n As Integer
        Dim nLength As Integer
        Dim nCurr As Integer

        nLength = nEndRec - nStartRec
        nCurr = nStartRec
        ReDim anXHi(nLength)
        ReDim afYHi(nLength)
        ReDim anXLo(nLength)
        ReDim afYLo(nLength)
        For n = 0 To nLength
            anXHi(n) = CShort(nCurr)
            afYHi(n) = fPrice + oDP.ATR(nCurr) * fMultiplier
            anXLo(n) = CShort(nCurr)
            afYLo(n) = fPrice - oDP.ATR(nCurr) * fMultiplier
            nCurr += 1
        Next n
    End Sub

End Module
