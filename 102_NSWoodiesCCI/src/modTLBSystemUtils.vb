' Shared helpers for systems that find trendline patterns on an indicator series and turn them
' into long and short signals. RunSignals replaces leading floor values and asks
' CPatternTrendlines for patterns. FilterSignals or FilterSignalsBySlope then keep those that pass
' the Short Above and Long Below tests. RecordSignals adds one signal per end bar, and PlotSignals
' draws the patterns and signals. PrepTLBParms, LoadParameters, LoadLines and the write-back
' routines share one flat layout: indicator entries, then editable trendline entries, then the
' system's own. OverrideEditableParameters decides which trendline entries are editable, so it
' must run before loading and writing back.
Option Compare Binary
Option Explicit On

Imports CallaRo

Module modTLBSystemUtils
    Public Const mfMAX_BARS As Single = 500.0F

    ''' <summary>
    ''' Indices of the system's own parameters within tSysParms, matching the order PrepTLBParms
    ''' fills them; enuNumParameters equals the two it sets.
    ''' </summary>
    Public Enum enuPARMS As Integer
        enuParmShortAbove = 0
        enuParmLongBelow = 1
        enuNumParameters = 2
    End Enum
    ''' <summary>
    ''' Parallel arrays describing the system's own parameters, each indexed from 0 to NumParameters
    ''' - 1; EnumNames and EnumValues hold one jagged entry per parameter.
    ''' </summary>
    Public Structure structParms
        Dim NumParameters As Integer
        Dim ParameterName() As String
        Dim ParameterType() As CallaRo.enuParamType
        Dim ParameterFixedValue() As Single
        Dim ParameterDisplayMin() As Single
        Dim ParameterDisplayMax() As Single
        Dim ParameterUsesUnit() As Boolean
        Dim ParameterOptimized() As Boolean
        Dim ParameterIncrementValue() As Single
        Dim EnumCount() As Integer
        Dim EnumNames()() As String
        Dim EnumValues()() As Integer
    End Structure
    ''' <summary>
    ''' Parallel arrays describing the system's own plot lines, indexed from 0 to NumLines - 1.
    ''' </summary>
    Public Structure structLines
        Dim NumLines As Integer
        Dim LineName() As String
        Dim LineColor() As System.Drawing.Color
        Dim LineStyle() As enuLineStyle
    End Structure

    Public Function RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase,
                               ByRef oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase,
                               ByVal bPlot As Boolean, ByVal oTrendline As CPatternTrendlines,
                               ByVal oInd As CIndicatorBase, ByVal afInd() As Single) As CPatternBase.TypePatternResult()

        ' afInd is ByVal here, so the fill changes the shared array's elements for the caller; but
        ' if every value is Single.MinValue, only this local variable becomes Nothing, and
        ' FindIndicatorPatterns receives that.
        RemoveFltFloor(afInd, 0, oDP.NumRec - 1)

        Dim atResults() As CPatternBase.TypePatternResult = Nothing
        atResults = oTrendline.FindIndicatorPatterns(oDP, oIndicators, atResults, nStartRec, nEndRec, afInd)

        Return atResults
    End Function
    ''' <summary>
    ''' Keeps patterns whose end bar lies in nStart..nEnd and whose trendline, projected to that
    ''' bar, is beyond the threshold for its direction: shorts above fShortAbove, longs below
    ''' fLongBelow. Returns Nothing for Nothing input.
    ''' </summary>
    Public Function FilterSignals(ByVal nStart As Integer, ByVal nEnd As Integer, ByVal fShortAbove As Single, ByVal fLongBelow As Single,
                                  ByVal fCenterVal As Single, ByVal bMustCrossCenter As Boolean,
                                  ByVal oDP As CNSDPBase, ByVal afInd() As Single,
                                  ByVal atResults() As CPatternBase.TypePatternResult) As CPatternBase.TypePatternResult()

        If atResults Is Nothing Then Return Nothing

        Dim nIndex, nStartIndex, nEndIndex As Integer
        Dim fStartValue, fEndValue As Single
        Dim nDuration As Integer
        Dim atFinalResult() As CPatternBase.TypePatternResult
        ' Sized for the case where every pattern passes, then trimmed after the loop.
        ReDim atFinalResult(UBound(atResults))
        Dim nNumFinalResults As Integer
        For nIndex = 0 To UBound(atResults)
            'get the starting value 
            nStartIndex = oDP.FindRecordByDate(atResults(nIndex).dStartDate)
            nEndIndex = oDP.FindRecordByDate(atResults(nIndex).dEndDate)
            '  if there was no starting or ending date then this point does not qualify
            If nStartIndex < 0 Then Continue For
            ' Both ends must also fall inside the window: the start at or after nStart, and the
            ' end between nStart and nEnd inclusive.
            If nStartIndex < nStart Then Continue For
            If nEndIndex < 0 Then Continue For
            If nEndIndex < nStart Then Continue For
            If nEndIndex > nEnd Then Continue For
            ' The start uses the raw indicator value, but the end uses the trendline's value at
            ' the end bar from LineValue, which is 0 when the pattern cannot be rebuilt.
            fStartValue = afInd(nStartIndex)
            fEndValue = LineValue(nEndIndex, atResults(nIndex), oDP, afInd)
            nDuration = nEndIndex - nStartIndex + 1

            ' Example with fShortAbove 70 and fLongBelow 30: a short whose line ends at 75 passes,
            ' one ending at 65 is dropped, and a long ending at 25 passes.
            If (atResults(nIndex).nDirection = CPatternBase.enuSignalSign.Short And fEndValue > fShortAbove) OrElse
                (atResults(nIndex).nDirection = CPatternBase.enuSignalSign.Long And fEndValue < fLongBelow) Then
                'now check to see if it caused a cross at the center value
                If bMustCrossCenter Then
                    ' Both values on the same side of the center means no cross, and a value equal
                    ' to the center counts as below it; e.g. with center 50, start 40 and end 60
                    ' pass, while start 55 and end 60 are dropped.
                    If (fStartValue <= fCenterVal) = (fEndValue <= fCenterVal) Then
                        Continue For
                    End If
                End If
                atFinalResult(nNumFinalResults) = atResults(nIndex)
                nNumFinalResults += 1
            End If
        Next nIndex
        ' With no survivors this is ReDim to -1, which gives a zero-length array rather than
        ' Nothing.
        ReDim Preserve atFinalResult(nNumFinalResults - 1)
        Return atFinalResult
    End Function

    ''' <summary>
    ''' Same window checks as FilterSignals, but the test is on the steepness of the move from the
    ''' start value to the projected end value rather than on the end value itself.
    ''' </summary>
    Public Function FilterSignalsBySlope(ByVal nStart As Integer, ByVal nEnd As Integer, ByVal fShortAbove As Single, ByVal fLongBelow As Single,
                                  ByVal fCenterVal As Single,
                                  ByVal oIndicators As CIndicatorLibBase, _
                                  ByVal oDP As CNSDPBase, ByVal afInd() As Single,
                                  ByVal atResults() As CPatternBase.TypePatternResult) As CPatternBase.TypePatternResult()

        If atResults Is Nothing Then Return Nothing

        Dim nIndex, nStartIndex, nEndIndex As Integer
        Dim fStartValue, fEndValue As Single
        Dim nDuration As Integer
        Dim fSlopePercent As Single
        Dim atFinalResult() As CPatternBase.TypePatternResult
        ReDim atFinalResult(UBound(atResults))
        Dim nNumFinalResults As Integer
        For nIndex = 0 To UBound(atResults)
            'get the starting value 
            nStartIndex = oDP.FindRecordByDate(atResults(nIndex).dStartDate)
            nEndIndex = oDP.FindRecordByDate(atResults(nIndex).dEndDate)
            '  if there was no starting or ending date then this point does not qualify
            If nStartIndex < 0 Then Continue For
            If nStartIndex < nStart Then Continue For
            If nEndIndex < 0 Then Continue For
            If nEndIndex < nStart Then Continue For
            If nEndIndex > nEnd Then Continue For
            fStartValue = afInd(nStartIndex)
            fEndValue = LineValue(nEndIndex, atResults(nIndex), oDP, afInd)
            ' nDuration counts both end bars; the absolute change is divided by oDP.ATREx(end bar,
            ' duration) times that count, e.g. start 20, end 50, bars 10 to 19, ATREx 3 gives 30 /
            ' (3 * 10) = 1.
            nDuration = nEndIndex - nStartIndex + 1

            'find the slope per bar
            fSlopePercent = Math.Abs((fEndValue - fStartValue) / (oDP.ATREx(nEndIndex, nDuration) * nDuration))

            '  if this is a short and it has a slope that is steeper than the control then add it.
            '  or if it is a long and has a slope that passes the control then add it
            If (atResults(nIndex).nDirection = CPatternBase.enuSignalSign.Short And fSlopePercent > fShortAbove) OrElse
                (atResults(nIndex).nDirection = CPatternBase.enuSignalSign.Long And -fSlopePercent < fLongBelow) Then
                ' A short is kept when that magnitude exceeds fShortAbove; a long compares its
                ' negative, so with fLongBelow -0.5 a magnitude of 1 passes (-1 < -0.5) and 0.2
                ' fails. A zero ATREx yields infinity or NaN instead of an error, and NaN fails
                ' both tests.
                atFinalResult(nNumFinalResults) = atResults(nIndex)
                nNumFinalResults += 1
            End If

        Next nIndex
        ' Empty array when nothing passes, as in FilterSignals.
        ReDim Preserve atFinalResult(nNumFinalResults - 1)
        Return atFinalResult
    End Function

    ''' <summary>
    ''' Projects the pattern's trendline to bar nX3 through the indicator values at the pattern's
    ''' start record and at the blob's last touch bar. Returns Nothing, which is 0 as a Single, when
    ''' the pattern or its blob cannot be rebuilt.
    ''' </summary>
    Private Function LineValue(ByVal nX3 As Integer, ByVal tResult As CPatternBase.TypePatternResult,
                               ByVal oDP As CNSDPBase, ByVal afInd() As Single) As Single
        Dim bProblem As Boolean
        Dim tPattern As structPatterns
        ' RebuildPattern fills tKey, whose start and end records bound the blob decode below, so
        ' it must run first.
        bProblem = tPattern.RebuildPattern(tResult, oDP)
        tPattern.oBlob = CPatternTrendlines.CBlob.DecodeBlob(tResult.anBlobData, tPattern.tKey.nStartRec, tPattern.tKey.nEndRec, oDP.NumRec)
        ' Errors from both steps are merged so a single check below covers them.
        bProblem = bProblem Or CType(tPattern.oBlob, CPatternTrendlines.CBlob).bHasError

        Dim nX1, nX2 As Integer
        Dim fY1, fY2 As Single
        Dim dSlope, dYIntercept As Double

        If bProblem Then
            Return Nothing
        End If

        ' Example: start record 10 at value 20 and last touch 20 at value 30 give slope 1, so nX3
        ' of 25 yields 35.
        nX1 = tPattern.tKey.nStartRec
        fY1 = afInd(nX1)
        nX2 = CType(tPattern.oBlob, CPatternTrendlines.CBlob).nLastTouch
        fY2 = afInd(nX2)
        'find the slope that gets us to the pivot
        CLeastSquares.PointSlope(nX1, fY1, nX2, fY2, dSlope, dYIntercept, 0.0F)
        'setup the 3rd point and find it's value. 
        Return CSng(CLeastSquares.Value(dSlope, dYIntercept, nX3))
    End Function
    ''' <summary>
    ''' Adds one trend signal per result at its end bar, placed at the indicator's value there; Long
    ''' results give TrendLong and every other direction gives TrendShort.
    ''' </summary>
    Public Sub RecordSignals(ByVal atResults() As CPatternBase.TypePatternResult, ByVal oDP As CNSDPBase,
                             ByRef oSignals As CSignalsBase, ByVal afInd() As Single)
        Dim tEvent As enuSignals
        Dim nIndexEndOfPattern, nLastIndex As Integer
        nLastIndex = -1
        If atResults Is Nothing Then
            Return
        End If
        For nIndex As Integer = 0 To UBound(atResults)
            nIndexEndOfPattern = oDP.FindRecordByDate(atResults(nIndex).dEndDate)
            ' Results whose end date has no bar are skipped without updating nLastIndex.
            If nIndexEndOfPattern = -1 Then Continue For

            tEvent = CType(IIf(atResults(nIndex).nDirection = CPatternBase.enuSignalSign.Long, enuSignals.TrendLong,
                               enuSignals.TrendShort), enuSignals)

            ' Compares only with the last recorded bar and ignores direction. A second result
            ' ending on the same bar is dropped even if it points the other way, but a repeat that
            ' comes after a different bar is recorded again.
            If nIndexEndOfPattern = nLastIndex Then
                'skip since there is already a signal for this BAR of this orientation
            Else
                oSignals.AddSignalToPlot(tEvent, nIndexEndOfPattern, afInd(nIndexEndOfPattern), enuPCDChartZone.enuChartZoneSystemPlot)
                nLastIndex = nIndexEndOfPattern
            End If
        Next
    End Sub

    ''' <summary>
    ''' Draws nothing when there is no plot or no results; otherwise it draws the patterns first,
    ''' then the signals already in oSignals, so RecordSignals must run before this.
    ''' </summary>
    Public Sub PlotSignals(ByVal atResults() As CPatternBase.TypePatternResult, ByVal oDP As CNSDPBase, ByRef oSignals As CSignalsBase,
                           ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal oTrendline As CPatternTrendlines,
                           ByVal oInd As CIndicatorBase, ByVal afInd() As Single, ByVal afMin() As Single, ByVal afMax() As Single,
                           ByVal bPriceChart As Boolean)

        If oPlot Is Nothing Then
            Return
        End If

        If atResults Is Nothing Then Return

        oTrendline.PlotIndicatorPatterns(oDP, oIndicators, oPlot, atResults, afInd, afMin, afMax, bPriceChart)

        'now plot the signals
        If bPriceChart Then
            ' Price charts get the volume-style signal plot; indicator charts plot the signals
            ' against afInd, passed for both series arguments.
            oPlot.PlotVolumeSignals(oSignals)
        Else
            oPlot.PlotFullSignals(oSignals, afInd, afInd)
        End If

    End Sub

    ''' <summary>
    ''' Treats Single.MinValue as a missing value: finds the first real value from nStartRec to
    ''' nEndRec and copies it over every earlier slot, starting at index 0 rather than nStartRec;
    ''' e.g. {Min, Min, 5, 6} becomes {5, 5, 5, 6}.
    ''' </summary>
    Public Sub RemoveFltFloor(ByRef afInd() As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim nIndex, n2 As Integer

        For nIndex = nStartRec To nEndRec
            If afInd(nIndex) <> Single.MinValue Then
                Exit For
            End If
        Next

        ' The loop runs past nEndRec only when every value in range is the floor; the caller's
        ' variable is then set to Nothing because afInd is ByRef.
        If nIndex > nEndRec Then
            afInd = Nothing
            Return
        End If

        For n2 = 0 To nIndex - 1
            afInd(n2) = afInd(nIndex)
        Next

    End Sub

    ''' <summary>
    ''' Collects pivot lines for each selected term, without extensions, and plots all of them in
    ''' one call at the end.
    ''' </summary>
    Friend Sub PlotPivots(ByVal afInd() As Single, ByVal nSelectedPivotTerms As CTrendline.enuPivotTerms, ByVal nLineIndex As Integer, ByVal nExtensionIndex As Integer, ByVal oPlot As CSystemPlotBase, ByVal oDP As CNSDPBase, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short, ByVal afMin() As Single, ByVal afMax() As Single, ByVal oIndicators As CIndicatorLibBase)
        Dim oLines As New CMultiLines

        Dim oTLData As New CTrendline.structData(afInd, afInd, Nothing, oDP, True)
        Dim nBitMask As Integer = 1
        Dim nTerm As enuTerm = 0
        Do
            ' Bit n of nSelectedPivotTerms selects term n, from term 0 up to enuTerm.longterm;
            ' e.g. 5 (binary 101) selects terms 0 and 2. A term whose InitPivotPoints returns
            ' False adds no lines.
            If (CInt(nSelectedPivotTerms) And nBitMask) Then
                If oTLData.InitPivotPoints(nTerm, oIndicators) Then
                    GetPivotLines(nLineIndex, nExtensionIndex, False, oLines, oTLData)
                End If
            End If
            nBitMask <<= 1
            nTerm += 1
        Loop While nTerm <= enuTerm.longterm

        oLines.PlotFullMultiLine(anLineColor, anLineStyle, anLineWidth, oPlot, afMin, afMax)

    End Sub
    ''' <summary>
    ''' Joins successive pivots into lines in oLines; each end of a line takes its value from the
    ''' data array chosen by that pivot's own source, so the lines form one connected path.
    ''' </summary>
    Friend Sub GetPivotLines(ByVal nLineIndex As Integer, ByVal nExtensionLineIndex As Integer, ByVal bShowExtensions As Boolean,
                            ByRef oLines As CMultiLines, ByVal oTLData As CTrendline.structData)
        Dim nLastPivot As Integer = -1, nPivot, nExtension As Integer
        Dim tPriorSource, tCurrSource As CTrendline.enuDataSelection

        ' No lines at all unless a first pivot is found.
        If CTrendline.GetNextPivot(oTLData, tCurrSource, nLastPivot, nPivot) = False Then Return
        ' An extension is a horizontal segment at the last pivot's level out to nPivot, then a
        ' vertical segment at nPivot from that level to nPivot's own value.
        If bShowExtensions Then
            oLines.AddNewLine(nLastPivot, _
                              oTLData.ArrData(tCurrSource)(nLastPivot), _
                              nPivot, _
                              oTLData.ArrData(tCurrSource)(nLastPivot), _
                              nExtensionLineIndex, 0, oTLData.oDP)
            oLines.AddNewLine(nPivot, _
                              oTLData.ArrData(tCurrSource)(nLastPivot), _
                              nPivot, oTLData.ArrData(tCurrSource)(nPivot), _
                              nExtensionLineIndex, 0, oTLData.oDP)
        End If
        Dim nPriorPivot As Integer = nLastPivot
        tPriorSource = tCurrSource
        Do While CTrendline.GetNextPivot(oTLData, tCurrSource, nLastPivot, nPivot)
            oLines.AddNewLine( _
                  nPriorPivot, _
                  oTLData.ArrData(tPriorSource)(nPriorPivot), _
                  nLastPivot, _
                  oTLData.ArrData(tCurrSource)(nLastPivot), _
                  nLineIndex, 0, oTLData.oDP)
            If bShowExtensions Then
                oLines.AddNewLine(nLastPivot, _
                                  oTLData.ArrData(tCurrSource)(nLastPivot), _
                                  nPivot, _
                                  oTLData.ArrData(tCurrSource)(nLastPivot), _
                                  nExtensionLineIndex, 0, oTLData.oDP)
                oLines.AddNewLine(nPivot, _
                                  oTLData.ArrData(tCurrSource)(nLastPivot), _
                                  nPivot, _
                                  oTLData.ArrData(tCurrSource)(nPivot), _
                                  nExtensionLineIndex, 0, oTLData.oDP)
            End If
            ' Carrying both the index and the source forward makes the next line start exactly
            ' where this one ended.
            nPriorPivot = nLastPivot
            tPriorSource = tCurrSource
        Loop

    End Sub
    'Put code in here to override settings of this system that are independent of the indicator library being run.
    ' in other words if you put percent sensitivity as an editable variable then set it to false here.
    Friend Sub OverrideEditableParameters(ByVal oTrendlines As CPatternTrendlines)
        ' LoadParameters and WriteParametersBack skip locked trendline parameters, so these leave
        ' the system's list and keep the trendlines' own values. This must run before
        ' LoadParameters, and the locked set must stay the same until WriteParametersBack, or the
        ' two walks' indices would shift apart.
        oTrendlines.mabParmIsEditable(1) = False

        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuBreakConfirmation) = False
        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuConfirmationDays) = False

        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuAllowCupsInHnS) = False
        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuEqualPivotPercent) = False
        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuResearchMode) = False
        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuMaxOverlap) = False
        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuMaxSlopeRatio) = False
        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuMaxLineGap) = False
        ' The systems lay out two trendline parameters after the indicator's, Pivot Term and Min
        ' Points (the slots their constructors set): 050's trendlines' later ones keep their values.
        For nParm As Integer = CPatternTrendlines.enuParms.enuParmMinLength To CPatternTrendlines.enuParms.enuNumParameters - 1
            ' Every slot from enuParmMinLength through the last trendline parameter is locked as
            ' well.
            oTrendlines.mabParmIsEditable(nParm) = False
        Next
        ' They trade the lines' breaks, and the lock above leaves Find Reversals at the trendlines'
        ' default, StopAtBounce, which keeps reversals only.
        oTrendlines.ParameterValue(CPatternTrendlines.enuParms.enuParmFindReversals) = CTrendline.enuExtendStop.StopAtBreak


    End Sub
    ''' <summary>
    ''' Copies line names, colors and styles into one flat list: the indicator's lines, then the
    ''' trendlines', then the system's. The output arrays need room for all three counts, and
    ''' WriteLinesBack relies on this order.
    ''' </summary>
    Friend Sub LoadLines(ByVal oInd As CIndicatorBase, ByVal oTrendlines As CPatternTrendlines, ByVal nNumLines As Integer,
                         ByRef asLineName() As String, ByRef anLineColor() As System.Drawing.Color, ByRef anLineStyle() As enuLineStyle,
                         ByRef tSysParms As structLines)
        Dim nIndex As Integer
        Dim nLine As Integer = 0
        For nIndex = 0 To oInd.NumLines - 1
            asLineName(nLine) = oInd.LineName(nIndex)
            anLineColor(nLine) = oInd.LineColor(nIndex)
            anLineStyle(nLine) = oInd.LineStyle(nIndex)
            nLine += 1
        Next
        For nIndex = 0 To oTrendlines.NumLines - 1
            asLineName(nLine) = oTrendlines.LineName(nIndex)
            anLineColor(nLine) = oTrendlines.LineColor(nIndex)
            anLineStyle(nLine) = oTrendlines.LineStyle(nIndex)
            nLine += 1
        Next
        ' System lines come last, after the indicator's and trendlines' lines.
        For nIndex = 0 To tSysParms.NumLines - 1
            asLineName(nLine) = tSysParms.LineName(nIndex)
            anLineColor(nLine) = tSysParms.LineColor(nIndex)
            anLineStyle(nLine) = tSysParms.LineStyle(nIndex)
            nLine += 1
        Next

    End Sub

    ''' <summary>
    ''' Fills the system's parameter arrays in the order LoadLines fills its lines: the indicator's
    ''' parameters, then the trendlines' editable ones, then the system's own (tSysParms), which
    ''' start at nNumParms - tSysParms.NumParameters. (Written for this project from its callers:
    ''' the arrays are those they hand on to InitializeParameters, InitializeParameterDisplaySettings
    ''' and InitializeOptimization.)
    ''' </summary>
    Friend Sub LoadParameters(ByVal oInd As CIndicatorBase, ByVal oTrendlines As CPatternTrendlines, ByVal nNumParms As Integer,
                              ByRef asParamName() As String, ByRef anParamType() As enuParamType, ByRef afParamValue() As Single,
                              ByRef afMinValue() As Single, ByRef afMaxValue() As Single, ByRef abUsesUnit() As Boolean,
                              ByRef abOptimized() As Boolean, ByRef afIncrement() As Single, ByRef aasEnumNames()() As String,
                              ByRef aanEnumValues()() As Integer, ByRef anEnumCount() As Integer, ByRef tSysParms As structParms)
        ' nParm advances only for copied entries, so locked trendline parameters leave no gaps.
        Dim nIndex As Integer
        Dim nParm As Integer = 0
        For Each oPlottable As CPlottableBase In New CPlottableBase() {oInd, oTrendlines}
            For nIndex = 0 To oPlottable.NumParameters - 1
                If oPlottable Is oTrendlines AndAlso Not oTrendlines.ParameterEditable(nIndex) Then Continue For
                asParamName(nParm) = oPlottable.ParameterName(nIndex)
                anParamType(nParm) = oPlottable.ParameterType(nIndex)
                afParamValue(nParm) = oPlottable.ParameterValue(nIndex)
                afMinValue(nParm) = oPlottable.ParameterDisplayMin(nIndex)
                afMaxValue(nParm) = oPlottable.ParameterDisplayMax(nIndex)
                abUsesUnit(nParm) = oPlottable.ParameterUsesUnit(nIndex)
                abOptimized(nParm) = oPlottable.ParameterOptimized(nIndex)
                afIncrement(nParm) = oPlottable.ParameterIncrementValue(nIndex)
                ' This slot's enum arrays are passed to ParameterDisplayEnum, and its result is
                ' stored as the slot's enum count.
                anEnumCount(nParm) = oPlottable.ParameterDisplayEnum(nIndex, aanEnumValues(nParm), aasEnumNames(nParm))
                nParm += 1
            Next
        Next
        ' The system's parameters take the last tSysParms.NumParameters slots; their enum arrays
        ' are assigned by reference.
        For nIndex = 0 To tSysParms.NumParameters - 1
            asParamName(nParm) = tSysParms.ParameterName(nIndex)
            anParamType(nParm) = tSysParms.ParameterType(nIndex)
            afParamValue(nParm) = tSysParms.ParameterFixedValue(nIndex)
            afMinValue(nParm) = tSysParms.ParameterDisplayMin(nIndex)
            afMaxValue(nParm) = tSysParms.ParameterDisplayMax(nIndex)
            abUsesUnit(nParm) = tSysParms.ParameterUsesUnit(nIndex)
            abOptimized(nParm) = tSysParms.ParameterOptimized(nIndex)
            afIncrement(nParm) = tSysParms.ParameterIncrementValue(nIndex)
            anEnumCount(nParm) = tSysParms.EnumCount(nIndex)
            aasEnumNames(nParm) = tSysParms.EnumNames(nIndex)
            aanEnumValues(nParm) = tSysParms.EnumValues(nIndex)
            nParm += 1
        Next
    End Sub

    ''' <summary>
    ''' Hands the system's current parameter values on to the indicator and the trendlines, in the
    ''' order LoadParameters laid them out. (Written for this project from its callers.)
    ''' </summary>
    Friend Sub WriteParametersBack(ByVal oMe As CSystemBase, ByVal oInd As CIndicatorBase, ByVal oTrendlines As CPatternTrendlines)
        ' Walks the same order as LoadParameters, indicator then editable trendline parameters, so
        ' nParm lines up with the system's slots; the system's own trailing parameters are not
        ' written anywhere.
        Dim nParm As Integer = 0
        For Each oPlottable As CPlottableBase In New CPlottableBase() {oInd, oTrendlines}
            For nIndex As Integer = 0 To oPlottable.NumParameters - 1
                If oPlottable Is oTrendlines AndAlso Not oTrendlines.ParameterEditable(nIndex) Then Continue For
                oPlottable.ParameterValue(nIndex) = oMe.ParameterValue(nParm)
                nParm += 1
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes color, style and width back in LoadLines's order; the system's own trailing lines
    ''' stay with the system.
    ''' </summary>
    Friend Sub WriteLinesBack(ByVal oMe As CSystemBase, ByVal oInd As CIndicatorBase, ByVal oTrendlines As CPatternTrendlines)
        Dim nIndex As Integer
        Dim nLine As Integer = 0
        For nIndex = 0 To oInd.NumLines - 1
            oInd.LineColor(nIndex) = oMe.LineColor(nLine)
            oInd.LineStyle(nIndex) = oMe.LineStyle(nLine)
            oInd.LineWidth(nIndex) = oMe.LineWidth(nLine)
            nLine += 1
        Next
        For nIndex = 0 To oTrendlines.NumLines - 1
            oTrendlines.LineColor(nIndex) = oMe.LineColor(nLine)
            oTrendlines.LineStyle(nIndex) = oMe.LineStyle(nLine)
            oTrendlines.LineWidth(nIndex) = oMe.LineWidth(nLine)
            nLine += 1
        Next

    End Sub
    ''' <summary>
    ''' Fills the two system parameters in enuPARMS order and the single Pivots line. Short Above
    ''' ranges from the center to the highest value and Long Below from the lowest to the center;
    ''' e.g. center 50, lowest 0, highest 100 gives 50..100 and 0..50.
    ''' </summary>
    Friend Sub PrepTLBParms(ByVal mfCENTER_VALUE As Single, ByVal mfLOWEST_VALUE As Single, ByVal mfHIGHEST_VALUE As Single, _
                            ByVal mfIncrement_Value As Single,
                            ByVal fShortAbove As Single, ByVal fLongBelow As Single, _
                            ByRef mnNumSystemParms As Integer, ByRef mnNumSystemLines As Integer, _
                            ByRef tSysParms As structParms, ByRef tSysLines As structLines)

        ' Both are ByVal, so the caller's values are replaced and both defaults start at the
        ' center value.
        fShortAbove = mfCENTER_VALUE
        fLongBelow = mfCENTER_VALUE

        tSysParms.ParameterName = { _
        "Short Above", _
        "Long Below"}
        tSysParms.ParameterType = { _
                enuParamType.enuSingle, _
                enuParamType.enuSingle}
        tSysParms.ParameterFixedValue = { _
                    fShortAbove, _
                    fLongBelow}
        tSysParms.ParameterDisplayMin = { _
                    mfCENTER_VALUE, mfLOWEST_VALUE}
        tSysParms.ParameterDisplayMax = { _
                    mfHIGHEST_VALUE, mfCENTER_VALUE}
        tSysParms.ParameterUsesUnit = { _
            False, False}
        tSysParms.ParameterOptimized = { _
            False, False}
        tSysParms.ParameterIncrementValue = { _
                    mfIncrement_Value, mfIncrement_Value}
        tSysParms.EnumCount = {0, 0}
        ' Two Nothing entries, one per parameter, matching EnumCount 0 for both.
        ReDim tSysParms.EnumNames(1)
        ReDim tSysParms.EnumValues(1)
        tSysParms.NumParameters = 2
        mnNumSystemParms = 2

        tSysLines.LineName = New String() { _
            "Pivots"}
        tSysLines.LineColor = New System.Drawing.Color() { _
            System.Drawing.Color.Black}
        ' Style 0 converts to enuLineStyle's zero member.
        tSysLines.LineStyle = { _
            0}
        ' The count follows the names array, here 1.
        tSysLines.NumLines = tSysLines.LineName.Length

        mnNumSystemLines = tSysLines.NumLines
    End Sub

End Module
