' Detects price gaps between consecutive bars and classifies each one as breakaway, measured,
' exhaustion or common, using the point-and-figure column in force just before the gap.
' FindPatterns and FindAllPatterns follow the same path: build point-and-figure data from the box
' size and reversal parameters, map it to per-bar direction, box-count and bars-since-reversal
' arrays with PnFToBar, compute rolling average gap sizes with MovingAverageGap, then test each
' bar and pass qualifying gaps to AddPattern. AddPattern classifies the gap, builds its codes and
' measurements, and registers the result. The plot methods draw a rectangle over each pattern's
' price range. Every step reads mafParamValue by index, so those indices must follow the parameter
' order fixed in the constructor.
Imports CallaRo
Imports System.Math

Public Class CPatternGap
    Inherits CPatternBase

    ''' <summary>
    ''' One flag per parameter, in constructor order; NumUserParms and ParameterEditable read it,
    ''' and with the constructor's values the gap size factor, MA period, type, and min and max
    ''' relative gap size are editable.
    ''' </summary>
    Public mabParmIsEditable() As Boolean
    Private mnNumUserEditable As Integer

    Private Enum enuGapType
        All = 0
        BreakawayOnly = 1
        MeasuredOnly = 2
        ExhaustionOnly = 3
        CommonOnly = 4
    End Enum

    Public Sub New()
        ' This order fixes every mafParamValue index used below: 0-2 are minimum box counts for
        ' breakaway, measured and exhaustion, 3 is confirmation bars, 4 the gap size factor, 5 the
        ' averaging period, 6 and 7 the point-and-figure box size and reversal, 8 the type filter,
        ' and 9 and 10 the min and max relative gap in percent.
        Dim asParamNames() As String = {"Breakaway boxes", "Measured boxes", "Exhaustion boxes", "Confirmation bars", "Gap Size Factor", "Gap MA Period", "Box size", "Reversal boxes", "Type", "Min Relative Gap Size", "Max Relative Gap Size"}
        Dim atyParamType() As enuParamType = {enuParamType.Float, enuParamType.Float, enuParamType.Float, enuParamType.Float, enuParamType.Float, enuParamType.Short, enuParamType.Float, enuParamType.Float, enuParamType.Choice, enuParamType.Float, enuParamType.Float}
        Dim asChoiceText() As String = {"0 - All", "1 - Breakaway", "2 - Measured", "3 - Exhaustion", "4 - Common"}

        ' Choice values equal the enuGapType numbers, and AddPattern compares parameter 8 against
        ' the literal numbers 0 to 4, so these lists and those checks must stay aligned.
        Dim anChoiceValues() As Integer = {enuGapType.All, enuGapType.BreakawayOnly, enuGapType.MeasuredOnly, enuGapType.ExhaustionOnly, enuGapType.CommonOnly}
        Dim afDefaultParm() As Single = {3, 5, 10, 1, 1, 90, 0.2, 3, 0, 1, 10}
        Dim afParmIncrement() As Single = {1, 1, 1, 1, 0.1, 1, 0.01, 1, 0, 0, 0}
        ' The Type maximum of 4 matches the last of the five choices.
        Dim afParmMax() As Single = {100, 100, 100, 100, 10, 250, 100, 100, 4, 10.0!, 50.0!}
        ' Index 0 is the short entry and index 1 the long one; the plot methods use index 1 for
        ' Bottom signals and 0 otherwise, so this order decides which color each direction gets.
        Dim asDirection() As String = {"Shorts", "Longs"}
        Dim aDisplayColor() As Color = {Color.Red, Color.LimeGreen}
        Dim aenuLineStyle(1) As enuLineStyle 'bu prazen, defaultno se izracuna
        Dim anLineWidth() As Short = {1, 1}

        ' Three names, matching the afMeasurements slots that AddPattern fills: 0 holds the gap
        ' type 0-3, 1 the gap size in percent, and 2 the bars since the last reversal.
        Dim asSystemMeasureNames() As String = {"Type", "Size", "No of bars"}
        Dim anPeriodDefault() As Integer = {1, 5, 10, 13, 15}
        Dim afBreakoutLevelDefault() As Single = {0, 1, 3, 5, 6}

        Dim sDescription As String = "Gaps are patterns that indicate points of sudden high or low demand."


        mabParmIsEditable = {False, False, False, False, True, True, False, False, True, True, True}

        ' Eleven-element arrays left all False, one entry per parameter, so by default no
        ' parameter is stepped or marked for optimization.
        Dim abParmDoStep(10) As Boolean
        Dim asParmChoiceText()() As String = {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, asChoiceText, Nothing, Nothing}
        Dim anParmChoiceValue()() As Integer = {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, anChoiceValues, Nothing, Nothing}
        Dim anParmNumChoices() As Integer = {0, 0, 0, 0, 0, 0, 0, 0, asChoiceText.Length, 0, 0}
        Dim abDefineOptimization(10) As Boolean
        Dim afParmStep() As Single = {1, 1, 1, 1, 0.1, 10, 0.1, 1, 1, 0.2, 0.5}

        ' Each array passed below is laid out in parallel with its name list, with one entry per
        ' parameter or per display direction.
        Call InitializeDescription(206, "Gaps", "GAP", sDescription)
        Call InitializeParameters(asParamNames.Length, asParamNames, atyParamType, afDefaultParm)
        Call InitializeParameterDisplaySettings(afParmIncrement, afParmMax, abParmDoStep, anParmNumChoices, anParmChoiceValue, asParmChoiceText)
        Call InitializeDisplaySettings(asDirection.Length, asDirection, aDisplayColor, aenuLineStyle, anLineWidth)
        Call InitializeSystemMeasurements(asSystemMeasureNames.Length, asSystemMeasureNames)
        Call InitializeDefaultStrengthSettings(anPeriodDefault, afBreakoutLevelDefault)
        Call InitializeOptimization(afParmIncrement, afParmMax, afParmStep, abDefineOptimization)
    End Sub

    ''' <summary>
    ''' Only parameters 0 to 7 must be positive; the type filter and the min and max gap sizes are
    ''' accepted at any value.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If mafParamValue(0) > 0 And mafParamValue(1) > 0 And mafParamValue(2) > 0 And mafParamValue(3) > 0 And mafParamValue(4) > 0 And mafParamValue(5) > 0 And mafParamValue(6) > 0 And mafParamValue(7) > 0 Then
            ValidParameters = True
        Else
            sErrorDescription = "Not all parameters are set!"
            ValidParameters = False
        End If
        Exit Function

    End Function

    ''' <summary>
    ''' Uses the same key-to-name lookup as AddPattern, so a key whose fifth character is not B, E,
    ''' M or C yields the fallback text.
    ''' </summary>
    Default Public Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            Return GetDescription(sKey)
        End Get
    End Property

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Return "Dummy Description"
    End Function

    ''' <summary>
    ''' Returns one catch-all code rather than one per gap type; GetPatternCodeFromKey likewise
    ''' returns the key unchanged.
    ''' </summary>
    Public Overrides Function GetAllPatternCodes() As String()
        Return {"All"}
    End Function

    Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        Return sKey
    End Function


    ''' <summary>
    ''' Recounts the True flags on every call; with the constructor's flags the result is 5.
    ''' </summary>
    Public ReadOnly Property NumUserParms() As Integer
        Get
            'number of parms that can be edited by the user
            Dim numParms As Integer
            Dim i As Integer
            For i = 0 To UBound(mabParmIsEditable)
                If mabParmIsEditable(i) Then
                    numParms = numParms + 1
                End If
            Next
            Return numParms
        End Get
    End Property


    ''' <summary>
    ''' Tests bars nStartRec to nEndRec and returns one TypePatternResult per accepted gap, or
    ''' Nothing when there is no point-and-figure data; atPrevResults and oIndicatorLib are not
    ''' read.
    ''' </summary>
    Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal atPrevResults() As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()

        Dim atPatternData() As TypePatternData
        Dim atResults() As TypePatternResult
        Dim nCurRec As Integer

        Dim aDir() As enuDirection
        Dim anNumBoxes() As Integer
        Dim anBarsSinceRev() As Integer

        Dim oCalc As CCalculationsBase
        Dim afParam() As Single
        Dim afPrevGapUp() As Single
        Dim afPrevGapDn() As Single

        ' Point-and-figure inputs: a leading 1, the box size, the reversal boxes rounded to a
        ' whole number, and the number of bars to run.
        ReDim afParam(3)
        afParam(0) = 1
        afParam(1) = mafParamValue(6)
        afParam(2) = CInt(mafParamValue(7))
        afParam(3) = mnNumBarsToRun

        Dim oPnFData() As CPNFColumn = Nothing
        Dim nCurrentColumnNum As Integer
        Dim aoPnFBoxes() As CPNFBox
        Dim nCurrentDirection As Integer

        Dim nPatternCount As Integer

        Dim oOTDP As COTDPBase = CType(oDP, COTDPBase)
        oCalc = oOTDP.GetDPCalculation(enuDPCalculationType.dpCalcPriceAndFigure, enuTerm.Medium, afParam)

        Dim afData()() As Single
        oCalc.PointAndFigureData(oPnFData, nCurrentColumnNum, aoPnFBoxes, nCurrentDirection, afData)

        ' A zero current column together with a zero direction means the calculation produced no
        ' columns, so there is no column context to classify gaps against.
        If nCurrentColumnNum = 0 And nCurrentDirection = 0 Then
            FindPatterns = Nothing
            Exit Function
        End If

        If oDP Is Nothing OrElse oDP.NumRec = 0 Then
            FindPatterns = Nothing
            Exit Function
        End If

        ' The per-bar arrays are filled from bar 0 rather than nStartRec because AddPattern reads
        ' them at the bar before the gap, which lies confirmation bars plus one before the tested
        ' bar.
        Call modPatternUtils.PnFToBar(aDir, anNumBoxes, anBarsSinceRev, oPnFData, aoPnFBoxes, 0, nEndRec)

        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        ' Averages are needed from the bar before the earliest gap bar, nStartRec minus
        ' confirmation minus one; MovingAverageGap raises that start to at least the MA period so
        ' its window never reaches below bar 0.
        Call MovingAverageGap(nStartRec - CInt(mafParamValue(3)) - 1, nEndRec, afHigh, afLow, afPrevGapUp, afPrevGapDn)

        Dim fThisTimeGapUp As Single
        Dim fThisTimeGapDn As Single

        ' Starting no earlier than period plus confirmation keeps the gap bar (nCurRec minus
        ' confirmation) and its predecessor inside the data. With the defaults 90 and 1, the first
        ' tested bar is 91, whose gap bar is 90, compared with bar 89.
        For nCurRec = Max(nStartRec, CInt(mafParamValue(5)) + CInt(mafParamValue(3))) To nEndRec

            ' Bars where ArrTBO rises by more than one from the previous bar are skipped entirely,
            ' so neither direction is tested there.
            If oOTDP.ArrTBO(nCurRec) - oOTDP.ArrTBO(nCurRec - 1) > 1 Then GoTo NextBar

            ' The gap is measured at the bar that lies confirmation bars back, as a percent of the
            ' prior bar, capped at 100. Example: a prior high of 100 and a gap-bar low of 102 give
            ' an up gap of 2; a negative result means the two bars overlap.
            fThisTimeGapUp = Min(((afLow(nCurRec - CInt(mafParamValue(3))) - afHigh(nCurRec - CInt(mafParamValue(3)) - 1)) / afHigh(nCurRec - CInt(mafParamValue(3)) - 1)) * 100, 100)
            ' The down gap uses the prior low as its base: a prior low of 50 and a gap-bar high of
            ' 49 give (50-49)/50*100 = 2.
            fThisTimeGapDn = Min(((afLow(nCurRec - CInt(mafParamValue(3)) - 1) - afHigh(nCurRec - CInt(mafParamValue(3)))) / afLow(nCurRec - CInt(mafParamValue(3)) - 1)) * 100, 100)

            ' A gap qualifies if it beats the factor times the average at the bar before it, so
            ' the gap itself is not in that average, or if it exceeds the rounded minimum; either
            ' way it must not exceed the rounded maximum. With the defaults, a 2% gap against a
            ' 1.5% average passes, and a 12% gap fails the maximum of 10. CInt rounds the limits,
            ' so a minimum of 1.4 acts as 1.
            If (fThisTimeGapUp > mafParamValue(4) * afPrevGapUp(nCurRec - CInt(mafParamValue(3)) - 1) Or fThisTimeGapUp > CInt(mafParamValue(9))) And Not fThisTimeGapUp > CInt(mafParamValue(10)) Then
                ' Up gaps are passed with sign 1 and down gaps with -1. The count advances only
                ' when AddPattern accepts, so a rejected call leaves its slot to be overwritten by
                ' the next call.
                If AddPattern(atPatternData, atResults, nPatternCount, oDP, nCurRec, 1, fThisTimeGapUp, anBarsSinceRev, aDir, anNumBoxes) Then nPatternCount += 1
            End If

            If (fThisTimeGapDn > mafParamValue(4) * afPrevGapDn(nCurRec - CInt(mafParamValue(3)) - 1) Or fThisTimeGapDn > CInt(mafParamValue(9))) And Not fThisTimeGapDn > CInt(mafParamValue(10)) Then
                If AddPattern(atPatternData, atResults, nPatternCount, oDP, nCurRec, -1, fThisTimeGapDn, anBarsSinceRev, aDir, anNumBoxes) Then nPatternCount += 1
            End If

NextBar:
        Next

        ' AddPattern always grows the arrays to count plus one, so this trim drops a trailing
        ' rejected slot; with no accepted gaps both arrays end up empty rather than Nothing.
        ReDim Preserve atPatternData(0 To nPatternCount - 1)
        ReDim Preserve atResults(0 To nPatternCount - 1)

        Return atResults

    End Function

    ''' <summary>
    ''' Runs the same search as FindPatterns over every bar of the data but returns only the pattern
    ''' data.
    ''' </summary>
    Public Overrides Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()

        Dim atPatternData() As TypePatternData
        Dim nCurRec As Integer

        Dim aDir() As enuDirection
        Dim anNumBoxes() As Integer
        Dim anBarsSinceRev() As Integer

        Dim oCalc As CCalculationsBase
        Dim afParam() As Single
        Dim afPrevGapUp() As Single
        Dim afPrevGapDn() As Single

        ReDim afParam(3)
        afParam(0) = 1
        afParam(1) = mafParamValue(6)
        afParam(2) = CInt(mafParamValue(7))
        afParam(3) = mnNumBarsToRun

        Dim oPnFData() As CPNFColumn = Nothing
        Dim nCurrentColumnNum As Integer
        Dim aoPnFBoxes() As CPNFBox
        Dim nCurrentDirection As Integer

        Dim nPatternCount As Integer

        Dim oOTDP As COTDPBase = CType(oDP, COTDPBase)
        oCalc = oOTDP.GetDPCalculation(enuDPCalculationType.dpCalcPriceAndFigure, enuTerm.Medium, afParam)

        Dim afData()() As Single
        oCalc.PointAndFigureData(oPnFData, nCurrentColumnNum, aoPnFBoxes, nCurrentDirection, afData)

        If nCurrentColumnNum = 0 And nCurrentDirection = 0 Then
            FindAllPatterns = Nothing
            Exit Function
        End If

        If oDP Is Nothing OrElse oDP.NumRec = 0 Then
            FindAllPatterns = Nothing
            Exit Function
        End If

        Call modPatternUtils.PnFToBar(aDir, anNumBoxes, anBarsSinceRev, oPnFData, aoPnFBoxes, 0, oDP.NumRec - 1)

        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        ' Averages are computed for the whole series here because every bar from period plus
        ' confirmation onward is tested.
        Call MovingAverageGap(0, oDP.NumRec - 1, afHigh, afLow, afPrevGapUp, afPrevGapDn)

        Dim fThisTimeGapUp As Single
        Dim fThisTimeGapDn As Single

        ' With no nStartRec, the loop starts directly at period plus confirmation; the checks
        ' inside match FindPatterns.
        For nCurRec = CInt(mafParamValue(5)) + CInt(mafParamValue(3)) To oDP.NumRec - 1

            If oOTDP.ArrTBO(nCurRec) - oOTDP.ArrTBO(nCurRec - 1) > 1 Then GoTo NextBar

            fThisTimeGapUp = Min(((afLow(nCurRec - CInt(mafParamValue(3))) - afHigh(nCurRec - CInt(mafParamValue(3)) - 1)) / afHigh(nCurRec - CInt(mafParamValue(3)) - 1)) * 100, 100)
            fThisTimeGapDn = Min(((afLow(nCurRec - CInt(mafParamValue(3)) - 1) - afHigh(nCurRec - CInt(mafParamValue(3)))) / afLow(nCurRec - CInt(mafParamValue(3)) - 1)) * 100, 100)

            If (fThisTimeGapUp > mafParamValue(4) * afPrevGapUp(nCurRec - CInt(mafParamValue(3)) - 1) Or fThisTimeGapUp > CInt(mafParamValue(9))) And Not fThisTimeGapUp > CInt(mafParamValue(10)) Then
                ' Passing Nothing ByRef hands AddPattern a temporary results array, which it still
                ' sizes and fills but which is discarded here.
                If AddPattern(atPatternData, Nothing, nPatternCount, oDP, nCurRec, 1, fThisTimeGapUp, anBarsSinceRev, aDir, anNumBoxes) Then nPatternCount += 1
            End If

            If (fThisTimeGapDn > mafParamValue(4) * afPrevGapDn(nCurRec - CInt(mafParamValue(3)) - 1) Or fThisTimeGapDn > CInt(mafParamValue(9))) And Not fThisTimeGapDn > CInt(mafParamValue(10)) Then
                If AddPattern(atPatternData, Nothing, nPatternCount, oDP, nCurRec, -1, fThisTimeGapDn, anBarsSinceRev, aDir, anNumBoxes) Then nPatternCount += 1
            End If

NextBar:
        Next

        ReDim Preserve atPatternData(0 To nPatternCount - 1)

        Return atPatternData

    End Function


    ''' <summary>
    ''' Draws one rectangle per pattern from FindAllPatterns, spanning its start and end bars and
    ''' the min and max that GetExtremes returns over that span.
    ''' </summary>
    Public Overrides Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub

        Dim atPatternData() As TypePatternData = FindAllPatterns(oDP, oIndicatorLib)
        If atPatternData Is Nothing OrElse atPatternData.Length = 0 Then Exit Sub

        Dim i As Integer
        Dim nDir As Integer 'patterns found index location
        Dim fMax As Single
        Dim fMin As Single
        Dim nDateAtMax As Integer
        Dim nDateAtMin As Integer

        For i = 0 To atPatternData.Length - 1
            With atPatternData(i)
                'do it this way so that our colors can line up with LibPattern_systems TBS colors all the time
                nDir = IIf(.nDirection = enuSignalSign.Bottom, 1, 0)

                Call modPatternUtils.GetExtremes(oDP, .nStartRec, .nEndRec, fMin, fMax, nDateAtMin, nDateAtMax)
                Call oPlot.PlotPriceEngulfRect(.nStartRec, .nEndRec, fMax, fMin, manLineColor(nDir), manLineStyle(nDir), manLineWidth(nDir))
            End With
        Next
    End Sub


    ''' <summary>
    ''' Draws the rectangle for one result over the caller's nStartRec to nEndRec, using tResult
    ''' only for its direction; the color choice matches PlotAllPatterns.
    ''' </summary>
    Public Overrides Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
                ByVal tResult As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)

        Dim nDir As Integer 'patterns found index location

        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Exit Sub

        'do it this way so that our colors can line up with LibPattern_systems TBS colors all the time
        nDir = IIf(tResult.nDirection = enuSignalSign.Bottom, 1, 0)

        Dim fMax As Single
        Dim fMin As Single
        Dim nDateAtMax As Integer
        Dim nDateAtMin As Integer

        Call modPatternUtils.GetExtremes(oDP, nStartRec, nEndRec, fMin, fMax, nDateAtMin, nDateAtMax)
        Call oPlot.PlotPriceEngulfRect(nStartRec, nEndRec, fMax, fMin, manLineColor(nDir), manLineStyle(nDir), manLineWidth(nDir))

    End Sub


    ''' <summary>
    ''' Grows both arrays to hold slot nNumPatterns, fills that slot, and returns True only when the
    ''' gap falls into a category the type filter allows. On False the slot is left for the caller
    ''' to overwrite or trim. The category is fixed by the first matching branch, so when the type
    ''' filter rejects it no later branch is tried.
    ''' </summary>
    Private Function AddPattern(ByRef atPatternData() As TypePatternData, ByRef atResults() As TypePatternResult, ByVal nNumPatterns As Integer, _
                ByVal oDP As CNSDPBase, ByVal nBrokeRec As Integer, ByVal nDirection As enuSignalSign, _
                ByVal fGap As Single, ByVal anBarsSinceRev() As Integer, ByVal anDir() As enuDirection, _
                ByVal anNumBoxes() As Integer) As Boolean

        ReDim Preserve atPatternData(0 To nNumPatterns)
        ReDim Preserve atResults(0 To nNumPatterns)

        ' Slots 0 to 2 of the measurement array are written below.
        ReDim Preserve atResults(nNumPatterns).afMeasurements(0 To NumMeasurements - 1)

        With atPatternData(nNumPatterns)
            ' The pattern spans from the bar before the gap bar to the tested bar; with one
            ' confirmation bar and nBrokeRec 100 that is bars 98 to 100, and the column at bar 98
            ' decides the category.
            .nStartRec = nBrokeRec - CInt(mafParamValue(3)) - 1
            .dStartDate = oDP.Date(.nStartRec)
            .nEndRec = nBrokeRec
            .dEndDate = oDP.Date(nBrokeRec)
            .nTerm = enuTerm.Medium
            .sPatternCode = "G"

            Dim nExtraBoxes As Integer

            ' Branch order matters: with the defaults, a down column of 12 boxes whose tested bar
            ' makes both a higher high and a lower low than the gap bar is labelled measured, not
            ' exhaustion, because the measured branch is tested first.
            Select Case nDirection

                Case enuSignalSign.Bottom
                    ' Breakaway: the gap continues an up column of at least parameter 0 boxes, and
                    ' the tested bar's high exceeds the gap bar's high.
                    If anDir(.nStartRec) = enuDirection.Up And anNumBoxes(.nStartRec) >= mafParamValue(0) And oDP.High(nBrokeRec) > oDP.High(nBrokeRec - CInt(mafParamValue(3))) Then
                        If CInt(mafParamValue(8)) = 0 Or CInt(mafParamValue(8)) = 1 Then
                            .sSlopeCode = "B"
                            atResults(nNumPatterns).afMeasurements(0) = 0
                            ' Boxes beyond the minimum become the code digit, capped at 9: a 7-box
                            ' column against a minimum of 3 gives B4.
                            nExtraBoxes = anNumBoxes(.nStartRec) - CInt(mafParamValue(0))
                            .sSlopeCode = .sSlopeCode & Min(nExtraBoxes, 9)
                            .nDirection = enuSignalSign.Bottom
                            AddPattern = True
                        End If
                    ElseIf anDir(.nStartRec) = enuDirection.Down And anNumBoxes(.nStartRec) >= mafParamValue(1) And oDP.High(nBrokeRec) > oDP.High(nBrokeRec - CInt(mafParamValue(3))) Then
                        If CInt(mafParamValue(8)) = 0 Or CInt(mafParamValue(8)) = 2 Then
                            .sSlopeCode = "M"
                            atResults(nNumPatterns).afMeasurements(0) = 1
                            nExtraBoxes = anNumBoxes(.nStartRec) - CInt(mafParamValue(1))
                            .sSlopeCode = .sSlopeCode & Min(nExtraBoxes, 9)
                            .nDirection = enuSignalSign.Bottom
                            AddPattern = True
                        End If
                    ElseIf anDir(.nStartRec) = enuDirection.Down And anNumBoxes(.nStartRec) >= mafParamValue(2) And oDP.Low(nBrokeRec) < oDP.Low(nBrokeRec - CInt(mafParamValue(3))) Then 'exhaustion dirty
                        If CInt(mafParamValue(8)) = 0 Or CInt(mafParamValue(8)) = 3 Then
                            .sSlopeCode = "E"
                            atResults(nNumPatterns).afMeasurements(0) = 2
                            nExtraBoxes = anNumBoxes(.nStartRec) - CInt(mafParamValue(2))
                            .sSlopeCode = .sSlopeCode & Min(nExtraBoxes, 9)
                            .nDirection = enuSignalSign.Top
                            AddPattern = True
                        End If
                    Else
                        ' Common gap covers anything not matched above; its digit is the raw box
                        ' count, not the excess over a minimum.
                        If CInt(mafParamValue(8)) = 0 Or CInt(mafParamValue(8)) = 4 Then
                            .sSlopeCode = "C"
                            atResults(nNumPatterns).afMeasurements(0) = 3
                            .nDirection = enuSignalSign.Bottom
                            .sSlopeCode = .sSlopeCode & Min(anNumBoxes(.nStartRec), 9)
                            AddPattern = True
                        End If
                    End If


                ' Mirror of the Bottom case, with up and down columns and the high and low checks
                ' swapped.
                Case enuSignalSign.Top

                    If anDir(.nStartRec) = enuDirection.Down And anNumBoxes(.nStartRec) >= mafParamValue(0) And oDP.Low(nBrokeRec) < oDP.Low(nBrokeRec - CInt(mafParamValue(3))) Then
                        If CInt(mafParamValue(8)) = 0 Or CInt(mafParamValue(8)) = 1 Then
                            .sSlopeCode = "B"
                            atResults(nNumPatterns).afMeasurements(0) = 0
                            nExtraBoxes = anNumBoxes(.nStartRec) - CInt(mafParamValue(0))
                            .sSlopeCode = .sSlopeCode & Min(nExtraBoxes, 9)
                            .nDirection = enuSignalSign.Top
                            AddPattern = True
                        End If
                    ElseIf anDir(.nStartRec) = enuDirection.Up And anNumBoxes(.nStartRec) >= mafParamValue(1) And oDP.Low(nBrokeRec) < oDP.Low(nBrokeRec - CInt(mafParamValue(3))) Then
                        If CInt(mafParamValue(8)) = 0 Or CInt(mafParamValue(8)) = 2 Then
                            .sSlopeCode = "M"
                            atResults(nNumPatterns).afMeasurements(0) = 1
                            nExtraBoxes = anNumBoxes(.nStartRec) - CInt(mafParamValue(1))
                            .sSlopeCode = .sSlopeCode & Min(nExtraBoxes, 9)
                            .nDirection = enuSignalSign.Top
                            AddPattern = True
                        End If
                    ElseIf anDir(.nStartRec) = enuDirection.Up And anNumBoxes(.nStartRec) >= mafParamValue(2) And oDP.High(nBrokeRec) > oDP.High(nBrokeRec - CInt(mafParamValue(3))) Then
                        If CInt(mafParamValue(8)) = 0 Or CInt(mafParamValue(8)) = 3 Then
                            .sSlopeCode = "E"
                            atResults(nNumPatterns).afMeasurements(0) = 2
                            nExtraBoxes = anNumBoxes(.nStartRec) - CInt(mafParamValue(2))
                            .sSlopeCode = .sSlopeCode & Min(nExtraBoxes, 9)
                            ' As in the Bottom case, exhaustion reports the direction opposite to
                            ' the sign passed in.
                            .nDirection = enuSignalSign.Bottom
                            AddPattern = True
                        End If
                    Else
                        If CInt(mafParamValue(8)) = 0 Or CInt(mafParamValue(8)) = 4 Then
                            .sSlopeCode = "C"
                            atResults(nNumPatterns).afMeasurements(0) = 3
                            .nDirection = enuSignalSign.Top
                            .sSlopeCode = .sSlopeCode & Min(anNumBoxes(.nStartRec), 9)
                            AddPattern = True
                        End If
                    End If

            End Select

            ' Every slot gets a gap-size digit, twice the percent rounded and capped at 9: a 2.3%
            ' gap gives CInt(4.6) = 5, so a breakaway with 4 extra boxes reads B45.
            .sSlopeCode = .sSlopeCode & Min(CInt(fGap * 2), 9)
            atResults(nNumPatterns).afMeasurements(1) = fGap
            ' The time code is the bars since the last reversal at the start bar, capped at 9; the
            ' uncapped count goes into measurement 2.
            .sTimeCode = Min(anBarsSinceRev(.nStartRec), 9)
            atResults(nNumPatterns).afMeasurements(2) = anBarsSinceRev(.nStartRec)
            .nType = enuPatternType.Reversal

            ' Only accepted slots are registered; the key AddResult returns is used to look up the
            ' gap name.
            If AddPattern Then
                Dim sKey As String
                sKey = modPatternUtils.AddResult(atPatternData, nNumPatterns, atResults, CPRM3)
                atResults(nNumPatterns).sDescription = GetDescription(sKey)
                atResults(nNumPatterns).sPatternName = msName
            End If

        End With

    End Function

    ''' <summary>
    ''' For each bar i from the larger of the period and nStartRec, averages the positive up gaps
    ''' and the positive down gaps over the period bars ending at i, each measured against the bar
    ''' before it. Zero and negative gaps are left out of both the sum and the count, and bars
    ''' outside the range or with no positive gap keep 0. Example with period 3: up gaps of 2, -1
    ''' and 1 average (2+1)/2 = 1.5.
    ''' </summary>
    Private Sub MovingAverageGap(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByRef afAvgGapUp() As Single, ByRef afAvgGapDown() As Single)

        ReDim afAvgGapUp(0 To nEndRec)
        ReDim afAvgGapDown(0 To nEndRec)

        Dim fCurGapUp As Single
        Dim fCurGapDown As Single
        Dim fSumGapUp As Single
        Dim fSumGapDn As Single
        Dim nBarCountUp As Integer
        Dim nBarCountDn As Integer

        ' Starting no lower than the period keeps j - 1 at 0 or above in the first window.
        For i As Integer = Max(CInt(mafParamValue(5)), nStartRec) To nEndRec

            fSumGapUp = 0
            fSumGapDn = 0
            nBarCountUp = 0
            nBarCountDn = 0

            For j As Integer = i - CInt(mafParamValue(5)) + 1 To i

                ' The division is skipped when the base price is not positive, which avoids
                ' dividing by zero.
                If afHigh(j - 1) > 0 Then
                    fCurGapUp = ((afLow(j) - afHigh(j - 1)) / afHigh(j - 1)) * 100
                End If
                If afLow(j - 1) > 0 Then
                    fCurGapDown = ((afLow(j - 1) - afHigh(j)) / afLow(j - 1)) * 100
                End If

                If fCurGapUp > 0 Then
                    fSumGapUp = fSumGapUp + fCurGapUp
                    nBarCountUp = nBarCountUp + 1
                End If

                If fCurGapDown > 0 Then
                    fSumGapDn = fSumGapDn + fCurGapDown
                    nBarCountDn = nBarCountDn + 1
                End If

            Next j

            If nBarCountUp > 0 Then
                afAvgGapUp(i) = fSumGapUp / nBarCountUp
            End If

            If nBarCountDn > 0 Then
                afAvgGapDown(i) = fSumGapDn / nBarCountDn
            End If

        Next i

    End Sub


    ''' <summary>
    ''' B, E, M and C match the letters AddPattern puts at the start of the slope code; any other
    ''' character returns the fallback text.
    ''' </summary>
    Private Function GetDescription(ByVal sKey As String) As String

        Select Case Mid(sKey, 5, 1)

            Case "B"
                Return "Breakaway Gap"
            Case "E"
                Return "Exhaustion Gap"
            Case "M"
                Return "Measured Gap"
            Case "C"
                Return "Common Gap"
            Case Else
                Return "Unknown pattern!"
        End Select

    End Function

    ''' <summary>
    ''' An out-of-range index reports not editable instead of throwing.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean
        Get
            If nIndex < 0 Or nIndex >= mabParmIsEditable.Length Then
                Return False
            Else
                Return mabParmIsEditable(nIndex)
            End If
        End Get
    End Property

    ''' <summary>
    ''' No system measurements are calculated; callers always get Nothing.
    ''' </summary>
    Public Overrides Function CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
        ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) _
        As Single()

        Return Nothing

    End Function

End Class
