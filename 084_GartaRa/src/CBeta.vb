''' <summary>
''' Beta of this symbol's closes against a reference symbol's closes over a rolling period. It is
''' computed only on dates that both symbols share.
''' </summary>
Public NotInheritable Class CBeta
    Inherits CallaRo.CIndicatorBase
    ''' <summary>
    ''' Marks bars that have no reference value. It is the most negative Single, so it cannot match
    ''' a real close.
    ''' </summary>
    Const FLT_FLOOR As Single = -Single.MaxValue
    ''' <summary>
    ''' Indices into the parameter arrays. The reference symbol is the second parameter and is
    ''' stored as a string.
    ''' </summary>
    Const mnPARAM_PERIOD As Integer = 0
    Const mnPARAM_SYMBOL As Integer = 1
    ' -- Performs one time initialization --
    Sub New()

        MyBase.New()

        InitializeIndicator(CallaRo.enuIndicatorType.TREND_SUPPPORT_RESISTANCE)


        '   Description
        '       - Basic Information: (Name, Brief Name, Date Written)
        '       - Detailed Explanation
        '       - Hot Keys (Optional)
        Me.InitializeDescription("BETA", "BETA", "")


        '   Display Settings
        '       - Number of Lines
        '       - Line names
        '       - Style (example: ENUM, integer,etc.)
        '       - Line Widths
        Me.InitializeDisplaySettings(1, _
                                     New String() {"Indicator"}, _
                                    New Color() {Color.Green},
                                    New CallaRo.enuLineStyle(0) {})

        '   Parameters
        '       - Number of parameters
        '       - Parameter Names
        '       - Parameter Value Types
        '       - Parameter Default Values
        Me.InitializeParameters(2, _
                                New String() {"Periods", "Reference Symbol"}, _
                                New CallaRo.enuParamType() {CallaRo.enuParamType.PERIOD, CallaRo.enuParamType.SYMBOL_REFERENCE}, _
                                New Single() {21.0F})


        ' Only parameter 1 gets a string default. The period default of 21 comes from the Single
        ' array above.
        Me.InitializeParametersString(1, _
                                New Integer() {1}, _
                                New String() {"$SPX"})


        '   Parameter Settings for Display in Interface 
        '       - Parameter Increments
        '       - Parameter Default Values
        '       - Parameter Visibility
        '       - Parameter Groups
        '       - Parameter Value Labels
        Me.InitializeParameterDisplaySettings(New Single() {2.0F}, _
                                              New Single() {100.0F})


        '   Optimization Settings
        '       - Optimizable Flags
        '       - Optimization Starting Values
        '       - Optimization Ending Values
        '       - Optimization Step Values
        Me.InitializeOptimization(New Single() {10.0F}, _
                                  New Single() {40.0F}, _
                                  New Single() {4.0F}, _
                                  New Boolean() {True})
    End Sub

    ''' <summary>
    ''' Periods from 2 to 100 inclusive are accepted. The default of 21 and the optimization range
    ''' of 10 to 40 both fall inside this range.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        '   Check to see if the parameters are within the proper range. The errordescription will be displayed below the
        '   indicator settings if the ValidParameters returns false, which helps the user change the parameters
        '   properly.

        If (MyBase.ParameterValue(CBeta.mnPARAM_PERIOD) < 2) Then
            sErrorDescription = "Period must be greater than two (2)."
            Return False
        End If

        If (MyBase.ParameterValue(CBeta.mnPARAM_PERIOD) > 100) Then
            sErrorDescription = "Period must be less than one hundred (100)."
            Return False
        End If

        If MyBase.ParameterValueString(1) = "" Then
            sErrorDescription = "Please enter a valid reference symbol from the focus list to compare."
            Return False
        End If
        Return True

    End Function

    Public Overrides Sub Plot(ByVal oDP As CallaRo.CNSDPBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal oSignals As CallaRo.CVoteLineBase)
        Dim afIndicator() As Single
        PlotIndicator(oDP, afIndicator, oIndicators, oPlot, True)
    End Sub

    Public Overrides Function GetEntryFilterData(oDP As CallaRo.CNSDPBase, oIndicators As CallaRo.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim bReturn As Boolean = PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False)
        If bReturn Then
            afShortIndicator = afLongIndicator
        End If
        bSeperateArrays = False
        Return bReturn
    End Function

    Private Function PlotIndicator(ByVal oDP As CallaRo.CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotExBase, ByVal bShouldPlot As Boolean) As Boolean
        Dim bBeta As Boolean

        If oDP.NumRec <= 0 Then Return False
        Dim nPeriods As Integer = Me.ParameterValue(CBeta.mnPARAM_PERIOD)
        ' The period must be shorter than the series, because plotting begins nPeriods bars after
        ' the start of the overlap.
        If nPeriods >= oDP.NumRec Then Return False
        If nPeriods <= 0 Then Return False
        Dim sReferenceSymbol As String = Me.ParameterValueString(1)

        ' The reference is requested at the same periodicity and compression so that its bars can
        ' be matched to this symbol's bars by date.
        Dim cRefDB As CallaRo.CNSDPBase = oDP.GetDPEx(sReferenceSymbol, "US", "", CallaRo.enuSymbolType.COMMON_STOCK, oDP.Periodicity, oDP.Compression)

        If IsNothing(cRefDB) Then Return False
        If cRefDB.NumRec <= 0 Then Return False
        ' Offset, NumRecs returns new Offset and new Number of Records
        ' that refer to the reference symbol.

        Dim nReferenceOffset As Integer
        ' nNumRec goes in as this symbol's bar count. GetCloseArrays replaces it with the number
        ' of bars from nReferenceOffset through the last overlapping bar.
        Dim nNumRec As Integer = oDP.NumRec
        ' nNumRec is overwritten with new NumRec that refers to 
        ' the reference symbol's NumRec

        Dim afReferenceClose() As Single

        If (GetCloseArrays(oDP, cRefDB, afReferenceClose, nReferenceOffset, nNumRec)) Then

            bBeta = oIndicators.indBeta(nReferenceOffset, nNumRec, _
                                                   nPeriods, _
                                                   oDP.ArrClose, afReferenceClose, _
                                                   afIndicator)

            ' Pads the result to one value per bar. Bars after the overlap get FLT_FLOOR, and the
            ' last bar copies the bar before it. With NumRec 10, offset 0 and nNumRec 9, index 9
            ' takes the beta at index 8. With nNumRec 7, indices 7 to 9 all end up as FLT_FLOOR.
            If afIndicator.Length < oDP.NumRec Then
                ReDim Preserve afIndicator(oDP.NumRec - 1)
                For i As Integer = (nReferenceOffset + nNumRec) To oDP.NumRec - 1
                    afIndicator(i) = FLT_FLOOR
                    If i > 0 Then
                        If (i + 1) = oDP.NumRec Then
                            afIndicator(i) = afIndicator(i - 1)
                        End If
                    End If
                Next
            End If

            If bBeta And bShouldPlot And Not IsNothing(oPlot) Then
                ' Plotting skips the warm-up window. With offset 5 and period 21, the first
                ' plotted bar is 26.
                oPlot.PlotFullIndicator(nReferenceOffset + nPeriods, nReferenceOffset + nNumRec - 1, _
                                                              afIndicator, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0), _
                                                              afIndicator, afIndicator)

                oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
            End If

        End If
        cRefDB = Nothing

        ' Returns False when the reference has no data, when no dates overlap, or when indBeta
        ' fails.
        Return bBeta
    End Function

    '------------------------------------------------------------------
    ' -- Sets dateMin and dateMax to the range covered by both date
    ' arrays and returns false if the ranges do not overlap.
    Private Shared Function FindOverlappingDateRange(ByVal arrDates1() As Date, ByVal arrDates2() As Date, ByRef dateMin As Date, ByRef dateMax As Date) As Boolean
        ' Both arrays must be non-empty and in ascending date order, because only the first and
        ' last entries are read. The result takes the later start and the earlier end, so bars 1
        ' to 100 against bars 20 to 80 give 20 to 80.
        Dim minDate, maxDate As Date
        Dim minDateRef, maxDateRef As Date

        minDate = arrDates1(0)
        maxDate = arrDates1(arrDates1.Length - 1)

        minDateRef = arrDates2(0)
        maxDateRef = arrDates2(arrDates2.Length - 1)

        If minDateRef < minDate Then
            dateMin = minDate
        Else
            dateMin = minDateRef
        End If

        If maxDateRef > maxDate Then
            dateMax = maxDate
        Else
            dateMax = maxDateRef
        End If

        ' Equal ends still count as an overlap of one date.
        If dateMax < dateMin Then Return False
        Return True

    End Function
    '------------------------------------------------------------------


    ' -----------------------------------------------------------------
    Private Shared Function GetCloseArrays(ByVal oDP As CallaRo.COTDPBase, ByVal oReferenceSymbol As CallaRo.COTDPBase, ByRef afReferenceClose() As Single, ByRef nOffset As Integer, ByRef nNumRec As Integer) As Boolean
        ' -- Set up the arrays just like DotNet specifies them, i.e. 0 to length - 1 --
        ReDim afReferenceClose(oDP.NumRec - 1)

        Dim sDate As Date
        Dim eDate As Date
        Dim bRet As Boolean
        Dim nIndexRef As Integer

        ' -- Are there overlapping data ranges between the two symbols? --
        bRet = FindOverlappingDateRange(oDP.ArrDate(), oReferenceSymbol.ArrDate(), sDate, eDate)
        ' N.B.: sDate and eDate are set to the range of overlapping dates.
        If Not bRet Then Return False ' -- There is not an overlapping date range --

        '----------------------------------------------------------
        ' -- At this point, sDate and eDate are the range of the --
        ' -- overlap between the two symbols' data.
        ' --
        nOffset = oDP.FindRecordByDate(sDate)
        Dim nIndex As Integer

        ' afReferenceClose is indexed by this symbol's bars, not the reference's. Bars before the
        ' overlap get FLT_FLOOR. An overlapping date that the reference lacks keeps the zero left
        ' by ReDim.
        For nIndex = 0 To nNumRec - 1
            ' -- Is this date in the overlapping date range? --
            If oDP.Date(nIndex) >= sDate And oDP.Date(nIndex) <= eDate Then
                ' -- Yes. Find the Close value in the reference symbol. --
                nIndexRef = oReferenceSymbol.FindRecordByDate(oDP.Date(nIndex))
                If nIndexRef >= 0 Then
                    afReferenceClose(nIndex) = oReferenceSymbol.Close(nIndexRef)
                End If
            Else
                ' -- This is the case when the index falls outside the date overlap range and the --
                ' -- reference value is set to the bogus floor value. --
                afReferenceClose(nIndex) = FLT_FLOOR
                If oDP.Date(nIndex) > eDate Then
                    ' The loop stops at the first bar past the overlap. With offset 5 and that bar
                    ' at index 40, the count is 35 (bars 5 to 39).
                    nNumRec = nIndex - nOffset
                    Return True
                End If
            End If
        Next

        '----------------------------------------------------------

        nNumRec = nIndex - nOffset

        ' When the loop runs to the end, nIndex equals the incoming nNumRec, so 50 bars with
        ' offset 5 give 45.
        Return True ' -- there is an overlapping data range --

    End Function
    ' -----------------------------------------------------------------


End Class
