Imports System.IO

Public Class CParser

    ''' <summary>
    ''' The plot branch emits PushPlotFlag(_bPlotFlag), so this name has to resolve inside the
    ''' declared procedure.
    ''' </summary>
    Public Const PLOTPARAM As String = "_bPlotFlag"

    Public Shared Function Parse( _
        sModuleName As String, _
        sScriptPath As String, _
        sScript As String, _
        sStartRec As String, _
        sEndRec As String, _
        bLinkToCustom As Boolean, _
        sProcDeclaration As String, _
        sProcName As String, _
        sParamID As String, _
        sPlotFlags As String, _
        bCreateWrapper As Boolean, _
        oReturnType As Type, _
        bPlot As Boolean, _
        oStatus As CParseStatus, _
        ByRef colLineNumbers As SortedList(Of Integer, Integer), _
        delTranslate As DelegateTranslateFunctionName, _
        delNativeArgType As DelegateGetArgType, _
        delVBAArgType As DelegateGetArgType, _
        delIsNETConstant As DelegateIsNETConstant, _
        delIsNETKeyword As DelegateIsKeyWord, _
        delIsOmniLanguageKeyword As DelegateIsKeyWord) As String

        ' The short overload passes False for line annotations and discards the tokenized text it
        ' gets back.
        Dim sTokenized As String = ""

        Return Parse( _
            sModuleName, _
            sScriptPath, _
            sScript, _
            sStartRec, _
            sEndRec, _
            bLinkToCustom, _
            sProcDeclaration, _
            sProcName, _
            sParamID, _
            sPlotFlags, _
            bCreateWrapper, _
            oReturnType, _
            bPlot, _
            oStatus, _
            False, _
            colLineNumbers, _
            delTranslate, _
            delNativeArgType, _
            delVBAArgType, _
            delIsNETConstant, _
            delIsNETKeyword, _
            delIsOmniLanguageKeyword, _
            sTokenized)

    End Function

    Public Shared Function Parse( _
        sModuleName As String, _
        sScriptPath As String, _
        sScript As String, _
        sStartRec As String, _
        sEndRec As String, _
        bLinkToCustom As Boolean, _
        sProcDeclaration As String, _
        sProcName As String, _
        sParamID As String, _
        sPlotFlags As String, _
        bCreateWrapper As Boolean, _
        oReturnType As Type, _
        bPlot As Boolean, _
        oStatus As CParseStatus, _
        bAddLineNumbers As Boolean, _
        ByRef colLineNumbers As SortedList(Of Integer, Integer), _
        delTranslate As DelegateTranslateFunctionName, _
        delNativeArgType As DelegateGetArgType, _
        delVBAArgType As DelegateGetArgType, _
        delIsNETConstant As DelegateIsNETConstant, _
        delIsNETKeyword As DelegateIsKeyWord, _
        delIsOmniLanguageKeyword As DelegateIsKeyWord, _
        ByRef sTokenized As String) As String

        ' sScriptPath is stored as sVBAPath, which is the path later handed to the argument-type
        ' delegates.
        Dim oInfo As New CParseInfo(sStartRec, sEndRec, oReturnType, sScriptPath, bLinkToCustom, oStatus, delTranslate, delNativeArgType, delVBAArgType, delIsNETConstant, delIsNETKeyword, delIsOmniLanguageKeyword)

        Return ParseInternal( _
            oInfo, _
            sModuleName, _
            sScript, _
            sProcDeclaration, _
            sProcName, _
            sParamID, _
            sPlotFlags, _
            bCreateWrapper, _
            bAddLineNumbers, _
            bPlot, _
            colLineNumbers, _
            sTokenized)
    End Function

    Private Shared Function ParseInternal( _
        oInfo As CParseInfo, _
        sModuleName As String, _
        sScript As String, _
        sProcDeclaration As String, _
        sProcName As String, _
        sParamID As String, _
        sPlotFlags As String, _
        bCreateWrapper As Boolean, _
        bAddLineNumbers As Boolean, _
        bPlot As Boolean, _
        ByRef colLineNumbers As SortedList(Of Integer, Integer), _
        ByRef sTokenized As String) As String

        Dim sCode As String = ""
        Dim sPraefix As String
        Dim sSuffix As String
        Dim osBody As CStatements
        Dim oTokens As CStatements
        Dim anLineNumbersCode() As Integer
        Dim sWrapper As String = ""

        ' Both outputs are reset first, so on failure the caller gets an empty tokenized string
        ' and an empty line map.
        sTokenized = ""
        colLineNumbers = New SortedList(Of Integer, Integer)

        sPraefix = _
            "'#NATIVE                 ' This is native .Net code, and will not be parsed" + vbCrLf + _
            "Option Compare Text      ' String comparison is case-insensitive." + vbCrLf + _
            vbCrLf + _
            "Public Module " + sModuleName + vbCrLf

        ' Tokenize records failure in oInfo.oStatus. When bOK is False, everything up to the
        ' suffix is skipped.
        oTokens = CTokenize.Tokenize(sScript, oInfo)
        If oInfo.oStatus.bOK Then

            ' Indent 1 here. anLineNumbersCode receives one entry per generated line, and the body
            ' generation below overwrites it.
            sTokenized = oTokens.GenerateCode(1, anLineNumbersCode)
            If bAddLineNumbers Then
                sTokenized = ShowLineNumbers(sTokenized, anLineNumbersCode)
            End If

            ' Generate wrapper, if necessary
            If bCreateWrapper Then
                ' The wrapper is built from the tokens before Baronize runs. Because it is
                ' appended to the header, all of its lines map to -1.
                sWrapper = MakeWrapper(oTokens, sProcDeclaration, sProcName, sParamID, oInfo.oReturnType, sPlotFlags)
                sPraefix += sWrapper + vbCrLf
            End If

            ' The transformed body is what actually runs. The tokens serve only for the tokenized
            ' text and the wrapper.
            osBody = CBaronizer.Baronize(oInfo, oTokens, True)

            If bPlot Then
                sPraefix += CStatementBase.GetIndentation(1) + sProcDeclaration + vbCrLf + _
                    CStatementBase.GetIndentation(2) + "PushPlotFlag(" + PLOTPARAM + ")" + vbCrLf + _
                    vbCrLf + _
                    CStatementBase.GetIndentation(2) + "Try " + vbCrLf

                ' The body sits at indent 3, inside the Try. PopPlotFlag in the Finally runs even
                ' if the body throws, so pushes and pops stay paired.
                sCode = osBody.GenerateCode(3, anLineNumbersCode) + vbCrLf + _
                    CStatementBase.GetIndentation(2) + "Finally " + vbCrLf + _
                    CStatementBase.GetIndentation(3) + "PopPlotFlag() " + vbCrLf + _
                    CStatementBase.GetIndentation(2) + "End Try" + vbCrLf

                ' Assuming the body ends with a line break, four -1 entries cover the blank line
                ' plus the Finally, PopPlotFlag and End Try lines. This keeps the array aligned
                ' line for line with sCode, and those lines then map to the last body source line.
                anLineNumbersCode = CExprBase.CombineLineNumbers(anLineNumbersCode, {-1, -1, -1, -1})
            Else
                sPraefix += CStatementBase.GetIndentation(1) + sProcDeclaration + vbCrLf
                sCode = osBody.GenerateCode(2, anLineNumbersCode)
            End If

            ' A Nothing return type means the declaration is a Sub.
            sSuffix = _
                CStatementBase.GetIndentation(1) + CStr(IIf(oInfo.oReturnType Is Nothing, "End Sub", "End Function")) + vbCrLf
        End If

        ' On the failure path sSuffix is still Nothing, which VB string concatenation treats as
        ' empty. The result is then just the header followed by a blank line and End Module.
        sSuffix += vbCrLf + _
            "End Module" + vbCrLf

        If oInfo.oStatus.bOK Then
            If bAddLineNumbers Then
                ' ShowLineNumbers keeps one output line per input line, so the annotated sCode
                ' still lines up with anLineNumbersCode when the map is built.
                sCode = ShowLineNumbers(sCode, anLineNumbersCode)
            End If
            CreateLineNumbers(colLineNumbers, anLineNumbersCode, sPraefix, sCode, sSuffix)
        Else
            ' On failure the line map stays empty, and a line break is appended to the message. A
            ' Nothing message becomes just the line break.
            oInfo.oStatus.sErrorMsg += vbCrLf
        End If

        Return sPraefix + sCode + sSuffix
    End Function

    Private Shared Function MakeWrapper( _
        oVBA As CStatements, _
        sProcDeclaration As String, _
        sProcName As String, _
        sParamID As String, _
        oReturnType As Type, _
        sPlotFlag As String) As String

        Dim asParam() As String
        Dim asParamInfo() As String
        Dim asLines() As String
        Dim sWrapper As String
        Dim sDescription As String
        Dim sShortName As String
        Dim sInit As String = ""
        Dim sParamInit As String = ""
        Dim sWrapperParam As String = ""
        Dim sInitLines As String = ""

        GetPoundInfo(oVBA, asParam, asParamInfo, asLines, sDescription, sShortName)

        If sPlotFlag.Length > 0 Then
            ' Removes the plot-flag text from the declaration, so the wrapper does not declare
            ' that parameter.
            sProcDeclaration = sProcDeclaration.Replace(sPlotFlag, "")
        End If

        ' Wrapper, via typed parameters
        For i As Integer = 0 To asParam.Length - 1
            sWrapperParam += "ByVal " + asParam(i) + " As Single"
            If i < asParam.Length - 1 Then sWrapperParam += ", "
        Next

        sWrapper = New String(" "c, 4) + "' Typed wrapper which takes the individual parameters, instead of an array of parameters. So it can be called from within VBA code." + vbCrLf
        If sParamID.Length > 0 Then
            ' Every occurrence of sParamID is replaced case-insensitively by the typed list. With
            ' an empty sParamID the declaration is used unchanged.
            sWrapper += vbTab + Replace(sProcDeclaration, sParamID, sWrapperParam, 1, -1, CompareMethod.Text) + vbCrLf
        Else
            sWrapper += vbTab + sProcDeclaration + vbCrLf
        End If
        If oReturnType IsNot Nothing Then
            ' For example, procedure P with parameters a and b gives "Return P(New Single() {a,
            ' b}, False)".
            sWrapper += New String(" "c, 8) + "Return " + sProcName + "(New Single() {" + String.Join(", ", asParam) + "}, False)" + vbCrLf + _
                New String(" "c, 4) + "End Function" + vbCrLf
        Else
            sWrapper += New String(" "c, 8) + "Call " + sProcName + "(New Single() {" + String.Join(", ", asParam) + "}, False)" + vbCrLf + _
                New String(" "c, 4) + "End Sub" + vbCrLf
        End If

        ' Parameters
        For i As Integer = 0 To asParam.Length - 1
            sParamInit += New String(" "c, 8) + "oPlottable.PARAM(" + CStr(i) + ", """ + asParam(i) + """" + _
                CStr(IIf(asParamInfo Is Nothing, "", asParamInfo(i))) + ")" + vbCrLf
        Next

        ' Lines
        sInitLines = New String(" "c, 8) + "oPlottable.InitLineNames("
        ' Names are emitted as collected, already in source form with quotes, after a count. For
        ' example, two lines "A" and "B" give InitLineNames(2, "A", "B"). With no plot calls, one
        ' line named "Main Line" is registered.
        If asLines.Length > 0 Then
            sInitLines += CStr(asLines.Length)
            For i As Integer = 0 To asLines.Length - 1
                sInitLines += ", " + asLines(i)
            Next
        Else
            sInitLines += "1, ""Main Line"""
        End If
        sInitLines += ")" + vbCrLf

        If sDescription.Length > 0 Then
            sInit = New String(" "c, 8) + "oPlottable.Description(" + sDescription + ")" + vbCrLf
        End If

        If sShortName.Length > 0 Then
            sInit += New String(" "c, 8) + "oPlottable.ShortName(" + sShortName + ")" + vbCrLf
        End If

        ' The separating blank line is added only when a description or short name exists.
        If sInit.Length > 0 Then
            sInit = vbCrLf + sInit
        End If

        ' Initialize
        sWrapper += vbCrLf + _
            New String(" "c, 4) + "' Initialization back to OT: parameter information, lines, etc" + vbCrLf + _
            New String(" "c, 4) + "Public Sub " + sProcName + "(ByVal oPlottable As IVBAPlottable)" + vbCrLf + _
            sInitLines + sParamInit + _
            New String(" "c, 8) + "oPlottable.SetNumParameters(" + CStr(asParam.Length) + ")" + vbCrLf + _
            sInit + _
            New String(" "c, 4) + "End Sub" + vbCrLf

        Return sWrapper

    End Function

    Private Shared Sub GetPoundInfo( _
        oVBA As CStatements, _
        ByRef asParam() As String, _
        ByRef asParamInfo() As String, _
        ByRef asLines() As String, _
        ByRef sDescription As String, _
        ByRef sShortName As String)

        Dim oBaronPragma As CStatementPragma
        Dim oBaronPlot As CStatementCall
        Dim sParam As String
        Dim asStatements() As CStatementBase
        Dim bNew As Boolean

        asParam = New String() {}
        asParamInfo = New String() {}
        asLines = New String() {}
        sDescription = ""
        sShortName = ""

        asStatements = oVBA.Statements
        For i As Integer = 0 To asStatements.Length - 1
            If TypeOf (asStatements(i)) Is CStatementPragma Then
                oBaronPragma = DirectCast(asStatements(i), CStatementPragma)
                Select Case oBaronPragma.PragmaType()
                    Case CStatementPragma.enuPragmaType.enuParam
                        ' ReDim to the current Length grows each array by one. Both grow together,
                        ' so index i of the names and of the info always describe the same
                        ' parameter.
                        ReDim Preserve asParam(asParam.Length)
                        ReDim Preserve asParamInfo(asParamInfo.Length)
                        asParam(asParam.Length - 1) = oBaronPragma.Pragma()
                        asParamInfo(asParamInfo.Length - 1) = oBaronPragma.ParamInfo()
                    Case CStatementPragma.enuPragmaType.enuDescription
                        sDescription = oBaronPragma.Pragma()
                    Case CStatementPragma.enuPragmaType.enuShortName
                        sShortName = oBaronPragma.Pragma()
                    Case CStatementPragma.enuPragmaType.enuOther
                End Select
            ElseIf TypeOf (asStatements(i)) Is CStatementCall Then
                oBaronPlot = DirectCast(asStatements(i), CStatementCall)
                ' A name counts as a plot call when it starts with "plot" or "_plot" in any case,
                ' but not with "plotlabel" or "_plotlabel". For example, "PlotLine" counts and
                ' "PlotLabel" does not.
                If (oBaronPlot.FunctionName.ToLower.StartsWith("plot") OrElse oBaronPlot.FunctionName.ToLower.StartsWith("_plot")) AndAlso _
                    Not (oBaronPlot.FunctionName.ToLower.StartsWith("plotlabel") OrElse oBaronPlot.FunctionName.ToLower.StartsWith("_plotlabel")) Then
                    If oBaronPlot.NumParameters >= 1 Then
                        ' The line name is the generated code of the first child of the call's
                        ' first direct child expression.
                        sParam = oBaronPlot.TopExpressions(0).TopExpressions(0).GenerateCode
                    Else
                        sParam = """Line " + CStr(asLines.Length) + """"
                    End If
                    bNew = True
                    For j As Integer = 0 To asLines.Length - 1
                        ' The duplicate check ignores case, so "A" and "a" yield one line. Names
                        ' keep the order of their first appearance.
                        If StrComp(asLines(j), sParam, CompareMethod.Text) = 0 Then
                            bNew = False
                        End If
                    Next
                    If bNew Then
                        ReDim Preserve asLines(asLines.Length)
                        asLines(asLines.Length - 1) = sParam
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps every generated line, header and footer included, to a source line, both counted from
    ''' 1 as the compiler's errors and the parser's own count them. Header and footer lines and
    ''' lines past the array map to -1. A -1 entry in the array maps to the last known source line,
    ''' e.g. {5, -1} gives 6 and 6, and a leading -1 gives 1.
    ''' </summary>
    Private Shared Sub CreateLineNumbers( _
        colLineNumbers As SortedList(Of Integer, Integer), _
        anLineNumbers() As Integer, _
        sHeader As String, _
        sCode As String, _
        sFooter As String)

        Dim nLineStart, nLinesCode, nLinesTrailer As Integer
        Dim nLined As Integer

        ' The footer is counted with its trailing empty line, so the line after End Module is also
        ' mapped.
        nLineStart = NumLines(sHeader, False)
        nLinesCode = NumLines(sCode, False)
        nLinesTrailer = NumLines(sFooter, True)

        For i As Integer = 0 To nLinesCode + nLineStart + nLinesTrailer - 1
            ' i is the 0-based output line. Only lines inside sCode that have an array entry take
            ' a source line.
            If i >= nLineStart AndAlso i - nLineStart < anLineNumbers.Length Then
                If anLineNumbers(i - nLineStart) >= 0 Then
                    nLined = anLineNumbers(i - nLineStart)
                    ' Keys are unique because i only increases, but the list passed in must be
                    ' empty or Add throws on a repeated key.
                    colLineNumbers.Add(i + 1, nLined + 1)
                Else
                    colLineNumbers.Add(i + 1, nLined + 1)
                End If
            Else
                colLineNumbers.Add(i + 1, -1)
            End If
        Next

    End Sub

    Private Shared Function ShowLineNumbers(sOutput As String, anSourceLineNumbers() As Integer) As String

        Dim asLines() As String = SplitIntoLines(sOutput, False)
        Dim sNewOutput As String
        Dim sNumber As String

        For i As Integer = 0 To asLines.Length - 1
            If i < anSourceLineNumbers.Length Then
                If anSourceLineNumbers(i) >= 0 Then
                    sNumber = anSourceLineNumbers(i).ToString
                Else
                    sNumber = ""
                End If
            Else
                sNumber = "?"
            End If
            If sNumber.Length > 0 Then
                ' sNewOutput starts as Nothing, which concatenation treats as empty. Every line
                ' ends with vbCrLf, and empty input returns Nothing.
                sNewOutput += asLines(i) + " ' Line " + sNumber + vbCrLf
            Else
                sNewOutput += asLines(i) + vbCrLf
            End If
        Next

        Return sNewOutput

    End Function

    Public Shared Function SplitIntoLines(sCode As String, bTrim As Boolean) As String()

        ' The trim flag becomes bTrimEnd, and the line-number array is discarded.
        Return SplitIntoLines(sCode, 0, bTrim, Nothing)

    End Function

    ''' <summary>
    ''' Splits the text with StringReader and numbers the lines from nLineOffset. For example,
    ''' offset 10 over three lines gives {10, 11, 12}. anLineNumbers is always replaced, never
    ''' appended to.
    ''' </summary>
    Public Shared Function SplitIntoLines( _
        sCode As String, _
        nLineOffset As Integer, _
        bTrimEnd As Boolean, _
        ByRef anLineNumbers() As Integer) As String()

        Dim nNumLines As Integer
        Dim oTR As StringReader
        Dim sLines() As String

        ' Counting first sizes both arrays exactly, so the ReadLine calls below never return
        ' Nothing.
        nNumLines = NumLines(sCode, False)
        oTR = New StringReader(sCode)
        ReDim sLines(nNumLines - 1)
        ReDim anLineNumbers(nNumLines - 1)
        For i As Integer = 0 To nNumLines - 1
            sLines(i) = oTR.ReadLine
            If bTrimEnd Then
                sLines(i) = sLines(i).TrimEnd
            End If
            anLineNumbers(i) = nLineOffset + i
        Next
        oTR.Close()

        Return sLines

    End Function


    ''' <summary>
    ''' ReadLine does not yield a final empty line after a closing line break, so "a" and "a"
    ''' followed by a line break both count 1. Appending "'" when the flag is set makes the trailing
    ''' line count: "a" plus a line break then gives 2, while "a" alone still gives 1 and "" gives
    ''' 1.
    ''' </summary>
    Public Shared Function NumLines(sCode As String, bCountLastEmptyLine As Boolean) As Integer

        Dim oTR As New StringReader(sCode + CStr(IIf(bCountLastEmptyLine, "'", "")))
        Dim n As Integer

        While oTR.ReadLine IsNot Nothing
            n += 1
        End While

        oTR.Close()

        Return n

    End Function


    Delegate Function DelegateTranslateFunctionName( _
        sName As String, _
        bLong As Boolean) As String

    ''' <summary>
    ''' Besides its Boolean result, it returns the argument types, the return type and whether the
    ''' method was found through ByRef parameters.
    ''' </summary>
    Delegate Function DelegateGetArgType( _
        sVBAPath As String, _
        sFuncName As String, _
        nNumArgs As Integer, _
        bLinkToCustom As Boolean, _
        ByRef aoTypes() As Type, _
        ByRef oReturnType As Type, _
        ByRef bFoundMethod As Boolean) As Boolean

    Delegate Function DelegateIsNETConstant(sToken As String, ByRef oType As Type) As Boolean
    Delegate Function DelegateIsKeyWord(sToken As String) As Boolean

End Class

''' <summary>
''' Shared between the caller and every parse step. bOK starts True, so a step reports failure by
''' setting it to False.
''' </summary>
Public Class CParseStatus
    Public bOK As Boolean = True
    Public nLineNumber As Integer = -1
    Public sErrorMsg As String = Nothing
End Class
