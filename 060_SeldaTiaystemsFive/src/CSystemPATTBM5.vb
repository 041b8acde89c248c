' Runs a tops-and-bottoms pattern recognizer as a system with a pattern pick and a strength
' parameter. The constructor builds a value list of "0 - All" plus one numbered entry per pattern
' code. It takes line defaults from the recognizer and registers everything through the Initialize
' calls. Both CreateSignals and CreatePlot map the pick back to a code, fix the term to ALL, and
' call RunSignals. CreatePlot also covers all records and draws the results with PlotSignals.
Imports CallaRo
Imports TorveRo
Imports JalmeRo
Imports JalmeRo.CPatternPlotManager

Public Class CSystemPATTBM5
    Inherits CSystemBase

    ''' <summary>
    ''' The recognizer that supplies codes, descriptions and line defaults, and performs every run.
    ''' </summary>
    Dim moPattern As New CPatternTopBottom

    Public Sub New()
        MyBase.New()

        Dim nParameterCount As Integer, nPatternCount As Integer, i As Integer, j As Integer, t As Integer

        Dim saPatterns() As String = moPattern.GetAllPatternCodes()

        ' Must match the length of each per-parameter array declared below.
        nParameterCount = 2
        nPatternCount = saPatterns.Length

        Dim saParameterNames() As String = {"Pattern", "Strength"}
        Dim oParameterTypes() As enuParamType = {enuParamType.PERCENTOSC, enuParamType.NATURALNUMBER}
        Dim afLowerBounds() As Single = {0, 1}
        Dim afUpperBounds() As Single = {0, 1}
        ' The Pattern stepping is the code count and the Strength stepping is 5. Both are reused
        ' for display and optimization registration.
        Dim afSteppings() As Single = {nPatternCount, 5}
        Dim abEditableLower() As Boolean = {False, False}
        Dim abOptimize() As Boolean = {False, False}
        Dim afPrecision() As Single = {1, 1}
        ' Only index 0 (Pattern) is filled in. Strength keeps Nothing for its names and values and
        ' 0 for its count.
        Dim saValueNames(nParameterCount - 1)() As String
        Dim anValues(nParameterCount - 1)() As Integer
        Dim anValueCount(nParameterCount - 1) As Integer

        ' One slot is reserved for "All". With 3 codes there are 4 entries, indices 0 to 3, and
        ' anValues(0)(0) keeps its default 0.
        anValueCount(0) = nPatternCount + 1
        saValueNames(0) = New String(nPatternCount) {}
        anValues(0) = New Integer(nPatternCount) {}

        saValueNames(0)(0) = "0 - All"
        For i = 1 To nPatternCount
            ' The number shown for entry i matches the pick value that maps to saPatterns(i - 1)
            ' in CreateSignals and CreatePlot.
            saValueNames(0)(i) = i.ToString + " - " + moPattern.PatternDescriptionFromCode(saPatterns(i - 1)).ToString
            anValues(0)(i) = i
        Next i
        ' Line names, colors and styles are copied from the recognizer's defaults, one per line.
        Dim nLines As Integer = moPattern.NumLines
        Dim saLineNames(nLines - 1) As String
        Dim oLineColors(nLines - 1) As System.Drawing.Color
        Dim oLineStyles(nLines - 1) As enuLineStyle
        For j = 0 To nLines - 1
            saLineNames(j) = moPattern.LineName(j)
            oLineColors(j) = moPattern.LineColor(j)
            oLineStyles(j) = moPattern.LineStyle(j)
        Next j

        Dim sSystemName As String = "CPS5: Tops and Bottoms Pattern"
        Dim sSystemLabel As String = "PAT5-" + moPattern.ShortName
        Dim sSystemDescription As String = moPattern.Description + "  The " + sSystemLabel + " system fires signals when tops and bottoms patterns are recognized."

        ' Registration runs in this order: class, description, parameters, lines, parameter
        ' display, optimization. Upper bounds and steppings are shared by the last two.
        InitializeSystem(enuSystemClass.RawAndDerivative)
        InitializeDescription(sSystemName, sSystemLabel, sSystemDescription)
        InitializeParameters(nParameterCount, saParameterNames, oParameterTypes, afLowerBounds)
        InitializeDisplaySettings(nLines, saLineNames, oLineColors, oLineStyles, Nothing)
        InitializeParameterDisplaySettings(afUpperBounds, afSteppings, abEditableLower, anValueCount, anValues, saValueNames)
        InitializeOptimization(afUpperBounds, afSteppings, afPrecision, abOptimize)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Tops and Bottoms Pattern"
        End Get
    End Property


    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return 0
    End Function


    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function


    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim nSignalType As Integer, nStartIndex As Integer, nEndIndex As Integer, nPatternType As String, nPatternTerm As enuPatternTerm
        Dim oStrength As enuPatternPower, saPatterns() As String

        nSignalType = 0
        nStartIndex = 1000
        nEndIndex = 1000

        saPatterns = moPattern.GetAllPatternCodes

        nPatternType = ""
        ' A pick of 0 leaves the code empty, and a pick of k selects saPatterns(k - 1). k must not
        ' exceed the number of codes.
        If ParameterValue(0) > 0 Then nPatternType = saPatterns(CInt(ParameterValue(0)) - 1)

        ' The term is always ALL because this layout has no term switches.
        nPatternTerm = enuPatternTerm.ALL

        ' The Single Strength parameter is rounded to a whole number as it becomes the enum.
        oStrength = ParameterValue(1)

        ' Signals are written to oSignals without a plot, and the return value is ignored.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, oStrength, nSignalType, nStartIndex, nPatternType, nPatternTerm)

    End Sub


    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim naSignals() As CPatternBase.TypePatternResult, i As Integer, j As Integer, nSignalType As Integer, nStartIndex As Integer, nEndIndex As Integer
        Dim nPatternType As String, nPatternTerm As enuPatternTerm
        Dim oStrength As enuPatternPower, saPatterns() As String

        nSignalType = 0
        nStartIndex = 1000
        nEndIndex = 1000


        ' Applies the user's line appearance to the recognizer before it draws.
        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = LineColor(i)
            moPattern.LineStyle(i) = LineStyle(i)
            moPattern.LineWidth(i) = LineWidth(i)
        Next i

        saPatterns = moPattern.GetAllPatternCodes

        nPatternType = ""
        If ParameterValue(0) > 0 Then nPatternType = saPatterns(CInt(ParameterValue(0)) - 1)

        nPatternTerm = enuPatternTerm.ALL

        oStrength = ParameterValue(1)

        ' Always covers records 0 to NumRec - 1 and keeps the results for PlotSignals.
        naSignals = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, oStrength, nSignalType, nStartIndex, nPatternType, nPatternTerm)

        PlotSignals(naSignals, oDP, oSignals, oIndicators, oPlot, True, moPattern)

    End Sub
    ''' <summary>
    ''' Produces no measurements, so afMeasurement is left as passed.
    ''' </summary>
    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer, ByRef afMeasurement() As Single)

    End Sub


End Class
