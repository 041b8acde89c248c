' Finds and plots Fibonacci-style pullbacks on point-and-figure charts of the price data, trying
' 23 box sizes from 0.1 to 2.3 in steps of 0.1. For each box size, the scans fetch the P&F columns
' and boxes and map them to bars with PnFToBar. ThreeEights, FourEights and FiveEights then
' compare each box's position in its column with the box count of the column at index .nColumn -
' 1. AddPattern takes each match, looks for a confirming bar with ConfirmShort or ConfirmLong,
' grades and filters by length, and records the pattern. Every method shares mafParamValue: each
' pass overwrites the box-size slot, and AddPattern and the plotting methods read it back.
Option Strict On

Imports CallaRo
Public Class CPatternFibonacci
    Inherits CPatternBase

    ''' <summary>
    ''' The values 0 to 3 are the choice values of the Ratio parameter and match the
    ''' CInt(mafParamValue(7)) tests in ThreeEights, FourEights and FiveEights, where 0 lets all
    ''' three ratios through.
    ''' </summary>
    Private Enum enuRatio
        All
        ThirtyEight
        Fifty
        SixtyTwo
    End Enum

    ''' <summary>
    ''' Holds one flag per parameter, in the same order as the names in the constructor, and is read
    ''' by NumUserParms and ParameterEditable.
    ''' </summary>
    Public mabParmIsEditable() As Boolean
    Private mnNumUserEditable As Integer

    ''' <summary>
    ''' The parameters in the order the scans read them (in no folder: written for this project from
    ''' their uses below). The box size is set by each of the 23 passes, so it is not editable; the
    ''' ratio is 50%.
    ''' </summary>
    Public Sub New()
        ' Each parameter's index here is the one the methods below use in mafParamValue, for
        ' example 3 for the confirmation window and 5 for the box size.
        Dim asParamNames() As String = {"38% min boxes", "50% min boxes", "62% min boxes", "Confirmation bars", "Min pullback bars", "Box size", "Reversal boxes", "Ratio", "Min Length", "Max Length"}
        Dim atyParamType() As enuParamType = {enuParamType.Integer, enuParamType.Integer, enuParamType.Integer, enuParamType.Integer, enuParamType.Integer, enuParamType.Float, enuParamType.Integer, enuParamType.Choice, enuParamType.Integer, enuParamType.Integer}
        Dim asChoiceText() As String = {"0 - All", "1 - 38%", "2 - 50%", "3 - 62%"}
        Dim anChoiceValues() As Integer = {enuRatio.All, enuRatio.ThirtyEight, enuRatio.Fifty, enuRatio.SixtyTwo}
        mabParmIsEditable = {True, True, True, True, True, False, True, True, True, True}
        InitializeDescription(206, "Fibonacci", "FIB", "Fibonacci retracements are pullbacks of 38, 50 or 62 percent of the previous point and figure column that the price then breaks out of.")
        ' Defaults by index: 3, 4 and 5 minimum boxes for 38%, 50% and 62%, a 3-bar confirmation
        ' window, 1 pullback bar, box size 0.1, 3 reversal boxes, Ratio = Fifty (value 2), and
        ' lengths from 1 to 50 bars.
        InitializeParameters(asParamNames.Length, asParamNames, atyParamType, New Single() {3, 4, 5, 3, 1, 0.1F, 3, enuRatio.Fifty, 1, 50})
        ' The box size display range of 0.1 to 2.3 matches the 23 sizes the scans step through,
        ' and the Ratio range of 0 to 3 matches the four choices.
        InitializeParameterDisplaySettings(New Single() {1, 1, 1, 1, 1, 0.1F, 1, 0, 1, 1}, New Single() {50, 50, 50, 20, 50, 2.3F, 10, 3, 250, 250}, New Boolean(9) {},
                                           {0, 0, 0, 0, 0, 0, 0, asChoiceText.Length, 0, 0}, {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, anChoiceValues, Nothing, Nothing},
                                           {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, asChoiceText, Nothing, Nothing})
        ' Display slot 0 (red) is used for sells and slot 1 (lime green) for buys; the plotting
        ' methods pick between them with nColor.
        InitializeDisplaySettings(2, {"Shorts", "Longs"}, {Color.Red, Color.LimeGreen}, New enuLineStyle(1) {}, New Short() {1, 1})
        ' These four names match the afMeasurements slots AddPattern fills: 0 ratio letter, 1
        ' length, 2 confirmation bars, 3 box-size step.
        InitializeSystemMeasurements(4, {"Ratio", "Length", "Confirmation bars", "Box size"})
        InitializeDefaultStrengthSettings(New Integer() {1, 5, 10, 13, 15}, New Single() {0, 1, 3, 5, 6})
    End Sub

    Public Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            ' The key is read by GetDescription, which looks only at its fourth character.
            Return GetDescription(sKey)
        End Get
    End Property

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Return "Dummy Description"
    End Function

    Public Overrides Function GetAllPatternCodes() As String()
        Return {"All"}
    End Function

    Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        ' The key is returned unchanged as the code.
        Return sKey
    End Function

    ''' <summary>
    ''' Counts the True entries in mabParmIsEditable; with the constructor's array this gives 9,
    ''' since only the box size is locked.
    ''' </summary>
    Public ReadOnly Property NumUserParms() As Integer
        Get
            Dim ii As Integer
            Dim nResult As Integer
            For ii = 0 To UBound(mabParmIsEditable)
                If mabParmIsEditable(ii) Then nResult += 1
            Next ii
            Return nResult
        End Get
    End Property

    ''' <summary>
    ''' Parameters 0 to 9 must all be positive, except parameter 7, which may also be 0 for all
    ''' ratios. Every comparison is evaluated because And does not short-circuit.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) > 0 And mafParamValue(1) > 0 _
                And mafParamValue(2) > 0 And mafParamValue(3) > 0 _
                And mafParamValue(4) > 0 And mafParamValue(5) > 0 _
                And mafParamValue(6) > 0 And mafParamValue(7) >= 0 _
                And mafParamValue(8) > 0 And mafParamValue(9) > 0 Then
            Return True
        Else
            ' The same message is returned whichever parameter is out of range.
            sErrorDescription = "Not all parameters are set!"
            Return False
        End If
    End Function

    Public Overrides Function FindPatterns(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase, atPrevResults() As TypePatternResult, nStartRec As Integer, nEndRec As Integer) As TypePatternResult()
        Dim atPatternData() As TypePatternData
        Dim atResults() As TypePatternResult
        Dim nNumPatterns, nRec As Integer
        Dim anPatternDirection() As enuDirection
        Dim anPnFMapColumns() As Integer, anPnFMapBoxes() As Integer
        Dim oCalculations As CCalculationsBase
        ' Layout passed to GetDPCalculation: slot 1 is the box size, which each pass replaces, and
        ' slot 2 is the reversal box count, rounded to an integer.
        Dim afCalcParameters() As Single = {1.0, mafParamValue(5), CInt(mafParamValue(6)), mnNumBarsToRun}
        Dim nNumCol As Integer, nNumBox As Integer
        Dim afBoxVal()() As Single
        Dim nFirstLevelIndex As Integer, nFirstRec As Integer, nCol As Integer, nBoxes As Integer
        Dim atPnFColumns() As CPNFColumn
        Dim atPnFBoxes() As CPNFBox
        Dim nPatternStartRec As Integer, nPatternDir As enuSignalSign, nFirstBox As Integer

        ' Each pass sets the box size to 0.1 * (ii + 1), so ii = 0 gives 0.1 and ii = 22 gives
        ' 2.3. The value stays in mafParamValue(5) after the loop, and AddPattern reads it back as
        ' the slope code.
        For ii As Integer = 0 To 22

            mafParamValue(5) = CSng(0.1 * (ii + 1))
            afCalcParameters(1) = mafParamValue(5)

            ' The data provider must be a COTDPBase for this cast to succeed.
            oCalculations = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.PointAndFigure, enuTerm.enuTermMedium, afCalcParameters)
            oCalculations.PointAndFigureData(atPnFColumns, nNumCol, atPnFBoxes, nNumBox, afBoxVal)
            ' A box size that yields no columns and no boxes is skipped rather than ending the
            ' scan.
            If nNumCol = 0 And nNumBox = 0 Then Continue For

            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing

            ' The returned index is the first box scanned. The filled anPnFMapColumns is indexed
            ' by bar, as the AddPattern call below shows with anPnFMapColumns(nRec).
            nFirstBox = PnFToBar(anPatternDirection, anPnFMapColumns, anPnFMapBoxes, atPnFColumns, atPnFBoxes, nStartRec, nEndRec)

            For nFirstRec = nFirstBox To atPnFBoxes.Length - 1
                With atPnFBoxes(nFirstRec)
                    ' .nColumn - 1 is used as an index into the column array, so boxes whose
                    ' column is below 1 are skipped.
                    If .nColumn < 1 Then Continue For
                    nFirstLevelIndex = .nBoxColIndex
                    ' nFirstLevelIndex is also the nCurBox the ratio tests subtract from the box
                    ' index, so this guard keeps atPNFBoxes(n - nCurBox) from going below 0.
                    If nFirstRec < nFirstLevelIndex Then Continue For
                    ' A column rising back into a fall is a short (ConfirmShort), a falling one a long.
                    nPatternDir = CType(IIf(.nDirection = enuDirection.Up, enuSignalSign.Sell,
                                        enuSignalSign.Buy), enuSignalSign)
                    ' This count is the nPrevBox the ratio tests compare against the box's
                    ' position nFirstLevelIndex.
                    nBoxes = atPnFColumns(.nColumn - 1).nNumBoxes
                    nRec = .nPriceIndex
                    ' Only boxes whose bar falls inside the requested range become patterns; boxes
                    ' outside it are still walked but skipped.
                    If nRec < nStartRec OrElse nRec > nEndRec Then Continue For
                    ' Steps back by the box's column position and then by the other column's box
                    ' count, clamped at 0. For example, box 40 with nFirstLevelIndex 3 and nBoxes
                    ' 8 reads box 29's bar.
                    nPatternStartRec = CInt(atPnFBoxes(Math.Max(nFirstRec - nBoxes - nFirstLevelIndex, 0)).nPriceIndex)
                    ' For a positive box position at most one of the three ratio equalities can
                    ' hold, so the ElseIf order does not matter. With an 8-box column, positions
                    ' 3, 4 and 5 match 38%, 50% and 62%, recorded as short, medium and long.
                    If ThreeEights(atPnFBoxes, nFirstRec, nFirstLevelIndex, nBoxes) Then
                        ' AddPattern returns True only when it kept the pattern; otherwise its
                        ' slot is reused by the next call, because the count is not advanced.
                        If AddPattern(atPatternData, atResults, nNumPatterns, oDP, nPatternStartRec, nRec, enuTerm.enuTermShort,
                                      nPatternDir, anPnFMapColumns(nRec),
                                      CInt(atPnFBoxes(Math.Max(nFirstRec - nBoxes - nFirstLevelIndex, 0)).nPriceIndex)) Then nNumPatterns += 1

                    ElseIf FourEights(atPnFBoxes, nFirstRec, nFirstLevelIndex, nBoxes) Then
                        If AddPattern(atPatternData, atResults, nNumPatterns, oDP, nPatternStartRec, nRec, enuTerm.enuTermMedium,
                                      nPatternDir, anPnFMapColumns(nRec),
                                      CInt(atPnFBoxes(Math.Max(nFirstRec - nBoxes - nFirstLevelIndex, 0)).nPriceIndex)) Then nNumPatterns += 1

                    ElseIf FiveEights(atPnFBoxes, nFirstRec, nFirstLevelIndex, nBoxes) Then
                        If AddPattern(atPatternData, atResults, nNumPatterns, oDP, nPatternStartRec, nRec, enuTerm.enuTermLong,
                                      nPatternDir, anPnFMapColumns(nRec),
                                      CInt(atPnFBoxes(Math.Max(nFirstRec - nBoxes - nFirstLevelIndex, 0)).nPriceIndex)) Then nNumPatterns += 1

                    End If
                End With
            Next nFirstRec
        Next ii

        ' AddPattern grows the arrays one slot beyond the kept patterns on each call, so this
        ' trims off the last rejected slot.
        ReDim Preserve atPatternData(0 To nNumPatterns - 1), atResults(0 To nNumPatterns - 1)
        If atResults Is Nothing Then
            Return Nothing
        Else
            ' Results from all 23 box sizes are gathered in one array before this call.
            Return EliminateMultiplePatterns(atResults)
        End If
    End Function

    Public Overrides Function FindAllPatterns(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase) As TypePatternData()
        Dim atPatternData() As TypePatternData
        Dim nNumPatterns, nRec As Integer
        Dim anPatternDirection() As enuDirection
        Dim anPnFMapColumns() As Integer, anPnFMapBoxes() As Integer
        Dim oCalculations As CCalculationsBase
        ' Uses the same calculation parameter layout as FindPatterns, with slot 1 replaced on each
        ' of the 23 passes.
        Dim afCalcParameters() As Single = {1.0, mafParamValue(5), CInt(mafParamValue(6)), mnNumBarsToRun}
        Dim nNumCol As Integer, nNumBox As Integer
        Dim afBoxVal()() As Single
        Dim nFirstLevelIndex As Integer, lStart As Integer, lEnd As Integer, nFirstRec As Integer, nCol As Integer, nBoxes As Integer
        Dim atPnFColumns() As CPNFColumn
        Dim atPnFBoxes() As CPNFBox

        For ii As Integer = 0 To 22
            mafParamValue(5) = CSng(0.1 * (ii + 1))
            afCalcParameters(1) = mafParamValue(5)

            Dim nPatternStartRec As Integer, nPatternDir As enuSignalSign, nFirstBox As Integer
            oCalculations = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.PointAndFigure, enuTerm.enuTermMedium, afCalcParameters)
            oCalculations.PointAndFigureData(atPnFColumns, nNumCol, atPnFBoxes, nNumBox, afBoxVal)
            If nNumCol = 0 And nNumBox = 0 Then Continue For

            If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing

            ' The whole data range, from record 0 to the last record, is mapped here, instead of a
            ' caller's range.
            nFirstBox = PnFToBar(anPatternDirection, anPnFMapColumns, anPnFMapBoxes, atPnFColumns, atPnFBoxes, 0, oDP.NumRec - 1)

            For nFirstRec = nFirstBox To atPnFBoxes.Length - 1
                With atPnFBoxes(nFirstRec)
                    ' This leaves room for the full confirmation window after the box's bar. Exit
                    ' For ends the scan of this box size at the first box that fails, instead of
                    ' skipping just that box.
                    If .nPriceIndex + CInt(mafParamValue(3)) > oDP.NumRec - 1 Then Exit For
                    If .nColumn < 1 Then Continue For
                    nFirstLevelIndex = .nBoxColIndex
                    If nFirstRec < nFirstLevelIndex Then Continue For

                    nPatternDir = CType(IIf(.nDirection = enuDirection.Up, enuSignalSign.Sell, enuSignalSign.Buy), enuSignalSign)
                    nBoxes = atPnFColumns(.nColumn - 1).nNumBoxes
                    nRec = .nPriceIndex
                    nPatternStartRec = CInt(atPnFBoxes(Math.Max(nFirstRec - nBoxes - nFirstLevelIndex, 0)).nPriceIndex)
                    If ThreeEights(atPnFBoxes, nFirstRec, nFirstLevelIndex, nBoxes) Then
                        ' Nothing is passed for atResults, so ByRef binds to a temporary and the
                        ' results built in AddPattern are discarded. The box's column position is
                        ' passed as nNumBoxes and ends up as the second digit of sTimeCode.
                        If AddPattern(atPatternData, Nothing, nNumPatterns, oDP, nPatternStartRec, nRec, enuTerm.enuTermShort, nPatternDir, nFirstLevelIndex,
                                      CInt(atPnFBoxes(Math.Max(nFirstRec - nBoxes - nFirstLevelIndex, 0)).nPriceIndex)) Then
                            nNumPatterns += 1
                        End If
                    ElseIf FourEights(atPnFBoxes, nFirstRec, nFirstLevelIndex, nBoxes) Then
                        If AddPattern(atPatternData, Nothing, nNumPatterns, oDP, nPatternStartRec, nRec, enuTerm.enuTermMedium, nPatternDir, nFirstLevelIndex,
                                            CInt(atPnFBoxes(Math.Max(nFirstRec - nBoxes - nFirstLevelIndex, 0)).nPriceIndex)) Then
                            nNumPatterns += 1
                        End If
                    ElseIf FiveEights(atPnFBoxes, nFirstRec, nFirstLevelIndex, nBoxes) Then
                        If AddPattern(atPatternData, Nothing, nNumPatterns, oDP, nPatternStartRec, nRec, enuTerm.enuTermLong, nPatternDir, nFirstLevelIndex,
                                      CInt(atPnFBoxes(Math.Max(nFirstRec - nBoxes - nFirstLevelIndex, 0)).nPriceIndex)) Then
                            nNumPatterns += 1
                        End If
                    End If
                End With
            Next nFirstRec
        Next ii

        ' Trims the slot AddPattern may have grown for a rejected candidate.
        ReDim Preserve atPatternData(0 To nNumPatterns - 1)
        Return atPatternData
    End Function

    Public Overrides Sub PlotAllPatterns(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase, oPlot As CSystemPlotBase)
        Dim atPatternData() As TypePatternData
        Dim nNumPatterns, nRec, nColor As Integer
        Dim fMin, fMax As Single
        Dim anPatternDirection() As enuDirection
        Dim anPnFMapColumns() As Integer, anPnFMapBoxes() As Integer
        Dim oCalculations As CCalculationsBase
        Dim afCalcParameters() As Single = {1.0, mafParamValue(5), CInt(mafParamValue(6)), mnNumBarsToRun}
        Dim nNumCol As Integer, nNumBox As Integer
        Dim afBoxVal()() As Single
        Dim atPnFColumns() As CPNFColumn
        Dim atPnFBoxes() As CPNFBox

        ' Fetches P&F data at whatever box size mafParamValue(5) holds now. Here it only decides
        ' whether to return early; the pattern search below recomputes its own data.
        oCalculations = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.PointAndFigure, enuTerm.enuTermMedium, afCalcParameters)
        oCalculations.PointAndFigureData(atPnFColumns, nNumCol, atPnFBoxes, nNumBox, afBoxVal)
        If nNumCol = 0 And nNumBox = 0 Then Return

        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return

        atPatternData = FindAllPatterns(oDP, oIndicatorLib)
        If atPatternData Is Nothing OrElse atPatternData.Length = 0 Then Return
        PnFToBar(anPatternDirection, anPnFMapColumns, anPnFMapBoxes, atPnFColumns, atPnFBoxes, 0, oDP.NumRec - 1)

        atPatternData = FindAllPatterns(oDP, oIndicatorLib)
        If atPatternData Is Nothing OrElse atPatternData.Length = 0 Then Return

        For ii As Integer = 0 To atPatternData.Length - 1
            With atPatternData(ii)
                ' Buys use display slot 1 (lime green) and sells slot 0 (red).
                nColor = CType(IIf(.nDirection = enuSignalSign.Buy, 1, 0), Integer)
                GetExtremes(oDP, .nEndRec - 1, .nEndRec, fMax, fMin, 0, 0)
                ' The rectangle covers the last two bars of each pattern, from nEndRec - 1 to
                ' nEndRec, between the extremes GetExtremes returned for them.
                oPlot.PlotPriceEngulfRect(.nEndRec - 1, .nEndRec, fMin, fMax, manLineColor(nColor), manLineStyle(0), manLineWidth(0))
            End With
        Next ii

    End Sub

    Public Overrides Sub PlotSpecificPattern(oDP As CNSDPBase, oIndicatorLib As CIndicatorLibBase, oPlot As CSystemPlotBase, tResult As TypePatternResult, nStartRec As Integer, nEndRec As Integer)
        Dim nColor As Integer, nLevels As Integer
        Dim fMin, fMax As Single
        Dim anPatternDirection() As enuDirection
        Dim anPnFMapColumns() As Integer, anPnFMapBoxes() As Integer
        Dim oCalculations As CCalculationsBase
        Dim afCalcParameters() As Single = {1.0, mafParamValue(5), CInt(mafParamValue(6)), mnNumBarsToRun}
        ' A seventh key character other than "-" is taken to mean the box-size step starting at
        ' character 6 has two digits; otherwise it has one.
        Dim bShort As Boolean = (Mid(tResult.sPatternKey, 7, 1) <> "-")
        Dim nNumCol, nNumBox, nRecShift As Integer
        Dim nMaxRec, nMinRec As Integer
        Dim afBoxVal()() As Single
        Dim atPnFColumns() As CPNFColumn
        Dim atPnFBoxes() As CPNFBox

        ' Turns the step back into a box size, the reverse of nSlope in AddPattern. For example,
        ' "12" gives 12 * 0.1 + 0.1 = 1.3, and AddPattern turns 1.3 into (1.3 - 0.1) * 10 = 12.
        mafParamValue(5) = CSng(CInt(Mid(tResult.sPatternKey, 6, CInt(IIf(bShort, 2, 1)))) * 0.1 + 0.1)
        afCalcParameters(1) = mafParamValue(5)

        oCalculations = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.PointAndFigure, enuTerm.enuTermMedium, afCalcParameters)
        oCalculations.PointAndFigureData(atPnFColumns, nNumCol, atPnFBoxes, nNumBox, afBoxVal)
        If nNumCol = 0 And nNumBox = 0 Then Return

        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return

        PnFToBar(anPatternDirection, anPnFMapColumns, anPnFMapBoxes, atPnFColumns, atPnFBoxes, nStartRec, nEndRec)
        nColor = CType(IIf(tResult.nDirection = enuSignalSign.Buy, 1, 0), Integer)
        GetExtremes(oDP, nEndRec - 1, nEndRec, fMax, fMin, nMaxRec, nMinRec)
        oPlot.PlotPriceEngulfRect(nEndRec - 1, nEndRec, fMin, fMax, manLineColor(nColor), manLineStyle(0), manLineWidth(0))

        ' The digit read here sits at 9 or 8, depending on whether the step took two characters or
        ' one, and is passed to PlotLevels as its bar offset.
        nLevels = CInt(Mid(tResult.sPatternKey, CInt(IIf(bShort, 9, 8)), 1))

        Call PlotLevels(oPlot, atPnFBoxes, atPnFColumns, oDP, nEndRec, nLevels, nColor)
    End Sub

    ''' <summary>
    ''' Fills slot nNumPatterns of both arrays and returns whether the candidate counts. The caller
    ''' advances nNumPatterns only on True, so a rejected slot is overwritten by the next call.
    ''' nFirstLevelIndex here is a bar index: the callers pass the bar of the box at the start of
    ''' the swing, and the confirmation checks compare against its high or low.
    ''' </summary>
    Private Function AddPattern( _
                ByRef atPatternData() As TypePatternData, _
                ByRef atResults() As TypePatternResult, _
                ByVal nNumPatterns As Integer, _
                ByVal oDP As CNSDPBase, _
                ByVal nStartRec As Integer, _
                ByVal nBrokeRec As Integer, _
                ByVal nTerm As enuTerm, _
                ByVal nDirection As enuSignalSign, _
                ByVal nNumBoxes As Integer, _
                ByVal nFirstLevelIndex As Integer) As Boolean

        Dim bFound As Boolean
        Dim nConfBars, nLength, nSlope As Integer

        ' Grows both arrays by one slot on every call, kept or not; the callers trim the extra
        ' slot at the end.
        ReDim Preserve atPatternData(0 To nNumPatterns), atResults(0 To nNumPatterns)
        ' Measurements 0 to 3 are written below, so NumMeasurements must be at least 4.
        ReDim Preserve atResults(nNumPatterns).afMeasurements(0 To NumMeasurements - 1)

        With atPatternData(nNumPatterns)
            .nStartRec = nStartRec
            .dStartDate = oDP.Date(.nStartRec)

            .nDirection = nDirection

            ' The letter added below encodes the ratio (S for 38%, M for 50%, L for 62%), because
            ' the callers pass the term by ratio. .nTerm itself is then set again from the length.
            .sPatternCode = "F"

            Select Case nTerm
                Case enuTerm.enuTermShort
                    .sPatternCode &= "S"
                    atResults(nNumPatterns).afMeasurements(0) = 0
                Case enuTerm.enuTermMedium
                    .sPatternCode &= "M"
                    atResults(nNumPatterns).afMeasurements(0) = 1
                Case enuTerm.enuTermLong
                    .sPatternCode &= "L"
                    atResults(nNumPatterns).afMeasurements(0) = 2
            End Select

            ' If neither confirmation succeeds, bFound stays False and .nEndRec keeps whatever the
            ' slot already held. The remaining fields are still filled, but the slot does not
            ' count.
            Select Case nDirection
                Case enuSignalSign.Sell
                    If ConfirmShort(nBrokeRec, oDP, nConfBars, nFirstLevelIndex) Then
                        bFound = True
                        .nEndRec = nBrokeRec + nConfBars
                    End If
                Case enuSignalSign.Buy
                    If ConfirmLong(nBrokeRec, oDP, nConfBars, nFirstLevelIndex) Then
                        bFound = True
                        .nEndRec = nBrokeRec + nConfBars
                    End If
            End Select
            ' Counts bars from the swing start to the confirming bar, for example start 80 and end
            ' 102 give 22.
            nLength = .nEndRec - .nStartRec

            ' Grading by length: 16 bars or fewer is enuTermShort, 33 or more is enuTermLong. For example 20
            ' bars gives enuTermMedium.
            Select Case True
                Case nLength <= 16
                    .nTerm = enuTerm.enuTermShort
                Case nLength >= 33
                    .nTerm = enuTerm.enuTermLong
                Case Else
                    .nTerm = enuTerm.enuTermMedium
            End Select

            ' Lengths are kept only within Min Length and Max Length, both inclusive; with the
            ' defaults 1 and 50, a 22-bar pattern passes.
            If nLength > CInt(mafParamValue(9)) _
                    Or nLength < CInt(mafParamValue(8)) Then bFound = False

            .dEndDate = oDP.Date(.nEndRec)

            ' Recovers the pass number from the box size, for example 1.3 gives 12.
            ' PlotSpecificPattern reads this step back from the pattern key.
            nSlope = CInt(((mafParamValue(5) - 0.1) * 10))
            .sSlopeCode = CStr(nSlope)

            ' Confirmation bars followed by the box figure capped at 9, for example 2 bars and 12
            ' boxes give "29".
            .sTimeCode = CStr(nConfBars) & CStr(Math.Min(nNumBoxes, 9))
            .nType = enuPatternType.enuPatternFormed

            atResults(nNumPatterns).afMeasurements(1) = nLength
            atResults(nNumPatterns).afMeasurements(2) = nConfBars
            atResults(nNumPatterns).afMeasurements(3) = nSlope

            ' The duplicate check runs only for candidates that already passed confirmation and
            ' the length filter, and its answer replaces bFound.
            If bFound Then bFound = CheckForTypeDataDuplicates(atPatternData, .nStartRec, .nEndRec, enuTerm.enuTermNone, Nothing, Nothing, Nothing)

            If bFound Then
                With atResults(nNumPatterns)
                    ' The key AddResult returns is decoded by GetDescription from its fourth
                    ' character.
                    .sDescription = GetDescription(AddResult(atPatternData, nNumPatterns, atResults, CPRM3))
                    .sPatternName = msName
                End With
            End If

            Return bFound

        End With

    End Function

    ''' <summary>
    ''' Draws the levels for one pattern: a vertical line at nBrokeRec between two prices, and two
    ''' horizontal lines running from the bars of those prices to nBrokeRec. Only the first box
    ''' whose bar is at or after nBrokeRec - nConfBars is used.
    ''' </summary>
    Private Sub PlotLevels(oPlot As IOTSystemPlot, atBoxes() As CPNFBox, atColumns() As CPNFColumn, oDP As CNSDPBase, nBrokeRec As Integer, nConfBars As Integer, nColor As Integer)
        Dim fFromPrice As Single, fToPrice As Single
        Dim nLevel, nCol, nBoxes, nFirstLevelIndex, nLastRec, nNextRec, ii As Integer
        Dim enuPrevDir As enuDirection
        ' Starts at box 1 and returns as soon as a box's bar lies past the last record.
        For ii = 1 To atBoxes.Length - 1
            With atBoxes(ii)
                If .nPriceIndex > oDP.NumRec - 1 Then Return
                nLevel = .nPriceIndex
                If nLevel >= nBrokeRec - nConfBars Then
                    nBoxes = atColumns(.nColumn - 1).nNumBoxes
                    nCol = .nBoxColIndex
                    ' Steps back by the box's column position to find the first level's bar, the
                    ' same step back the ratio tests take.
                    nFirstLevelIndex = atBoxes(ii - nCol).nPriceIndex
                    ' The second level's bar uses the same step back as the pattern start in the
                    ' scans, clamped at box 0.
                    nLastRec = atBoxes(Math.Max(ii - nBoxes - nCol, 0)).nPriceIndex
                    enuPrevDir = .nDirection

                    ' For a box moving up the first level is taken at that bar's high and the
                    ' second at its low; for other directions high and low swap.
                    fFromPrice = CSng(IIf(enuPrevDir = enuDirection.Up, oDP.High(nFirstLevelIndex), oDP.Low(nFirstLevelIndex)))
                    fToPrice = CSng(IIf(enuPrevDir = enuDirection.Up, oDP.Low(nLastRec), oDP.High(nLastRec)))

                    oPlot.PlotPriceLine(nBrokeRec, fFromPrice, nBrokeRec, fToPrice, manLineColor(nColor), manLineStyle(0), manLineWidth(0))
                    oPlot.PlotPriceLine(nFirstLevelIndex, fFromPrice, nBrokeRec, fFromPrice, manLineColor(nColor), manLineStyle(0), manLineWidth(0))
                    oPlot.PlotPriceLine(nLastRec, fToPrice, nBrokeRec, fToPrice, manLineColor(nColor), manLineStyle(0), manLineWidth(0))
                    ' Only one set of lines is drawn per call.
                    Exit For
                End If
            End With
        Next ii
    End Sub

    ''' <summary>
    ''' Looks at up to Confirmation bars bars after nRec, stopping at the last record. It fails as
    ''' soon as a bar's high passes the high at nFirstLevelIndex. It succeeds at the first close
    ''' below nRec's close and sets nConfBars to the bars elapsed. For example, nRec 100 with a
    ''' lower close at 102 gives 2. With no such close it falls through and returns False.
    ''' </summary>
    Private Function ConfirmShort(nRec As Integer, oDP As CNSDPBase, ByRef nConfBars As Integer, nFirstLevelIndex As Integer) As Boolean
        For ii As Integer = nRec + 1 To Math.Min(nRec + CInt(mafParamValue(3)), oDP.NumRec - 1)
            If oDP.High(ii) > oDP.High(nFirstLevelIndex) Then Return False
            If oDP.Close(ii) < oDP.Close(nRec) Then
                nConfBars = ii - nRec
                Return True
            End If
        Next ii
    End Function

    ''' <summary>
    ''' Mirror of ConfirmShort: it fails on a low below the low at nFirstLevelIndex and succeeds on
    ''' the first close above nRec's close.
    ''' </summary>
    Private Function ConfirmLong(nRec As Integer, oDP As CNSDPBase, ByRef nConfBars As Integer, nFirstLevelIndex As Integer) As Boolean
        For ii As Integer = nRec + 1 To Math.Min(nRec + CInt(mafParamValue(3)), oDP.NumRec - 1)
            If oDP.Low(ii) < oDP.Low(nFirstLevelIndex) Then Return False
            If oDP.Close(ii) > oDP.Close(nRec) Then
                nConfBars = ii - nRec
                Return True
            End If
        Next ii
    End Function

    ''' <summary>
    ''' The 38% test: 3 * nPrevBox = 8 * nCurBox means nCurBox is 3/8 of nPrevBox, for example 3 of
    ''' 8 or 6 of 16. It also needs at least the 38% minimum boxes, at least Min pullback bars
    ''' between box n and box n - nCurBox, and Ratio 0 or 1. And does not short-circuit, so the
    ''' callers must keep n - nCurBox at 0 or above.
    ''' </summary>
    Private Function ThreeEights(atPNFBoxes() As CPNFBox, n As Integer, nCurBox As Integer, nPrevBox As Integer) As Boolean
        Return ((3 * nPrevBox = 8 * nCurBox) And nCurBox >= mafParamValue(0)) _
             And atPNFBoxes(n).nPriceIndex - atPNFBoxes(n - nCurBox).nPriceIndex >= mafParamValue(4) _
             And (CInt(mafParamValue(7)) = 0 Or CInt(mafParamValue(7)) = 1)
    End Function

    ''' <summary>
    ''' The 50% test: nPrevBox = 2 * nCurBox, for example 4 of 8. The other conditions work as in
    ''' ThreeEights, using the 50% minimum and Ratio 0 or 2.
    ''' </summary>
    Private Function FourEights(atPNFBoxes() As CPNFBox, n As Integer, nCurBox As Integer, nPrevBox As Integer) As Boolean
        Return ((nPrevBox = 2 * nCurBox) And nCurBox >= mafParamValue(1)) _
             And atPNFBoxes(n).nPriceIndex - atPNFBoxes(n - nCurBox).nPriceIndex >= mafParamValue(4) _
             And (CInt(mafParamValue(7)) = 0 Or CInt(mafParamValue(7)) = 2)
    End Function

    ''' <summary>
    ''' The 62% test: 5 * nPrevBox = 8 * nCurBox means nCurBox is 5/8 of nPrevBox, for example 5 of
    ''' 8. It uses the 62% minimum and Ratio 0 or 3.
    ''' </summary>
    Private Function FiveEights(atPNFBoxes() As CPNFBox, n As Integer, nCurBox As Integer, nPrevBox As Integer) As Boolean
        Return (5 * nPrevBox = 8 * nCurBox And nCurBox >= mafParamValue(2)) _
             And atPNFBoxes(n).nPriceIndex - atPNFBoxes(n - nCurBox).nPriceIndex >= mafParamValue(4) _
             And (CInt(mafParamValue(7)) = 0 Or CInt(mafParamValue(7)) = 3)
    End Function

    ''' <summary>
    ''' Reads the fourth character of a key as the ratio letter AddPattern wrote; any other
    ''' character gives the unknown-pattern text.
    ''' </summary>
    Private Function GetDescription(ByVal sKey As String) As String
        Select Case Mid(sKey, 4, 1)
            Case "S" : Return "38 % Retracement"
            Case "M" : Return "50 % Retracement"
            Case "L" : Return "62 % Retracement"
            Case Else : Return "Unknown pattern!"
        End Select
    End Function

    Public Overrides ReadOnly Property ParameterEditable(nIndex As Integer) As Boolean
        Get
            ' Indices outside the flag array report False instead of raising an error.
            If nIndex < 0 Or nIndex >= mabParmIsEditable.Length Then Return False
            Return mabParmIsEditable(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Returns one value per bar from 0 to the incoming nEndRec, nonzero only at the end bars of
    ''' found patterns. Index 0 gives the ratio as 1, 2 or 3 and index 1 the bar length. Other
    ''' indices leave every value at 0, and Nothing is returned when the search gives Nothing.
    ''' </summary>
    Public Overrides Function CalculateSystemMeasurements( _
                ByVal nStartRec As Integer, _
                ByVal nEndRec As Integer, _
                ByVal oDP As CNSDPBase, _
                ByVal oSignals As CSignalsBase, _
                ByVal oIndicators As CIndicatorLibBase, _
                ByVal nIndex As Integer) As Single()

        Dim aatResults() As TypePatternResult = Nothing
        Dim afResult() As Single
        aatResults = FindPatterns(oDP, oIndicators, aatResults, nStartRec, nEndRec)
        ReDim afResult(0 To nEndRec)
        If aatResults Is Nothing Then Return Nothing

        For ii As Integer = 0 To UBound(aatResults)
            ' nEndRec is reused for each pattern's end bar, so the array size fixed above is the
            ' only use of the caller's value. Ends beyond it are skipped.
            nEndRec = oDP.FindRecordByDate(aatResults(ii).dEndDate)
            If nEndRec > UBound(afResult) Then Continue For
            Select Case nIndex
                Case 0
                    Select Case Mid(aatResults(ii).sPatternKey, 4, 1)
                        Case "S" : afResult(nEndRec) = 1.0
                        Case "M" : afResult(nEndRec) = 2.0
                        Case "L" : afResult(nEndRec) = 3.0
                    End Select
                Case 1
                    nStartRec = oDP.FindRecordByDate(aatResults(ii).dStartDate)
                    ' A later pattern ending on the same bar overwrites this value; for example,
                    ' start 80 and end 102 store 22 at bar 102.
                    afResult(nEndRec) = nEndRec - nStartRec
            End Select

        Next ii

        Return afResult
    End Function

End Class
