' Runs a saucer pattern recognizer as a trading system. CreateSignals maps parameters 0 to 4 to a
' pattern code, a term selection and a strength, and hands them to RunSignals for the requested
' records. CreatePlot first copies this system's line settings onto the recognizer, repeats the
' same mapping over all records with plotting on, and then passes the results to PlotSignals. The
' two mappings are duplicated and must be changed together.
Imports CallaRo
Imports SeldaTiaThree
Imports JalmeRo
Imports JalmeRo.CPatternPlotManager

Public Class CSystemPATSAU5
    Inherits CSystemBase

    ''' <summary>
    ''' One recognizer instance is shared by CreateSignals and CreatePlot. Line settings written by
    ''' CreatePlot stay on it.
    ''' </summary>
    Dim moPattern As New CPatternSaucer3

    Public Sub New()
        InitializeSystem(enuSystemClass.Pattern)
        InitializeTermSystem(Me, moPattern, "CPS5: Saucer Pattern", "PAT5-" & moPattern.ShortName, "saucer")
    End Sub


    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Saucer Pattern"
        End Get
    End Property


    ''' <summary>
    ''' Requests zero warm-up records for any afMaxParm.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return 0
    End Function


    ''' <summary>
    ''' Never rejects parameters and does not touch sErrorDescription.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function


    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim nSignalType As Integer, nStartIndex As Integer, nEndIndex As Integer, nPatternType As String, nPatternTerm As enuPatternTerm, nPatternSTR As Integer
        Dim oStrength As enuPatternPower, saPatterns() As String

        nSignalType = 0
        nStartIndex = 1000
        nEndIndex = 1000

        saPatterns = moPattern.GetAllPatternCodes

        nPatternType = ""
        ' Parameter 0 counts from 1 into the code list. A value of 0 means no specific code (an
        ' empty string), and 2 selects saPatterns(1). It must stay within the code count.
        If ParameterValue(0) > 0 Then nPatternType = saPatterns(CInt(ParameterValue(0)) - 1)

        nPatternTerm = 0
        ' Each nonzero term switch adds its enum value to the term. If all three switches are 0,
        ' the term remains 0.
        If ParameterValue(1) <> 0 Then nPatternTerm += enuPatternTerm.enuPatternTermShort
        If ParameterValue(2) <> 0 Then nPatternTerm += enuPatternTerm.enuPatternTermMedium
        If ParameterValue(3) <> 0 Then nPatternTerm += enuPatternTerm.enuPatternTermLong

        ' Rounds the Single to the nearest whole number before converting it to the strength enum.
        nPatternSTR = ParameterValue(4)
        oStrength = nPatternSTR

        ' The results are discarded here, because signals are recorded through oSignals with no
        ' plot attached.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False, moPattern, oStrength, nSignalType, nStartIndex, nPatternType, nPatternTerm)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim naSignals() As CPatternBase.TypePatternResult, i As Integer, j As Integer, nSignalType As Integer, nStartIndex As Integer, nEndIndex As Integer
        Dim nPatternType As String, nPatternTerm As enuPatternTerm, nPatternSTR As Integer, oStrength As enuPatternPower, saPatterns() As String

        nSignalType = 0
        nStartIndex = 1000
        nEndIndex = 1000


        ' Pushes the user's line appearance onto the recognizer before it draws.
        For i = 0 To NumLines - 1
            moPattern.LineColor(i) = LineColor(i)
            moPattern.LineStyle(i) = LineStyle(i)
            moPattern.LineWidth(i) = LineWidth(i)
        Next i

        saPatterns = moPattern.GetAllPatternCodes

        nPatternType = ""
        If ParameterValue(0) > 0 Then nPatternType = saPatterns(CInt(ParameterValue(0)) - 1)

        nPatternTerm = 0
        If ParameterValue(1) <> 0 Then nPatternTerm += enuPatternTerm.enuPatternTermShort
        If ParameterValue(2) <> 0 Then nPatternTerm += enuPatternTerm.enuPatternTermMedium
        If ParameterValue(3) <> 0 Then nPatternTerm += enuPatternTerm.enuPatternTermLong

        nPatternSTR = ParameterValue(4)
        oStrength = nPatternSTR

        ' Always scans the whole series, from record 0 to NumRec - 1.
        naSignals = RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, moPattern, oStrength, nSignalType, nStartIndex, nPatternType, nPatternTerm)

        PlotSignals(naSignals, oDP, oSignals, oIndicators, oPlot, True, moPattern)
    End Sub

    ''' <summary>
    ''' Produces no measurements, and afMeasurement is returned unchanged.
    ''' </summary>
    Public Overrides Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer, ByRef afMeasurement() As Single)

    End Sub
End Class
