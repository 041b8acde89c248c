' Finds saucer patterns in a price series and draws them. FindPatterns and FindAllPatterns walk
' the bars in order and pass short- and long-term zigzag pivot arrays to FindLastPPs. FindLastPPs
' keeps a rolling window of four short valleys, the peak paired with each, and an earlier
' long-term peak, all held in variables that persist from one bar to the next. Once all four
' valleys are filled, Saucer tests the shape and the breakout, and AddPattern filters the
' candidate by length and spacing before recording it. The plot routines either draw every pattern
' FindAllPatterns returns, or replay FindLastPPs up to one end bar to redraw a single pattern.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports CallaRo
Imports SeldaTia.modPatternUtils

''' <summary>
''' Relies on CPatternBase for mafParamValue, the line colour, style and width arrays, msName and
''' the Initialize routines the constructor calls.
''' </summary>
Public Class CPatternSaucer
    Inherits CPatternBase
    ''' <summary>
    ''' Holds one flag per parameter, in the same order as the constructor's parameter names;
    ''' NumUserParms and ParameterEditable read it. After construction only index 0 (Min bars) is
    ''' False.
    ''' </summary>
    Public mabParmIsEditable() As Boolean

    Private mnNumUserEditable As Integer

    ''' <summary>
    ''' Builds the parameter, display, measurement and strength tables in local arrays and hands
    ''' them to the base-class initializers. mafParamValue later follows this order: 0 is the
    ''' minimum bar gap between pattern ends, 1 the dropoff factor, and 2 and 3 the minimum and
    ''' maximum pattern length in bars.
    ''' </summary>
    Public Sub New()
        Dim sParmName(3) As String
        Dim enuParmType(3) As enuParamType
        Dim afDefault(3) As Single
        Dim afMin(3) As Single
        Dim afMax(3) As Single
        Dim asDisplaySource(0) As String
        Dim argline_color(0) As Color
        Dim anline_style(0) As enuLineStyle
        Dim anline_width(0) As Short
        Dim sSystemMeasurements(2) As String
        Dim naDefaultStrength() As Integer
        Dim afDefaultStrength() As Single
        Dim asDescription As String

        sParmName(0) = "Min bars"
        sParmName(1) = "Dropoff"
        sParmName(2) = "Min Length"
        sParmName(3) = "Max Length"
        ' Only the two length parameters are typed as integers; entries 0 and 1 keep the enum's
        ' zero value.
        enuParmType(2) = enuParamType.ptINTEGER
        enuParmType(3) = enuParamType.ptINTEGER
        afDefault(0) = 25
        afDefault(1) = 2.5
        afDefault(2) = 1
        afDefault(3) = 50
        afMin(0) = 1
        afMin(1) = 0
        afMin(2) = 1
        afMin(3) = 1
        afMax(0) = 100
        afMax(1) = 10
        afMax(2) = 50
        afMax(3) = 50
        asDisplaySource(0) = "Longs"
        argline_color(0) = Color.LimeGreen
        anline_width(0) = 1

        sSystemMeasurements(0) = "Length"
        sSystemMeasurements(1) = "Concavity"
        sSystemMeasurements(2) = "Dropoff"

        ReDim naDefaultStrength(4)
        naDefaultStrength(0) = 1
        naDefaultStrength(1) = 4
        naDefaultStrength(2) = 6
        naDefaultStrength(3) = 8
        naDefaultStrength(4) = 8

        ReDim afDefaultStrength(4)
        afDefaultStrength(0) = 0
        afDefaultStrength(1) = 1
        afDefaultStrength(2) = 2
        afDefaultStrength(3) = 3
        afDefaultStrength(4) = 5

        asDescription = "Saucer patterns show a gradual change in trend.  They occur rarely, but are usually very predictive."

        ReDim mabParmIsEditable(3)
        mabParmIsEditable(0) = False

        mabParmIsEditable(1) = True
        mabParmIsEditable(2) = True
        mabParmIsEditable(3) = True

        ' These arrays are sized to the parameter count but keep default values, so no parameter
        ' is flagged for charting.
        Dim abChartParameter(UBound(sParmName)) As Boolean
        Dim asChartParameterCode(UBound(sParmName))() As String
        Dim anChartParameterColor(UBound(sParmName))() As Integer
        Dim anChartParameterCodeIndex(UBound(sParmName)) As Integer
        Dim abIgnoreChartParamColors(UBound(sParmName)) As Boolean
        Dim afDummy(UBound(sParmName)) As Single

        afDummy(0) = 1
        afDummy(1) = 0.5
        afDummy(2) = 1
        afDummy(3) = 1

        InitializeDescription(206, "Saucers", "SAU", asDescription)

        InitializeParameters(UBound(sParmName) + 1, sParmName, enuParmType, afDefault)

        InitializeParameterDisplaySettings(afMin, afMax, abChartParameter, anChartParameterCodeIndex, anChartParameterColor, asChartParameterCode)

        InitializeDisplaySettings(UBound(asDisplaySource) + 1, asDisplaySource, argline_color, anline_style, anline_width)
        InitializeSystemMeasurements(UBound(sSystemMeasurements) + 1, sSystemMeasurements)
        InitializeDefaultStrengthSettings(naDefaultStrength, afDefaultStrength)
    End Sub

    ''' <summary>
    ''' Every one of the four values must be above zero, and And evaluates all four tests.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If mafParamValue(0) > 0 And mafParamValue(1) > 0 And mafParamValue(2) > 0 And mafParamValue(3) > 0 Then
            ValidParameters = True
        Else
            sErrorDescription = "Not all parameters are set!"
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the same text whatever key is passed.
    ''' </summary>
    Default Public Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            Return "Saucer"
        End Get
    End Property

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Return "Dummy Description"
    End Function

    ''' <summary>
    ''' Reports one catch-all code, and GetPatternCodeFromKey passes its key through unchanged.
    ''' </summary>
    Public Overrides Function GetAllPatternCodes() As String()
        Dim asCodes(0) As String
        asCodes(0) = "All"
        GetAllPatternCodes = asCodes
    End Function

    Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        Return sKey
    End Function

    ''' <summary>
    ''' Counts the True flags in mabParmIsEditable; with the constructor's flags the count is 3.
    ''' </summary>
    Public ReadOnly Property NumUserParms() As Integer

        Get
            Dim n As Integer
            Dim nCount As Integer
            For n = 0 To UBound(mabParmIsEditable)
                If mabParmIsEditable(n) Then
                    nCount = nCount + 1
                End If
            Next
            Return nCount
        End Get
    End Property

    ''' <summary>
    ''' Uses the same scan as FindAllPatterns but returns the result records that AddPattern builds.
    ''' It starts up to 250 bars before nStartRec so the pivot window is already filled when the
    ''' requested range begins. Example: nStartRec 1000 starts at bar 750, while nStartRec 100
    ''' starts at bar 5.
    ''' </summary>
    Public Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal atPrevResults() As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()
        Dim tPositivePatterns() As TypePatternData
        Dim tPositiveResults() As TypePatternResult

        Dim nPrevV1 As Integer
        Dim n As Integer
        Dim nNumPos As Integer
        Dim fV1 As Single
        Dim fV2 As Single
        Dim fV3 As Single
        Dim fV4 As Single
        Dim nV1 As Integer
        Dim nV2 As Integer
        Dim nV3 As Integer
        Dim nV4 As Integer
        Dim nP1 As Integer
        Dim fP1 As Single
        Dim fP2 As Single
        Dim fP3 As Single
        Dim fP4 As Single

        Dim adSlope(0) As Single

        Dim fHigh As Single
        Dim fLow As Single
        Dim fDropoff As Single
        Dim fTime As Single
        Dim fPrevV4 As Single
        Dim fVLong As Single

        Dim tDP As COTDPBase = oDP

        ' A missing or empty series returns Nothing rather than an empty array.
        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing

        Dim oTDP As COTDPBase = oDP
        ' These arrays are indexed by bar and hold bar indexes of zigzag peaks and valleys, which
        ' FindLastPPs looks up in High and Low. The long-term arrays use -1 for none.
        Dim oZZ As CCalculationsBase = oTDP.GetDPCalculation(enuDPCalculationType.ZigZagHiLo, enuTerm.Short, adSlope)
        Dim anZZP() As Integer = oZZ.ArrayIntegerData(0)
        Dim anZZV() As Integer = oZZ.ArrayIntegerData(1)
        oZZ = oTDP.GetDPCalculation(enuDPCalculationType.ZigZagHiLo, enuTerm.Long, adSlope)
        Dim anZZPLong() As Integer = oZZ.ArrayIntegerData(0)
        Dim anZZVLong() As Integer = oZZ.ArrayIntegerData(1)

        ' The scan starts no lower than 5 because the test below reads bar n - 5 and FindLastPPs
        ' reads n - 1.
        For n = Math.Max(5, nStartRec - 250) To oDP.NumRec - 1
            ' Saved before FindLastPPs runs so AddPattern can tell whether this bar left the pivot
            ' window unchanged.
            fPrevV4 = fV4
            FindLastPPs(fVLong, fP1, fP2, fP3, fP4, fV1, fV2, fV3, fV4, nP1, nV1, nV2, nV3, nV4, n, anZZP, anZZV, anZZPLong, anZZVLong, oDP)
            ' fV4 stays 0 until four short valleys have been seen, so nothing is tested before the
            ' window is full.
            If fV4 <> 0 Then
                fHigh = Math.Max(fP2, fP3)
                fHigh = Math.Max(fHigh, fP4)
                fLow = Math.Min(fV1, fV2)
                fLow = Math.Min(fLow, fV3)
                fLow = Math.Min(fLow, fV4)
                ' And evaluates both sides, so Saucer runs even when the ArrTBO difference exceeds
                ' 5.
                If tDP.ArrTBO(nPrevV1) - tDP.ArrTBO(n - 5) <= 5 And Saucer(fVLong, fLow, fHigh, fP1, fP2, fP3, fP4, fV1, fV2, fV3, fV4, oDP.Close(n)) Then
                    If fV3 <> fV2 Then
                        ' Averages the V1 to V2 drop and the V3 to V4 rise, then divides by the V2
                        ' to V3 gap. Example: V1 10, V2 8, V3 8.5, V4 10 gives (2 + 1.5) / 1 =
                        ' 3.5.
                        fDropoff = (fV1 - fV2 + fV4 - fV3) / (Math.Abs(fV3 - fV2) * 2)
                    Else
                        ' A flat base would divide by zero, so 1000 is used instead; AddPattern
                        ' caps the resulting code at 40.
                        fDropoff = 1000
                    End If
                    If fHigh <> fLow Then
                        ' Measures P1's height above the base in units of the saucer's height.
                        ' Example: P1 20, low 8, high 12 gives 12 / 4 = 3.
                        fTime = (fP1 - fLow) / (fHigh - fLow)
                    Else
                        fTime = 1000
                    End If
                    ' nV1 becomes the pattern's start and n its end. The count grows only when
                    ' AddPattern accepts, so the next candidate reuses a rejected slot.
                    If AddPattern(tPositivePatterns, nNumPos, oDP, n, nV1, fDropoff, fTime, tPositiveResults, fPrevV4 = fV4) Then nNumPos = nNumPos + 1
                End If

            End If
        Next n

        ' Trims any slot a trailing rejected candidate left behind. With no patterns the bound is
        ' -1, which gives an empty array.
        ReDim Preserve tPositivePatterns(nNumPos - 1)
        ReDim Preserve tPositiveResults(nNumPos - 1)
        Return tPositiveResults
    End Function

    ''' <summary>
    ''' Scans from bar 5 onward with the same logic as FindPatterns, but returns the pattern records
    ''' rather than result records.
    ''' </summary>
    Public Overrides Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()
        Dim tPositivePatterns() As TypePatternData

        Dim nPrevV1 As Integer
        Dim n As Integer
        Dim nNumPos As Integer
        Dim fV1 As Single
        Dim fV2 As Single
        Dim fV3 As Single
        Dim fV4 As Single
        Dim nV1 As Integer
        Dim nV2 As Integer
        Dim nV3 As Integer
        Dim nV4 As Integer
        Dim nP1 As Integer
        Dim fP1 As Single
        Dim fP2 As Single
        Dim fP3 As Single
        Dim fP4 As Single

        Dim adSlope(0) As Single

        Dim fHigh As Single
        Dim fLow As Single
        Dim fDropoff As Single
        Dim fTime As Single
        Dim fPrevV4 As Single
        Dim fVLong As Single

        Dim tDP As COTDPBase = oDP

        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return Nothing

        Dim oTDP As COTDPBase = oDP
        Dim oZZ As CCalculationsBase = oTDP.GetDPCalculation(enuDPCalculationType.ZigZagHiLo, enuTerm.Short, adSlope)
        Dim anZZP() As Integer = oZZ.ArrayIntegerData(0)
        Dim anZZV() As Integer = oZZ.ArrayIntegerData(1)
        oZZ = oTDP.GetDPCalculation(enuDPCalculationType.ZigZagHiLo, enuTerm.Long, adSlope)
        Dim anZZPLong() As Integer = oZZ.ArrayIntegerData(0)
        Dim anZZVLong() As Integer = oZZ.ArrayIntegerData(1)

        For n = 5 To oDP.NumRec - 1
            fPrevV4 = fV4
            FindLastPPs(fVLong, fP1, fP2, fP3, fP4, fV1, fV2, fV3, fV4, nP1, nV1, nV2, nV3, nV4, n, anZZP, anZZV, anZZPLong, anZZVLong, oDP)
            If fV4 <> 0 Then
                fHigh = Math.Max(fP2, fP3)
                fHigh = Math.Max(fHigh, fP4)
                fLow = Math.Min(fV1, fV2)
                fLow = Math.Min(fLow, fV3)
                fLow = Math.Min(fLow, fV4)
                If tDP.ArrTBO(nPrevV1) - tDP.ArrTBO(n - 5) <= 5 And Saucer(fVLong, fLow, fHigh, fP1, fP2, fP3, fP4, fV1, fV2, fV3, fV4, oDP.Close(n)) Then
                    If fV3 <> fV2 Then
                        fDropoff = (fV1 - fV2 + fV4 - fV3) / (Math.Abs(fV3 - fV2) * 2)
                    Else
                        fDropoff = 1000
                    End If
                    If fHigh <> fLow Then
                        fTime = (fP1 - fLow) / (fHigh - fLow)
                    Else
                        fTime = 1000
                    End If
                    If AddPattern(tPositivePatterns, nNumPos, oDP, n, nV1, fDropoff, fTime, Nothing, fPrevV4 = fV4) Then nNumPos = nNumPos + 1
                End If

            End If
        Next n

        ReDim Preserve tPositivePatterns(nNumPos - 1)
        Return tPositivePatterns
    End Function

    ''' <summary>
    ''' Recomputes every pattern and draws each one as a three-point line through the lows at its
    ''' start, middle and end bars, using the first display line's colour, style and width.
    ''' </summary>
    Public Overrides Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim tPositivePatterns() As TypePatternData
        Dim n As Integer
        Dim fMax As Single
        Dim fMin As Single
        Dim anX() As Integer
        Dim afY() As Single
        Dim nX1 As Integer
        Dim nX2 As Integer

        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return

        tPositivePatterns = FindAllPatterns(oDP, oIndicatorLib)

        If tPositivePatterns Is Nothing OrElse tPositivePatterns.Length = 0 Then Exit Sub

        For n = 0 To UBound(tPositivePatterns)
            With tPositivePatterns(n)
                GetExtremes(oDP, .nStartRec, .nEndRec, fMax, fMin, nX1, nX2)
                ReDim anX(2)
                anX(0) = .nStartRec
                ' CInt and the implicit index conversion below both round half to even, so they
                ' pick the same middle bar. Example: 10 and 15 give 12.5, which becomes 12.
                anX(1) = CInt((.nStartRec + .nEndRec) / 2)
                anX(2) = .nEndRec

                ReDim afY(2)
                afY(0) = oDP.Low(.nStartRec)
                afY(1) = oDP.Low((.nStartRec + .nEndRec) / 2)
                afY(2) = oDP.Low(.nEndRec)

                oPlot.PlotPricePolyLine(anX, afY, 3, manLineColor(0), manLineStyle(0), manLineWidth(0))
            End With
        Next n

    End Sub

    ''' <summary>
    ''' Rebuilds the pivot window by replaying FindLastPPs from bar 1 to nEndRec, so the valleys are
    ''' those current at the pattern's end. It then draws the four valleys, the bar before nEndRec,
    ''' and nEndRec itself. Any valley index not yet filled stays 0.
    ''' </summary>
    Public Overrides Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal tResult As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)


        Dim anX() As Integer
        Dim afY() As Single

        Dim fV1 As Single
        Dim fV2 As Single
        Dim fV3 As Single
        Dim fV4 As Single
        Dim nV1 As Integer
        Dim nV2 As Integer
        Dim nV3 As Integer
        Dim nV4 As Integer
        Dim nP1 As Integer

        Dim fP1 As Single
        Dim fP2 As Single
        Dim fP3 As Single
        Dim fP4 As Single

        Dim adSlope(0) As Single

        If oDP Is Nothing OrElse oDP.NumRec = 0 Then Return

        Dim oTDP As COTDPBase = oDP
        Dim oZZ As CCalculationsBase = oTDP.GetDPCalculation(enuDPCalculationType.ZigZagHiLo, enuTerm.Short, adSlope)
        Dim anZZP() As Integer = oZZ.ArrayIntegerData(0)
        Dim anZZV() As Integer = oZZ.ArrayIntegerData(1)
        oZZ = oTDP.GetDPCalculation(enuDPCalculationType.ZigZagHiLo, enuTerm.Long, adSlope)
        Dim anZZPLong() As Integer = oZZ.ArrayIntegerData(0)
        Dim anZZVLong() As Integer = oZZ.ArrayIntegerData(1)

        Dim n As Integer
        Dim fVLong As Single

        ' Starting at bar 1 keeps anZZV(n - 1) inside the array.
        For n = 1 To nEndRec
            FindLastPPs(fVLong, fP1, fP2, fP3, fP4, fV1, fV2, fV3, fV4, nP1, nV1, nV2, nV3, nV4, n, anZZP, anZZV, anZZPLong, anZZVLong, oDP)
        Next

        ReDim anX(5)
        anX(0) = nV1
        anX(1) = nV2
        anX(2) = nV3
        anX(3) = nV4
        anX(4) = nEndRec - 1
        anX(5) = nEndRec

        ReDim afY(5)
        afY(0) = oDP.Low(nV1)
        afY(1) = Math.Min(oDP.Low(nV2), oDP.Low(nV3))              'Get min of nV2 and nV3
        ' Reusing the V2 value keeps the segment between the two middle valleys flat.
        afY(2) = afY(1)
        afY(3) = Math.Min(oDP.Low(nV4), oDP.Low(nEndRec - 1))      'Get min of nV4 and the previous bar
        afY(4) = Math.Min(oDP.Low(nEndRec - 1), oDP.Low(nEndRec))  'Get min of the last two bars
        afY(5) = oDP.Low(nEndRec)

        oPlot.PlotPricePolyLine(anX, afY, 6, manLineColor(0), manLineStyle(0), manLineWidth(0))
    End Sub

    ''' <summary>
    ''' Writes the candidate into slot nNumPatterns before deciding whether to keep it. On rejection
    ''' it returns False without calling AddResult. fSlope receives the caller's dropoff ratio and
    ''' fTime the P1 height ratio.
    ''' </summary>
    Private Function AddPattern(ByRef atPatternData() As TypePatternData, ByVal nNumPatterns As Integer, ByVal oDP As CNSDPBase, ByVal nBrokeRec As Integer, ByVal nStartRec As Integer, ByVal fSlope As Single, ByVal fTime As Single, ByRef atResults() As TypePatternResult, ByVal bSamePPs As Boolean) As Boolean
        'Need to eliminate duplication of patterns.  Don't add if ending point of previous is the Same as new.
        ReDim Preserve atPatternData(nNumPatterns)
        Dim nLen As Integer
        With atPatternData(nNumPatterns)
            .nStartRec = nStartRec
            .dStartDate = oDP.Date(.nStartRec)
            .nEndRec = nBrokeRec
            .dEndDate = oDP.Date(.nEndRec)
            nLen = .nEndRec - .nStartRec
            ' Rejects the candidate if the pivots are unchanged or it ends within Min bars of the
            ' previous pattern's end. Example: Min bars 25, previous end 100, new end 120 is
            ' rejected because 20 is not above 25. Lengths outside Min Length to Max Length are
            ' also rejected.
            If (nNumPatterns > 0 AndAlso (bSamePPs Or Not (nBrokeRec - atPatternData(nNumPatterns - 1).nEndRec > mafParamValue(0)))) Or nLen < CInt(mafParamValue(2)) Or nLen > CInt(mafParamValue(3)) Then Return False

            Select Case True
                ' Example: lengths up to 16 are Short, 20 is Intermediate, and 33 or more is Long.
                Case nLen <= 16
                    .nTerm = enuTerm.Short
                Case nLen >= 33
                    .nTerm = enuTerm.Long
                Case Else
                    .nTerm = enuTerm.Intermediate
            End Select

            .nDirection = CPatternBase.enuSignalSign.spPOSITIVE
            .sPatternCode = "S"
            ' Scales and caps the two ratios. Example: dropoff 3.5 gives 35 and time 3 gives 3,
            ' while the 1000 sentinels give 40 and 16. CInt rounds halves to even.
            .sSlopeCode = Math.Min(40, CInt(fSlope * 10))
            .sTimeCode = Math.Min(16, CInt(fTime))
            .nType = CPatternBase.enuPatternType.ptPOSITIVE

            AddResult(atPatternData, nNumPatterns, atResults, CPRM3)
            atResults(nNumPatterns).sDescription = "Saucer"
            atResults(nNumPatterns).sPatternName = msName
            ReDim Preserve atResults(nNumPatterns).afMeasurements(Me.NumMeasurements)
            ' Measurement slots 0, 1 and 2 receive the length, the dropoff ratio and the P1 height
            ' ratio, under the constructor's names Length, Concavity and Dropoff.
            atResults(nNumPatterns).afMeasurements(0) = nLen
            atResults(nNumPatterns).afMeasurements(1) = fSlope
            atResults(nNumPatterns).afMeasurements(2) = fTime


        End With
        Return True
    End Function

    ''' <summary>
    ''' Requires V2 below V1 and V4 above V3, with each peak P2 to P4 higher than the valleys on
    ''' either side of it. P1 must stand above the base by more than Dropoff times the saucer's
    ''' height; for example, with Dropoff 2.5, high 12 and low 8, P1 must exceed 18. The close must
    ''' break above the highest of P2 to P4, and fVLong must not lie below the base. A zeroed P1 or
    ''' fVLong therefore fails for positive prices.
    ''' </summary>
    Private Function Saucer(ByVal fVLong As Single, ByVal fMin As Single, ByVal fMax As Single, ByVal fP1 As Single, ByVal fP2 As Single, ByVal fP3 As Single, ByVal fP4 As Single, ByVal fV1 As Single, ByVal fV2 As Single, ByVal fV3 As Single, ByVal fV4 As Single, ByVal nBrokeprice As Single) As Boolean
        Return fV1 > fV2 And fV3 < fV4 And fV4 < fP4 And fP4 > fV3 And fV3 < fP3 And fP3 > fV2 And fV2 < fP2 And fP2 > fV1 And (fMax - fMin) * mafParamValue(1) < fP1 - fMin And nBrokeprice > Math.Max(fP2, Math.Max(fP3, fP4)) And fVLong >= fMin
    End Function

    ''' <summary>
    ''' Updates the caller's pivot window in place. Price levels are bar midpoints, (High + Low) /
    ''' 2.
    ''' </summary>
    Private Sub FindLastPPs(ByRef fVLong As Single, ByRef fP1 As Single, ByRef fP2 As Single, ByRef fP3 As Single, ByRef fP4 As Single, ByRef fV1 As Single, ByRef fV2 As Single, ByRef fV3 As Single, ByRef fV4 As Single, ByRef nP1 As Integer, ByRef nV1 As Integer, ByRef nV2 As Integer, ByRef nV3 As Integer, ByRef nV4 As Integer, ByVal n As Integer, ByVal anZZP() As Integer, ByVal anZZV() As Integer, ByVal anZZPLong() As Integer, ByVal anZZVLong() As Integer, ByVal oDP As CNSDPBase)

        ' Acts only when the short valley index changes at bar n, which marks a new valley, and a
        ' long peak exists; on every other bar the window is left alone. n must be at least 1.
        If anZZV(n) <> anZZV(n - 1) And anZZPLong(n) <> -1 Then
            Select Case True
                ' A value of 0 marks an empty slot, so the first four new valleys fill V1 to V4 in
                ' order. A valley whose midpoint is exactly 0 would read as empty.
                Case fV1 = 0
                    nV1 = anZZV(n)
                    fV1 = (oDP.Low(nV1) + oDP.High(nV1)) / 2
                    ' P1 is the long-term peak, kept only if it comes before V1. fVLong is the
                    ' midpoint at whichever of that peak and the long valley is later. Otherwise
                    ' both are zeroed.
                    If anZZPLong(n) < nV1 And anZZVLong(n) <> -1 Then
                        nP1 = anZZPLong(n)
                        Dim nV As Integer = anZZVLong(n)
                        fP1 = (oDP.High(nP1) + oDP.Low(nP1)) / 2
                        fVLong = (oDP.Low(Math.Max(nP1, nV)) + oDP.High(Math.Max(nP1, nV))) / 2
                    Else
                        fP1 = 0
                        fVLong = 0
                    End If

                Case fV2 = 0
                    nV2 = anZZV(n)
                    fV2 = (oDP.Low(nV2) + oDP.High(nV2)) / 2
                    ' Each later valley is paired with the short peak current at the same bar.
                    fP2 = (oDP.High(anZZP(n)) + oDP.Low(anZZP(n))) / 2

                Case fV3 = 0
                    nV3 = anZZV(n)
                    fV3 = (oDP.Low(nV3) + oDP.High(nV3)) / 2
                    fP3 = (oDP.High(anZZP(n)) + oDP.Low(anZZP(n))) / 2

                Case fV4 = 0
                    nV4 = anZZV(n)
                    fV4 = (oDP.Low(nV4) + oDP.High(nV4)) / 2
                    fP4 = (oDP.High(anZZP(n)) + oDP.Low(anZZP(n))) / 2

                ' With the window full, it slides by one: the old V2 becomes V1 and the new valley
                ' enters as V4.
                Case Else
                    nV1 = nV2
                    fV1 = fV2

                    ' P1 is recomputed from the long zigzag instead of being shifted from P2.
                    If anZZPLong(n) < nV1 Then
                        nP1 = anZZPLong(n)
                        fP1 = (oDP.High(nP1) + oDP.Low(nP1)) / 2
                        Dim nV As Integer = anZZVLong(n)
                        ' Math.Max picks the later bar; when the long valley index is -1 it falls
                        ' back to nP1.
                        fVLong = (oDP.Low(Math.Max(nP1, nV)) + oDP.High(Math.Max(nP1, nV))) / 2
                        ' Any bar from P1 up to the new V1 whose midpoint dips below the lowest of
                        ' the old V2, V3 and V4 zeroes fVLong, which makes Saucer reject the
                        ' window.
                        For i As Integer = nP1 + 1 To nV1
                            If (oDP.Low(i) + oDP.High(i)) / 2 < Math.Min(fV2, Math.Min(fV3, fV4)) Then
                                fVLong = 0
                                Exit For
                            End If
                        Next
                    Else
                        fP1 = 0
                        fVLong = 0
                    End If

                    ' The shift must come after the scan above, which needs fV2 to fV4 to still
                    ' hold their old values.
                    nV2 = nV3
                    fV2 = fV3
                    fP2 = fP3
                    nV3 = nV4
                    fV3 = fV4
                    fP3 = fP4
                    nV4 = anZZV(n)
                    fV4 = (oDP.Low(anZZV(n)) + oDP.High(anZZV(n))) / 2         'This should split the last pivot points, one goes in fP3, the other goes in fP4.
                    fP4 = (oDP.High(anZZP(n)) + oDP.Low(anZZP(n))) / 2
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns False for an index outside the flag array instead of throwing.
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

    Public Overrides Function CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) As Single()
        Dim adMeasurement() As Single
        Return adMeasurement

    End Function
End Class
