' Builds price-chart polylines in two steps. PlotPolyLine adds one line of (record index, value)
' points to jagged arrays owned by the caller and increments the caller's line counter. Callers
' reuse the same arrays and counter for each line. PlotPriceMultiPolyLine then copies the jagged
' data into rectangular arrays and passes everything to the plot object.
Imports CallaRo

Module modPlotting
    Public Sub PlotPolyLine(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afValues() As Single, ByVal nStyleIndex As Short, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByRef nNumLines As Integer)
        Dim nNumPoints As Integer
        Dim i As Integer, nTotalLines As Integer

        nNumPoints = nEndRec - nStartRec + 1
        ' A range of one record, or a reversed range, adds nothing and leaves nNumLines unchanged.
        If nNumPoints <= 1 Then Exit Sub
        If nNumLines = 0 Then
            nTotalLines = 0
        Else
            ' With lines already stored, the current capacity is the length of anNumPoints.
            nTotalLines = anNumPoints.Length
        End If
        ' Capacity grows in blocks of eight, so adding a ninth line raises it from 8 to 16.
        If nNumLines + 1 > nTotalLines Then
            nTotalLines = nTotalLines + 8
            ReDim Preserve afX(nTotalLines - 1), afY(nTotalLines - 1), anNumPoints(nTotalLines - 1), anStyleIndex(nTotalLines - 1)
        End If

        ReDim Preserve afX(nNumLines)(nNumPoints - 1)
        ReDim Preserve afY(nNumLines)(nNumPoints - 1)
        For i = 0 To nNumPoints - 1
            ' Each X value is the record index, so afValues must cover nStartRec through nEndRec.
            afX(nNumLines)(i) = nStartRec + i
            afY(nNumLines)(i) = afValues(nStartRec + i)
        Next
        anNumPoints(nNumLines) = nNumPoints
        anStyleIndex(nNumLines) = nStyleIndex
        nNumLines = nNumLines + 1
    End Sub

    Public Sub PlotPriceMultiPolyLine(ByVal oPlot As CSystemPlotBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afX()() As Single, ByVal afY()() As Single, ByVal anNumPoints() As Integer, ByVal anStyleIndex() As Short, ByVal nNumLines As Integer, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim nMaxPoints As Integer, afXReg(,) As Single, afYReg(,) As Single, anRegPoints() As Integer
        Dim i As Integer, j As Integer

        nMaxPoints = -1
        If nNumLines = 0 Then Return
        For i = 0 To nNumLines - 1
            If anNumPoints(i) > nMaxPoints Then nMaxPoints = anNumPoints(i)
        Next
        ' VB upper bounds make these arrays one larger in each dimension than needed. Cells past a
        ' line's point count stay zero.
        ReDim afXReg(nNumLines, nMaxPoints), afYReg(nNumLines, nMaxPoints)
        For i = 0 To nNumLines - 1
            For j = 0 To anNumPoints(i) - 1
                afXReg(i, j) = afX(i)(j)
                afYReg(i, j) = afY(i)(j)
            Next
        Next
        ' anRegPoints is created here and passed on with every element zero.
        ReDim Preserve anRegPoints(nNumLines - 1)
        ' These resizes change only the local copies of the references and drop the spare capacity
        ' left by PlotPolyLine.
        ReDim Preserve anNumPoints(nNumLines - 1)
        ReDim Preserve anStyleIndex(nNumLines - 1)
        oPlot.PlotPriceMultiPolyLine(afXReg, afYReg, anRegPoints, anNumPoints, anStyleIndex, nNumLines, anLineColor, anLineStyle, anLineWidth)
    End Sub
End Module
