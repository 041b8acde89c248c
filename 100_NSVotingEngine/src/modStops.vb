' Builds price-pane drawings and computes stop and target levels. PlotLine and PlotPolyLine each
' append one shape per call to caller-owned ByRef buffers, growing them in blocks and advancing a
' shared line count. PlotPriceMultiLine and PlotPriceMultiPolyLine later copy those buffers into
' rectangular arrays for a single plot call. Each buffer must be replayed by its matching partner,
' because the two pairs store coordinates in transposed layouts. GetContingencyLevel turns a
' distance in ATR, percent, pips or price into a tick-rounded level.
Option Strict On
Option Explicit On

Imports VB = Microsoft.VisualBasic

Imports CallaRo
Imports NSChartBase
Imports PrilaVikAccess
Imports NSEditorBase

Module modStops
    '********************************************************************************************
    '                   stop processing and plotting routines
    '
    '********************************************************************************************
    Public gofrmPictures As New frmPictures

    Public Const DARKGREY As Integer = &H808080
    Public Const BRIGHTRED As Integer = &H80FF
    Public Const BRIGHTPURPLE As Integer = &HFF60E0
    Public Const GREEN As Integer = &HC000&
    Public Const WHITE As Integer = &HFFFFFF

    ''' <summary>
    ''' Draws a zig-zag through the pivots of the ISLETHRESHOLD calculation for the given term and
    ''' threshold. The start and end record arguments do not limit the walk, which covers every
    ''' record of oDP.
    ''' </summary>
    Public Sub PlotPriceZigZag(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
                                       ByVal nTerm As enuTerm, ByVal fParam As Single, _
                                       ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal lLineColor As Integer, _
                                       ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Dim i As Integer, aHighPivot() As Integer, aLowPivot() As Integer, oCalculation As CCalculationsBase, oNSDP As COTDPBase
        Dim lLastHighPivot As Integer, lLastLowPivot As Integer, aanTemp() As Integer, aafTemp() As Single
        Dim lPivotPtr As Integer

        ' The calculation is reached through COTDPBase, so oDP must actually be one, or DirectCast
        ' throws InvalidCastException.
        oNSDP = DirectCast(oDP, COTDPBase)
        oCalculation = oNSDP.GetDPCalculation(enuDPCalculationType.ISLETHRESHOLD, nTerm, New Single() {fParam})
        ' Per bar, each entry is an index into High (row 0) or Low (row 1). The loop treats an
        ' increase as a new pivot and -1 as no pivot yet.
        aHighPivot = oCalculation.ArrayIntegerData(0)
        aLowPivot = oCalculation.ArrayIntegerData(1)

        lPivotPtr = CInt(IIf(UBound(aHighPivot) > UBound(aLowPivot), UBound(aHighPivot), UBound(aLowPivot)))
        ReDim aanTemp(lPivotPtr)
        ReDim aafTemp(lPivotPtr)

        'Alternate high pivots & low pivots
        lPivotPtr = 0
        lLastHighPivot = -1 : lLastLowPivot = -1
        ' Worked example: at bar 5 the high pivot is 3 and the low is still -1, so lLastHighPivot
        ' becomes 3 but nothing is written. At bar 8 low pivot 6 appears and (6, Low(6)) is
        ' written, so the line starts only once both pivot kinds exist.
        For i = 0 To oDP.NumRec - 1
            If aHighPivot(i) > lLastHighPivot And aLowPivot(i) > lLastLowPivot Then
                ' When both pivots advance on one bar, the kind opposite to the last one goes
                ' first. With last high 10 and last low 7, the new low is written before the new
                ' high.
                If lLastHighPivot > lLastLowPivot Then
                    lLastLowPivot = aLowPivot(i)
                    If lLastHighPivot > -1 And lLastLowPivot > -1 Then
                        aanTemp(lPivotPtr) = lLastLowPivot
                        aafTemp(lPivotPtr) = oDP.Low(lLastLowPivot)
                        lPivotPtr = lPivotPtr + 1
                    End If

                    lLastHighPivot = aHighPivot(i)
                    If lLastHighPivot > -1 And lLastLowPivot > -1 Then
                        aanTemp(lPivotPtr) = lLastHighPivot
                        aafTemp(lPivotPtr) = oDP.High(lLastHighPivot)
                        lPivotPtr = lPivotPtr + 1
                    End If
                Else
                    lLastHighPivot = aHighPivot(i)
                    If lLastHighPivot > -1 And lLastLowPivot > -1 Then
                        aanTemp(lPivotPtr) = lLastHighPivot
                        aafTemp(lPivotPtr) = oDP.High(lLastHighPivot)
                        lPivotPtr = lPivotPtr + 1
                    End If

                    lLastLowPivot = aLowPivot(i)
                    If lLastHighPivot > -1 And lLastLowPivot > -1 Then
                        aanTemp(lPivotPtr) = lLastLowPivot
                        aafTemp(lPivotPtr) = oDP.Low(lLastLowPivot)
                        lPivotPtr = lPivotPtr + 1
                    End If
                End If
            ElseIf aHighPivot(i) > lLastHighPivot Then
                lLastHighPivot = aHighPivot(i)
                If lLastHighPivot > -1 And lLastLowPivot > -1 Then
                    aanTemp(lPivotPtr) = lLastHighPivot
                    aafTemp(lPivotPtr) = oDP.High(lLastHighPivot)
                    lPivotPtr = lPivotPtr + 1
                End If
            ElseIf aLowPivot(i) > lLastLowPivot Then
                lLastLowPivot = aLowPivot(i)
                If lLastHighPivot > -1 And lLastLowPivot > -1 Then
                    aanTemp(lPivotPtr) = lLastLowPivot
                    aafTemp(lPivotPtr) = oDP.Low(lLastLowPivot)
                    lPivotPtr = lPivotPtr + 1
                End If
            End If
        Next i

        ' lPivotPtr passes the count of filled points rather than the buffer length.
        oPlot.PlotPricePolyLine(aanTemp, aafTemp, lPivotPtr, lLineColor, nLineStyle, nLineWidth)
    End Sub

    ''' <summary>
    ''' Appends one two-point line. Here the outer index of afX and afY is the point (0 or 1) and
    ''' the inner index is the line, which is the layout PlotPriceMultiLine reads;
    ''' anNumPoints.Length serves as the capacity.
    ''' </summary>
    Public Sub PlotLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, _
                                 ByVal nStyleIndex As Short, ByRef afX()() As Single, ByRef afY()() As Single, _
                                 ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByRef nNumLines As Integer)
        Dim nInternalLineDefUBound As Integer

        ' A zero count starts a fresh set: both point rows are recreated empty and capacity is
        ' taken as 0, which forces the growth step.
        If nNumLines = 0 Then
            ReDim afX(1), afY(1)
            nInternalLineDefUBound = 0
        Else
            nInternalLineDefUBound = anNumPoints.Length
        End If

        ' Capacity grows 16 lines at a time. With count 16 and length 16, the next call grows
        ' every buffer to 32 slots, and Preserve keeps the lines already stored.
        If (nNumLines + 1) > nInternalLineDefUBound Then
            nInternalLineDefUBound = nInternalLineDefUBound + 16
            ReDim Preserve afX(0)(nInternalLineDefUBound - 1), afY(0)(nInternalLineDefUBound - 1)
            ReDim Preserve afX(1)(nInternalLineDefUBound - 1), afY(1)(nInternalLineDefUBound - 1)
            ReDim Preserve anNumPoints(nInternalLineDefUBound - 1), anStyleIndex(nInternalLineDefUBound - 1)
        End If

        afX(0)(nNumLines) = nX1
        afY(0)(nNumLines) = fY1
        afX(1)(nNumLines) = nX2
        afY(1)(nNumLines) = fY2
        anNumPoints(nNumLines) = 2
        anStyleIndex(nNumLines) = nStyleIndex
        nNumLines = nNumLines + 1
    End Sub

    ' Summary:
    ' As I plot lines (or polylines :cool:) on the price pane, I remember them so that
    ' every time I have to refresh them, I don't have to go through the same plotting 
    ' computations (which is faster) but now I have to handle the asymetricity of the 
    ' x, y array (always put 2 as the first dimension)
    Public Sub PlotPriceMultiLine(ByVal oPlot As CSystemPlotBase, _
                                ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                                ByVal afX()() As Single, ByVal afY()() As Single, _
                                ByVal anNumPoints() As Integer, ByVal anStyleIndex() As Short, _
                                ByVal nNumLines As Integer, ByVal anLineColor() As Integer, _
                                ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        ' Each row here is one line and its two columns are the start and end points, the
        ' transpose of the PlotLine buffers. ReDim (nNumLines, 1) creates rows 0 to nNumLines, so
        ' the last row stays unused.
        Dim aafXMultiLine(,) As Single, aafYMultiLine(,) As Single, j As Integer, i As Integer
        Dim anNumPointsML() As Integer

        ' With no lines the plot object is never called.
        If nNumLines = 0 Then Exit Sub

        ReDim aafXMultiLine(nNumLines, 1) ' 2 points 0-> x1,y1 1-> x2, y2
        ReDim aafYMultiLine(nNumLines, 1)

        For j = 0 To nNumLines - 1
            aafXMultiLine(j, 0) = afX(0)(j) : aafXMultiLine(j, 1) = afX(1)(j)
            aafYMultiLine(j, 0) = afY(0)(j) : aafYMultiLine(j, 1) = afY(1)(j)
        Next j

        ' anNumPointsML is created holding nNumLines zeros. The other two arrays are cut to
        ' nNumLines entries, but as ByVal parameters they are rebound locally, so the caller's
        ' buffers keep their spare capacity.
        ReDim Preserve anNumPointsML(nNumLines - 1)
        ReDim Preserve anNumPoints(nNumLines - 1), anStyleIndex(nNumLines - 1)
        oPlot.PlotPriceMultiPolyLine(aafXMultiLine, aafYMultiLine, _
                                           anNumPointsML, anNumPoints, anStyleIndex, nNumLines, _
                                           anLineColor, anLineStyle, anLineWidth)
    End Sub

    ''' <summary>
    ''' Appends one polyline per call, with record numbers as x and afValues at those records as y.
    ''' Unlike PlotLine, the outer index is the line and the inner index is the point. Example:
    ''' records 10 to 14 give five points, (10, afValues(10)) through (14, afValues(14)).
    ''' </summary>
    Public Sub PlotPolyLine(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afValues() As Single, ByVal nStyleIndex As Short, _
                                ByRef afX()() As Single, ByRef afY()() As Single, _
                                ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, _
                                ByRef nNumLines As Integer)

        Dim i As Integer, nNumPoints As Integer
        Dim nInternalPolylineUBound As Integer

        nNumPoints = nEndRec - nStartRec + 1

        ' Fewer than two records cannot form a line, so the buffers and the count are left
        ' unchanged.
        If nNumPoints <= 1 Then Exit Sub

        If nNumLines = 0 Then
            nInternalPolylineUBound = 0
        Else
            nInternalPolylineUBound = anNumPoints.Length
        End If

        ' Capacity grows in steps of 8, measured by anNumPoints.Length except when the count is 0.
        If (nNumLines + 1) > nInternalPolylineUBound Then
            nInternalPolylineUBound = nInternalPolylineUBound + 8
            ReDim Preserve afX(nInternalPolylineUBound - 1), afY(nInternalPolylineUBound - 1)
            ReDim Preserve anNumPoints(nInternalPolylineUBound - 1), anStyleIndex(nInternalPolylineUBound - 1)
        End If

        ' Only the current line's rows are sized, to its own point count, so stored lines can
        ' differ in length.
        ReDim Preserve afX(nNumLines)(nNumPoints - 1), afY(nNumLines)(nNumPoints - 1)
        For i = 0 To nNumPoints - 1
            afX(nNumLines)(i) = nStartRec + i
            afY(nNumLines)(i) = afValues(nStartRec + i)
        Next i

        anNumPoints(nNumLines) = nNumPoints
        anStyleIndex(nNumLines) = nStyleIndex
        nNumLines = nNumLines + 1
    End Sub

    ' Summary:
    ' The opposite of the above goodie, this is for regular polylinges (which can plot 
    ' multi lines of the same color and style handy for the price pane)
    ' The difference is that it plots multiple lines "may be of the same nStyleIndex & lLineColor"
    Public Sub PlotPriceMultiPolyLine(ByVal oPlot As CSystemPlotBase, _
                                 ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                                 ByVal afX()() As Single, ByVal afY()() As Single, _
                                 ByVal anNumPoints() As Integer, ByVal anStyleIndex() As Short, _
                                 ByVal nNumLines As Integer, _
                                 ByVal anLineColor() As Integer, _
                                 ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim i As Integer, j As Integer
        Dim aafXMultiLine(,) As Single, aafYMultiLine(,) As Single, anNumPointsML() As Integer
        Dim nMaxNumPoints As Integer = -1

        If nNumLines = 0 Then Exit Sub

        ' The longest line sets the column count. With lines of 3 and 5 points, the columns run
        ' from 0 to 5 and the shorter line's unused cells stay 0.
        For i = 0 To nNumLines - 1
            If anNumPoints(i) > nMaxNumPoints Then
                nMaxNumPoints = anNumPoints(i)
            End If
        Next i

        ReDim aafXMultiLine(nNumLines, nMaxNumPoints)
        ReDim aafYMultiLine(nNumLines, nMaxNumPoints)

        For i = 0 To nNumLines - 1
            For j = 0 To anNumPoints(i) - 1
                aafXMultiLine(i, j) = afX(i)(j)
                aafYMultiLine(i, j) = afY(i)(j)
            Next j
        Next i

        ' As in PlotPriceMultiLine, anNumPointsML starts as zeros while anNumPoints still carries
        ' each line's real point count to the plot call.
        ReDim Preserve anNumPointsML(nNumLines - 1)
        ReDim Preserve anNumPoints(nNumLines - 1), anStyleIndex(nNumLines - 1)
        oPlot.PlotPriceMultiPolyLine(aafXMultiLine, aafYMultiLine, _
                                                 anNumPointsML, anNumPoints, anStyleIndex, nNumLines, _
                                                 anLineColor, anLineStyle, anLineWidth)
    End Sub

    ''' <summary>
    ''' Returns the price of a loss stop (bLossStop True) or a target (False) set a distance away
    ''' from fEntryValue. The distance is read in unit nUnit, and the result is rounded with
    ''' CStopBase.RoundLevel to oDP.TickSize.
    ''' </summary>
    Public Function GetContingencyLevel(ByVal nEntryRec As Integer, ByVal bLong As Boolean, ByVal nUnit As enuPriceUnit, _
                               ByVal fLevel As Single, ByVal fEntryValue As Single, ByVal nATRPeriods As Integer, _
                                ByVal bLossStop As Boolean, ByVal oDP As CNSDPBase) As Single
        Dim fLossLevel As Single, fNumLevel As Single

        If nUnit = enuPriceUnit.PRICE_UNIT_ATR_MULTIPLE Then
            ' ATR is read at the bar before entry. A value that is not positive or lies outside
            ' ±1.0E+38 falls back to 1% of entry. Example: level 3 with ATR 0.5 gives a distance
            ' of 1.5.
            fNumLevel = oDP.ATREx(nEntryRec - 1, nATRPeriods)
            If fNumLevel > -1.0E+38 And fNumLevel < 1.0E+38 And fNumLevel > 0 Then
                fLossLevel = fLevel * fNumLevel
            Else
                fLossLevel = fEntryValue * 0.01F
            End If
        ElseIf nUnit = enuPriceUnit.PRICE_UNIT_PERCENTAGE Then
            fLossLevel = fEntryValue * fLevel / 100
        ElseIf nUnit = enuPriceUnit.PRICE_UNIT_PIPS And oDP.SymbolType = enuSymbolType.SYMBOL_TYPE_FX Then
            fLossLevel = fLevel * CSng(oDP.ProfitData.Pip)

        Else
            fLossLevel = fLevel
        End If

        ' A long loss stop sits below entry and a long target above, mirrored for shorts. Example:
        ' long, 2 percent, entry 50 gives a distance of 1, so the stop is 49 and the target 51
        ' before rounding.
        If bLossStop = True Then
            GetContingencyLevel = CStopBase.RoundLevel(fEntryValue + CSng(IIf(bLong = True, -fLossLevel, fLossLevel)), oDP.TickSize)
        Else
            GetContingencyLevel = CStopBase.RoundLevel(fEntryValue + CSng(IIf(bLong = True, fLossLevel, -fLossLevel)), oDP.TickSize)
        End If
    End Function
End Module
