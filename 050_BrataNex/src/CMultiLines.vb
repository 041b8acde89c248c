' Keeps a set of polylines and text labels whose X positions are record indices into a data
' provider, with float Y values, and hands them to a plot object for drawing in the price or full
' chart zone. Lines live in parallel arrays indexed by handle (points, box style, point count,
' style index), and labels live in a second set of parallel arrays. Both sets grow in blocks of 16
' as items are added. The sets can be written to and rebuilt from a flat Object array or a binary
' byte stream, where X is stored as a date so that reading back maps each date to a record again.
Imports CallaRo

Public Class CMultiLines
    ''' <summary>
    ''' Number of slots added whenever a line or label array runs out of room.
    ''' </summary>
    Private Const nALLOCATIONSIZE As Integer = 16

    ''' <summary>
    ''' Jagged per-line point arrays: manX(handle)(k) is a record index and mafY(handle)(k) is its
    ''' value; each inner array is sized to that line's point count.
    ''' </summary>
    Private manX()() As Integer
    Private mafY()() As Single
    Private manBox() As Integer
    Private manNumPoints() As Integer
    Private manStyleIndex() As Short
    ''' <summary>
    ''' Number of slots in use; the outer arrays may be longer, so loops stop at this count, not at
    ''' the array length.
    ''' </summary>
    Private mnNumLines As Integer

    Private manXStr() As Integer
    Private mafYStr() As Single
    Private masStr() As String
    Private manFontIndex() As Integer
    ''' <summary>
    ''' Count of labels in use, which works the same way as mnNumLines for the label arrays.
    ''' </summary>
    Private mnNumStrings As Integer

    ''' <summary>
    ''' Clears the line data only; the label arrays and mnNumStrings are left as they are. It
    ''' returns Nothing so a caller can write obj = obj.Dispose().
    ''' </summary>
    Public Function Dispose() As CMultiLines
        manX = Nothing
        mafY = Nothing
        manBox = Nothing
        manNumPoints = Nothing
        manStyleIndex = Nothing
        mnNumLines = 0
        Return Nothing
    End Function

    Public ReadOnly Property NumLines() As Integer
        Get
            Return mnNumLines
        End Get
    End Property

    Public ReadOnly Property NumStrings() As Integer
        Get
            Return mnNumStrings
        End Get
    End Property

#Region "Manage Line"

    ''' <summary>
    ''' Adds a two-point segment and returns its handle, the slot index. It returns -1 if either X
    ''' is outside 0 to oDP.NumRec - 1.
    ''' </summary>
    Public Function AddNewLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByVal nStyleIndex As Integer, ByVal nBox As enuBoxStyle, ByVal oDP As CNSDPBase) As Integer
        Dim nN As int32

        If (System.Math.Min(nX1, nX2) < 0) Then Return -1
        If (System.Math.Max(nX1, nX2) >= oDP.NumRec) Then Return -1

        ' An empty set allocates fresh arrays of 16. Otherwise the arrays grow by 16 only when
        ' full: adding the 17th line finds length 16, 17 > 16, and grows every array to 32.
        If (mnNumLines = 0) Then
            nN = nALLOCATIONSIZE
            ReDim manX(nN - 1)
            ReDim mafY(nN - 1)
            ReDim manBox(nN - 1)
            ReDim manNumPoints(nN - 1)
            ReDim manStyleIndex(nN - 1)
        Else
            nN = manNumPoints.Length
            If ((mnNumLines + 1) > nN) Then
                nN = nN + nALLOCATIONSIZE
                ReDim Preserve manX(nN - 1)
                ReDim Preserve mafY(nN - 1)
                ReDim Preserve manBox(nN - 1)
                ReDim Preserve manNumPoints(nN - 1)
                ReDim Preserve manStyleIndex(nN - 1)
            End If
        End If
        ' Each new line gets its own two-slot inner array. Later appends resize that inner array
        ' without touching any other line.
        ReDim manX(mnNumLines)(1)
        ReDim mafY(mnNumLines)(1)
        manX(mnNumLines)(0) = nX1
        mafY(mnNumLines)(0) = fY1
        manX(mnNumLines)(1) = nX2
        mafY(mnNumLines)(1) = fY2
        manNumPoints(mnNumLines) = 2
        manBox(mnNumLines) = nBox
        manStyleIndex(mnNumLines) = nStyleIndex
        mnNumLines += 1

        Return (mnNumLines - 1)
    End Function

    ''' <summary>
    ''' Adds a line from caller arrays that must each hold exactly nNumPoints items; the arrays are
    ''' cloned, so later changes by the caller do not reach the stored line.
    ''' </summary>
    Public Function AddNewLine(ByVal anX() As Integer, ByVal afY() As Single, ByVal nNumPoints As Integer, ByVal nStyleIndex As Integer, ByVal nBox As enuBoxStyle) As Integer
        Dim nN As int32

        If (nNumPoints = 0) Then Return -1
        If ((anX Is Nothing) Or (afY Is Nothing)) Then Return -1
        If ((UBound(anX) <> (nNumPoints - 1)) Or (UBound(afY) <> (nNumPoints - 1))) Then Return -1

        If (mnNumLines = 0) Then
            nN = nALLOCATIONSIZE
            ReDim manX(nN - 1)
            ReDim mafY(nN - 1)
            ReDim manBox(nN - 1)
            ReDim manNumPoints(nN - 1)
            ReDim manStyleIndex(nN - 1)
        Else
            nN = manNumPoints.Length
            If ((mnNumLines + 1) > nN) Then
                nN = nN + nALLOCATIONSIZE
                ReDim Preserve manX(nN - 1)
                ReDim Preserve mafY(nN - 1)
                ReDim Preserve manBox(nN - 1)
                ReDim Preserve manNumPoints(nN - 1)
                ReDim Preserve manStyleIndex(nN - 1)
            End If
        End If
        manX(mnNumLines) = CType(anX.Clone(), Integer())
        mafY(mnNumLines) = CType(afY.Clone(), Single())
        manNumPoints(mnNumLines) = nNumPoints
        manBox(mnNumLines) = nBox
        manStyleIndex(mnNumLines) = nStyleIndex
        mnNumLines += 1

        Return (mnNumLines - 1)
    End Function

    ''' <summary>
    ''' Adds one point to the end of an existing line by growing its inner arrays by one slot, and
    ''' returns the handle, or -1 for an unknown handle.
    ''' </summary>
    Public Function AppendToLine(ByVal nHandle As Integer, ByVal nX As Integer, ByVal afY As Single) As Integer
        If ((nHandle < 0) Or (nHandle >= mnNumLines)) Then Return -1

        ReDim Preserve manX(nHandle)(manNumPoints(nHandle))
        ReDim Preserve mafY(nHandle)(manNumPoints(nHandle))
        manX(nHandle)(manNumPoints(nHandle)) = nX
        mafY(nHandle)(manNumPoints(nHandle)) = afY
        manNumPoints(nHandle) += 1

        Return nHandle
    End Function

    ''' <summary>
    ''' Adds a batch of points to a line. With n stored points and m new ones, the new upper bound
    ''' is n + m - 1, the copies go into slots n to n + m - 1, and the count becomes n + m.
    ''' </summary>
    Public Function AppendToLine(ByVal nHandle As Integer, ByVal anX() As Integer, ByVal afY() As Single) As Integer
        Dim nI As int32

        If ((nHandle < 0) Or (nHandle >= mnNumLines)) Then Return -1
        If ((anX Is Nothing) Or (afY Is Nothing)) Then Return -1
        If (UBound(anX) <> UBound(afY)) Then Return -1

        ReDim Preserve manX(nHandle)(manNumPoints(nHandle) + UBound(anX))
        ReDim Preserve mafY(nHandle)(manNumPoints(nHandle) + UBound(afY))
        For nI = 0 To UBound(anX)
            manX(nHandle)(manNumPoints(nHandle) + nI) = anX(nI)
            mafY(nHandle)(manNumPoints(nHandle) + nI) = afY(nI)
        Next nI
        manNumPoints(nHandle) += UBound(anX) + 1

        Return nHandle
    End Function

    ''' <summary>
    ''' Hands back clones of the line's point arrays plus its count, style and box, and returns the
    ''' handle, or -1 when the handle is at or past mnNumLines.
    ''' </summary>
    Public Function GetLine(ByVal nHandle As Integer, ByRef anX() As Integer, ByRef afY() As Single, ByRef nNumPoints As Integer, ByRef nStyleIndex As Integer, ByRef nBox As enuBoxStyle) As Integer
        If ((mnNumLines <= 0) Or (mnNumLines <= nHandle)) Then Return -1

        anX = CType(manX(nHandle).Clone(), Integer())
        afY = CType(mafY(nHandle).Clone(), Single())
        nNumPoints = manNumPoints(nHandle)
        nStyleIndex = manStyleIndex(nHandle)
        nBox = manBox(nHandle)

        Return nHandle
    End Function

    ''' <summary>
    ''' Adds a text label at a record index and value. Its arrays grow in blocks like the line
    ''' arrays, and the return value is the new label's handle.
    ''' </summary>
    Public Function AddString(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nFontIndex As Integer, ByVal sString As String) As Integer
        Dim nN As int32

        If (mnNumStrings = 0) Then
            nN = nALLOCATIONSIZE
            ReDim manXStr(nN - 1)
            ReDim mafYStr(nN - 1)
            ReDim masStr(nN - 1)
            ReDim manFontIndex(nN - 1)
        Else
            nN = masStr.Length
            If ((mnNumStrings + 1) > nN) Then
                nN = nN + nALLOCATIONSIZE
                ReDim Preserve manXStr(nN - 1)
                ReDim Preserve mafYStr(nN - 1)
                ReDim Preserve masStr(nN - 1)
                ReDim Preserve manFontIndex(nN - 1)
            End If
        End If
        manXStr(mnNumStrings) = nX1
        mafYStr(mnNumStrings) = fY1
        masStr(mnNumStrings) = sString
        manFontIndex(mnNumStrings) = nFontIndex
        mnNumStrings += 1

        Return (mnNumStrings - 1)
    End Function

    ''' <summary>
    ''' Copies one label's fields into the ByRef arguments. It returns -1 when the handle is at or
    ''' past mnNumStrings.
    ''' </summary>
    Public Function GetString(ByVal nHandle As Integer, ByRef anX As Integer, ByRef afY As Single, ByRef nFontIndex As Integer, ByRef sString As String) As Integer
        If ((mnNumStrings <= 0) Or (mnNumStrings <= nHandle)) Then Return -1

        anX = manXStr(nHandle)
        afY = mafYStr(nHandle)
        nFontIndex = manFontIndex(nHandle)
        sString = masStr(nHandle)

        Return nHandle
    End Function

#End Region

#Region "Save and Load"

    ''' <summary>
    ''' Replaces the line data with clones of the given arrays. The outer size comes from anX, the
    ''' count in use comes from nNumLines, and labels are left unchanged.
    ''' </summary>
    Public Sub LoadAllLines(ByVal anX()() As Integer, ByVal afY()() As Single, ByVal anBox() As Integer, ByVal anNumPoints() As Integer, ByVal anStyleIndex() As Short, ByVal nNumLines As Integer)
        Dim nI As int32, nN As int32

        nN = UBound(anX)
        ReDim manX(nN)
        ReDim mafY(nN)
        For nI = 0 To nN
            manX(nI) = CType(anX(nI).Clone(), Integer())
            mafY(nI) = CType(afY(nI).Clone(), Single())
        Next nI
        manBox = CType(anBox.Clone(), Integer())
        manNumPoints = CType(anNumPoints.Clone(), Integer())
        manStyleIndex = CType(anStyleIndex.Clone(), Short())

        mnNumLines = nNumLines
    End Sub

    ''' <summary>
    ''' Appends this object to a flat Object array and returns it; the ByRef argument is also
    ''' replaced. Layout: line count (Short), then per line n Dates, n Singles and a Short style;
    ''' then label count (Short), then per label Date, Single, Short font and String. Box styles are
    ''' not written.
    ''' </summary>
    Public Function ExportDYObj(ByRef oDYObj() As Object, ByVal oDP As CNSDPBase) As Object()
        Dim nL As int32, nK As int32, nS As int32, nT As int32, nO As int32

        If (oDYObj Is Nothing) Then
            nO = 0
        Else
            nO = oDYObj.Length
        End If
        ' The first new slot holds the line count, so existing content in oDYObj is kept ahead of
        ' it.
        ReDim Preserve oDYObj(nO)
        oDYObj(nO) = CType(mnNumLines, Short)
        nO = nO + 1
        For nS = 0 To (mnNumLines - 1)
            ' For a line with 2 points, nT = 2 and nL = 5: Dates at nO and nO+1, values at nO+2
            ' and nO+3, style at nO+4.
            nT = manX(nS).Length
            nL = 2 * nT + 1
            ReDim Preserve oDYObj(nO + nL - 1)
            For nK = 0 To UBound(manX(nS))
                oDYObj(nO + nK) = oDP.Date(manX(nS)(nK))
                oDYObj(nO + nK + nT) = mafY(nS)(nK)
            Next nK
            oDYObj(nO + nL - 1) = manStyleIndex(nS)
            nO = nO + nL
        Next nS

        'String
        ReDim Preserve oDYObj(nO + 4 * mnNumStrings)
        oDYObj(nO) = CType(mnNumStrings, Short)
        nO = nO + 1
        For nS = 0 To (mnNumStrings - 1)
            oDYObj(nO) = oDP.Date(manXStr(nS))
            oDYObj(nO + 1) = mafYStr(nS)
            oDYObj(nO + 2) = CType(manFontIndex(nS), Short)
            oDYObj(nO + 3) = masStr(nS)
            nO = nO + 4
        Next nS

        Return oDYObj
    End Function

    ''' <summary>
    ''' Rebuilds lines and labels from the layout that ExportDYObj writes, starting at nStart. On
    ''' success it returns the index just past the data read. On any error it clears all state and
    ''' returns -1.
    ''' </summary>
    Public Function ImportDYObj(ByVal oDYObj() As Object, ByVal nStart As Integer, ByVal oDP As CNSDPBase) As Integer
        Dim nNumLines As Integer, nLL As int32, nI As int32, nO As int32, nIndex As int32, nK As int32
        Dim nNumPoints As Integer, nNumStrings As Integer
        Dim bError As Boolean

        'Line
        nI = nStart
        If ((oDYObj Is Nothing) OrElse (oDYObj.Length < 1)) Then
            bError = True
        Else
            nNumLines = CInt(oDYObj(nI))
            nLL = nNumLines - 1
            nI = nI + 1

            ReDim manX(nLL)
            ReDim mafY(nLL)
            ReDim manNumPoints(nLL)
            ReDim manStyleIndex(nLL)
            ReDim manBox(nLL)
            For nO = 0 To nLL
                ' A line's point count is not stored in this layout. It is found by counting
                ' consecutive Date entries, which works because the values that follow are
                ' Singles, not Dates.
                nIndex = 0 : While ((nI + nIndex) < oDYObj.Length) AndAlso (oDYObj(nI + nIndex).GetType Is GetType(Date)) : nIndex = nIndex + 1 : End While
                nNumPoints = nIndex - 1
                ' The line needs n values, a style slot and at least one more slot after it. With
                ' n Dates starting at nI, the style sits at nI + 2n.
                If ((nIndex = 0) OrElse (oDYObj.Length <= nI + 2 * nIndex + 1)) Then
                    bError = True
                Else
                    For nK = 0 To nNumPoints
                        If (oDYObj(nI + nK + nIndex).GetType IsNot GetType(Single)) Then bError = True
                    Next nK

                    If (oDYObj(nI).GetType IsNot GetType(Date)) Then bError = True
                    If (oDYObj(nI + 2 * nIndex).GetType IsNot GetType(Short)) Then bError = True
                End If

                If (Not bError) Then
                    ' nNumPoints is the upper bound here, one less than the number of Dates found.
                    ReDim Preserve manX(nO)(nNumPoints), mafY(nO)(nNumPoints)
                    For nK = 0 To nNumPoints
                        ' Maps each date back to a record index. -1 means the provider has no
                        ' record for that date, which marks the whole import as failed.
                        manX(nO)(nK) = oDP.FindRecordByDate(oDYObj(nI + nK))
                        mafY(nO)(nK) = oDYObj(nI + nK + nIndex)
                        If (manX(nO)(nK) = -1) Then bError = True
                    Next nK
                    manNumPoints(nO) = nIndex

                    ' Box styles are not part of this layout, so manBox stays at zeros after an
                    ' import.
                    manStyleIndex(nO) = oDYObj(nI + 2 * nIndex)
                Else
                    Exit For
                End If
                ' Example: nStart = 0, one line of 2 points and no labels. The count makes nI = 1,
                ' the line moves it to 6, and the label count at index 6 leaves nI = 7, which is
                ' returned.
                nI = nI + 2 * nIndex + 1
            Next nO

            'String
            If ((bError) OrElse (oDYObj.Length <= nI)) Then
                bError = True
            Else
                nNumStrings = CInt(oDYObj(nI))
                nLL = nNumStrings - 1
                nI = nI + 1

                ReDim manXStr(nLL), mafYStr(nLL), manFontIndex(nLL), masStr(nLL)
                For nO = 0 To nLL
                    ' Each label needs four slots, in the order Date, Single, Short, String, and
                    ' each slot is type-checked.
                    If (oDYObj.Length < (nI + 4)) Then
                        bError = True
                    Else
                        If (oDYObj(nI).GetType IsNot GetType(Date)) Then bError = True
                        If (oDYObj(nI + 1).GetType IsNot GetType(Single)) Then bError = True
                        If (oDYObj(nI + 2).GetType IsNot GetType(Short)) Then bError = True
                        If (oDYObj(nI + 3).GetType IsNot GetType(String)) Then bError = True
                    End If

                    If (Not bError) Then
                        manXStr(nO) = oDP.FindRecordByDate(oDYObj(nI))
                        mafYStr(nO) = oDYObj(nI + 1)
                        manFontIndex(nO) = CShort(oDYObj(nI + 2))
                        masStr(nO) = oDYObj(nI + 3)
                        If (manXStr(nO) = -1) Then
                            bError = True : Exit For
                        End If
                    Else
                        Exit For
                    End If
                    nI = nI + 4
                Next nO
            End If
        End If

        ' Any failure resets lines and labels together, so no partial import is left in use.
        If (bError) Then
            mnNumLines = 0
            manX = Nothing
            mafY = Nothing
            manBox = Nothing
            manNumPoints = Nothing
            manStyleIndex = Nothing
            mnNumStrings = 0
            manXStr = Nothing
            mafYStr = Nothing
            manFontIndex = Nothing
            masStr = Nothing
            Return -1
        Else
            ' Counts are set only after every item has been checked, so the counts never cover
            ' unfilled slots.
            mnNumLines = nNumLines
            mnNumStrings = nNumStrings
            Return nI
        End If
    End Function

    ''' <summary>
    ''' Writes the same data as a binary stream. Layout: negated line count (Int16); per line a
    ''' point count (Int16), OLE-automation doubles for the dates, Singles and an Int16 style; label
    ''' count (Int16); per label a date double, a Single, an Int16 font, an Int16 text length, and
    ''' BinaryWriter's length-prefixed string.
    ''' </summary>
    Public Function EncodeDY(ByRef oDYObj() As Byte, ByVal oDP As CNSDPBase) As Byte()
        Dim nL As int32, nK As int32, nS As int32, nT As int32, nA As int32

        Dim oMS As New System.IO.MemoryStream(1024)
        Dim oBW As New System.IO.BinaryWriter(oMS)

        nA = 0
        Try
            'Line
            oBW.Write(CType(-mnNumLines, Short))
            nA += 1
            For nS = 0 To (mnNumLines - 1)
                nT = manX(nS).Length
                nL = 2 * nT + 1
                oBW.Write(CType(manNumPoints(nS), Short))
                For nK = 0 To UBound(manX(nS))
                    oBW.Write(oDP.Date(manX(nS)(nK)).ToOADate())
                Next nK
                For nK = 0 To UBound(manX(nS))
                    oBW.Write(mafY(nS)(nK))
                Next nK
                oBW.Write(manStyleIndex(nS))
                nA += nL
            Next nS

            'String
            oBW.Write(CType(mnNumStrings, Short))
            nA += 1
            For nS = 0 To (mnNumStrings - 1)
                oBW.Write(oDP.Date(manXStr(nS)).ToOADate())
                oBW.Write(mafYStr(nS))
                oBW.Write(CType(manFontIndex(nS), Short))
                oBW.Write(CType(masStr(nS).Length, Short))
                oBW.Write(masStr(nS))
                nA += 4
            Next nS

            ' The bytes are taken before Finally closes the writer, which also closes the memory
            ' stream.
            oDYObj = oMS.ToArray
            Return oDYObj
        Catch oEX As Exception
            Throw oEX
        Finally
            oBW.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads the stream from EncodeDY. Reading always starts at the first byte of oDYObj, and
    ''' nStart only offsets the result. The returned value counts items as in ExportDYObj's layout,
    ''' not bytes.
    ''' </summary>
    Public Function DecodeDYObj(ByVal oDYObj() As Byte, ByVal nStart As Integer, ByVal oDP As CNSDPBase) As Integer
        Dim nNumLines As Integer, nLL As int32, nI As int32, nO As int32, nK As int32, nM As int32
        Dim nNumPoints As Integer, nNumStrings As Integer
        Dim bError As Boolean

        nI = nStart
        Dim oMS As New System.IO.MemoryStream(oDYObj)
        Dim oBR As New System.IO.BinaryReader(oMS)

        Try
            'Line
            If ((oDYObj Is Nothing) Or (oDYObj.Length < 1)) Then
                bError = True
            Else
                ' Undoes the negation from EncodeDY. A negative result returns -1 straight away,
                ' before any arrays are changed.
                nNumLines = CType(-oBR.ReadInt16, Short)
                If (nNumLines < 0) Then Return -1
                nLL = nNumLines - 1
                nI = nI + 1

                ReDim manX(nLL)
                ReDim mafY(nLL)
                ReDim manNumPoints(nLL)
                ReDim manStyleIndex(nLL)
                ReDim manBox(nLL)
                For nO = 0 To nLL
                    nNumPoints = oBR.ReadInt16
                    nM = nNumPoints - 1
                    If (nNumPoints = 0) Then bError = True

                    If (Not bError) Then
                        ReDim Preserve manX(nO)(nM), mafY(nO)(nM)
                        For nK = 0 To nM
                            ' Dates come back from OLE-automation doubles and are mapped to record
                            ' indices; a date with no record sets the error flag.
                            manX(nO)(nK) = oDP.FindRecordByDate(Date.FromOADate(oBR.ReadDouble))
                            If (manX(nO)(nK) = -1) Then bError = True
                        Next nK
                        For nK = 0 To nM
                            mafY(nO)(nK) = oBR.ReadSingle
                        Next nK
                        manNumPoints(nO) = nNumPoints
                        manStyleIndex(nO) = oBR.ReadInt16
                    Else
                        Exit For
                    End If
                    ' Advances the item count by the same amount as ImportDYObj, 2n + 1 per line,
                    ' so both return matching positions.
                    nI = nI + 2 * nNumPoints + 1
                Next nO

                'String
                nNumStrings = oBR.ReadInt16
                nLL = nNumStrings - 1
                nI = nI + 1

                ReDim manXStr(nLL), mafYStr(nLL), manFontIndex(nLL), masStr(nLL)
                For nO = 0 To nLL
                    If (Not bError) Then
                        manXStr(nO) = oDP.FindRecordByDate(Date.FromOADate(oBR.ReadDouble))
                        mafYStr(nO) = oBR.ReadSingle
                        manFontIndex(nO) = oBR.ReadInt16
                        ' Reads the stored text length only to move past it; ReadString carries
                        ' its own length prefix.
                        nNumPoints = oBR.ReadInt16
                        masStr(nO) = oBR.ReadString()
                        If (manXStr(nO) = -1) Then
                            bError = True : Exit For
                        End If
                    Else
                        Exit For
                    End If
                    nI = nI + 4
                Next nO
            End If

            ' On a failed decode all lines and labels are cleared and the result is -1.
            If (bError) Then
                mnNumLines = 0
                manX = Nothing
                mafY = Nothing
                manBox = Nothing
                manNumPoints = Nothing
                manStyleIndex = Nothing
                mnNumStrings = 0
                manXStr = Nothing
                mafYStr = Nothing
                manFontIndex = Nothing
                masStr = Nothing
                Return -1
            Else
                mnNumLines = nNumLines
                mnNumStrings = nNumStrings
            End If
        Catch oEX As Exception
            mnNumLines = 0
            mnNumStrings = 0
            Throw oEX
        Finally
            oBR.Close()
        End Try

        Return nI
    End Function
#End Region

#Region "Plot"

    ''' <summary>
    ''' Draws all lines in the price zone, then each label with the plot object's default text
    ''' settings.
    ''' </summary>
    Public Sub PlotPriceMultiLine(ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short, ByVal oPlot As CSystemPlotBase)
        Dim nI As int32

        PlotMultiLine(enuPCDChartZone.PCDCHART_ZONE_PRICE, anLineColor, anLineStyle, anLineWidth, oPlot, Nothing, Nothing)

        For nI = 0 To mnNumStrings - 1
            oPlot.PlotPriceText(manXStr(nI), mafYStr(nI), masStr(nI))
        Next nI
    End Sub

    ''' <summary>
    ''' Same as above, but each label takes width, height, colour and format from the arrays at its
    ''' own font index.
    ''' </summary>
    Public Sub PlotPriceMultiLine(ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short, ByVal afWidth() As Single, ByVal afHeight() As Single, ByVal alColor() As Object, ByVal aoFont() As Object, ByVal atFormat() As enuTextFormat, ByVal oPlot As CSystemPlotBase)
        Dim nI As int32, nFont As int32

        PlotMultiLine(enuPCDChartZone.PCDCHART_ZONE_PRICE, anLineColor, anLineStyle, anLineWidth, oPlot, Nothing, Nothing)

        For nI = 0 To mnNumStrings - 1
            nFont = manFontIndex(nI)
            oPlot.PlotPriceText(manXStr(nI), mafYStr(nI), masStr(nI), afWidth(nFont), afHeight(nFont), alColor(nFont), Nothing, atFormat(nFont))
        Next nI
    End Sub

    ''' <summary>
    ''' Draws the lines in the full zone, scaled by the per-line afMin/afMax ranges passed to the
    ''' plot object.
    ''' </summary>
    Public Sub PlotFullMultiLine(ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short, ByVal oPlot As CSystemPlotBase, ByVal afMin() As Single, ByVal afMax() As Single)
        PlotMultiLine(enuPCDChartZone.PCDCHART_ZONE_FULL, anLineColor, anLineStyle, anLineWidth, oPlot, afMin, afMax)
    End Sub

    ''' <summary>
    ''' Full-zone drawing with labels that take their text settings from the arrays at each label's
    ''' font index.
    ''' </summary>
    Public Sub PlotFullMultiLine(ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short, ByVal afWidth() As Single, ByVal afHeight() As Single, ByVal alColor() As Object, ByVal aoFont() As Object, ByVal atFormat() As enuTextFormat, ByVal oPlot As CSystemPlotBase, ByVal afMin() As Single, ByVal afMax() As Single)
        Dim nI As int32, nFont As int32

        PlotMultiLine(enuPCDChartZone.PCDCHART_ZONE_FULL, anLineColor, anLineStyle, anLineWidth, oPlot, afMin, afMax)

        For nI = 0 To mnNumStrings - 1
            nFont = manFontIndex(nI)
            oPlot.PlotFullText(manXStr(nI), mafYStr(nI), masStr(nI), afMin, afMax, afWidth(nFont), afHeight(nFont), alColor(nFont), aoFont(nFont), atFormat(nFont))
        Next nI
    End Sub

    ''' <summary>
    ''' Shared line drawing. It packs the jagged point arrays into rectangular arrays and passes
    ''' them, with the per-line arrays, to the plot call for the chosen zone.
    ''' </summary>
    Private Sub PlotMultiLine(ByVal enuChartZone As enuPCDChartZone, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short, ByVal oPlot As CSystemPlotBase, ByVal afMin() As Single, ByVal afMax() As Single)
        Dim nI As int32, nJ As int32
        Dim nNumPoints As Integer
        Dim afX(,) As Single, afY(,) As Single

        If (mnNumLines = 0) Then Exit Sub
        ' Nothing is drawn without a plot object and all three style arrays; the three arrays must
        ' have the same upper bound.
        If ((oPlot Is Nothing) Or (anLineColor Is Nothing) Or (anLineStyle Is Nothing) Or (anLineWidth Is Nothing)) Then Exit Sub
        If Not ((UBound(anLineColor) = UBound(anLineStyle)) And (UBound(anLineStyle) = UBound(anLineWidth))) Then Exit Sub

        ' Every line's style index must select an entry in the style arrays. One out-of-range line
        ' stops the whole drawing.
        For nI = 0 To (mnNumLines - 1)
            If Not ((manStyleIndex(nI) >= 0) And (manStyleIndex(nI) <= UBound(anLineColor))) Then Exit Sub
        Next nI
        ' Finds the longest line so the rectangular arrays fit every line.
        For nI = 0 To (mnNumLines - 1)
            If (manNumPoints(nI) > nNumPoints) Then nNumPoints = manNumPoints(nI)
        Next nI

        ReDim afX(mnNumLines - 1, nNumPoints - 1)
        ReDim afY(mnNumLines - 1, nNumPoints - 1)

        ' Lines shorter than the longest leave trailing zeros in their row. manNumPoints tells the
        ' plotter how many entries in each row are real.
        For nI = 0 To (mnNumLines - 1)
            For nJ = 0 To (manNumPoints(nI) - 1)
                afX(nI, nJ) = manX(nI)(nJ)
                afY(nI, nJ) = mafY(nI)(nJ)
            Next nJ
        Next nI
        Try
            ' Only the price and full zones are handled; any other zone draws nothing.
            Select Case enuChartZone
                Case enuPCDChartZone.PCDCHART_ZONE_PRICE
                    oPlot.PlotPriceMultiPolyLine(afX, afY, manBox, manNumPoints, manStyleIndex, mnNumLines, anLineColor, anLineStyle, anLineWidth)
                Case enuPCDChartZone.PCDCHART_ZONE_FULL
                    oPlot.PlotFullMultiPolyLine(afX, afY, manBox, manNumPoints, manStyleIndex, mnNumLines, anLineColor, anLineStyle, anLineWidth, afMin, afMax)
            End Select
        Catch oEX As Exception

        End Try
    End Sub
#End Region
End Class
