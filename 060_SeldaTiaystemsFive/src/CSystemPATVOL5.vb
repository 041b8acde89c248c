' Sets up a trading system that turns volume patterns from one CPatternVolume3 instance into buy
' and sell signals and chart drawings. The constructor reads the pattern object's codes and plot
' lines to build two user parameters (which pattern, minimum strength) and the display settings,
' then hands them to the base class. CreateSignals and CreatePlot both turn those parameter values
' into a pattern code and strength and pass them to the shared RunSignals routine. CreatePlot also
' copies the user's line settings back into the pattern object and draws the matched patterns and
' signals.
#Region " Namespaces "
#End Region

Public Class CSystemPATVOL5
    Inherits CallaRo.CSystemBase

    ''' <summary>
    ''' One pattern object serves the whole system: the constructor reads its codes and line
    ''' definitions, the signal and plot methods run it, and CreatePlot writes line settings back
    ''' into it.
    ''' </summary>
    Private moPattern As New SeldaTiaThree.CPatternVolume3

    Sub New()

        Dim i, j, nNumPatterns As Integer
        Dim asPatterns() As String
        Dim nNumParameters As Integer = 2
        Dim asParamNames(nNumParameters - 1) As String
        Dim anParamTypes(nNumParameters - 1) As CallaRo.enuParamType
        Dim afParamMins(nNumParameters - 1) As Single
        Dim afParamMaxs(nNumParameters - 1) As Single
        Dim afParamIncs(nNumParameters - 1) As Single
        Dim abParamOptimize(nNumParameters - 1) As Boolean
        Dim abParamOptimize2(nNumParameters - 1) As Boolean
        Dim anSubLengths() As Integer
        Dim aasParamList(nNumParameters - 1)() As String
        Dim aanParamList(nNumParameters - 1)() As Integer
        Dim sSystemName As String
        Dim sSystemShort As String
        Dim sSystemDesc As String
        Dim nNumLines As Integer
        Dim asLineNames(-1) As String
        Dim aoLineColors(-1) As System.Drawing.Color
        Dim anLineStyles(-1) As CallaRo.enuLineStyle

        ' The position of each code in this array is the index that parameter 0 selects, offset by
        ' one, so the same ordering is read again in CreateSignals and CreatePlot.
        asPatterns = moPattern.GetAllPatternCodes

        'set up the parameters
        nNumParameters = 2
        ReDim asParamNames(nNumParameters - 1)
        ReDim anParamTypes(nNumParameters - 1)
        ReDim afParamMins(nNumParameters - 1)
        ReDim afParamMaxs(nNumParameters - 1)
        ReDim afParamIncs(nNumParameters - 1)
        ReDim abParamOptimize(nNumParameters - 1)
        ReDim abParamOptimize2(nNumParameters - 1)

        asParamNames(0) = "Pattern"
        anParamTypes(0) = CallaRo.enuParamType.IntegerEnum
        afParamMins(0) = 0
        ' The maximum equals the code count because 0 is reserved for "all patterns"; with 4 codes
        ' the valid choices are 0 through 4.
        afParamMaxs(0) = asPatterns.Length
        afParamIncs(0) = 1
        abParamOptimize(0) = False
        abParamOptimize2(0) = False

        asParamNames(1) = "Strength"
        anParamTypes(1) = CallaRo.enuParamType.Integer
        afParamMins(1) = 1
        afParamMaxs(1) = 5
        afParamIncs(1) = 1
        abParamOptimize(1) = False
        abParamOptimize2(1) = False

        'create the arrays holding the param lists
        ReDim aasParamList(nNumParameters - 1)
        ReDim aanParamList(nNumParameters - 1)
        ReDim anSubLengths(nNumParameters - 1)

        ' One extra entry is needed for the "0 - All" choice, so 4 codes give a list of 5 items.
        anSubLengths(0) = asPatterns.Length + 1
        ReDim aasParamList(0)(anSubLengths(0) - 1)
        ReDim aanParamList(0)(anSubLengths(0) - 1)

        ' Slot 0 of the integer list is not assigned here, so it keeps the array default of 0,
        ' which matches the "All" value.
        aasParamList(0)(0) = "0 - All"

        ' Entry j shows the description of code j-1, keeping the list value equal to the parameter
        ' value that later picks asPatterns(value - 1).
        For j = 1 To asPatterns.Length
            aasParamList(0)(j) = j.ToString & " - " & moPattern.PatternDescriptionFromCode(asPatterns(j - 1)).ToString
            aanParamList(0)(j) = j
        Next

        ' Line names, colours and styles are copied from the pattern object so the system shows
        ' the same plot lines the pattern draws.
        nNumLines = moPattern.NumLines
        ReDim asLineNames(nNumLines - 1)
        ReDim aoLineColors(nNumLines - 1)
        ReDim anLineStyles(nNumLines - 1)

        For i = 0 To nNumLines - 1
            asLineNames(i) = moPattern.LineName(i)
            aoLineColors(i) = moPattern.LineColor(i)
            anLineStyles(i) = moPattern.LineStyle(i)
        Next

        'system names
        sSystemName = "CPS5: Volume Pattern"
        ' The short name and the description are built from the pattern object's own ShortName and
        ' Description.
        sSystemShort = "PAT5-" & moPattern.ShortName
        sSystemDesc = moPattern.Description & "  The " & sSystemShort & " system fires signals when volume patterns are recognized."
        ' Registers the system as a pattern system before the description, parameters, display and
        ' optimization settings are passed in.
        Call MyBase.InitializeSystem(CallaRo.enuSystemClass.Pattern)
        Call MyBase.InitializeDescription(sSystemName, sSystemShort, sSystemDesc)
        Call InitializeParameters(nNumParameters, asParamNames, anParamTypes, afParamMins)
        Call InitializeDisplaySettings(nNumLines, asLineNames, aoLineColors, anLineStyles, Nothing)
        Call InitializeParameterDisplaySettings(afParamMins, afParamMaxs, abParamOptimize, anSubLengths, aanParamList, aasParamList)
        Call InitializeOptimization(afParamMins, afParamMaxs, afParamIncs, abParamOptimize2)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Volume Pattern"
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return 0
    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase)

        Dim nMinLength As Integer = 0
        Dim nMaxLength As Integer = 1000
        Dim asPatterns() As String
        Dim nPatternCode As Integer = 0
        Dim sPatternCode As String = ""
        Dim nPatternPower As CallaRo.enuPatternPower

        asPatterns = moPattern.GetAllPatternCodes

        ' A value of 0 leaves sPatternCode empty, which IsSignal treats as "accept any pattern
        ' code"; a value of 2 selects asPatterns(1).
        If Me.ParameterValue(0) > 0 Then
            sPatternCode = asPatterns(CInt(Me.ParameterValue(0)) - 1)
        End If

        ' The strength parameter (1 to 5) is cast straight into the pattern power enum and becomes
        ' the minimum strength a pattern needs to signal.
        nPatternPower = CInt(Me.ParameterValue(1))

        ' Length limits of 0 to 1000 records and the All term are fixed here, so only the pattern
        ' choice and strength come from the user.
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, nPatternPower, nMinLength, nMaxLength, sPatternCode, JalmeRo.CPatternPlotManager.enuPatternTerm.All)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal oPlot As CallaRo.CSystemPlotBase)

        Dim nMinLength As Integer = 0
        Dim nMaxLength As Integer = 1000
        Dim asPatterns() As String
        Dim nPatternCode As Integer = 0
        Dim sPatternCode As String = ""
        Dim nPatternPower As CallaRo.enuPatternPower
        Dim i As Integer
        Dim oResults() As CallaRo.CPatternBase.TypePatternResult

        ' The pattern object draws with its own line settings, so the user's current colour, style
        ' and width are copied into it before any drawing.
        For i = 0 To Me.NumLines - 1

            moPattern.LineColor(i) = Me.LineColor(i)
            moPattern.LineStyle(i) = Me.LineStyle(i)
            moPattern.LineWidth(i) = Me.LineWidth(i)

        Next

        asPatterns = moPattern.GetAllPatternCodes

        If Me.ParameterValue(0) > 0 Then
            sPatternCode = asPatterns(CInt(Me.ParameterValue(0)) - 1)
        End If

        nPatternPower = CInt(Me.ParameterValue(1))
        ' Signals are built over every record, from 0 to NumRec - 1, with plotting enabled, and
        ' the patterns that produced signals are kept for drawing.
        oResults = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, nPatternPower, nMinLength, nMaxLength, sPatternCode, JalmeRo.CPatternPlotManager.enuPatternTerm.All)

        ' Draws each pattern returned by RunSignals and then the price signals.
        Call PlotSignals(oResults, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub

    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CSignalsBase, ByVal oIndicators As CallaRo.CIndicatorLibBase, ByVal nIndex As Integer, ByRef afMeasurement() As Single)

    End Sub

End Class
