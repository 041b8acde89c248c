Imports System.Drawing

''' <summary>
''' What the six chart patterns of this library share (in no folder, as the patterns: written for this
''' project from their callers, the pattern engine 089 and the systems of 036, 057 and 060, and from
''' their names). Each pattern's Scan looks at the bars peak side up: once on the bars as they are
''' and, where the pattern is Mirrored, once more on the bars turned upside down (each price negated,
''' the low pivots taken as its peaks), so that one rule finds a top and, mirrored, a bottom. The
''' pivots are 050's (CTrendline) of the pattern's term. Every pattern found is formed: it ends on the
''' bar that confirms its break, its direction that of the break.
''' </summary>
Public MustInherit Class CPatternChart
    Inherits CPatternBase

    Public mabParmIsEditable() As Boolean

    Private masCodes() As String
    Private masCodeNames() As String
    Private moDP As CNSDPBase
    Private mslPatterns As SortedList
    Private mnFromRec As Integer
    Private mnToRec As Integer

    ''' <summary>
    ''' The bars of one side, peak side up (nSign -1: each price negated, high and low swapped), with its
    ''' pivots: the record of each and the bar that found it.
    ''' </summary>
    Protected Class CSide
        Public nSign As Integer
        Public afHigh() As Single
        Public afLow() As Single
        Public afClose() As Single
        Public afATR() As Single
        Public anPeaks() As Integer
        Public anPeaksFoundAt() As Integer
        Public anTroughs() As Integer
        Public anTroughsFoundAt() As Integer

        Public ReadOnly Property NumRec As Integer
            Get
                Return afClose.Length
            End Get
        End Property

        ''' <summary>The average true range at a bar, 0 before it has its periods.</summary>
        Public Function ATR(ByVal nRec As Integer) As Single
            Return If(afATR Is Nothing OrElse nRec >= afATR.Length, 0, afATR(nRec))
        End Function

        ''' <summary>The record of the lowest low of bars nFrom to nTo (the first where two are equal).</summary>
        Public Function Lowest(ByVal nFrom As Integer, ByVal nTo As Integer) As Integer
            Return Enumerable.Range(nFrom, nTo - nFrom + 1).Aggregate(Function(a, b) If(afLow(b) < afLow(a), b, a))
        End Function

        Public Function Highest(ByVal nFrom As Integer, ByVal nTo As Integer) As Integer
            Return Enumerable.Range(nFrom, nTo - nFrom + 1).Aggregate(Function(a, b) If(afHigh(b) > afHigh(a), b, a))
        End Function
    End Class

    ''' <summary>
    ''' Names, parameters (each editable, in the order the systems hand them on), pattern codes with
    ''' their names, and measurements. Results are flagged CPRM3: the engine shows these patterns with
    ''' the CPRM3 ones.
    ''' </summary>
    Protected Sub InitializePattern(ByVal sName As String, ByVal sShortName As String, ByVal sDescription As String, ByVal asParamNames() As String, ByVal anParamTypes() As enuParamType, ByVal afDefault() As Single, ByVal afMin() As Single, ByVal afMax() As Single, ByVal asCodes() As String, ByVal asCodeNames() As String, ByVal asMeasurements() As String)
        masCodes = asCodes
        masCodeNames = asCodeNames
        mabParmIsEditable = Enumerable.Repeat(True, asParamNames.Length).ToArray()
        CPRM3 = True
        InitializeDescription(206, sName, sShortName, sDescription)
        InitializeParameters(asParamNames.Length, asParamNames, anParamTypes, afDefault)
        InitializeParameterDisplaySettings(afMin, afMax)
        InitializeDisplaySettings(2, {"Shorts", "Longs"}, {Color.Red, Color.LimeGreen}, New enuLineStyle(1) {}, New Short() {1, 1})
        InitializeSystemMeasurements(asMeasurements.Length, asMeasurements)
        InitializeDefaultStrengthSettings(New Integer() {1, 5, 10, 13, 15}, New Single() {0, 1, 3, 5, 6})
    End Sub

    ''' <summary>Finds the pattern on one side, each through AddPattern.</summary>
    Protected MustOverride Sub Scan(ByVal oSide As CSide)

    ''' <summary>Whether the pattern is also looked for on the bars turned upside down.</summary>
    Protected Overridable ReadOnly Property Mirrored As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overridable ReadOnly Property PivotTerm As enuTerm
        Get
            Return enuTerm.enuTermShort
        End Get
    End Property

    Protected Overridable ReadOnly Property ATRPeriods As Integer
        Get
            Return CTrendline.nATR_PERIOD
        End Get
    End Property

    ''' <summary>The patterns whose end lies in nFromRec to nToRec, found on all the bars.</summary>
    Private Function RunPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal nFromRec As Integer, ByVal nToRec As Integer) As SortedList
        mslPatterns = New SortedList
        If oDP Is Nothing OrElse oDP.NumRec < 5 Then Return mslPatterns
        moDP = oDP
        mnFromRec = nFromRec
        mnToRec = nToRec
        Dim oData As New CTrendline.structData(oDP.ArrLow, oDP.ArrHigh, oDP.ArrClose, oDP, False)
        oData.InitAverageTrueRange(ATRPeriods, oIndicatorLib)
        oData.InitPivotPoints(PivotTerm, oIndicatorLib)
        For Each nSign As Integer In If(Mirrored, {1, -1}, {1})
            Scan(MakeSide(oData, nSign))
        Next
        Return mslPatterns
    End Function

    Private Function MakeSide(ByVal oData As CTrendline.structData, ByVal nSign As Integer) As CSide
        Dim nPeak As Integer = If(nSign > 0, CTrendline.enuDataSelection.High, CTrendline.enuDataSelection.Low)
        Dim oSide As New CSide With {.nSign = nSign, .afATR = oData.afATR}
        oSide.afHigh = oData.ArrData(nPeak).Select(Function(f) f * nSign).ToArray()
        oSide.afLow = oData.ArrData(1 - nPeak).Select(Function(f) f * nSign).ToArray()
        oSide.afClose = oData.ArrClose.Select(Function(f) f * nSign).ToArray()
        Pivots(oData, nPeak, oSide.anPeaks, oSide.anPeaksFoundAt)
        Pivots(oData, 1 - nPeak, oSide.anTroughs, oSide.anTroughsFoundAt)
        Return oSide
    End Function

    Private Sub Pivots(ByVal oData As CTrendline.structData, ByVal nSelection As Integer, ByRef anRecs() As Integer, ByRef anFoundAt() As Integer)
        Dim nNum As Integer = If(oData.Pivots.NumPivots Is Nothing, 0, oData.Pivots.NumPivots(nSelection))
        anRecs = If(nNum = 0, New Integer() {}, oData.Pivots.TablePivots(nSelection).Take(nNum).ToArray())
        anFoundAt = If(nNum = 0, New Integer() {}, oData.Pivots.TableFoundAt(nSelection).Take(nNum).ToArray())
    End Sub

    ''' <summary>
    ''' The last bar of nBars closes from nRec on that all lie beyond the level (above it where
    ''' nDirection is 1, below where -1): the bar that confirms a break; -1 where one does not, or
    ''' the bars end first.
    ''' </summary>
    Protected Function Confirmed(ByVal oSide As CSide, ByVal nRec As Integer, ByVal nBars As Integer, ByVal fnLevel As Func(Of Integer, Double), ByVal nDirection As Integer) As Integer
        Dim nEnd As Integer = nRec + Math.Max(1, nBars) - 1
        If nEnd >= oSide.NumRec Then Return -1
        For n As Integer = nRec To nEnd
            If (oSide.afClose(n) - fnLevel(n)) * nDirection <= 0 Then Return -1
        Next
        Return nEnd
    End Function

    ''' <summary>
    ''' Adds a pattern that Scan found on a side: its code, first bar, the bar it was formed on (its
    ''' last turn), the bar that confirmed its break, the direction of the break on the side (1 up, -1
    ''' down), the points that draw it (peak side up) and its measurements. The slope code is its
    ''' length, the time code the bars from its last turn to its end, each in tens of bars.
    ''' </summary>
    Protected Sub AddPattern(ByVal oSide As CSide, ByVal sCode As String, ByVal nStartRec As Integer, ByVal nFormRec As Integer, ByVal nEndRec As Integer, ByVal nDirection As Integer, ByVal anX() As Integer, ByVal afY() As Single, ByVal ParamArray afMeasurements() As Single)
        Dim tPattern As modCommonPattern.structPatterns

        If nEndRec < mnFromRec OrElse nEndRec > mnToRec Then Exit Sub
        tPattern.tKey.nStartRec = nStartRec
        tPattern.tKey.nEndRec = nEndRec
        tPattern.tKey.nType = enuPatternType.enuPatternFormed
        tPattern.nFormRec = nFormRec
        tPattern.nDirection = CType(nDirection * oSide.nSign, enuSignalSign)
        tPattern.nTerm = modCommonPattern.TermDesc(nEndRec - nStartRec)
        tPattern.sPatternCode = sCode
        tPattern.sSlopeCode = modCommonPattern.LengthDescriptor(nEndRec - nStartRec)
        tPattern.sTimeCode = modCommonPattern.LengthDescriptor(nEndRec - nFormRec)
        tPattern.sPatternKey = MakePatternKey(tPattern.nTerm, sCode, tPattern.sSlopeCode, tPattern.sTimeCode)
        tPattern.sDescription = PatternDescriptionFromCode(sCode)
        tPattern.sPatternName = msName
        tPattern.oBlob = Tuple.Create(anX, afY.Select(Function(f) f * oSide.nSign).ToArray())
        tPattern.afMeasurments = afMeasurements
        modCommonPattern.AddNewPattern(tPattern, mslPatterns, moDP, modCommonPattern.enuPatterns.enuPatternsFormedOnly)
    End Sub

    Private Sub AddLine(ByVal tPattern As modCommonPattern.structPatterns, ByVal oLines As CMultiLines)
        Dim tPoints As Tuple(Of Integer(), Single()) = CType(tPattern.oBlob, Tuple(Of Integer(), Single()))
        ' Line 1 draws the longs, line 0 the shorts
        oLines.AddNewLine(tPoints.Item1, tPoints.Item2, tPoints.Item1.Length, If(tPattern.nDirection > 0, 1, 0), enuBoxStyle.Highlighted)
    End Sub

    Public ReadOnly Property NumUserParms() As Integer
        Get
            Return mabParmIsEditable.Count(Function(b) b)
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean
        Get
            Return nIndex >= 0 AndAlso nIndex < mabParmIsEditable.Length AndAlso mabParmIsEditable(nIndex)
        End Get
    End Property

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        For n As Integer = 0 To NumParameters - 1
            If mafParamValue(n) < ParameterDisplayMin(n) OrElse mafParamValue(n) > ParameterDisplayMax(n) Then
                sErrorDescription = ParameterName(n) & " must lie between " & ParameterDisplayMin(n) & " and " & ParameterDisplayMax(n)
                Return False
            End If
        Next
        Return True
    End Function

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Dim n As Integer = Array.IndexOf(masCodes, sCode)
        Return If(n < 0, sCode, masCodeNames(n))
    End Function

    Public Overrides Function GetAllPatternCodes() As String()
        Return CType(masCodes.Clone(), String())
    End Function

    Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        Dim sTerm As String = "", sCode As String = "", sSlope As String = "", sTime As String = ""
        modPatternUtils.ParseThePatternKey(sKey, sTerm, sCode, sSlope, sTime)
        Return sCode
    End Function

    Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal atResults() As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()
        Dim atFound() As TypePatternResult = modCommonPattern.GetResults(RunPatterns(oDP, oIndicatorLib, nStartRec, nEndRec))
        If atFound IsNot Nothing Then
            For n As Integer = 0 To atFound.Length - 1
                atFound(n).bCPRM3 = CPRM3
            Next
        End If
        Return atFound
    End Function

    Public Overrides Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()
        If oDP Is Nothing Then Return Nothing
        Return modCommonPattern.GetData(RunPatterns(oDP, oIndicatorLib, 0, oDP.NumRec - 1))
    End Function

    Public Overrides Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim oLines As New CMultiLines
        If oDP Is Nothing Then Exit Sub
        For Each tPattern As modCommonPattern.structPatterns In RunPatterns(oDP, oIndicatorLib, 0, oDP.NumRec - 1).Values
            AddLine(tPattern, oLines)
        Next
        oLines.PlotPriceMultiLine(manLineColor, manLineStyle, manLineWidth, oPlot)
    End Sub

    ''' <summary>Draws the pattern of the result: the one found again from nStartRec to nEndRec.</summary>
    Public Overrides Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal tResult As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim oLines As New CMultiLines
        For Each tPattern As modCommonPattern.structPatterns In RunPatterns(oDP, oIndicatorLib, nEndRec, nEndRec).Values
            If tPattern.tKey.nStartRec = nStartRec Then AddLine(tPattern, oLines)
        Next
        oLines.PlotPriceMultiLine(manLineColor, manLineStyle, manLineWidth, oPlot)
    End Sub

    ''' <summary>Measurement nIndex of each pattern at the bar it ends on, 0 elsewhere.</summary>
    Public Overrides Function CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) As Single()
        Dim afMeasurement(lEndRec) As Single
        For Each tPattern As modCommonPattern.structPatterns In RunPatterns(oDP, oIndicators, lStartRec, lEndRec).Values
            afMeasurement(tPattern.tKey.nEndRec) = tPattern.afMeasurments(nIndex)
        Next
        Return afMeasurement
    End Function

End Class
