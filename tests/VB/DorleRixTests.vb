Imports DorleRix
Imports Xunit

' 048_DorleRix: the script parser and translator that 099 calls (CParser.Parse), with the
' callbacks 099 hands it: a function catalogue looked up by name and argument count.
Public Class DorleRixTests

    Private Const INDICATOR As String = "Public Function Test(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean) As Single()"
    Private Const SYSTEM As String = "Public Sub Test(ByVal afParam() As Single, ByVal _bPlotFlag As Boolean)"

    ' As 099's GetArgType: True when an overload with that many arguments is known
    Private Shared Function ArgType(ByVal sPath As String, ByVal sName As String, ByVal nArgs As Integer, ByVal bLink As Boolean, ByRef aoTypes() As Type, ByRef oReturn As Type, ByRef bFound As Boolean) As Boolean
        Select Case sName.ToLower
            Case "sma" : aoTypes = {GetType(Single()), GetType(Integer)} : oReturn = GetType(Single())
            Case "max" : aoTypes = {GetType(Single), GetType(Single)} : oReturn = GetType(Single)
            Case "_plot" : aoTypes = {GetType(Integer), GetType(String), GetType(Single)} : oReturn = Nothing
            Case Else : Return False
        End Select
        bFound = True
        Return aoTypes.Length = nArgs
    End Function

    Private Shared Function Parse(ByVal sScript As String, ByVal bIndicator As Boolean, ByVal oStatus As CParseStatus, Optional ByRef colLines As SortedList(Of Integer, Integer) = Nothing) As String
        Return CParser.Parse("_modTest", "Test.vba", sScript, "0", "NumRec-1", False, If(bIndicator, INDICATOR, SYSTEM), "Test",
                             "ByVal afParam() As Single", ", ByVal _bPlotFlag As Boolean", True, If(bIndicator, GetType(Single()), Nothing),
                             True, oStatus, colLines, Function(s, b) s, AddressOf ArgType, Nothing, Nothing, Nothing, Nothing)
    End Function

    ' The generated lines, trimmed, for finding a statement whatever its indent
    Private Shared Function Lines(ByVal sCode As String) As String()
        Return Array.ConvertAll(CParser.SplitIntoLines(sCode, True), Function(s) s.Trim)
    End Function

    <Fact>
    Public Sub AnIndicatorBecomesAModuleWithABarLoop()
        Dim oStatus As New CParseStatus
        Dim colLines As SortedList(Of Integer, Integer) = Nothing
        Dim asCode() As String = Lines(Parse("#Indicator" & vbCrLf & "#Param ""Periods"", 10" & vbCrLf & "Dim Avg As Single" & vbCrLf &
                                             "Avg = (High + Low) / 2" & vbCrLf & "Return SMA(Avg, Periods)", True, oStatus, colLines))
        Assert.True(oStatus.bOK, oStatus.sErrorMsg)
        Assert.Equal("Public Module _modTest", asCode(3))
        ' The typed wrapper, the init routine and the function itself
        Assert.Contains("Return Test(New Single() {Periods}, False)", asCode)
        Assert.Contains("oPlottable.PARAM(0, ""Periods"", 10)", asCode)
        Assert.Contains(INDICATOR, asCode)
        ' The operator keeps its grouping, per bar, into a series temporary; the call runs once on the series
        Dim nLine As Integer = Array.IndexOf(asCode, "afExpr_2(Bar) = (High(Bar) + Low(Bar)) / 2")
        Assert.Equal("For Bar = 0 To NumRec-1", asCode(nLine - 1))
        Assert.Contains("afSMA_3 = SMA(Avg, Periods)", asCode)
        Assert.Contains("Return afSMA_3", asCode)
        ' The line map leads a generated line back to its script line (both counted from 1)
        Assert.Equal(4, colLines(nLine + 1))
    End Sub

    <Fact>
    Public Sub BlocksKeepTheirStructure()
        Dim oStatus As New CParseStatus
        Dim asCode() As String = Lines(Parse("#System" & vbCrLf & "Dim n As Integer, t As Single" & vbCrLf &
                                             "If Close > Open Then" & vbCrLf & "Signal = LongSignal" & vbCrLf & "ElseIf Close < Open Then" & vbCrLf &
                                             "Signal = ShortSignal" & vbCrLf & "End If" & vbCrLf & "Select Case Bar Mod 3" & vbCrLf &
                                             "Case 0, 1 To 2" & vbCrLf & "t = 1" & vbCrLf & "Case Else" & vbCrLf & "t = 0" & vbCrLf & "End Select" & vbCrLf &
                                             "For n = 1 To 3 Step 1" & vbCrLf & "t = Max(t, Close[n])" & vbCrLf & "Next", False, oStatus))
        Assert.True(oStatus.bOK, oStatus.sErrorMsg)
        Dim nIf As Integer = Array.FindIndex(asCode, Function(s) s.StartsWith("If abExpr_"))
        Assert.Equal({"Signal.Type(Bar) = LongSignal", "Signal.Type(Bar) = ShortSignal", "End If"},
                     {asCode(nIf + 1), asCode(nIf + 3), asCode(nIf + 4)})
        Assert.StartsWith("ElseIf abExpr_", asCode(nIf + 2))
        Dim nSelect As Integer = Array.IndexOf(asCode, "Select Case Bar Mod 3")
        Assert.Equal({"Case 0, 1 To 2:", "t(Bar) = 1", "Case Else:", "t(Bar) = 0", "End Select", "For n = 1 To 3 Step 1"},
                     asCode.Skip(nSelect + 1).Take(6).ToArray)
        ' A bar offset reads the earlier bar, guarded for the first bars
        Assert.Equal("If Bar - n >= 0 AndAlso n >= 0 Then t(Bar) = Max(t(Bar), Close(Bar - n))", asCode(nSelect + 7))
        Assert.Equal("Next n", asCode(nSelect + 8))
    End Sub

    <Fact>
    Public Sub AnErrorIsReportedWithItsLine()
        Dim oStatus As New CParseStatus
        Dim sCode As String = Parse("#Indicator" & vbCrLf & "Dim x As Single" & vbCrLf & "If x > 1 Then" & vbCrLf & "x = 2" & vbCrLf & "Return x", True, oStatus)
        Assert.False(oStatus.bOK)
        Assert.Equal(3, oStatus.nLineNumber)
        Assert.Equal("Line: 3; 'If' must end with a matching 'End If'." & vbCrLf, oStatus.sErrorMsg)
        ' Only the module's frame comes back
        Assert.DoesNotContain("Function", sCode)
        Assert.EndsWith("End Module" & vbCrLf, sCode)
    End Sub

    <Fact>
    Public Sub ExpressionsAreRejectedWhereTheyBreak()
        For Each asCase() As String In {
            ({"x = (Close + 1", "Line: 3; Missing closing parenthesis ')'."}),
            ({"x = Close 1", "Line: 3; Syntax error: invalid expression."}),
            ({"x = Close +", "Line: 3; Syntax error, missing operand."}),
            ({"Close[1] = 2", "Line: 3; Syntax error. Left hand side of an assignment cannot use the bar-offset operator."}),
            ({"x = SMA(Close)", "Line: 3; Invalid number of arguments to 'SMA()'."}),
            ({"x = Close +_", "Line: 3; Space or tab is required before '_' character!"}),
            ({"Select Case x" & vbCrLf & "Case 1 +" & vbCrLf & "End Select", "Line: 4; Syntax error, missing operand."}),
            ({"#Param", "Line: 3; Parameter name expected."}),
            ({"If x > 1 Then x = Close 1 Else x = 0", "Line: 3; Syntax error: invalid expression."}),
            ({"x = Close &", "Line: 3; Syntax error, missing operand."})}
            Dim oStatus As New CParseStatus
            Parse("#Indicator" & vbCrLf & "Dim x As Single" & vbCrLf & asCase(0) & vbCrLf & "Return x", True, oStatus)
            Assert.Equal(asCase(1) & vbCrLf, oStatus.sErrorMsg)
        Next
    End Sub

    <Fact>
    Public Sub ContinuationsAndColonsMakeStatements()
        Dim oStatus As New CParseStatus
        Dim asCode() As String = Lines(Parse("#System" & vbCrLf & "Dim x As Single, n As Integer" & vbCrLf &
                                             "n = 2 : x = -Close + 2 * _" & vbCrLf & "  -(High - Low)" & vbCrLf &
                                             "If Not (x > Open) Or Bar[1] = n Then n = 0", False, oStatus))
        Assert.True(oStatus.bOK, oStatus.sErrorMsg)
        ' A sign is 0 minus its operand, and the operand of a tighter operator keeps its parentheses
        Assert.Contains(asCode, Function(s) s.EndsWith("(Bar) = 0 - Close(Bar) + 2 * (0 - (High(Bar) - Low(Bar)))"))
        Assert.Contains("n = 2", asCode)
        ' Bar[1] is the bar before: Bar - 1
        Dim nIf As Integer = Array.IndexOf(asCode, "If Not x(Bar) > Open(Bar) Or Bar - 1 = n Then")
        Assert.Equal({"n = 0", "End If"}, {asCode(nIf + 1), asCode(nIf + 2)})
    End Sub

    <Fact>
    Public Sub APlotGetsItsBarAndNamesTheLine()
        Dim oStatus As New CParseStatus
        Dim asCode() As String = Lines(Parse("#System" & vbCrLf & "Plot(""Fast"", SMA(Close, 3)[1] + SMA(Close, 3))", False, oStatus))
        Assert.True(oStatus.bOK, oStatus.sErrorMsg)
        Assert.Contains("oPlottable.InitLineNames(1, ""Fast"")", asCode)
        ' The same call is computed once and shared
        Assert.Single(asCode.Where(Function(s) s.Contains("= SMA(Close, 3)")))
        Assert.Contains("If Bar - 1 >= 0 Then afExpr_1(Bar) = afSMA_1(Bar - 1) + afSMA_1(Bar)", asCode)
        Assert.Contains("Call _Plot(Bar, ""Fast"", afExpr_1(Bar))", asCode)
    End Sub

End Class
