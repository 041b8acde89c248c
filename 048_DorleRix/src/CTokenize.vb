Option Compare Text
Option Strict On
Option Explicit On
Imports System.Globalization

''' <summary>
''' Every member is Shared, so nothing is kept between calls except the CultureInfo cached in
''' IsNumber; all per-run state travels in the CParseInfo argument and in the variable table passed
''' down the calls.
''' </summary>
Public Class CTokenize
    ''' <summary>
    ''' Kinds of tokens in the reverse-Polish list built by ConvertToRPN. VB constants and the '0'
    ''' inserted before a unary sign are also stored as enuNumeric. Both '(' and '[' are pushed as
    ''' enuOperator, but only '[' ever reaches the output list.
    ''' </summary>
    Private Enum enuTokenType
        enuNumeric
        enuVariable
        enuFunction
        enuOperator
        enuStringLiteral
    End Enum
    ''' <summary>
    ''' One value per source line, filled by DetermineVBStatements and read by ValidateStructure and
    ''' TokenizeLines. enuUnknown is 0, the default of a freshly sized array, so lines left
    ''' unclassified after an error read as enuUnknown, and ValidateStructure uses the same value to
    ''' mean that no block is open.
    ''' </summary>
    Private Enum enuVBStatements
        enuUnknown
        enuDeclaration
        enuIfThenSingleLine
        enuIfThen
        enuIfElse
        enuIfElseIf
        enuEndIf
        enuSelect
        enuCase
        enuCaseElse
        enuExitSelect
        enuSelectEndSelect
        enuFor
        enuForEach
        enuExitFor
        enuNext
        enuWhile
        enuExitWhile
        enuEndWhile
        enuDoWhile
        enuDoUntil
        enuExitDo
        enuLoop
        enuDo
        enuLoopWhile
        enuLoopUntil
        enuComment
        enuEmptyLine
        enuReturn
        enuCallStatement
        enuAssignment
        enuPragma
        enuContinue
        enuGoto
        enuWith
        enuSynchLock
        enuUsing
        enuTry
        enuCatch
        enuFinally
        enuEndTry
        enuResume
        enuOnError
    End Enum
    ''' <summary>
    ''' One RPN token: its text, its kind and, for function tokens, how many arguments the call has.
    ''' Operators keep nNumArguments at 0; NumOperands derives their operand count from the text
    ''' instead.
    ''' </summary>
    Private Structure TypeRPN
        Public sToken As String
        Public nType As enuTokenType
        Public nNumArguments As Integer
        ''' <summary>
        ''' Short form used for values and operators, whose argument count is 0.
        ''' </summary>
        Public Sub New(ByVal sToken As String, ByVal nType As enuTokenType)
            Me.New(sToken, nType, 0)
        End Sub
        Public Sub New(ByVal sToken As String, ByVal nType As enuTokenType, ByVal nNumArguments As Integer)
            Me.sToken = sToken
            Me.nType = nType
            Me.nNumArguments = nNumArguments
        End Sub
    End Structure

    ''' <summary>
    ''' Entry point. colVars is created fresh for each call, so declarations never carry over
    ''' between runs; SetDefaultVariables fills it first, using oInfo.oReturnType, before any line
    ''' is read.
    ''' </summary>
    Friend Shared Function Tokenize(ByVal sCode As String, ByVal oInfo As CParseInfo) As CStatements
        ' Keys compare with the current culture ignoring case, so 'close' finds a 'Close' entry,
        ' FixVariableCase later restores the stored spelling, and ValidateVariable treats 'x' and
        ' 'X' as the same name.
        Dim colVars As New SortedList(Of String, TypeDeclInfo)(StringComparer.CurrentCultureIgnoreCase)
        SetDefaultVariables(colVars, oInfo.oReturnType)

        ' 0% is the line offset handed on to CParser.SplitIntoLines; the nested calls made by
        ' GetIfExpressions pass the If line's own number instead.
        Tokenize = Tokenize(sCode, 0%, colVars, oInfo)

        ' Translation and the Bar[x] rewrite run only in this overload, once over the finished
        ' tree. The private overload, which GetIfExpressions also calls for the parts of a
        ' single-line If, does neither, and both passes here act on whatever oVBA.Expressions
        ' yields.
        FixFunctionNames(Tokenize, oInfo.delTranslate)
        FixBarDereference(Tokenize)
    End Function
    ''' <summary>
    ''' Tokenizes one self-contained block of code: the whole source at the top level, or the Then
    ''' or Else part of a single-line If. On a continuation or structure error it returns an empty
    ''' CStatements, with the error already recorded in oInfo.oStatus.
    ''' </summary>
    Private Shared Function Tokenize(ByVal sCode As String, ByVal nLineOffset As Integer, _
                                     ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                     ByVal oInfo As CParseInfo) As CStatements
        Dim anStatements() As enuVBStatements = Nothing
        ' j starts at 0 and is passed ByRef to TokenizeLines as the #Param counter; block bodies
        ' and nested calls of this overload start their own count at 0.
        Dim i, j As Integer

        'Initialize:
        oInfo.oStatus.bOK = True
        ' Every call, nested ones included, starts with an OK status.
        ' GetIfExpressions checks the status after a single-line If's Then part, before its Else part is tokenized.
        oInfo.oStatus.nLineNumber = -1
        oInfo.oStatus.sErrorMsg = Nothing

        'Break code into lines:
        Dim asLines() As String, anLineNumbers() As Integer
        ' SplitIntoLines fills anLineNumbers ByRef, one entry per line. From here on asLines(i)
        ' and anLineNumbers(i) must stay aligned, so every later step either inserts into both
        ' arrays or leaves the slot in place.
        asLines = CParser.SplitIntoLines(sCode, nLineOffset, True, anLineNumbers)
        Dim nNumLines As Integer
        ' The merge below blanks the absorbed lines instead of removing them, so this count and
        ' the line-number array stay valid.
        nNumLines = asLines.Length

        'Merge lines that are broken with "_":
        For i = nNumLines - 1 To 0 Step -1
            If asLines(i).EndsWith("_") AndAlso Not CommentWithinLine(asLines(i)) Then
                ' Only the '_' is cut off; the space or tab before it stays, so the joined words
                ' remain separated.
                If asLines(i).EndsWith(" _") OrElse asLines(i).EndsWith(vbTab & "_") Then
                    asLines(i) = asLines(i).Substring(0, asLines(i).Length - 1)
                    ' On the last line there is nothing to append, so that line just loses its
                    ' '_'.
                    If Not i + 1 > nNumLines - 1 Then
                        asLines(i) &= asLines(i + 1)
                        asLines(i + 1) = ""
                    End If
                Else
                    ' A '_' glued to the preceding text, as in 'x = a_', is reported instead of
                    ' joined.
                    SetStatus(oInfo, anLineNumbers(i), "Space or tab is required before '_' character!")
                    ' Returns before DetermineVBStatements runs, so nothing of this block is
                    ' tokenized.
                    Return New CStatements  'Syntax errors
                End If
            End If
        Next i


        'Determine VBStatements:
        anStatements = DetermineVBStatements(asLines, anLineNumbers, oInfo)

        'Check code for structure errors:
        If Not ValidCode(anStatements, asLines, anLineNumbers, oInfo) Then
            ' ValidCode has already recorded the error; an empty collection is returned instead of
            ' a partial tree.
            Return New CStatements  'Invalid code
        End If

        'Tokenize lines:
        Tokenize = TokenizeLines(asLines, anStatements, anLineNumbers, 0, asLines.Length - 1, colVars, j, oInfo)
    End Function
    ''' <summary>
    ''' Classifies each line by its first word, and by its second where that decides the kind, and
    ''' returns the kinds in an array parallel to asLines. asLines and anLineNumbers are ByRef
    ''' because a one-line Else is rewritten in place and ProcessLineSeparator inserts lines, so the
    ''' caller must see the grown arrays. The loop also ends once oInfo.oStatus.bOK turns False,
    ''' leaving the remaining entries enuUnknown.
    ''' </summary>
    Private Shared Function DetermineVBStatements(ByRef asLines() As String, ByRef anLineNumbers() As Integer, ByVal oInfo As CParseInfo) As enuVBStatements()
        Dim sComment As String = ""
        Dim asWords() As String
        Dim nStatements() As enuVBStatements
        ' Sized for the lines known now; ProcessLineSeparator grows it together with the other two
        ' arrays.
        ReDim nStatements(asLines.Length - 1)

        Dim i, j As Integer
        i = 0
        ' asLines.Length is read again on every pass, so lines inserted by ProcessLineSeparator
        ' while handling line i are classified on later passes.
        Do While i < asLines.Length AndAlso oInfo.oStatus.bOK
            ' GetWords moves any comment into sComment and returns the remaining words, with
            ' operators, brackets, ',', ':' and '#' as words of their own and each string literal
            ' kept as one word.
            asWords = GetWords(asLines(i), sComment)
            If asWords.Length > 0 Then
                ' Option Compare Text makes these keyword matches case-insensitive, so 'dim',
                ' 'DIM' and 'Dim' all select the same Case.
                Select Case asWords(0)
                    Case "Dim", "Const"
                        nStatements(i) = enuVBStatements.enuDeclaration
                    Case "Call"
                        nStatements(i) = enuVBStatements.enuCallStatement
                    Case "Return"
                        nStatements(i) = enuVBStatements.enuReturn
                    Case "If"
                        ' Whether anything follows 'Then' decides between a single-line If and the
                        ' start of an If block.
                        If IsIfSingleLine(asWords) Then
                            nStatements(i) = enuVBStatements.enuIfThenSingleLine
                        Else
                            nStatements(i) = enuVBStatements.enuIfThen
                        End If
                    ' 'Else If' written as two words counts as ElseIf. Any other word after
                    ' 'Else', except ':' or '_', makes this a one-line Else whose statement is
                    ' split off below.
                    Case "Else"
                        nStatements(i) = enuVBStatements.enuIfElse
                        If asWords.Length >= 2 Then
                            If asWords(1) = "If" Then
                                nStatements(i) = enuVBStatements.enuIfElseIf
                            ElseIf asWords(1) <> ":" AndAlso asWords(1) <> "_" Then
                                'Assume single line If-Else:
                                ReDim Preserve asWords(asWords.Length)
                                ' Inserts a ':' after 'Else' by shifting the later words one slot
                                ' right: {Else, x, =, 1} becomes {Else, :, x, =, 1}, written back
                                ' as 'Else : x = 1'. ProcessLineSeparator then splits it into
                                ' 'Else' and 'x = 1', so the Else is handled like a block Else
                                ' line.
                                For j = asWords.Length - 1 To 2 Step -1
                                    asWords(j) = asWords(j - 1)
                                Next j
                                asWords(1) = ":"
                                asLines(i) = String.Join(" ", asWords)
                            End If
                        End If
                    Case "ElseIf"
                        nStatements(i) = enuVBStatements.enuIfElseIf
                    ' Only If, While, Select and Try may follow 'End'; an error here leaves the
                    ' line's entry at enuUnknown.
                    Case "End"
                        If asWords.Length >= 2 Then
                            Select Case asWords(1)
                                Case "If" : nStatements(i) = enuVBStatements.enuEndIf
                                Case "While" : nStatements(i) = enuVBStatements.enuEndWhile
                                Case "Select" : nStatements(i) = enuVBStatements.enuSelectEndSelect
                                Case "Try" : nStatements(i) = enuVBStatements.enuEndTry
                                Case Else
                                    SetStatus(oInfo, anLineNumbers(i), _
                                              "'End' statement not valid ('" & asWords(1) & "').")
                            End Select
                        Else
                            SetStatus(oInfo, anLineNumbers(i), "'End' must be followed by 'If', 'While' or 'Select'.")
                        End If
                    Case "For"
                        ' 'For Each' needs the second word; any other 'For' line is classed as a
                        ' counting loop and parsed later by GetForExpression.
                        If asWords.Length >= 2 AndAlso asWords(1) = "Each" Then
                            nStatements(i) = enuVBStatements.enuForEach
                        Else
                            nStatements(i) = enuVBStatements.enuFor
                        End If
                    Case "Next"
                        nStatements(i) = enuVBStatements.enuNext
                    Case "Do"
                        ' The second word separates Do While and Do Until, which carry the
                        ' condition on the Do line, from a bare Do, whose condition, if any, sits
                        ' on the Loop line.
                        If asWords.Length >= 2 AndAlso asWords(1) = "While" Then
                            nStatements(i) = enuVBStatements.enuDoWhile
                        ElseIf asWords.Length >= 2 AndAlso asWords(1) = "Until" Then
                            nStatements(i) = enuVBStatements.enuDoUntil
                        Else
                            nStatements(i) = enuVBStatements.enuDo
                        End If
                    Case "Loop"
                        ' Same split for the closing line; TokenizeDo reads the condition of Loop
                        ' While and Loop Until from the third word on.
                        If asWords.Length >= 2 AndAlso asWords(1) = "While" Then
                            nStatements(i) = enuVBStatements.enuLoopWhile
                        ElseIf asWords.Length >= 2 AndAlso asWords(1) = "Until" Then
                            nStatements(i) = enuVBStatements.enuLoopUntil
                        Else
                            nStatements(i) = enuVBStatements.enuLoop
                        End If
                    Case "While"
                        nStatements(i) = enuVBStatements.enuWhile
                    Case "Select"
                        nStatements(i) = enuVBStatements.enuSelect
                    Case "Case"
                        If asWords.Length >= 2 AndAlso asWords(1) = "Else" Then
                            nStatements(i) = enuVBStatements.enuCaseElse
                        Else
                            nStatements(i) = enuVBStatements.enuCase
                        End If
                    Case "Exit"
                        If asWords.Length >= 2 Then
                            Select Case asWords(1)
                                Case "Do" : nStatements(i) = enuVBStatements.enuExitDo
                                Case "For" : nStatements(i) = enuVBStatements.enuExitFor
                                Case "While" : nStatements(i) = enuVBStatements.enuExitWhile
                                Case "Select" : nStatements(i) = enuVBStatements.enuExitSelect
                                Case Else
                                    SetStatus(oInfo, anLineNumbers(i), _
                                              "'Exit' statement not valid ('" & asWords(1) & "').")
                            End Select
                        Else
                            SetStatus(oInfo, anLineNumbers(i), _
                                      "'Exit' must be followed by 'Do', 'While', 'For' or 'Select'.")
                        End If
                    ' GetWords makes '#' a word of its own, so '#Param' arrives as '#' and
                    ' 'Param'. Every directive named here has to be handled in TokenizePragma too,
                    ' whose Case Else turns any other into an error; 'PARAM' matches 'Param' there
                    ' because of Option Compare Text.
                    Case "#"
                        If asWords.Length >= 2 Then
                            Select Case asWords(1)
                                Case "Indicator", "System", "Stop", "NamedFormula", "Float", _
                                    "Boolean", "Filter", "ColorCharts", _
                                    "TradePlans", "TechnicalFormula", "Measurement", "TorbeTo", _
                                    "PARAM", "Description", _
                                    "ShortName", "NamedFormulaMarketState", "NamedFormulaTradeFiltering", _
                                    "NamedFormulaTradeRanking"
                                    nStatements(i) = enuVBStatements.enuPragma
                                Case Else
                                    SetStatus(oInfo, anLineNumbers(i), "Invalid '#' directive ('#" & asWords(1) & "')!")
                            End Select
                        Else
                            SetStatus(oInfo, anLineNumbers(i), "Invalid '#' directive!")
                        End If
                    Case "Continue"
                        nStatements(i) = enuVBStatements.enuContinue
                    Case "GoTo"
                        nStatements(i) = enuVBStatements.enuGoto
                    Case "SynchLock"
                        nStatements(i) = enuVBStatements.enuSynchLock
                    Case "With"
                        nStatements(i) = enuVBStatements.enuWith
                    Case "Using"
                        nStatements(i) = enuVBStatements.enuUsing
                    Case "Try"
                        nStatements(i) = enuVBStatements.enuTry
                    Case "Catch"
                        nStatements(i) = enuVBStatements.enuCatch
                    Case "Finally"
                        nStatements(i) = enuVBStatements.enuFinally
                    ' Any line starting with 'On' is classed as On Error, which ValidateStructure
                    ' then rejects.
                    Case "On"
                        nStatements(i) = enuVBStatements.enuOnError
                    Case "Resume"
                        nStatements(i) = enuVBStatements.enuResume
                    Case Else
                        ' j receives the index of the '=' but is not used here; TokenizeAssignment
                        ' calls IsAssignment again to find it.
                        If IsAssignment(asWords, j) Then
                            'Assignment:
                            nStatements(i) = enuVBStatements.enuAssignment
                        ElseIf asWords(0) = ":" Then
                            ' A line that starts with ':' and has no assignment after it is
                            ' treated as empty; ProcessLineSeparator below still moves whatever
                            ' follows the ':' to a new line.
                            nStatements(i) = enuVBStatements.enuEmptyLine
                        Else
                            ' Everything else, such as 'Plot(x)' or a bare name, is taken as a
                            ' call; TokenizeCallStatement rejects it later if it does not parse to
                            ' a function call.
                            nStatements(i) = enuVBStatements.enuCallStatement
                        End If
                End Select

                'Process line separator ':':
                ProcessLineSeparator(asWords, sComment, i, anLineNumbers(i), asLines, anLineNumbers, nStatements)
            Else
                'Empty line:
                If sComment.Length > 0 Then
                    ' No words but a comment: the line is kept as a comment so that TokenizeLines
                    ' can still attach its text.
                    nStatements(i) = enuVBStatements.enuComment
                Else
                    nStatements(i) = enuVBStatements.enuEmptyLine
                End If
            End If

            ' If a ':' split happened, the new line sits at i + 1 and is classified on the next
            ' pass.
            i += 1
        Loop

        ' Returned with the same length as asLines after every insertion.
        Return nStatements
    End Function
    ''' <summary>
    ''' Splits a line at its first ':' word. The words before it stay at nLineIndex, and the words
    ''' after it, plus any comment, go into a new line inserted at nLineIndex + 1 with the same
    ''' source line number. It calls itself on the new line, so 'a = 1 : b = 2 : c = 3' ends as
    ''' three lines 'a = 1', 'b = 2' and 'c = 3', all reporting the original line number, with the
    ''' comment on the last one.
    ''' </summary>
    Private Shared Sub ProcessLineSeparator(ByVal asWords() As String, ByVal sComment As String, _
                                            ByVal nLineIndex As Integer, ByVal nOrigLineNumber As Integer, _
                                            ByRef asLines() As String, _
                                            ByRef anLineNumber() As Integer, _
                                            ByRef anStatements() As enuVBStatements)
        Dim i, nIndex As Integer

        'Find line separator ':' in line to break line into multiple lines:
        nIndex = -1
        For i = 0 To asWords.Length - 1
            ' Each word is trimmed before the test; string literals are single words, so a ':'
            ' inside quotes never matches.
            If StrComp(asWords(i).Trim, ":") = 0 Then
                nIndex = i
                Exit For
            End If
        Next i
        ' No separator in the line: the recursion stops here.
        If nIndex < 0 Then Exit Sub

        'Break line into two lines: first line from word to ':', exclusive.
        'The second line has the remainder. 

        'Insert one line:
        ReDim Preserve asLines(asLines.Length)
        ' asLines has just been grown by one; these two arrays are resized to the same new length
        ' so all three stay parallel.
        ReDim Preserve anLineNumber(asLines.Length - 1)
        ReDim Preserve anStatements(asLines.Length - 1)
        ' Lines and numbers after nLineIndex move down one slot. anStatements is only resized, not
        ' shifted: DetermineVBStatements fills it in order, so every entry after the current line
        ' is still enuUnknown and nothing needs moving.
        For i = asLines.Length - 2 To nLineIndex + 1 Step -1
            asLines(i + 1) = asLines(i)
            anLineNumber(i + 1) = anLineNumber(i)
        Next i
        ' The ':' word itself is dropped. Words are joined again with single spaces, and the
        ' comment is appended to the second part so it follows the last piece of the line.
        asLines(nLineIndex + 1) = (String.Join(" ", asWords, nIndex + 1, asWords.Length - nIndex - 1).Trim & _
                                  " " & sComment).Trim
        asLines(nLineIndex) = String.Join(" ", asWords, 0, nIndex).Trim
        ' Both halves keep the number of the source line, so errors in any piece point at that
        ' line.
        anLineNumber(nLineIndex + 1) = nOrigLineNumber

        'Recursive call to handle multiple ':' in one line:
        asWords = GetWords(asLines(nLineIndex + 1), sComment)
        ' GetWords reads the new line again and puts its comment back into sComment, which the
        ' recursive call appends to whatever follows the next ':'.
        ProcessLineSeparator(asWords, sComment, nLineIndex + 1, nOrigLineNumber, _
                             asLines, anLineNumber, anStatements)
    End Sub
    ''' <summary>
    ''' True only when a 'Then' is followed by another word that is neither ':' nor a comment. 'If x
    ''' &gt; 1 Then y = 2' is single-line, while 'If x &gt; 1 Then' and 'If x &gt; 1 Then : y = 2'
    ''' are blocks, the latter getting 'y = 2' as its first body line after the ':' split.
    ''' </summary>
    Private Shared Function IsIfSingleLine(ByVal asWords() As String) As Boolean
        Dim nIndex, i As Integer

        'Find 'Then' in line:
        nIndex = -1
        For i = 0 To asWords.Length - 1
            If StrComp(asWords(i).Trim, "Then") = 0 Then
                nIndex = i
                Exit For
            End If
        Next i
        ' Exit Function leaves the default False, so a line with no 'Then' at all is handled as an
        ' If block.
        If nIndex < 0 Then Exit Function

        'Check if a valid single line If statement was found:
        If nIndex < asWords.Length - 1 AndAlso asWords(nIndex + 1) <> ":" AndAlso _
            Not IsComment(asWords(nIndex + 1)) Then
            'Valid:
            Return True
        Else
            'Invalid:
            Return False
        End If
    End Function
    ''' <summary>
    ''' True if the line holds an apostrophe outside double quotes. Each quote flips the in-string
    ''' flag, so an escaped pair of quotes flips it twice and leaves it unchanged.
    ''' </summary>
    Private Shared Function CommentWithinLine(ByVal sLine As String) As Boolean
        Dim i As Integer, anc() As Char, bInsideDoubleQuotes As Boolean
        anc = sLine.ToCharArray
        For i = 0 To anc.Length - 1
            If anc(i) = """"c Then
                bInsideDoubleQuotes = Not bInsideDoubleQuotes
            ElseIf anc(i) = "'"c Then
                If Not bInsideDoubleQuotes Then
                    Return True
                End If
            End If
        Next i
        Return False
    End Function

    'Check for syntax errors: first, within SELECT-CASE, IF-THEN-ELSE, FOR-NEXT, WHILE, and DO-LOOP 
    'constructs, and then validate parenthesis and double quotes are balanced in each line:
    Private Shared Function ValidCode(ByVal anStatements() As enuVBStatements, _
                                      ByVal asLines() As String, ByVal anLineNumber() As Integer, _
                                      ByVal oInfo As CParseInfo) As Boolean
        ' AndAlso stops at the first failing check, so only that check reports, and bracket and
        ' quote balance are examined only after block pairing has passed.
        Return ValidateStructure(anStatements, anLineNumber, oInfo, 0) AndAlso _
            ValidParenthesis(asLines, anLineNumber, oInfo) AndAlso _
            ValidDoubleQuotes(asLines, anLineNumber, oInfo)
    End Function
    ''' <summary>
    ''' Checks that every block opener has a closer of the matching kind and that Case, Case Else,
    ''' Else and ElseIf appear only inside their own block. Each call tracks a single open block in
    ''' nPrevStatement. An opener met while a block is already open starts a nested call at that
    ''' same line, which returns True at its closer with nLineIndex, passed ByRef, left on that
    ''' closer so the caller continues after it.
    ''' </summary>
    Private Shared Function ValidateStructure(ByVal anStatements() As enuVBStatements, _
                                              ByVal anLineNumbers() As Integer, _
                                              ByVal oInfo As CParseInfo, _
                                              ByRef nLineIndex As Integer) As Boolean
        Dim bRecursive As Boolean = (nLineIndex = 0)
        ' enuUnknown means no block is open in this call; the opener test below compares with 0,
        ' the same value.
        Dim nPrevStatement As enuVBStatements = enuVBStatements.enuUnknown
        Dim nPrevStatementLineNumber As Integer = 0
        ' Shared by Select and If blocks: set by Case Else and by Else, it makes a later Case or
        ' ElseIf in the same block an error, and it is cleared when End Select or End If closes
        ' the block.
        Dim bCaseElseExists As Boolean = False

        'Check for overflow:
        If anStatements.Length = 0 Then Return True

        'Loop through each line:
        While nLineIndex < anStatements.Length
            Select Case anStatements(nLineIndex)
                ' Lines that neither open nor close a block need no pairing; a single-line If
                ' carries its whole body on its own line.
                Case enuVBStatements.enuUnknown : 'ignore it
                Case enuVBStatements.enuDeclaration : 'ignore it
                Case enuVBStatements.enuComment : ' ignore it
                Case enuVBStatements.enuEmptyLine : ' ignore it
                Case enuVBStatements.enuPragma : ' ignore it
                Case enuVBStatements.enuReturn : ' ignore it
                Case enuVBStatements.enuCallStatement : ' ignore it
                Case enuVBStatements.enuAssignment : ' ignore it
                Case enuVBStatements.enuIfThenSingleLine : ' ignore it
                Case enuVBStatements.enuExitDo : ' ignore it
                Case enuVBStatements.enuExitFor : ' ignore it
                Case enuVBStatements.enuExitWhile : ' ignore it
                Case enuVBStatements.enuExitSelect : ' ignore it

                    'Error for unsupported VBA statements in OmniScript/OmniLanguage:
                Case enuVBStatements.enuContinue
                    ' These statement kinds end validation at once, and whatever SetStatus returns
                    ' becomes the result.
                    Return SetStatus(oInfo, anLineNumbers(nLineIndex), _
                                     "'Continue' statement is not allowed in OmniLanguage/OmniScript.")
                Case enuVBStatements.enuGoto
                    Return SetStatus(oInfo, anLineNumbers(nLineIndex), _
                                     "'GoTo' statement is not allowed in OmniLanguage/OmniScript.")
                Case enuVBStatements.enuWith
                    Return SetStatus(oInfo, anLineNumbers(nLineIndex), _
                                     "'With' statement is not allowed in OmniLanguage/OmniScript.")
                Case enuVBStatements.enuSynchLock
                    Return SetStatus(oInfo, anLineNumbers(nLineIndex), _
                                     "'SynchLock' statement is not allowed in OmniLanguage/OmniScript.")
                Case enuVBStatements.enuUsing
                    Return SetStatus(oInfo, anLineNumbers(nLineIndex), _
                                     "'Using' statement is not allowed in OmniLanguage/OmniScript.")
                Case enuVBStatements.enuTry
                    Return SetStatus(oInfo, anLineNumbers(nLineIndex), _
                                     "'Try' statement is not allowed in OmniLanguage/OmniScript.")
                Case enuVBStatements.enuCatch
                    Return SetStatus(oInfo, anLineNumbers(nLineIndex), _
                                     "'Catch' statement is not allowed in OmniLanguage/OmniScript.")
                Case enuVBStatements.enuFinally
                    Return SetStatus(oInfo, anLineNumbers(nLineIndex), _
                                     "'Finally' statement is not allowed in OmniLanguage/OmniScript.")
                Case enuVBStatements.enuEndTry
                    Return SetStatus(oInfo, anLineNumbers(nLineIndex), _
                                     "'End Try' statement is not allowed in OmniLanguage/OmniScript.")
                Case enuVBStatements.enuOnError
                    Return SetStatus(oInfo, anLineNumbers(nLineIndex), _
                                     "'On Error' statement is not allowed in OmniLanguage/OmniScript.")
                Case enuVBStatements.enuResume
                    Return SetStatus(oInfo, anLineNumbers(nLineIndex), _
                                     "'Resume' statement is not allowed in OmniLanguage/OmniScript.")

                    'Handle statements that start a new block of code:
                Case enuVBStatements.enuIfThen, enuVBStatements.enuSelect, _
                        enuVBStatements.enuFor, enuVBStatements.enuForEach, enuVBStatements.enuWhile, _
                        enuVBStatements.enuDoWhile, enuVBStatements.enuDoUntil, enuVBStatements.enuDo
                    ' No block open in this call: record the opener and the source line to report
                    ' if it is never closed.
                    If nPrevStatement = 0 Then
                        nPrevStatement = anStatements(nLineIndex)
                        nPrevStatementLineNumber = anLineNumbers(nLineIndex)
                    Else
                        ' A block is already open: the nested call validates the inner block and
                        ' leaves nLineIndex on its closer, or fails.
                        If Not ValidateStructure(anStatements, anLineNumbers, oInfo, nLineIndex) Then
                            Return False
                        End If
                    End If

                    'Handle statements that end a block of code:
                Case enuVBStatements.enuCase
                    ' A Case is valid only while this call's open block is a Select. The open
                    ' block here is always the innermost one, so a Case inside an If that sits
                    ' inside a Select fails.
                    If nPrevStatement <> enuVBStatements.enuSelect Then
                        Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
                    End If
                    If bCaseElseExists Then
                        Return SetStatus(oInfo, anLineNumbers(nLineIndex), _
                                         "'Case' cannot follow 'Case Else' in the same 'Select' statement.")
                    End If
                Case enuVBStatements.enuCaseElse
                    If nPrevStatement <> enuVBStatements.enuSelect Then
                        Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
                    End If
                    bCaseElseExists = True
                Case enuVBStatements.enuSelectEndSelect
                    If nPrevStatement <> enuVBStatements.enuSelect Then
                        Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
                    End If
                    ' A nested call's work ends at its closer; the outer call forgets the block
                    ' and keeps scanning.
                    If bRecursive = False Then
                        Return True
                    Else
                        nPrevStatement = enuVBStatements.enuUnknown
                        bCaseElseExists = False
                    End If
                Case enuVBStatements.enuIfElse
                    If nPrevStatement <> enuVBStatements.enuIfThen Then
                        Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
                    End If
                    ' Reuses bCaseElseExists so that a later ElseIf in this If is rejected.
                    bCaseElseExists = True
                Case enuVBStatements.enuIfElseIf
                    If nPrevStatement <> enuVBStatements.enuIfThen Then
                        Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
                    End If
                    If bCaseElseExists Then
                        Return SetStatus(oInfo, anLineNumbers(nLineIndex), _
                                         "'ElseIf' cannot follow 'Else' in the same 'If' statement.")
                    End If
                Case enuVBStatements.enuEndIf
                    If nPrevStatement <> enuVBStatements.enuIfThen Then
                        Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
                    End If
                    If bRecursive = False Then
                        Return True
                    Else
                        nPrevStatement = enuVBStatements.enuUnknown
                        bCaseElseExists = False
                    End If
                ' 'Next' closes either For form.
                Case enuVBStatements.enuNext
                    If nPrevStatement <> enuVBStatements.enuFor AndAlso nPrevStatement <> enuVBStatements.enuForEach Then
                        Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
                    End If
                    If bRecursive = False Then
                        Return True
                    Else
                        nPrevStatement = enuVBStatements.enuUnknown
                    End If
                Case enuVBStatements.enuEndWhile
                    If nPrevStatement <> enuVBStatements.enuWhile Then
                        Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
                    End If
                    If bRecursive = False Then
                        Return True
                    Else
                        nPrevStatement = enuVBStatements.enuUnknown
                    End If
                ' A plain 'Loop' closes any Do form, while Loop While and Loop Until below close
                ' only a bare 'Do'.
                Case enuVBStatements.enuLoop
                    If nPrevStatement <> enuVBStatements.enuDoWhile AndAlso _
                        nPrevStatement <> enuVBStatements.enuDoUntil AndAlso _
                        nPrevStatement <> enuVBStatements.enuDo Then
                        Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
                    End If
                    If bRecursive = False Then
                        Return True
                    Else
                        nPrevStatement = enuVBStatements.enuUnknown
                    End If
                Case enuVBStatements.enuLoopWhile
                    If nPrevStatement <> enuVBStatements.enuDo Then
                        Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
                    End If
                    If bRecursive = False Then
                        Return True
                    Else
                        nPrevStatement = enuVBStatements.enuUnknown
                    End If
                Case enuVBStatements.enuLoopUntil
                    If nPrevStatement <> enuVBStatements.enuDo Then
                        Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
                    End If
                    If bRecursive = False Then
                        Return True
                    Else
                        nPrevStatement = enuVBStatements.enuUnknown
                    End If

                ' Every enuVBStatements value has its own Case above, so this is reached only for
                ' a value added to the enum without one; it reports but does not return.
                Case Else
                    SetStatus(oInfo, anLineNumbers(nLineIndex), "Invalid statement.")
            End Select

            nLineIndex += 1
        End While

        ' Input ended with a block still open; the error points at the opener's source line.
        If nPrevStatement <> enuVBStatements.enuUnknown Then
            'Error: statement has no matching end:
            Return SetStatus(oInfo, nPrevStatementLineNumber, MissingStatement(nPrevStatement))
        Else
            Return True 'no errors so far, return True
        End If
    End Function
    ''' <summary>
    ''' Counting is per merged line, so brackets cannot span lines except through a "_"
    ''' continuation. Brackets inside string literals are skipped, and counting stops at the first
    ''' apostrophe outside them. A count below zero fails at once, so
    ''' ")(" is rejected even though it balances.
    ''' </summary>
    Private Shared Function ValidParenthesis(ByVal asLines() As String, ByVal anLineNumber() As Integer, _
                                             ByVal oInfo As CParseInfo) As Boolean
        Dim i, nCount As Integer
        Dim bInsideQuotes As Boolean
        Dim acLine() As Char
        For i = 0 To asLines.Length - 1
            ' Lines without any round bracket are skipped; square brackets are not counted here.
            If asLines(i).Contains("(") Or asLines(i).Contains(")") Then
                nCount = 0
                bInsideQuotes = False
                acLine = asLines(i).Trim.ToCharArray
                For j As Integer = 0 To acLine.Length - 1
                    If acLine(j) = """"c Then bInsideQuotes = Not bInsideQuotes
                    If acLine(j) = "("c AndAlso Not bInsideQuotes Then nCount += 1
                    If acLine(j) = ")"c AndAlso Not bInsideQuotes Then nCount -= 1
                    If acLine(j) = "'" AndAlso Not bInsideQuotes Then Exit For
                    If nCount < 0 Then
                        'Error: not enough opening Parenthesis '(':
                        SetStatus(oInfo, anLineNumber(i), "Too many closing parenthesis ')'.")
                        Return False
                    End If
                Next j
                ' For example 'f(a, (b)' ends with a count of 1 and is reported as a missing ')'.
                If nCount <> 0 Then
                    'Error: not enough closing Parenthesis ')':
                    SetStatus(oInfo, anLineNumber(i), "Missing closing parenthesis ')'.")
                    Return False
                End If
            End If
        Next i
        Return True
    End Function
    ''' <summary>
    ''' Counts double quotes in each line up to the first apostrophe seen at an even count, which is
    ''' a comment start outside any literal. An odd total means an unclosed literal: 'x = "it's"'
    ''' passes because its apostrophe comes after one quote and is skipped, while 'x = "abc' fails.
    ''' Escaped quotes add two and keep the parity.
    ''' </summary>
    Private Shared Function ValidDoubleQuotes(ByVal asLines() As String, ByVal anLineNumber() As Integer, _
                                             ByVal oInfo As CParseInfo) As Boolean
        Dim i, nCount As Integer
        Dim acLine() As Char
        For i = 0 To asLines.Length - 1
            If asLines(i).Contains("""") Then
                nCount = 0
                acLine = asLines(i).Trim.ToCharArray
                For j As Integer = 0 To acLine.Length - 1
                    If acLine(j) = """"c Then nCount += 1
                    If acLine(j) = "'" AndAlso nCount Mod 2 = 0 Then Exit For
                Next j
                If nCount Mod 2 = 1 Then
                    'Error: double quote missing:
                    SetStatus(oInfo, anLineNumber(i), "Missing double quote.")
                    Return False
                End If
            End If
        Next i
        Return True
    End Function
    ''' <summary>
    ''' Message text for a block kind. Openers get a 'must end with' text, used when the input ends
    ''' with the block still open; closers and inner markers get a 'must be preceded by' text, used
    ''' when they appear without their opener.
    ''' </summary>
    Private Shared Function MissingStatement(ByVal nPrevStatement As enuVBStatements) As String
        Select Case nPrevStatement
            Case enuVBStatements.enuIfThen : Return "'If' must end with a matching 'End If'."
            Case enuVBStatements.enuSelect : Return "'Select Case' must end with a matching 'End Select'."
            Case enuVBStatements.enuFor : Return "'For' must end with a matching 'Next'."
            Case enuVBStatements.enuForEach : Return "'For Each' must end with a matching 'Next'."
            Case enuVBStatements.enuWhile : Return "'While' must end with a matching 'End While'."
            Case enuVBStatements.enuDoWhile : Return "'Do While' must end with a matching 'Loop'."
            Case enuVBStatements.enuDoUntil : Return "'Do Until' must end with a matching 'Loop'."
            Case enuVBStatements.enuDo : Return "'Do' must end with a matching 'Loop While' or 'Loop Until'."

            Case enuVBStatements.enuCase : Return "'Case' can only appear inside a 'Select Case' statement."
            Case enuVBStatements.enuCaseElse : Return "'Case Else' can only appear inside a 'Select Case' statement."
            Case enuVBStatements.enuSelectEndSelect : Return "'End Select' must be preceded by a matching 'Select Case'."
            Case enuVBStatements.enuIfElse : Return "'Else' must be preceded by a matching 'If' or 'ElseIf'."
            Case enuVBStatements.enuIfElseIf : Return "'ElseIf' must be preceded by a matching 'If' or 'ElseIf'."
            Case enuVBStatements.enuEndIf : Return "'End If' must be preceded by a matching 'If'."
            Case enuVBStatements.enuNext : Return "'Next' must be preceded by a matching 'For'."
            Case enuVBStatements.enuEndWhile : Return "'End While' must be preceded by a matching 'While'."
            Case enuVBStatements.enuLoop : Return "'Loop' must be preceded by a matching 'Do'."
            Case enuVBStatements.enuLoopWhile : Return "'Loop While' must be preceded by a matching 'Do'."
            Case enuVBStatements.enuLoopUntil : Return "'Loop Until' must be preceded by a matching 'Do'."

            ' Other kinds fall back to the enum's numeric value.
            Case Else : Return "Missing statement: " & CStr(CInt(nPrevStatement))
        End Select
    End Function

    '***********************************************************************************************
    'TokenizeLines(): builds command statements:
    '***********************************************************************************************
    Private Shared Function TokenizeLines(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, _
                                          ByVal anLineNumbers() As Integer, _
                                          ByRef nStartLine As Integer, ByVal nEndLine As Integer, _
                                          ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                          ByRef nParamIndex As Integer, _
                                          ByVal oInfo As CParseInfo) As CStatements
        ' Walks lines nStartLine to nEndLine and turns each into one statement. A block tokenizer
        ' receives i ByRef and leaves it on the block's closing line, so the i += 1 below resumes
        ' after the block, and the block's body lines are tokenized by the tokenizer's own nested
        ' call of this function. nStartLine returns the index where the walk stopped, and
        ' nParamIndex carries the #Param count to and from TokenizePragma; nested bodies are given
        ' a literal 0.
        Dim asWords() As String, sComment As String = ""
        Dim oRet As New CStatements
        Dim oStatement As CStatementBase = Nothing
        Dim i As Integer

        'Loop through each line:
        i = nStartLine
        ' The walk also stops at a Nothing entry or as soon as oInfo.oStatus.bOK is False, and
        ' every nested walk tests the same flag, so once an error is recorded no walk starts
        ' another line.
        While i <= nEndLine AndAlso asLines(i) IsNot Nothing AndAlso oInfo.oStatus.bOK
            'Get string array with words for current line:
            asWords = GetWords(asLines(i), sComment)

            oStatement = Nothing
            ' Block kinds get i ByRef and nEndLine so they can search forward for their closer;
            ' other kinds handle only the line at i.
            Select Case anStatements(i)
                Case enuVBStatements.enuDeclaration
                    oStatement = TokenizeVariableDeclaration(asLines, anStatements, anLineNumbers, asWords, _
                                                             i, colVars, oInfo)
                Case enuVBStatements.enuReturn
                    oStatement = TokenizeReturn(asLines, anStatements, anLineNumbers, asWords, i, colVars, oInfo)
                Case enuVBStatements.enuCallStatement
                    oStatement = TokenizeCallStatement(asLines, anStatements, anLineNumbers, asWords, i, colVars, oInfo)
                Case enuVBStatements.enuAssignment
                    oStatement = TokenizeAssignment(asLines, anStatements, anLineNumbers, asWords, i, colVars, oInfo)
                Case enuVBStatements.enuComment
                    ' Comment and empty lines become empty literals, so the comment text and the
                    ' line number still have a statement to sit on.
                    oStatement = New CStatementLiteral("")
                Case enuVBStatements.enuEmptyLine
                    oStatement = New CStatementLiteral("")
                Case enuVBStatements.enuUnknown
                    ' enuUnknown lines, which remain only after a classification error, are kept
                    ' as invalid-syntax statements.
                    oStatement = New CStatementInvalidSyntax(asLines(i))
                Case enuVBStatements.enuPragma
                    oStatement = TokenizePragma(asLines(i), asWords, anLineNumbers, i, colVars, oInfo, nParamIndex)
                Case enuVBStatements.enuIfThenSingleLine
                    oStatement = TokenizeIfSingleLine(asLines, anStatements, anLineNumbers, _
                                                      asWords, i, sComment, i, colVars, oInfo)
                Case enuVBStatements.enuIfThen
                    oStatement = TokenizeIfThenElse(asLines, anStatements, anLineNumbers, asWords, i, nEndLine, _
                                                    colVars, oInfo)
                Case enuVBStatements.enuIfElse
                    ' Block tokenizers pass TokenizeLines only the lines between their marker
                    ' lines, so an Else, ElseIf, End If, Next, Loop, End While, End Select or Case
                    ' line that reaches this dispatch is out of place and is kept as invalid
                    ' syntax.
                    oStatement = New CStatementInvalidSyntax(asLines(i))
                Case enuVBStatements.enuIfElseIf
                    oStatement = New CStatementInvalidSyntax(asLines(i))
                Case enuVBStatements.enuEndIf
                    oStatement = New CStatementInvalidSyntax(asLines(i))

                Case enuVBStatements.enuFor
                    oStatement = TokenizeFor(asLines, anStatements, anLineNumbers, asWords, i, nEndLine, colVars, oInfo)
                Case enuVBStatements.enuForEach
                    oStatement = TokenizeFor(asLines, anStatements, anLineNumbers, asWords, i, nEndLine, colVars, oInfo)
                Case enuVBStatements.enuExitFor
                    ' Exit statements become CStatementExit of the matching kind; which loop or
                    ' Select they leave is not worked out here.
                    oStatement = New CStatementExit(CStatementExit.enuExitType.enuExitFor)
                Case enuVBStatements.enuNext
                    oStatement = New CStatementInvalidSyntax(asLines(i))

                Case enuVBStatements.enuWhile
                    oStatement = TokenizeWhile(asLines, anStatements, anLineNumbers, asWords, i, nEndLine, colVars, oInfo)
                Case enuVBStatements.enuExitWhile
                    oStatement = New CStatementExit(CStatementExit.enuExitType.enuExitWhile)
                Case enuVBStatements.enuEndWhile
                    oStatement = New CStatementInvalidSyntax(asLines(i))

                Case enuVBStatements.enuDo
                    oStatement = TokenizeDo(asLines, anStatements, anLineNumbers, asWords, i, nEndLine, colVars, oInfo)
                Case enuVBStatements.enuDoWhile
                    oStatement = TokenizeDo(asLines, anStatements, anLineNumbers, asWords, i, nEndLine, colVars, oInfo)
                Case enuVBStatements.enuDoUntil
                    oStatement = TokenizeDo(asLines, anStatements, anLineNumbers, asWords, i, nEndLine, colVars, oInfo)
                Case enuVBStatements.enuExitDo
                    oStatement = New CStatementExit(CStatementExit.enuExitType.enuExitDo)
                Case enuVBStatements.enuLoop
                    oStatement = New CStatementInvalidSyntax(asLines(i))
                Case enuVBStatements.enuLoopWhile
                    oStatement = New CStatementInvalidSyntax(asLines(i))
                Case enuVBStatements.enuLoopUntil
                    oStatement = New CStatementInvalidSyntax(asLines(i))

                Case enuVBStatements.enuSelect
                    oStatement = TokenizeSelectCase(asLines, anStatements, anLineNumbers, asWords, i, nEndLine, colVars, oInfo)
                Case enuVBStatements.enuSelectEndSelect
                    oStatement = New CStatementInvalidSyntax(asLines(i))
                Case enuVBStatements.enuCase
                    oStatement = New CStatementInvalidSyntax(asLines(i))
                Case enuVBStatements.enuCaseElse
                    oStatement = New CStatementInvalidSyntax(asLines(i))
                Case enuVBStatements.enuExitSelect
                    oStatement = New CStatementExit(CStatementExit.enuExitType.enuExitSelect)

                Case Else
                    ' Kinds without a tokenizer, such as Continue or GoTo, are stopped by
                    ' ValidateStructure before this walk; if one arrives anyway, a placeholder
                    ' literal is built and an error is recorded.
                    oStatement = New CStatementLiteral("Not Handled: " & CInt(anStatements(i)))
                    SetStatus(oInfo, anLineNumbers(i), "Invalid parser limitation: case statement not handled: " & _
                             CInt(anStatements(i)))
            End Select

            'Set comment, line number and add statement to return statements:
            oStatement.Comment = sComment
            ' sComment was read from line i before the dispatch, so a block statement carries its
            ' opening line's comment, while i, moved by the block tokenizer, now points at the
            ' closing line, and that line's number is what reaches SetUnassignedLineNumbers.
            oStatement.SetUnassignedLineNumbers(anLineNumbers(i))
            oRet.Add(oStatement)

            i += 1
        End While
        ' Tells the caller where the walk stopped.
        nStartLine = i
        Return oRet
    End Function

    'Tokenize variable declarations:
    Private Shared Function TokenizeVariableDeclaration(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, _
                                                        ByVal anLineNumbers() As Integer, ByVal asWords() As String, _
                                                        ByVal nStartLine As Integer, _
                                                        ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                                        ByVal oInfo As CParseInfo) As CStatementBase
        ' Handles 'Dim' and 'Const' lines in two shapes, 'Dim a As T [= expr], b As T ...' and
        ' 'Dim a, b, c As T', and returns a CStatements holding one CStatementVariableDeclaration
        ' per name. Each name is added to colVars as soon as it is declared, so later names on the
        ' same line and all later lines see it, and a second declaration of the same name fails in
        ' ValidateVariable.
        Dim osVBVariableDeclarations As New CStatements
        Dim enAccess As CStatementVariableDeclaration.enuAccess = CStatementVariableDeclaration.enuAccess.enuDim
        Dim oType As System.Type
        Dim oExpr As CExprBase
        Dim sVarName, sExpr As String
        ' nCurWord is the first word of the group being read, starting after 'Dim' or 'Const';
        ' each pass of the Do loop reads one 'names As Type' group.
        Dim nCurWord As Integer = 1, nTypeIndex, nEndLine, i As Integer

        'Check for syntax validity -> at lease 2 words necessary:
        If asWords.Length < 2 Then
            SetStatus(oInfo, anLineNumbers(nStartLine), "Invalid syntax for variable declaration.")
            Return New CStatementInvalidSyntax(asLines(nStartLine))
        End If

        Select Case asWords(0)
            Case "Dim" : enAccess = CStatementVariableDeclaration.enuAccess.enuDim
            Case "Const" : enAccess = CStatementVariableDeclaration.enuAccess.enuConst
            Case Else
                SetStatus(oInfo, anLineNumbers(nStartLine), "Invalid syntax for variable declaration.")
                Return New CStatementInvalidSyntax(asLines(nStartLine))
        End Select

        'Loop through the declarations of the statement:
        'Current code word should be variable name:
        Do
            oType = Nothing

            'Loop until we found the 'As' keyword:
            For nTypeIndex = nCurWord To asWords.Length - 2
                ' The search stops one word before the end so a type word can follow 'As'. If no
                ' 'As' is found, the loop leaves nTypeIndex on the last word; 'Dim x As' therefore
                ' passes the 'As' test below and fails with 'Type expected.'
                If asWords(nTypeIndex) = "As" Then
                    'Translate non-fully qualified types to fully qualified type:
                    If asWords(nTypeIndex + 1) = "Integer" Then asWords(nTypeIndex + 1) = "Int32"
                    ' Keyword names are mapped to CLR type names, which is what Type.GetType looks
                    ' up: 'Long' becomes 'Int64'.
                    If asWords(nTypeIndex + 1) = "Long" Then asWords(nTypeIndex + 1) = "Int64"
                    If asWords(nTypeIndex + 1) = "Date" Then asWords(nTypeIndex + 1) = "DateTime"

                    'Get return type from string:
                    oType = System.Type.GetType(FixTypeCase(asWords(nTypeIndex + 1)), False, True)
                    ' The type is first tried as written, which serves fully qualified names, and
                    ' otherwise with 'System.' in front, so 'Double' resolves as System.Double.
                    ' GetType is called with ignoreCase True, so 'DateTime', which FixTypeCase
                    ' turns into 'Datetime', is still found.
                    If oType Is Nothing Then
                        'Try System namespace prefixed with the type name given:
                        oType = System.Type.GetType(FixTypeCase("System." & asWords(nTypeIndex + 1)), False, True)
                    End If

                    'Found 'As' variable type identifier:
                    Exit For
                End If
            Next nTypeIndex
            If asWords(nTypeIndex) <> "As" Then
                'Syntax error:
                SetStatus(oInfo, anLineNumbers(nStartLine), "'As' expected.")
                Return New CStatementInvalidSyntax(asLines(nStartLine))
            End If

            'Check for end of statement:
            If nTypeIndex + 1 >= asWords.Length Then
                'Syntax error:
                SetStatus(oInfo, anLineNumbers(nStartLine), "Type expected.")
                Return New CStatementInvalidSyntax(asLines(nStartLine))
            End If

            'Found type of return type index:
            'Variable name missing?
            If nTypeIndex = 1 Then
                ' Reached when 'As' directly follows 'Dim' or 'Const', as in 'Dim As Integer'.
                SetStatus(oInfo, anLineNumbers(nStartLine), "Variable name expected.")
                Return New CStatementInvalidSyntax(asLines(nStartLine))
            End If
            'Error: Type not defined:
            If oType Is Nothing Then
                ' The type was looked up before the name checks but is reported only after them,
                ' so a missing name is reported ahead of an unknown type.
                SetStatus(oInfo, anLineNumbers(nStartLine), "Type '" & asWords(nTypeIndex + 1) & "' is not defined.")
                Return New CStatementInvalidSyntax(asLines(nStartLine))
            End If
            ' Exactly one word between nCurWord and 'As' means a single name, which may carry an
            ' initializer.
            If nTypeIndex - nCurWord = 1 Then
                'Statement may look like: "DIM var1 AS Type [= value]":

                'Look for '=':
                If nTypeIndex + 3 < asWords.Length AndAlso asWords(nTypeIndex + 2) = "=" Then
                    'Scan for next ',':
                    For nEndLine = nTypeIndex + 4 To asWords.Length - 1
                        ' Scans for the ',' that ends the initializer, starting one word after the
                        ' first expression word; with no ',' nEndLine ends at asWords.Length. For
                        ' 'Dim a As Single = 1 + 2, b As Int32' the words are Dim, a, As, Single,
                        ' =, 1, +, 2, ',', b, As, Int32: nTypeIndex is 2, the scan finds ',' at 8,
                        ' the expression is words 5 to 7, '1 + 2', and the next group starts at
                        ' word 9.
                        If asWords(nEndLine) = "," Then
                            Exit For
                        End If
                    Next nEndLine

                    'Create new CStatementVariableDeclaration:
                    sVarName = FixVariableNames(asWords(nTypeIndex - 1))
                    ' FixVariableNames maps one-letter shorthand first, so 'Dim C As Single'
                    ' checks 'Close', which is reserved and rejected.
                    If Not ValidateVariable(sVarName, anLineNumbers(nStartLine), colVars, oInfo) Then
                        Return New CStatementInvalidSyntax(asLines(nStartLine))
                    End If
                    sExpr = String.Join(" ", asWords, nTypeIndex + 3, nEndLine - (nTypeIndex + 3))
                    ' The initializer is tokenized before the new name is added to colVars, so it
                    ' cannot refer to the variable it initializes as a variable.
                    oExpr = TokenizeExpression(sExpr, colVars, oInfo, anLineNumbers(nStartLine))
                    If oExpr Is Nothing Then
                        Return New CStatementInvalidSyntax(asLines(nStartLine))
                    End If
                    osVBVariableDeclarations.Add(New CStatementVariableDeclaration(sVarName, oType, enAccess, _
                                                                                  oExpr))
                    ' The second TypeDeclInfo argument is True for names declared with an
                    ' initializer and for #Param names, and False for plain declarations.
                    colVars.Add(sVarName, New TypeDeclInfo(sVarName, True, False, False, oType, Nothing))

                    'Set next word to parse after ',':
                    nCurWord = nEndLine + 1
                Else
                    'Statement may look like: "DIM var1 AS Type":
                    sVarName = FixVariableNames(asWords(nTypeIndex - 1))
                    If Not ValidateVariable(sVarName, anLineNumbers(nStartLine), colVars, oInfo) Then
                        Return New CStatementInvalidSyntax(asLines(nStartLine))
                    End If
                    osVBVariableDeclarations.Add(New CStatementVariableDeclaration(sVarName, oType, enAccess))
                    ' nCurWord jumps three words past 'As', over the type and the ',' that should
                    ' follow it: in 'Dim a As Single, b As Int32' the next group starts at 'b',
                    ' word 5.
                    colVars.Add(sVarName, New TypeDeclInfo(sVarName, False, False, False, oType, Nothing))

                    'Set next word to parse after type declaration ('Integer <next var>):
                    nCurWord = nTypeIndex + 3
                End If
            Else
                'Statement may look like: "DIM var1, var2, var3 AS Type":
                For i = nCurWord To nTypeIndex - 1 Step 2
                    ' Names must alternate with ',' up to 'As': for 'Dim a, b As Single', word 1
                    ' is followed by ',' and word 3 by 'As', giving a and b. A name followed by
                    ' anything else fails below.
                    If i + 1 = nTypeIndex OrElse asWords(i + 1) = "," Then
                        sVarName = FixVariableNames(asWords(i))
                        If Not ValidateVariable(sVarName, anLineNumbers(nStartLine), colVars, oInfo) Then
                            Return New CStatementInvalidSyntax(asLines(nStartLine))
                        End If

                        osVBVariableDeclarations.Add(New CStatementVariableDeclaration(sVarName, oType, enAccess))
                        colVars.Add(sVarName, New TypeDeclInfo(sVarName, False, False, False, oType, Nothing))
                    Else
                        ' 'Dim a(5) As Single' stops here with its own message.
                        If asWords(i + 1) = "(" Then
                            'Array declaration:
                            SetStatus(oInfo, anLineNumbers(nStartLine), "Array declarations are not supported.")
                            Return New CStatementInvalidSyntax(asLines(nStartLine))
                        Else
                            'Error: syntax error (first word is not "," or "As"):
                            SetStatus(oInfo, anLineNumbers(nStartLine), "Invalid syntax for variable declaration.")
                            Return New CStatementInvalidSyntax(asLines(nStartLine))
                        End If
                    End If
                Next i
                'Set next word to parse after type declaration ('Integer <next var>):
                nCurWord = nTypeIndex + 3
            End If

            'Check for end of statement:
            If asWords.Length - nCurWord = 0 AndAlso asWords(nCurWord - 1) = "," Then
                ' A trailing comma, as in 'Dim a As Single,', leaves no words after it and is
                ' reported.
                SetStatus(oInfo, anLineNumbers(nStartLine), "Variable declaration expected.")
                Return New CStatementInvalidSyntax(asLines(nStartLine))
            End If
        Loop While asWords.Length - nCurWord > 0

        ' All declarations of the line are returned as one CStatements, which TokenizeLines stores
        ' as a single statement.
        Return osVBVariableDeclarations
    End Function
    ''' <summary>
    ''' Checks run in order: not empty and a name without dots, not reserved, not already in
    ''' colVars. The length test comes first because IsName reads the first character without a
    ''' guard. Since colVars ignores case, 'total' clashes with an earlier 'Total'.
    ''' </summary>
    Private Shared Function ValidateVariable(ByVal sVariable As String, ByVal nLineNumber As Integer, _
                                             ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                             ByVal oInfo As CParseInfo) As Boolean
        If sVariable.Length = 0 OrElse Not IsName(sVariable, False) Then
            SetStatus(oInfo, nLineNumber, "Identifier expected.")
            Return False
        ElseIf IsReservedKeyword(oInfo, sVariable, oInfo.oReturnType) Then
            SetStatus(oInfo, nLineNumber, "Keyword '" & sVariable & _
                      "' is a reserved keyword, and is not valid as an identifier.")
            Return False
        ElseIf colVars.ContainsKey(sVariable) Then
            SetStatus(oInfo, nLineNumber, _
                      "Local variable '" & sVariable & "' is already declared in the current block.")
            Return False
        Else
            Return True
        End If
    End Function

    'Pragma's:
    Private Shared Function TokenizePragma(ByVal sLine As String, ByVal asWords() As String, _
                                           ByVal anLineNumbers() As Integer, ByVal nLineIndex As Integer, _
                                           ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                           ByVal oInfo As CParseInfo, ByRef nParamIndex As Integer) As CStatementBase
        ' Handles a '#' line whose directive DetermineVBStatements has already accepted;
        ' asWords(0) is '#' and asWords(1) names the directive. Most directives are passed through
        ' with their whole line; #Param declares a Single-typed name and records its defaults and
        ' an index, and #Description and #ShortName keep the text after the directive.
        Dim sDescription As String
        Dim sParamName As String
        Dim osDefaults() As String

        'Check for valid syntax:
        If asWords.Length < 2 Then
            SetStatus(oInfo, anLineNumbers(nLineIndex), "Invalid # directive!")
            Return New CStatementInvalidSyntax(sLine)
        End If

        'Detect pragams:
        Select Case asWords(1)
            ' 'Param' is not in this list; 'PARAM' from DetermineVBStatements matches the Case
            ' below because of Option Compare Text.
            Case "Indicator", "System", "Stop", "NamedFormula", "Float", "Boolean", "Filter", "ColorCharts", _
                    "TradePlans", "TechnicalFormula", "Measurement", "TorbeTo", "NamedFormulaTradeRanking", _
                    "NamedFormulaMarketState", "NamedFormulaTradeFiltering"
                Return New CStatementPragma(CStatementPragma.enuPragmaType.enuOther, sLine)

            Case "Param"
                'Get parameter name (enclosed in double quotes):
                If asWords.Length < 3 Then
                    SetStatus(oInfo, anLineNumbers(nLineIndex), "Parameter name expected.")
                    Return New CStatementInvalidSyntax(sLine)
                End If
                ' The name is the third word; GetWords keeps a quoted literal as one word, so
                ' '#Param "Length", 14' gives the words #, Param, "Length", ',' and 14.
                sParamName = asWords(2).Trim
                If sParamName.StartsWith(""""c) AndAlso sParamName.EndsWith(""""c) AndAlso sParamName.Length > 2 Then
                    ' Quotes are stripped only when something lies between them. An empty pair of
                    ' quotes, or a name quoted on one side only, fails below, while a name with no
                    ' quotes at all passes both tests and is used as written.
                    sParamName = sParamName.Substring(1, sParamName.Length - 2)
                ElseIf sParamName.StartsWith(""""c) OrElse sParamName.EndsWith(""""c) OrElse sParamName.Length < 1 Then
                    SetStatus(oInfo, anLineNumbers(nLineIndex), "Parameter name '" & sParamName & _
                              "' needs to be enclosed in double quotes!")
                    Return New CStatementInvalidSyntax(sLine)
                End If
                ' Gives a parameter-specific message ahead of the general duplicate check in
                ' ValidateVariable.
                If colVars.ContainsKey(sParamName) Then
                    SetStatus(oInfo, anLineNumbers(nLineIndex), "Parameter '" & sParamName & _
                              "' is already declared in the current block.")
                    Return New CStatementInvalidSyntax(sLine)
                End If
                If Not ValidateVariable(sParamName, anLineNumbers(nLineIndex), colVars, oInfo) Then
                    Return New CStatementInvalidSyntax(sLine)
                End If
                ' Parameters are always typed Single and enter colVars before their defaults are
                ' checked, so a default that names the parameter itself counts as a variable and
                ' is rejected.
                colVars.Add(sParamName, New TypeDeclInfo(sParamName, True, False, False, GetType(Single), Nothing))

                'Check if default value references another variable: if so, throw an error
                'Get array of all default values:
                ReDim osDefaults(asWords.Length - 4)
                ' Every word from index 3 on is kept as a default, commas included: for the
                ' example above the array is {',', '14'}. With only three words the ReDim gives an
                ' empty array and the copy moves nothing.
                Array.Copy(asWords, 3, osDefaults, 0, osDefaults.Length)
                For i As Integer = 0 To osDefaults.Length - 1
                    ' A default is rejected if it is a known variable, if it is a reserved keyword
                    ' other than True or False, or if it is neither a number nor a string literal
                    ' and yet contains a dot.
                    If IsVariable(osDefaults(i), colVars) OrElse _
                        Not (Not IsReservedKeyword(oInfo, osDefaults(i), Nothing) OrElse _
                             StrComp(osDefaults(i), "True", CompareMethod.Text) = 0 OrElse _
                             StrComp(osDefaults(i), "False", CompareMethod.Text) = 0) OrElse _
                        (Not IsNumber(osDefaults(i)) AndAlso Not IsStringLiteral(osDefaults(i)) AndAlso _
                         InStr(osDefaults(i), ".", CompareMethod.Text) > 0) Then
                        SetStatus(oInfo, anLineNumbers(nLineIndex), _
                                  "Parameters cannot reference other variables or parameters: '" & _
                                  osDefaults(i) & "'.")
                        Return New CStatementInvalidSyntax(sLine)
                    End If
                Next i
                ' The counter is ByRef through TokenizeLines, so within one walk the first #Param
                ' gets index 0, the next 1, and so on.
                nParamIndex += 1
                Return New CStatementPragma(sParamName, nParamIndex - 1, osDefaults)

            Case "Description"
                'Check for syntax errors:
                If asWords.Length > 3 Then
                    SetStatus(oInfo, anLineNumbers(nLineIndex), "#Description takes only one parameter.")
                    Return New CStatementInvalidSyntax(sLine)
                Else
                    sDescription = String.Join(" ", asWords, 2, asWords.Length - 2)
                    Return New CStatementPragma(CStatementPragma.enuPragmaType.enuDescription, sDescription)
                End If

                'Short name:
            Case "ShortName"
                'Check for syntax errors:
                If asWords.Length > 3 Then
                    SetStatus(oInfo, anLineNumbers(nLineIndex), "#ShortName takes only one parameter.")
                    Return New CStatementInvalidSyntax(sLine)
                Else
                    sDescription = String.Join(" ", asWords, 2, asWords.Length - 2)
                    Return New CStatementPragma(CStatementPragma.enuPragmaType.enuShortName, sDescription)
                End If

            ' With the two directive lists as they stand, every directive accepted by
            ' DetermineVBStatements has a Case above, so this is reached only if those lists
            ' diverge.
            Case Else
                'Error: invalid # directive:
                SetStatus(oInfo, anLineNumbers(nLineIndex), "Invalid # directive ('#" & asWords(1) & ").")
                Return New CStatementInvalidSyntax(sLine)
        End Select
    End Function

    'Tokenize return statement:
    Private Shared Function TokenizeReturn(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, _
                                           ByVal anLineNumbers() As Integer, ByVal asWords() As String, _
                                           ByRef nStartLine As Integer, _
                                           ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                           ByVal oInfo As CParseInfo) As CStatementBase
        ' The expression is all words after 'Return'. oInfo.oReturnType Nothing marks code that
        ' returns no value: a bare 'Return' then becomes a return of an empty literal and a value
        ' is an error; otherwise a value is required.
        Dim oExpr As CExprBase
        Dim sExpr As String

        'Get expression:
        sExpr = String.Join(" ", asWords, 1, asWords.Length - 1).Trim

        'Check for 'Return' without value, e.g., for Sub:
        If oInfo.oReturnType Is Nothing Then
            ' A return without a value still carries an empty literal, so CStatementReturn always
            ' receives an expression.
            If sExpr.Trim.Length = 0 Then
                'Create dummy expression:
                Return New CStatementReturn(New CExprLiteral(""))
            Else
                'Error 'Return' with value, but this method returns no value:
                SetStatus(oInfo, anLineNumbers(nStartLine), "'Return' statement cannot return a value.")
                Return New CStatementInvalidSyntax(asLines(nStartLine))
            End If
        Else
            If sExpr.Length = 0 Then
                'Error 'Return' without value, but this method does expect a return value:
                SetStatus(oInfo, anLineNumbers(nStartLine), "'Return' statement must return a value.")
                Return New CStatementInvalidSyntax(asLines(nStartLine))
            End If
        End If

        'Tokenize expression:
        oExpr = TokenizeExpression(sExpr, colVars, oInfo, anLineNumbers(nStartLine))
        If oExpr Is Nothing Then
            Return New CStatementInvalidSyntax(asLines(nStartLine))
        End If

        Return New CStatementReturn(oExpr)
    End Function

    'Tokenize call statement:
    Private Shared Function TokenizeCallStatement(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, _
                                                  ByVal anLineNumbers() As Integer, ByVal asWords() As String, _
                                                  ByRef nStartLine As Integer, _
                                                  ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                                  ByVal oInfo As CParseInfo) As CStatementBase
        ' An optional leading 'Call' is dropped and the rest must tokenize to a single function
        ' call. 'Call Plot(x)' passes, and so does a bare 'Refresh' that is neither a variable nor
        ' a constant, as a call without arguments, while 'x + 1' fails with 'Expression is not a
        ' method.'
        Dim oExpr As CExprBase
        Dim sCode As String
        Dim nIndex As Integer

        'Check for 'Call' command, and remove from code if found:
        If asWords(0) = "Call" Then nIndex = 1 Else nIndex = 0
        sCode = String.Join(" ", asWords, nIndex, asWords.Length - nIndex)

        'Check for empty line:
        If sCode.Length = 0 Then
            'Error expected expression:
            SetStatus(oInfo, anLineNumbers(nStartLine), "Expression expected.")
            ' Reached for a line that holds only 'Call'.
            Return New CStatementInvalidSyntax(asLines(nStartLine))
        End If

        'Tokenize expression:
        oExpr = TokenizeExpression(sCode, colVars, oInfo, anLineNumbers(nStartLine))
        If oExpr Is Nothing Then
            Return New CStatementInvalidSyntax(asLines(nStartLine))
        ElseIf Not TypeOf oExpr Is CExprFunctionCall Then
            'Error: call statement must be a function call:
            SetStatus(oInfo, anLineNumbers(nStartLine), "Expression is not a method.")
            Return New CStatementInvalidSyntax(asLines(nStartLine))
        Else
            Return New CStatementCall(CType(oExpr, CExprFunctionCall))
        End If
    End Function

    'Tokenize variable assignment:
    Private Shared Function TokenizeAssignment(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, _
                                               ByVal anLineNumbers() As Integer, ByVal asWords() As String, _
                                               ByRef nStartLine As Integer, _
                                               ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                               ByVal oInfo As CParseInfo) As CStatementBase
        ' Splits the words at the assignment word found by IsAssignment, tokenizes both sides, and
        ' rewrites a compound form into a plain one. 'x += 2', whose '+ =' GetWords has joined
        ' into '+=', becomes x = x + 2, with a Clone of the left side as the first operand of the
        ' new operator.
        Dim oLeftExpr, oRightExpr As CExprBase
        Dim sLeft, sRight As String
        Dim nAssignment As Integer

        'Find assignment '=':
        IsAssignment(asWords, nAssignment)

        'Tokenize left and right part of '=' expression:
        sLeft = String.Join(" ", asWords, 0, nAssignment)
        sRight = String.Join(" ", asWords, nAssignment + 1, asWords.Length - nAssignment - 1)

        'Tokenize expression:
        oLeftExpr = TokenizeExpression(sLeft, colVars, oInfo, anLineNumbers(nStartLine))
        If oLeftExpr Is Nothing Then
            SetStatus(oInfo, anLineNumbers(nStartLine), "Syntax error. No expression found to assign to.")
            Return New CStatementInvalidSyntax(asLines(nStartLine))
        ElseIf UsesBaroffset(oLeftExpr) Then
            ' A bar offset such as 'Close[1] = 2' cannot be the target of an assignment.
            SetStatus(oInfo, anLineNumbers(nStartLine), _
                      "Syntax error. Left hand side of an assignment cannot use the bar-offset operator.")
            Return New CStatementInvalidSyntax(asLines(nStartLine))
        End If
        oRightExpr = TokenizeExpression(sRight, colVars, oInfo, anLineNumbers(nStartLine))
        If oRightExpr Is Nothing Then
            SetStatus(oInfo, anLineNumbers(nStartLine), "Expression expected. No assignment expression found.")
            Return New CStatementInvalidSyntax(asLines(nStartLine))
        End If

        'Check for keywords:
        Select Case asWords(nAssignment)
            Case "="
                'Do nothing! Normal assignment.

            Case "+="
                oRightExpr = New CExprOperator(oLeftExpr.Clone, CExprOperator.enuOperator.enuAdd, oRightExpr)

            Case "-="
                oRightExpr = New CExprOperator(oLeftExpr.Clone, CExprOperator.enuOperator.enuSubstract, oRightExpr)

            Case "*="
                oRightExpr = New CExprOperator(oLeftExpr.Clone, CExprOperator.enuOperator.enuMultiply, oRightExpr)

            Case "/="
                oRightExpr = New CExprOperator(oLeftExpr.Clone, CExprOperator.enuOperator.enuDivide, oRightExpr)

            Case "\="
                oRightExpr = New CExprOperator(oLeftExpr.Clone, CExprOperator.enuOperator.enuIntDivide, oRightExpr)

            Case "^="
                oRightExpr = New CExprOperator(oLeftExpr.Clone, CExprOperator.enuOperator.enuPowerOf, oRightExpr)

            Case "<<="
                oRightExpr = New CExprOperator(oLeftExpr.Clone, CExprOperator.enuOperator.enuBitwiseShiftLeft, oRightExpr)

            Case ">>="
                oRightExpr = New CExprOperator(oLeftExpr.Clone, CExprOperator.enuOperator.enuBitwiseShiftRight, oRightExpr)

            Case Else
                ' IsAssignment accepts any word ending in '=', so words such as '<=', '>=' or '&='
                ' arrive here and are reported.
                SetStatus(oInfo, anLineNumbers(nStartLine), _
                          "Syntax error. '" & asWords(nAssignment) & "' is an improper assignment.")
                Return New CStatementInvalidSyntax(asLines(nStartLine))
        End Select

        'Return statement:
        Return New CStatementAssignment(oLeftExpr, oRightExpr)
    End Function

    'Tokenize single line If statement:
    Private Shared Function TokenizeIfSingleLine(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, _
                                                 ByVal anLineNumbers() As Integer, ByVal asWords() As String, _
                                                 ByVal nLineIndex As Integer, ByVal sComment As String, _
                                                 ByRef nStartLine As Integer, _
                                                 ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                                 ByVal oInfo As CParseInfo) As CStatementBase
        ' GetIfExpressions tokenizes the Then part and the optional Else part as complete nested
        ' code blocks, and then the condition. The result is an If with one condition and one Then
        ' branch, whose End If line number is the If line itself; nStartLine is not moved, since
        ' the whole statement sits on one line.
        Dim oCondExpr As CExprBase = Nothing
        Dim oThenStatement As CStatementBase = Nothing, oElseStatement As CStatementBase = Nothing
        Dim osIf As CStatementIf

        'Get If-Expressions:
        If Not GetIfExpressions(asWords, anLineNumbers(nLineIndex), sComment, True, _
                                oCondExpr, oThenStatement, oElseStatement, colVars, oInfo) Then
            Return New CStatementInvalidSyntax(asLines(nStartLine))
        End If

        'Create 'if' command statement object and add all command groups as "then" commands:
        osIf = New CStatementIf(New CExprBase() {oCondExpr}, New CStatementBase() {oThenStatement}, _
                                   oElseStatement)
        osIf.SetUnassignedLineNumbers(anLineNumbers(nLineIndex))
        osIf.EndIfLineNumber = anLineNumbers(nLineIndex)
        Return osIf
    End Function
    ''' <summary>
    ''' Builds an If block from its opening line to the matching End If. nIfCounter counts nested
    ''' block Ifs, so only markers at depth 1 are acted on; nCurledBrackets holds the index of the
    ''' latest depth-1 marker line, and each segment between two markers is tokenized by a nested
    ''' TokenizeLines call. Single-line Ifs have their own kind and do not change the counter. On
    ''' return nStartLine points at the End If line.
    ''' </summary>
    Private Shared Function TokenizeIfThenElse(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, _
                                               ByVal anLineNumbers() As Integer, ByVal asWords() As String, _
                                               ByRef nStartLine As Integer, ByVal nEndLine As Integer, _
                                               ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                               ByVal oInfo As CParseInfo) As CStatementBase
        Dim oCondExpr() As CExprBase = Nothing
        Dim oThenStatements() As CStatementBase = Nothing
        Dim oElseStatement As CStatementBase = Nothing
        Dim osStatementIf As CStatementIf
        Dim sComment As String = ""
        Dim nEndIfLine As Integer = -1, nCurledBrackets As Integer = -1
        Dim nIfCounter As Integer = 0, nCmdGroup As Integer = 0, i As Integer
        Dim bElseExists As Boolean

        'Loop through lines until matching end if found:
        For i = nStartLine To nEndLine
            Select Case anStatements(i)
                Case enuVBStatements.enuIfThen
                    nIfCounter += 1
                    If nIfCounter = 1 Then
                        'Get condition expression:
                        nCurledBrackets = i
                        ' Both arrays start with one slot, for the If condition and its Then
                        ' group.
                        ReDim oCondExpr(nCmdGroup), oThenStatements(nCmdGroup)
                        ' asWords are the opening line's words, passed in by the caller. Block
                        ' mode fills only the condition, so Nothing is given for the two statement
                        ' outputs.
                        If Not GetIfExpressions(asWords, anLineNumbers(i), sComment, False, oCondExpr(nCmdGroup), _
                                                Nothing, Nothing, colVars, oInfo) Then
                            Return New CStatementInvalidSyntax(asLines(i))
                        End If
                    End If

                Case enuVBStatements.enuIfElseIf
                    If nIfCounter = 1 Then
                        'Check for syntax errors:
                        If nCurledBrackets < 0 Then
                            SetStatus(oInfo, anLineNumbers(i), _
                                      "'ElseIf' must be preceded by a matching 'If' or 'ElseIf'.")
                            Return New CStatementInvalidSyntax(asLines(i))
                        End If

                        'Tokenize previous "ThenElse" group:
                        oThenStatements(nCmdGroup) = TokenizeLines(asLines, anStatements, anLineNumbers, _
                                                                   nCurledBrackets + 1, i - 1, colVars, 0, oInfo)
                        ' The ElseIf opens the next group; both arrays grow by one slot for it.
                        nCmdGroup += 1

                        'Redim the functions called array:
                        nCurledBrackets = i
                        ReDim Preserve oCondExpr(nCmdGroup), oThenStatements(nCmdGroup)
                        ' Unlike the opening line, the ElseIf line's words have to be read here.
                        asWords = GetWords(asLines(i), sComment)
                        If Not GetIfExpressions(asWords, anLineNumbers(i), _
                                                    sComment, False, oCondExpr(nCmdGroup), Nothing, _
                                                    Nothing, colVars, oInfo) Then
                            Return New CStatementInvalidSyntax(asLines(i))
                        End If
                    End If

                Case enuVBStatements.enuIfElse
                    If nIfCounter = 1 Then
                        'Check for syntax errors:
                        If nCurledBrackets < 0 Then
                            SetStatus(oInfo, anLineNumbers(i), "'Else' must be preceded by a matching 'If' or 'ElseIf'.")
                            Return New CStatementInvalidSyntax(asLines(i))
                        End If

                        'Tokenize previous "ThenElse" group:
                        oThenStatements(nCmdGroup) = TokenizeLines(asLines, anStatements, anLineNumbers, _
                                                                   nCurledBrackets + 1, i - 1, colVars, 0, oInfo)
                        ' The Then group that ends at the Else gets the Else line's number for any
                        ' statement without one.
                        oThenStatements(nCmdGroup).SetUnassignedLineNumbers(anLineNumbers(i))

                        nCurledBrackets = i
                        ' From here on, the segment after the marker belongs to the Else branch.
                        bElseExists = True
                    End If

                Case enuVBStatements.enuEndIf
                    nIfCounter -= 1
                    If nIfCounter = 0 Then
                        'Check for syntax errors:
                        If nCurledBrackets < 0 Then
                            SetStatus(oInfo, anLineNumbers(i), _
                                      "'End If' must be preceded by a matching 'If' or 'ElseIf'.")
                            Return New CStatementInvalidSyntax(asLines(i))
                        End If

                        'Tokenize last "ThenElse" group:
                        If bElseExists Then
                            oElseStatement = TokenizeLines(asLines, anStatements, anLineNumbers, _
                                                           nCurledBrackets + 1, i - 1, colVars, 0, oInfo)
                            ' Each final group gets the number of the marker line that started it.
                            oElseStatement.SetUnassignedLineNumbers(anLineNumbers(nCurledBrackets))
                        Else
                            ' Without an Else, the last segment is the Then group of the final If
                            ' or ElseIf condition.
                            oThenStatements(nCmdGroup) = TokenizeLines(asLines, anStatements, anLineNumbers, _
                                                                       nCurledBrackets + 1, i - 1, colVars, 0, oInfo)
                            oThenStatements(nCmdGroup).SetUnassignedLineNumbers(anLineNumbers(nCurledBrackets))
                        End If

                        nEndIfLine = i
                        Exit For
                    End If
            End Select
        Next i

        'Invalid if: if statement not closed with enuEndIf:
        If nIfCounter > 0 Then
            SetStatus(oInfo, anLineNumbers(i), "Missing 'End If'.")
            Return New CStatementInvalidSyntax(asLines(i))
        End If

        'Return generated statements so far:
        nStartLine = i
        ' nStartLine, the caller's loop index, now holds the End If line, so TokenizeLines resumes
        ' after it.
        osStatementIf = New CStatementIf(oCondExpr, oThenStatements, oElseStatement)
        osStatementIf.EndIfLineNumber = anLineNumbers(nEndIfLine)
        Return osStatementIf
    End Function

    'Get If-Expressions:
    Private Shared Function GetIfExpressions(ByVal asWords() As String, ByVal nLineNumber As Integer, _
                                             ByVal sComment As String, ByVal bSingleLine As Boolean, _
                                             ByRef oIfExpr As CExprBase, ByRef oThenStatement As CStatementBase, _
                                             ByRef oElseStatement As CStatementBase, _
                                             ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                             ByVal oInfo As CParseInfo) As Boolean
        ' Finds the first 'Then' from word 1 on and the first 'Else' after it, then extracts the
        ' condition text, and in single-line mode also the Then and Else parts. Those parts go
        ' through the private Tokenize as complete nested code blocks numbered with the If's line,
        ' and the condition is tokenized last.
        Dim i, nThen As Integer, nElse As Integer
        Dim sStatementIf, sStatementThen, sStatementElse As String

        'Get index of 'Then' and 'Else' inside single line If:
        nThen = -1
        nElse = -1
        oThenStatement = Nothing
        oElseStatement = Nothing
        For i = 1 To asWords.Length - 1
            If asWords(i) = "Then" AndAlso nThen <= -1 Then
                nThen = i
            End If
            If asWords(i) = "Else" AndAlso nElse <= -1 AndAlso nThen >= 1 Then
                nElse = i
            End If
        Next i

        If bSingleLine Then
            'Error in code: 'Then' missing: 
            If nThen < 0 Then
                SetStatus(oInfo, nLineNumber, "Missing 'Then'.")
                Return False
            End If

            'Get 3 strings for condition part, then-part, else-part (if it exists) of if statement:
            sStatementIf = String.Join(" ", asWords, 1, nThen - 1)
            'Check for "Then-Else" parts:
            If nElse >= 0 Then
                ' The Then part is the words strictly between 'Then' and 'Else'.
                sStatementThen = String.Join(" ", asWords, nThen + 1, nElse - nThen - 1)
                oThenStatement = Tokenize(sStatementThen, nLineNumber, colVars, oInfo)
                If Not oInfo.oStatus.bOK Then Return False
                sStatementElse = String.Join(" ", asWords, nElse + 1, asWords.Length - nElse - 1)
                ' If the Else part fails, bOK is still False when the condition is tokenized
                ' below; TokenizeExpression then returns Nothing and this function returns False.
                oElseStatement = Tokenize(sStatementElse, nLineNumber, colVars, oInfo)
            Else
                'No "else" part:
                sStatementThen = String.Join(" ", asWords, nThen + 1, asWords.Length - nThen - 1)
                ' Likewise, a failed Then part leaves bOK False, so the condition below yields
                ' Nothing and the function returns False.
                oThenStatement = Tokenize(sStatementThen, nLineNumber, colVars, oInfo)
            End If
        Else
            If nThen >= 0 Then
                If nThen < asWords.Length - 1 Then
                    ' A block If or ElseIf must end its line with 'Then'; 'ElseIf a Then x = 1' is
                    ' reported here.
                    SetStatus(oInfo, nLineNumber, "Syntax error: found words after 'Then' keyword.")
                    Return False
                Else
                    ' 'Else If' written as two words skips two leading words and 'ElseIf' one, so
                    ' both 'ElseIf b Then' and 'Else If b Then' yield the condition 'b'.
                    If asWords.Length >= 2 AndAlso asWords(0) = "Else" AndAlso asWords(1) = "If" Then
                        sStatementIf = String.Join(" ", asWords, 2, nThen - 2)
                    Else
                        sStatementIf = String.Join(" ", asWords, 1, nThen - 1)
                    End If
                End If
            Else
                ' Without 'Then' the condition runs to the end of the line, so a block If or
                ' ElseIf may omit it.
                If asWords.Length >= 2 AndAlso asWords(0) = "Else" AndAlso asWords(1) = "If" Then
                    sStatementIf = String.Join(" ", asWords, 2, asWords.Length - 2)
                Else
                    sStatementIf = String.Join(" ", asWords, 1, asWords.Length - 1)
                End If
            End If
        End If

        If oThenStatement IsNot Nothing Then
            ' Statements of the nested parts take the If line's number.
            oThenStatement.SetUnassignedLineNumbers(nLineNumber)
        End If
        If oElseStatement IsNot Nothing Then
            oElseStatement.SetUnassignedLineNumbers(nLineNumber)
        End If

        'Tokenize if condition:
        oIfExpr = TokenizeExpression(sStatementIf, colVars, oInfo, nLineNumber)
        If oIfExpr Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    'Tokenize SELECT CASE Statement:
    Private Shared Function TokenizeSelectCase(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, _
                                               ByVal anLineNumbers() As Integer, ByVal asWords() As String, _
                                               ByRef nStartLine As Integer, ByVal nEndLine As Integer, _
                                               ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                               ByVal oInfo As CParseInfo) As CStatementBase
        ' Builds a Select block from its opening line to the matching End Select. nSelectCounter
        ' counts nested Selects, so only depth-1 Case lines are acted on; nCaseLineNumber holds
        ' the index of the latest depth-1 Case or Case Else line, and each body is tokenized when
        ' the next Case, Case Else or End Select is reached. Lines between the Select line and the
        ' first Case are never tokenized.
        Dim oSelectVar As CExprBase = Nothing, oExprs() As CExprBase = New CExprBase() {}, _
            oStatements() As CStatementBase = New CStatementBase() {}, oCaseElseStatement As CStatementBase = Nothing
        Dim osVBSelectCase As CStatementSelectCase
        Dim oExpr As CExprFunctionCall
        Dim sComment As String = ""
        Dim sCaseExpr As String
        Dim nCaseLineNumber As Integer = -1, nSelectCounter As Integer = 0, nCmdGroup As Integer = 0, i As Integer
        Dim bCaseElse As Boolean

        'Loop through lines until matching End Select:
        For i = nStartLine To nEndLine
            Select Case anStatements(i)
                Case enuVBStatements.enuSelect
                    nSelectCounter += 1
                    If nSelectCounter = 1 Then
                        'Get select condition expression:
                        If asWords.Length >= 2 AndAlso asWords(1) = "Case" Then
                            ' Both 'Select Case x' and 'Select x' are accepted; asWords are the
                            ' opening line's words.
                            sCaseExpr = String.Join(" ", asWords, 2, asWords.Length - 2).Trim
                        Else
                            sCaseExpr = String.Join(" ", asWords, 1, asWords.Length - 1).Trim
                        End If
                        If sCaseExpr.Length = 0 Then
                            SetStatus(oInfo, anLineNumbers(nStartLine), "Expression expected.")
                            Return New CStatementInvalidSyntax(asLines(nStartLine))
                        End If
                        oSelectVar = TokenizeExpression(sCaseExpr, colVars, oInfo, anLineNumbers(i))
                        If oSelectVar Is Nothing Then
                            SetStatus(oInfo, anLineNumbers(i), "Expression expected.")
                            Return New CStatementInvalidSyntax(asLines(i))
                        End If
                    End If

                Case enuVBStatements.enuCase
                    If nSelectCounter = 1 Then
                        'Tokenizes lines between two Case statements:
                        If nCaseLineNumber >= 0 Then
                            oStatements(nCmdGroup) = TokenizeLines(asLines, anStatements, anLineNumbers, _
                                nCaseLineNumber + 1, i - 1, colVars, 0, oInfo)
                            ' The group index advances only after the previous body is stored, so
                            ' oExprs(k) and oStatements(k) always belong to the same Case.
                            nCmdGroup += 1
                        End If

                        'Redim the functions called array:
                        nCaseLineNumber = i
                        ' One more slot for this Case's expression and its body.
                        ReDim Preserve oExprs(nCmdGroup), oStatements(nCmdGroup)
                        asWords = GetWords(asLines(i), sComment)
                        sCaseExpr = String.Join(" ", asWords, 1, asWords.Length - 1).Trim

                        If sCaseExpr.Length = 0 Then
                            SetStatus(oInfo, anLineNumbers(i), "Expression expected.")
                            Return New CStatementInvalidSyntax(asLines(i))
                        End If
                        ' Wrapping the Case text as the arguments of a placeholder call lets a
                        ' list parse through the normal ',' handling: 'Case 1, 3 To 5' becomes a
                        ' call with two arguments, the literal 1 and a To operator over 3 and 5.
                        oExpr = CType(TokenizeExpression("func ( " & sCaseExpr & " )", colVars, oInfo, anLineNumbers(i)), CExprFunctionCall)
                        'Error in parsing expression?
                        If oExpr Is Nothing Then
                            SetStatus(oInfo, anLineNumbers(i), "Expression expected.")
                            Return New CStatementInvalidSyntax(asLines(i))
                        End If
                        ' The placeholder name is cleared; only the argument list is kept as the
                        ' Case's expression.
                        oExpr.FunctionName = ""
                        oExprs(nCmdGroup) = oExpr
                    End If

                Case enuVBStatements.enuCaseElse
                    If nSelectCounter = 1 Then
                        If nCaseLineNumber >= 0 Then
                            ' Case Else closes the previous group. nCmdGroup is not advanced, so
                            ' the Case Else body goes to oCaseElseStatement at End Select rather
                            ' than into oStatements.
                            oStatements(nCmdGroup) = TokenizeLines(asLines, anStatements, anLineNumbers, _
                                nCaseLineNumber + 1, i - 1, colVars, 0, oInfo)
                        End If
                        nCaseLineNumber = i
                        bCaseElse = True
                    End If

                Case enuVBStatements.enuSelectEndSelect
                    nSelectCounter -= 1
                    If nSelectCounter = 0 Then
                        ' With no Case at all the arrays stay empty and no body is tokenized.
                        If nCaseLineNumber >= 0 Then
                            If bCaseElse Then
                                oCaseElseStatement = TokenizeLines(asLines, anStatements, anLineNumbers, _
                                                                   nCaseLineNumber + 1, i - 1, colVars, _
                                                                   0%, oInfo)
                            Else
                                oStatements(nCmdGroup) = TokenizeLines(asLines, anStatements, anLineNumbers, _
                                                                       nCaseLineNumber + 1, i - 1, colVars, _
                                                                       0%, oInfo)
                            End If
                        End If
                        nCaseLineNumber = i
                        Exit For
                    End If
            End Select
        Next i

        'Invalid code: still open select case block, missing 'End Select':
        If nSelectCounter > 0 Then
            SetStatus(oInfo, anLineNumbers(i), "Missing 'End Select'.")
            Return New CStatementInvalidSyntax(asLines(i))
        End If

        'Return tokenized select case statement:
        nStartLine = i
        osVBSelectCase = New CStatementSelectCase(oSelectVar, oExprs, oStatements, oCaseElseStatement)
        ' The recorded line is the End Select line, which is where i stopped.
        osVBSelectCase.SourceLineNumber = anLineNumbers(i)
        Return osVBSelectCase
    End Function

    'Tokenize FOR-NEXT statements:
    Private Shared Function TokenizeFor(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, _
                                        ByVal anLineNumbers() As Integer, ByVal asWords() As String, _
                                        ByRef nStartLine As Integer, ByVal nEndLine As Integer, _
                                        ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                        ByVal oInfo As CParseInfo) As CStatementBase
        ' Handles For and For Each blocks up to the matching Next. nLoopCounter counts nested For
        ' forms, so only the outermost header is parsed; nCommentIndex holds that header's index,
        ' and the body between it and the matching Next is tokenized by a nested TokenizeLines
        ' call. On return nStartLine points at the Next line.
        Dim oVariable As CExprVariableReference = Nothing, oType As System.Type = Nothing
        Dim oStartCount As CExprBase = Nothing, oEndCount As CExprBase = Nothing, oStepCount As CExprBase = Nothing
        Dim oGroupExpr As CExprBase = Nothing
        Dim oCmdGroup As CStatements = Nothing
        Dim oRet As CStatementForLoop
        Dim nForLineNumber As Integer = -1
        Dim nLoopCounter As Integer = 0, i As Integer
        Dim nCommentIndex As Integer

        'Loop through lines until matching Next found:
        For i = nStartLine To nEndLine
            Select Case anStatements(i)
                Case enuVBStatements.enuFor
                    nLoopCounter += 1
                    If nLoopCounter = 1 Then
                        nCommentIndex = i
                        'Get index of '=' and 'To' inside the initial statement line "For x = 0 To i":
                        If Not GetForExpression(asWords, anLineNumbers(i), colVars, oInfo, oVariable, oType, _
                                                oStartCount, oEndCount, oStepCount) Then
                            Return New CStatementInvalidSyntax(asLines(i))
                        End If
                    End If

                Case enuVBStatements.enuForEach
                    nLoopCounter += 1
                    If nLoopCounter = 1 Then
                        'Get variable and group expression inside the initial statement line "For Each x In y":
                        nCommentIndex = i
                        If Not GetForEachExpression(asWords, anLineNumbers(i), colVars, oInfo, oVariable, _
                                                    oType, oGroupExpr) Then
                            Return New CStatementInvalidSyntax(asLines(i))
                        End If
                    End If

                Case enuVBStatements.enuNext
                    nLoopCounter -= 1
                    If nLoopCounter = 0 Then
                        'Conditonally process commands inside for loop:
                        If nCommentIndex < 0 Then
                            SetStatus(oInfo, anLineNumbers(i), "'Next' must be preceded by a matching 'For'.")
                            Return New CStatementInvalidSyntax(asLines(i))
                        End If

                        'Tokenize commands within for-statement withtin a command group:
                        oCmdGroup = TokenizeLines(asLines, anStatements, anLineNumbers, _
                                                  nCommentIndex + 1, i - 1, colVars, 0, oInfo)

                        'Exit loop when 'Next' is found:
                        nForLineNumber = anLineNumbers(i)
                        Exit For
                    End If
            End Select
        Next i

        'Invalid code: still open for block, missing 'Next':
        If nLoopCounter > 0 Then
            SetStatus(oInfo, anLineNumbers(i), "Missing 'Next'.")
            Return New CStatementInvalidSyntax(asLines(i))
        End If

        'Variable declarations within the For statement are not supported:
        If oType IsNot Nothing Then
            ' A loop variable typed with 'As' is parsed and then rejected here; oType is set only
            ' when Type.GetType resolved the named type.
            SetStatus(oInfo, anLineNumbers(i), "Variable declaration within a 'For' statement is not supported.")
            Return New CStatementInvalidSyntax(asLines(i))
        End If

        ' anStatements(nStartLine) is read before nStartLine moves to the Next line, while it
        ' still indexes the header.
        If anStatements(nStartLine) = enuVBStatements.enuFor Then
            'Handle a For loop:
            nStartLine = i
            oRet = New CStatementForLoop(oVariable, oType, oStartCount, oEndCount, oStepCount, oCmdGroup, _
                                         False)
        ElseIf anStatements(nStartLine) = enuVBStatements.enuForEach Then
            'Handle a For Each loop:
            nStartLine = i
            oRet = New CStatementForLoop(oVariable, oType, oGroupExpr, oCmdGroup)
        Else
            'Should never happen:
            nStartLine = i
            Throw New Exception("Tokenize failed to tokenize For Loop properly!")
        End If
        ' NextLineNumber holds the Next line's source number; parts without a number get the
        ' header's number.
        oRet.NextLineNumber = nForLineNumber
        oRet.SetUnassignedLineNumbers(anLineNumbers(nCommentIndex))
        Return oRet
    End Function
    ''' <summary>
    ''' Parses 'For x [As T] = start To end [Step step]' from its words. The counter name goes as
    ''' written into a CExprVariableReference, without a colVars lookup. For 'For i = 1 To n * 2
    ''' Step 2' the words are For, i, =, 1, To, n, *, 2, Step, 2, so '=' is at 2, 'To' at 4 and
    ''' 'Step' at 8; start is word 3, '1', step is word 9, '2', and end is words 5 to 7, 'n * 2'.
    ''' </summary>
    Private Shared Function GetForExpression(ByVal asWords() As String, ByVal nLineNumber As Integer, _
                                              ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                              ByVal oInfo As CParseInfo, _
                                              ByRef oVariable As CExprVariableReference, _
                                              ByRef oType As System.Type, _
                                              ByRef oStartExpr As CExprBase, ByRef oEndExpr As CExprBase, _
                                              ByRef oStepExpr As CExprBase) As Boolean
        Dim i, nAssignment As Integer, nTo As Integer, nStep As Integer
        Dim sExpr As String

        'Get index of start of initial value, and index of end value and optional step value:
        nAssignment = -1
        nTo = -1
        nStep = -1
        oVariable = Nothing
        oType = Nothing
        oStartExpr = Nothing
        oEndExpr = Nothing
        oStepExpr = Nothing

        'Get 2 expressions for the start and end value:
        If asWords.Length < 6 Then
            ' Six words is the shortest form, 'For x = a To b'; with 'As T' it is eight.
            SetStatus(oInfo, nLineNumber, "Invalid Syntax.")
            Return False
        End If

        'Get a variable reference for the counter value:
        oVariable = New CExprVariableReference(asWords(1))

        'Type supplied?
        If asWords(2) = "As" Then
            If asWords.Length < 8 Then
                SetStatus(oInfo, nLineNumber, "Invalid Syntax.")
                Return False
            End If
            'Translate non-fully qualified types to fully qualified type:
            If asWords(3) = "Integer" Then asWords(3) = "Int32"

            'Get return type from string:
            oType = System.Type.GetType(FixTypeCase(asWords(3)), False, True)
            If oType Is Nothing Then
                'Try System namespace prefixed with the type name given:
                oType = System.Type.GetType(FixTypeCase("System." & asWords(3)), False, True)
            End If
            nAssignment = 4
        Else
            nAssignment = 2
        End If

        'Error if '=' is missing:
        If asWords(nAssignment) <> "=" Then
            SetStatus(oInfo, nLineNumber, "'=' expected in 'For' statement.")
            Return False
        End If

        'Find 'To':
        For i = nAssignment + 1 To asWords.Length - 1
            ' The first 'To' after '=' ends the start value.
            If asWords(i) = "To" Then
                nTo = i
                Exit For
            End If
        Next i

        'Error if 'To' is missing:
        If nTo < 0 Then
            SetStatus(oInfo, nLineNumber, "'To' expected in 'For' statement.")
            Return False
        End If

        'Find optional 'Step':
        For i = nTo + 1 To asWords.Length - 1
            If asWords(i) = "Step" Then
                nStep = i
                Exit For
            End If
        Next i

        'Tokenize starting value expression:
        sExpr = String.Join(" ", asWords, nAssignment + 1, nTo - (nAssignment + 1)).Trim
        If sExpr.Length = 0 Then
            SetStatus(oInfo, nLineNumber, "Expression expected.")
            Return False
        End If
        oStartExpr = TokenizeExpression(sExpr, colVars, oInfo, nLineNumber)
        If oStartExpr Is Nothing Then
            SetStatus(oInfo, nLineNumber, "Expression expected.")
            Return False
        End If

        'Tokenize step value expression (if it exists):
        If nStep >= 0 Then
            'Get start of second expression:
            sExpr = String.Join(" ", asWords, nStep + 1, asWords.Length - (nStep + 1)).Trim
            If sExpr.Length = 0 Then
                SetStatus(oInfo, nLineNumber, "Expression expected.")
                Return False
            End If
            oStepExpr = TokenizeExpression(sExpr, colVars, oInfo, nLineNumber)
            If oStepExpr Is Nothing Then
                SetStatus(oInfo, nLineNumber, "Expression expected.")
                Return False
            End If
        Else
            ' Without 'Step' the end value runs to the end of the line.
            nStep = asWords.Length
        End If

        'Tokenize end value expression: "10" in "For x = 0 To 10 Step 3":
        sExpr = String.Join(" ", asWords, nTo + 1, nStep - (nTo + 1)).Trim
        If sExpr.Length = 0 Then
            SetStatus(oInfo, nLineNumber, "Expression expected.")
            Return False
        End If
        oEndExpr = TokenizeExpression(sExpr, colVars, oInfo, nLineNumber)
        If oEndExpr Is Nothing Then
            SetStatus(oInfo, nLineNumber, "Expression expected.")
            Return False
        End If

        'Success:
        Return True
    End Function
    ''' <summary>
    ''' Parses 'For Each x [As T] In group' from its words: at least five words, or seven with a
    ''' type. The loop variable is word 2 and the group expression is everything after 'In'. The
    ''' first type lookup uses the word as written, without FixTypeCase, but still ignores case.
    ''' </summary>
    Private Shared Function GetForEachExpression(ByVal asWords() As String, ByVal nLineNumber As Integer, _
                                                  ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                                  ByVal oInfo As CParseInfo, _
                                                  ByRef oVariable As CExprVariableReference, ByRef oType As Type, _
                                                  ByRef oGroupExpr As CExprBase) As Boolean
        Dim nIn As Integer
        Dim sExpr As String

        'Index of the 'In' keyword:
        nIn = -1

        'Check for minimum number of words:
        If asWords.Length < 5 Then
            SetStatus(oInfo, nLineNumber, "Invalid Syntax.")
            Return False
        End If

        'Get a variable reference for the object variable:
        oVariable = New CExprVariableReference(asWords(2))

        'Type supplied?
        If asWords(3) = "As" Then
            If asWords.Length < 7 Then
                SetStatus(oInfo, nLineNumber, "Invalid Syntax.")
                Return False
            End If
            'Translate non-fully qualified types to fully qualified type:
            If asWords(4) = "Integer" Then asWords(4) = "Int32"

            'Get return type from string:
            oType = System.Type.GetType(asWords(4), False, True)
            If oType Is Nothing Then
                'Try System namespace prefixed with the type name given:
                oType = System.Type.GetType(FixTypeCase("System." & asWords(4)), False, True)
            End If
            nIn = 5
        Else
            nIn = 3
        End If

        'Error if 'In' is missing:
        If asWords(nIn) <> "In" Then
            SetStatus(oInfo, nLineNumber, "'In' expected in 'For Each' statement.")
            Return False
        End If

        'Tokenize group expression:
        sExpr = String.Join(" ", asWords, nIn + 1, asWords.Length - (nIn + 1)).Trim
        If sExpr.Length = 0 Then
            SetStatus(oInfo, nLineNumber, "Expression expected.")
            Return False
        End If
        oGroupExpr = TokenizeExpression(sExpr, colVars, oInfo, nLineNumber)
        If oGroupExpr Is Nothing Then
            SetStatus(oInfo, nLineNumber, "Expression expected.")
            Return False
        End If
        Return True
    End Function

    'Tokenize WHILE WEND statement:
    Private Shared Function TokenizeWhile(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, _
                                          ByVal anLineNumbers() As Integer, ByVal asWords() As String, _
                                          ByRef nStartLine As Integer, ByVal nEndLine As Integer, _
                                          ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                          ByVal oInfo As CParseInfo) As CStatementBase
        ' Handles a While block up to the matching End While. The condition is every word after
        ' 'While', and an empty one becomes an empty literal rather than an error. The body is
        ' tokenized by a nested TokenizeLines call, and both nStartLine and the statement's
        ' SourceLineNumber end on the End While line.
        Dim oExpr As CExprBase = Nothing, oCmdGroup As CStatementBase = Nothing
        Dim osVBWhile As CStatementLoop
        Dim sCurlyBracketsLine As String
        Dim nWhileLineNumber As Integer = -1, nWhileCounter As Integer = 0, i As Integer

        'Loop through lines until matching end while found:
        For i = nStartLine To nEndLine
            Select Case anStatements(i)
                Case enuVBStatements.enuWhile
                    nWhileCounter += 1
                    If nWhileCounter = 1 Then
                        nWhileLineNumber = i
                        sCurlyBracketsLine = String.Join(" ", asWords, 1, asWords.Length - 1).Trim
                        If sCurlyBracketsLine.Length = 0 Then
                            oExpr = New CExprLiteral("")
                        Else
                            oExpr = TokenizeExpression(sCurlyBracketsLine, colVars, oInfo, anLineNumbers(i))
                            If oExpr Is Nothing Then
                                SetStatus(oInfo, anLineNumbers(i), "Expression expected.")
                                Return New CStatementInvalidSyntax(asLines(i))
                            End If
                        End If
                    End If

                Case enuVBStatements.enuEndWhile
                    ' Inner While blocks raise and lower the counter, so only the End While that
                    ' brings it back to zero closes this block.
                    nWhileCounter -= 1
                    If nWhileCounter = 0 Then
                        'Conditonally process commands inside while loop:
                        If nWhileLineNumber < 0 Then
                            SetStatus(oInfo, anLineNumbers(i), "'End While' must be preceded by a matching 'While'.")
                            Return New CStatementInvalidSyntax(asLines(i))
                        End If

                        'Tokenize commands within while-wend loop:
                        oCmdGroup = TokenizeLines(asLines, anStatements, anLineNumbers, _
                                                  nWhileLineNumber + 1, i - 1, colVars, 0, oInfo)

                        'Exit loop when end of wend is found:
                        Exit For
                    End If
            End Select
        Next i

        'Invalid while-wend loop: missing 'End While':
        If nWhileCounter > 0 Then
            SetStatus(oInfo, anLineNumbers(i), "Missing 'End While'.")
            Return New CStatementInvalidSyntax(asLines(i))
        End If

        'Build objects to represent the "While - Wend" statement object:
        nStartLine = i
        osVBWhile = New CStatementLoop(CStatementLoop.enuLoopType.enuWhile, oExpr, oCmdGroup)
        osVBWhile.SourceLineNumber = anLineNumbers(i)
        Return osVBWhile
    End Function

    'Tokenize DO-LOOP statements:
    Private Shared Function TokenizeDo(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, _
                                       ByVal anLineNumbers() As Integer, ByVal asWords() As String, _
                                       ByRef nStartLine As Integer, ByVal nEndLine As Integer, _
                                       ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                       ByVal oInfo As CParseInfo) As CStatementBase
        ' Handles the four Do shapes up to the matching closer: Do ... Loop (type enuDoLoop, no
        ' condition), Do While or Do Until c ... Loop, and Do ... Loop While or Loop Until c.
        ' nDoCounter counts every Do form, so nested loops are skipped until their own closer
        ' brings the count back. Conditions are read from the third word on, after 'Do While' or
        ' 'Loop Until'.
        Dim oExpr As CExprBase = Nothing, oCmdGroup As CStatementBase = Nothing
        Dim osVBWhile As CStatementLoop
        Dim sCurlyBracketsLine As String
        Dim nStartDoLine As Integer = -1, nDoCounter As Integer = 0, nSourceLine As Integer
        Dim enLoopType As CStatementLoop.enuLoopType = CStatementLoop.enuLoopType.enuDoLoop
        Dim sComment As String = ""
        Dim i As Integer

        'Loop through lines until matching loop found:
        For i = nStartLine To nEndLine
            Select Case anStatements(i)
                Case enuVBStatements.enuDo
                    nDoCounter += 1
                    If nDoCounter = 1 Then
                        nStartDoLine = i
                        ' For Do ... Loop While or Loop Until the recorded source line stays the
                        ' Do line; a plain Loop overwrites it with its own line below, so Do While
                        ' ... Loop and Do ... Loop report the Loop line.
                        nSourceLine = i
                    End If

                Case enuVBStatements.enuLoopWhile, enuVBStatements.enuLoopUntil
                    nDoCounter -= 1
                    If nDoCounter = 0 Then
                        'Check if this is a DO-LOOP-WHILE or a DO-LOOP-UNTIL:
                        If anStatements(i) = enuVBStatements.enuLoopWhile Then
                            enLoopType = CStatementLoop.enuLoopType.enuDoLoopWhile
                        ElseIf anStatements(i) = enuVBStatements.enuLoopUntil Then
                            enLoopType = CStatementLoop.enuLoopType.enuDoLoopUntil
                        End If

                        'Get loop condition:
                        'Conditonally process commands inside do loop:
                        If nStartDoLine < 0 Then
                            SetStatus(oInfo, anLineNumbers(i), "'Loop' must be preceded by a matching 'Do'.")
                            Return New CStatementInvalidSyntax(asLines(i))
                        End If

                        'Get condition expression from code:
                        asWords = GetWords(asLines(i), sComment)
                        ' 'Loop While' with nothing after it gives an empty condition and is
                        ' reported.
                        If asWords.Length >= 2 Then
                            sCurlyBracketsLine = String.Join(" ", asWords, 2, asWords.Length - 2).Trim
                        Else
                            sCurlyBracketsLine = ""
                        End If
                        If sCurlyBracketsLine.Length = 0 Then
                            SetStatus(oInfo, anLineNumbers(i), "Expression expected.")
                            Return New CStatementInvalidSyntax(asLines(i))
                        Else
                            oExpr = TokenizeExpression(sCurlyBracketsLine, colVars, oInfo, anLineNumbers(i))
                            If oExpr Is Nothing Then
                                SetStatus(oInfo, anLineNumbers(i), "Expression expected.")
                                Return New CStatementInvalidSyntax(asLines(i))
                            End If
                        End If

                        'Tokenize commands within do loop:
                        oCmdGroup = TokenizeLines(asLines, anStatements, anLineNumbers, _
                                                  nStartDoLine + 1, i - 1, colVars, 0, oInfo)

                        'Exit loop when end of loop is found:
                        Exit For
                    End If

                    'Check for start of a DO WHILE / DO UNTIL line:
                Case enuVBStatements.enuDoWhile, enuVBStatements.enuDoUntil
                    ' Do While and Do Until raise the counter exactly like a bare Do.
                    nDoCounter += 1
                    If nDoCounter = 1 Then
                        nStartDoLine = i
                        If anStatements(i) = enuVBStatements.enuDoWhile Then
                            enLoopType = CStatementLoop.enuLoopType.enuDoWhile
                        Else
                            enLoopType = CStatementLoop.enuLoopType.enuDoUntil
                        End If
                        If asWords.Length >= 2 Then
                            sCurlyBracketsLine = String.Join(" ", asWords, 2, asWords.Length - 2).Trim
                        Else
                            sCurlyBracketsLine = ""
                        End If
                        If sCurlyBracketsLine.Length = 0 Then
                            SetStatus(oInfo, anLineNumbers(i), "Expression expected.")
                            Return New CStatementInvalidSyntax(asLines(i))
                        Else
                            oExpr = TokenizeExpression(sCurlyBracketsLine, colVars, oInfo, anLineNumbers(i))
                            If oExpr Is Nothing Then
                                SetStatus(oInfo, anLineNumbers(i), "Expression expected.")
                                Return New CStatementInvalidSyntax(asLines(i))
                            End If
                        End If
                    End If

                Case enuVBStatements.enuLoop
                    nDoCounter -= 1
                    If nDoCounter = 0 Then
                        'Conditonally process commands inside do loop:
                        If nStartDoLine < 0 Then
                            SetStatus(oInfo, anLineNumbers(i), "'Loop' must be preceded by a matching 'Do'.")
                            Return New CStatementInvalidSyntax(asLines(i))
                        End If
                        nSourceLine = i

                        'Tokenize commands within do loop:
                        oCmdGroup = TokenizeLines(asLines, anStatements, anLineNumbers, _
                                                  nStartDoLine + 1, i - 1, colVars, 0, oInfo)

                        'Exit loop when end of loop is found:
                        Exit For
                    End If
            End Select
        Next i

        'Invalid do loop: missing 'Loop':
        If nDoCounter > 0 Then
            SetStatus(oInfo, anLineNumbers(i), "Missing 'Loop'.")
            Return New CStatementInvalidSyntax(asLines(i))
        End If

        'Build objects to represent the "Do - Loop" statement object:
        nStartLine = i
        osVBWhile = New CStatementLoop(enLoopType, oExpr, oCmdGroup)
        osVBWhile.SourceLineNumber = anLineNumbers(nSourceLine)
        Return osVBWhile
    End Function

    'TokenizeExpression(): Tokenizes a single expression (one or more words making a expression followed by ':')
    '   into an ExprBase object.
    Private Shared Function TokenizeExpression(ByVal sExpr As String, _
                                               ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                                               ByVal oInfo As CParseInfo, _
                                               ByVal nLineNumber As Integer) As CExprBase
        ' Converts one expression string in three stages: characters to an RPN token list, the
        ' rewrite of MT and MTR calls, and the RPN list to an expression tree. Nothing is returned
        ' when the first stage fails or an error is already recorded; the last stage may record an
        ' error and still return an expression.
        Dim oRPN As List(Of TypeRPN)

        'Tokenize expression:
        oRPN = ConvertToRPN(sExpr.ToCharArray, colVars, oInfo, nLineNumber)
        If oRPN Is Nothing OrElse Not oInfo.oStatus.bOK Then
            Return Nothing
        Else
            oRPN = AdjustForMultiTimeframes(oRPN, nLineNumber, oInfo)
            Return ConvertRPNToExpr(oRPN, nLineNumber, oInfo)
        End If
    End Function
    ''' <summary>
    ''' Rewrites calls named MT or MTR, matched without regard to case, so that a timeframe argument
    ''' that is not a string literal becomes one holding its generated code. The list is read from
    ''' the end, so a function token is seen before its arguments; the output is built backwards and
    ''' reversed at the end. The N-1 tokens just before the function are copied unchanged, one token
    ''' per argument, and the token N places before it is treated as the timeframe.
    ''' </summary>
    Private Shared Function AdjustForMultiTimeframes(ByVal oRPN As List(Of TypeRPN), ByVal nLineNumber As Integer, ByVal oInfo As CParseInfo) As List(Of TypeRPN)
        Dim oRet As New List(Of TypeRPN)
        Dim osExprRPN As List(Of TypeRPN)
        Dim oRPNToken As TypeRPN, oRPNFunction As CTokenize.TypeRPN, oExpr As CExprBase
        Dim sTFExpression As String, oTFToken As CTokenize.TypeRPN
        Dim i, j, nStartIndex As Integer
        For i = oRPN.Count - 1 To 0 Step -1
            If oRPN(i).nType = enuTokenType.enuFunction AndAlso _
                (StrComp(oRPN(i).sToken, "MT", CompareMethod.Text) = 0 OrElse _
                 StrComp(oRPN(i).sToken, "MTR", CompareMethod.Text) = 0) Then
                'Copy multi-timeframe RPN token into output list for expressions:
                oRPNFunction = oRPN(i)
                oRet.Add(oRPNFunction)

                'Copy first N-1 parameters into output, since they don't change.
                'N=6 -> 6-2. Only deal with more than 1:
                If oRPNFunction.nNumArguments >= 1 Then
                    For j = 0 To oRPNFunction.nNumArguments - 2
                        ' Copied tokens are appended in the same backwards order as the walk.
                        oRet.Add(oRPN(i - 1 - j))
                    Next j

                    'Last parameter is a timeframe, extract expression from it, and put it back in a string
                    '*before* the function:
                    oRPNToken = oRPN(i - oRPNFunction.nNumArguments)
                    If oRPNToken.nType = enuTokenType.enuStringLiteral Then
                        'Simple string timeframe expression:
                        oRet.Add(oRPNToken)
                        ' A plain string timeframe: i skips the copied arguments and the literal,
                        ' and the For step then moves to the next unread token.
                        i -= oRPNFunction.nNumArguments
                    Else
                        'Expression timeframe:
                        osExprRPN = New List(Of TypeRPN)
                        'Copy expression part from input:
                        j = i - oRPNFunction.nNumArguments
                        ' Collects the timeframe sub-expression backwards. Each collected token
                        ' widens the span by its own operand count, so a function token with two
                        ' arguments pulls in the two tokens before it.
                        nStartIndex = j
                        ' Example: a timeframe 'n * 2' appears as n, 2, * at j-2, j-1 and j. '*'
                        ' has two operands, so nStartIndex drops to j-2 and all three tokens are
                        ' collected before j falls below it.
                        Do
                            osExprRPN.Add(oRPN(j))
                            nStartIndex -= NumOperands(oRPN(j))
                            j -= 1
                        Loop Until j < nStartIndex

                        'Parse expression RPN to get TF expression:
                        osExprRPN.Reverse()
                        oExpr = ConvertRPNToExpr(osExprRPN, nLineNumber, oInfo)

                        'Create string token to hold the expression:
                        sTFExpression = oExpr.GenerateCode
                        ' Inner double quotes are doubled and the text is wrapped in quotes, so
                        ' the generated code becomes one valid string literal.
                        sTFExpression = """" & sTFExpression.Replace("""", """""") & """"
                        ' The new token takes the place of the whole timeframe sub-expression, so
                        ' the call keeps its argument count.
                        oTFToken = New CTokenize.TypeRPN(sTFExpression, enuTokenType.enuStringLiteral, 0%)
                        ' After this token is added, i is moved past the copied arguments and the
                        ' timeframe tokens, using the number of timeframe tokens collected.
                        ' The For step then moves one more.
                        oRet.Add(oTFToken)

                        'Set next token to look at to get function name:
                        i -= (oRPNFunction.nNumArguments - 1) + osExprRPN.Count
                    End If
                End If
            Else
                'Always add token:
                oRet.Add(oRPN(i))
            End If
        Next i

        ' Restores the original order, since tokens were appended from last to first.
        oRet.Reverse()
        Return oRet
    End Function

    'Number of preceding RPN tokens that a token takes as its operands:
    Private Shared Function NumOperands(ByVal oToken As TypeRPN) As Integer
        If oToken.nType <> enuTokenType.enuOperator Then Return oToken.nNumArguments
        If oToken.sToken = "Not" Then Return 1
        ' '[' counts as two operands, matching ConvertRPNToExpr, which combines two entries for
        ' every operator except Not.
        Return 2
    End Function

    'Convert the sub into an array of tokens in reverse polish notation order:
    Private Shared Function ConvertToRPN(ByVal asChars() As Char, _
                            ByVal colVars As SortedList(Of String, TypeDeclInfo), _
                            ByVal oInfo As CParseInfo, ByVal nLineNumber As Integer) As List(Of TypeRPN)
        ' Shunting-yard conversion: values go straight to the output, operators wait on oStack
        ' until one of lower precedence arrives, and ')' or ']' flush back to the matching '('.
        ' Function tokens are pushed and emitted at their ')', with the argument count kept in
        ' nParameters at nStackIndex, one slot per open call. The input is GetWords output joined
        ' with single spaces, which the '(' look-ahead below relies on.
        Dim oStack As New Stack(Of TypeRPN), oRPN As New List(Of TypeRPN)
        Dim nParameters() As Integer, nStackIndex As Integer = -1
        Dim sToken As String = "", nIndex As Integer = 0, nLast As Integer = asChars.Length - 1, i As Integer
        Dim oFunctionCall As TypeRPN, sVariable As String
        ' bPrevWasValue tells a binary '+' or '-' from a sign: it is True after a number, literal,
        ' variable, constant, bare name, ')' or ']', and False after an operator, '(' or ','.
        Dim bPrevWasValue As Boolean = False 'is subtraction operator or start of negative value?

        'Valid empty list?
        If asChars Is Nothing OrElse asChars.Length <= 0 Then
            SetStatus(oInfo, nLineNumber, "Missing expression.")
            Return Nothing
        End If

        ' One counter per character is more than the number of calls one expression can open.
        ReDim nParameters(asChars.Length - 1)

        'Loop through characters and process one word ("token") at a time:
        For i = nIndex To nLast
            'Get next token:
            sToken = GetNextToken(asChars, i).Trim

            If sToken.Length = 0 Then
                Continue For
            ElseIf IsNumber(sToken) Then
                'Current token is number:
                oRPN.Add(New TypeRPN(sToken, enuTokenType.enuNumeric))
                bPrevWasValue = True
            ElseIf IsStringLiteral(sToken) Then
                'Current token is a string literal:
                oRPN.Add(New TypeRPN(sToken, enuTokenType.enuStringLiteral))
                bPrevWasValue = True
            ElseIf IsVariable(sToken, colVars) Then
                'Current token is a variable:
                sVariable = FixVariableCase(FixVariableNames(sToken), colVars)
                ' Shorthand letters are mapped and the stored spelling restored, so 'c' is emitted
                ' under the spelling colVars holds for 'Close'.
                oRPN.Add(New TypeRPN(sVariable, enuTokenType.enuVariable))
                bPrevWasValue = True
            ElseIf IsOperator(sToken) Then
                'Operator found:
                While oStack.Count > 0 AndAlso IsOperator(oStack.Peek.sToken) AndAlso _
                    LowerPrecedence(sToken, oStack.Peek.sToken, bPrevWasValue)
                    ' Pops while the top is an operator that binds at least as tightly as the
                    ' incoming one. '(' is not in IsOperator's list, so popping always stops at an
                    ' open bracket.
                    oRPN.Add(oStack.Pop)
                End While

                'Add "0" for -- x, or +- x:
                If (sToken = "-" OrElse sToken = "+") AndAlso Not bPrevWasValue Then
                    ' A sign gets a 0 operand in front, so '-x' becomes '0 x -'. Because an
                    ' incoming sign has precedence 50 it pops nothing: '2 ^ -3' yields '2 0 3 -
                    ' ^', 2 raised to 0 - 3.
                    oRPN.Add(New TypeRPN("0", enuTokenType.enuNumeric))
                End If
                oStack.Push(New TypeRPN(sToken, enuTokenType.enuOperator))

                'Push on stack '(' after '[': [ refers to [..]-subscript which looks like a "("-"."-")".
                If sToken = "[" Then oStack.Push(New TypeRPN("(", enuTokenType.enuOperator))

                bPrevWasValue = False 'set to true on next "token"
            ElseIf IsFunctionWithParenthesis(sToken, asChars, i) Then
                'Current token is function that exists:
                oStack.Push(New TypeRPN(sToken, enuTokenType.enuFunction, 0))

                'Parenthesis empty "()" or does it have at least one parameter?
                nStackIndex += 1
                ' Looks past the space after the name: '( )' means no arguments, anything else
                ' means at least one, and later ',' tokens add more. 'f ( )' at the very end of
                ' the text fails the length test and also counts as no arguments.
                If i + 3 < asChars.Length - 1 Then
                    If asChars(i + 1) = "("c AndAlso asChars(i + 2) = " "c AndAlso asChars(i + 3) = ")"c Then
                        nParameters(nStackIndex) = 0
                        bPrevWasValue = True
                    Else
                        nParameters(nStackIndex) = 1
                        bPrevWasValue = False
                    End If
                Else
                    nParameters(nStackIndex) = 0
                    bPrevWasValue = True
                End If
            ElseIf IsVBConstant(oInfo, sToken) Then
                'Current token is VB constant:
                oRPN.Add(New TypeRPN(sToken, enuTokenType.enuNumeric))
                bPrevWasValue = True
            ElseIf IsName(sToken, True) Then
                'Current token is a function call without parentheses: function at the end of a code line
                '"Volume":
                oRPN.Add(New TypeRPN(sToken, enuTokenType.enuFunction, 0))
                bPrevWasValue = True
            ElseIf sToken = "," Then
                'Pop all the operators (part of function call) before the "," to the array until the 
                'function is found:
                While oStack.Count > 0 AndAlso oStack.Peek.sToken <> "("
                    oRPN.Add(oStack.Pop)
                End While
                ' No '(' on the stack means the ',' is not inside any bracket.
                If oStack.Count = 0 Then
                    SetStatus(oInfo, nLineNumber, "Missing '(', or invalid ','.")
                    Return Nothing
                End If
                ' A '(' exists but no call is open, as in '(a, b)'.
                If nStackIndex < 0 Then
                    SetStatus(oInfo, nLineNumber, "Expression is not a method, and cannot have an argument list.")
                    Return Nothing
                Else
                    bPrevWasValue = False
                    ' Each ',' adds one argument to the innermost open call.
                    nParameters(nStackIndex) += 1
                End If
            ElseIf sToken = "(" Then
                oStack.Push(New TypeRPN(sToken, enuTokenType.enuOperator))
                bPrevWasValue = False
            ElseIf sToken = "]" Then
                'Pop the stack filling up prefefined length array with the tokens closed by a ']':
                While oStack.Count > 0 AndAlso oStack.Peek.sToken <> "("
                    oRPN.Add(oStack.Pop)
                End While
                ' Pops down to the '(' pushed right after '['; without it the ']' has no '['.
                If oStack.Count = 0 Then
                    SetStatus(oInfo, nLineNumber, "Missing '[' or parenthesis mismatch.")
                    Return Nothing
                End If

                'Remove the '(' pushed on the stack corresponding to the '[' when compiling it:
                oStack.Pop()
                ' The '[' itself stays on the stack and is later emitted as a binary operator, so
                ' 'Close[1]' yields 'Close 1 ['.
                bPrevWasValue = True
            ElseIf sToken = ")" Then
                'Pop the stack filling up prefefined length array with the tokens closed by a ')':
                While oStack.Count > 0 AndAlso oStack.Peek.sToken <> "("
                    oRPN.Add(oStack.Pop)
                End While
                If oStack.Count = 0 Then
                    SetStatus(oInfo, nLineNumber, "Missing '(' or parenthesis mismatch.")
                    Return Nothing
                End If

                'Remove corresponding '(' from the stack:
                oStack.Pop()
                ' A '(' directly above a function token belonged to that call, which is emitted
                ' with its counted arguments; otherwise the brackets only grouped.
                If oStack.Count > 0 AndAlso oStack.Peek.nType = enuTokenType.enuFunction Then
                    oFunctionCall = oStack.Pop
                    oFunctionCall.nNumArguments = nParameters(nStackIndex)
                    oRPN.Add(oFunctionCall)
                    ' The call is finished, so its nParameters slot is free for the next call at
                    ' this depth.
                    nStackIndex -= 1
                End If
                bPrevWasValue = True
            Else
                'Invalid syntax in expression:
                SetStatus(oInfo, nLineNumber, "Invalid token '" & sToken & "' in expression.")
                Return Nothing
            End If
        Next i

        'Process rest of stack operators:
        While oStack.Count > 0
            ' A '(' left over means a ')' was missing.
            If oStack.Peek.sToken = "(" Or oStack.Peek.sToken = ")" Then
                'Parenthesis mismatch:
                SetStatus(oInfo, nLineNumber, "Parenthesis mismatch.")
                Return Nothing
            End If
            oRPN.Add(oStack.Pop)
        End While
        Return oRPN
    End Function

    'Get next token from a list of chars: operators
    Private Shared Function GetNextToken(ByVal asChars() As Char, ByRef nIndex As Integer) As String
        ' Reads one token starting at nIndex and leaves nIndex on the whitespace that ended it, or
        ' past the end. Whitespace ends a token unless the token began with a quote and still
        ' holds an odd number of quotes, so '"a b"' is read as one token. ConvertToRPN's For loop
        ' then steps over that whitespace.
        Dim sRet As String = ""
        Dim nLast As Integer = asChars.Length - 1
        Dim acChars() As Char
        Dim nCounter As Integer, bStringLiteral As Boolean = False
        While nIndex <= nLast
            If Not Char.IsWhiteSpace(asChars(nIndex)) Then
                'Not at the end of the cycle yet, keep adding chars:
                sRet &= asChars(nIndex)
            ElseIf Not sRet.StartsWith("""") Then
                'We're not currently reading a string literal:
                Return sRet
            Else
                'We're currently reading a string literal: keep adding every char until
                '- either we found the closing double quotes, or
                '- the end of line was reached:
                If nIndex < asChars.Length - 1 AndAlso asChars(nIndex + 1) = """"c Then
                    'Double double quotes escape character: add this char and the next one:
                    sRet &= asChars(nIndex)
                Else
                    'Single double quotes: if we count an odd number of double quotes in the token,
                    'then we should not stop adding chars to the token and return it:
                    nCounter = 0
                    acChars = sRet.ToCharArray
                    For i As Integer = 0 To acChars.Length - 1
                        If acChars(i) = """"c Then nCounter += 1
                    Next i
                    ' An even count means the literal is closed, so the whitespace ends the token;
                    ' otherwise it belongs to the literal.
                    If nCounter Mod 2 = 0 Then Return sRet
                    sRet &= asChars(nIndex)
                End If
            End If

            nIndex += 1
        End While
        Return sRet
    End Function

    'ConvertRPNToExpr(): Converts an array of tokens in RPN format into a CExprBase 
    'object that holds the tokens in a hierarchical structure where each CExprBase
    'branch holds a sub-expression.
    Private Shared Function ConvertRPNToExpr(ByVal oRPN As List(Of TypeRPN), _
                                             ByVal nLineNumber As Integer, _
                                             ByVal oInfo As CParseInfo) As CExprBase
        ' Builds the tree in place. oExprs parallels the RPN list; each value token puts its
        ' expression at its own index, and an operator or function takes the nearest non-Nothing
        ' entries before it as operands, stores the result in the leftmost one and clears the
        ' others. For 'a b c * +', index 3 combines b and c into slot 1, and index 4 combines
        ' slots 0 and 1 into slot 0. A well-formed expression ends with only slot 0 filled.
        Dim oExprs(0 To oRPN.Count - 1) As CExprBase, oExpr() As CExprBase
        Dim nIndex, nSearch, nContentIndex, nCommaIndex, nCount, i As Integer
        Dim enOperator As CExprOperator.enuOperator
        'nIndex = index in RPN list,
        'nSearch = index of the last operand,
        'nContentIndex = index of the first operand,
        'nCommaIndex = index of the current argument of a function


        For nIndex = 0 To oRPN.Count - 1
            Select Case oRPN(nIndex).nType
                Case enuTokenType.enuOperator
                    ' Operator text maps to its enum; text with no mapping gives enuNone and still
                    ' builds a node.
                    enOperator = OperatorToEnum(oRPN(nIndex).sToken)

                    'Search for other argument:
                    For nSearch = nIndex - 1 To 0 Step -1
                        If oExprs(nSearch) IsNot Nothing Then Exit For
                    Next nSearch
                    If enOperator <> CExprOperator.enuOperator.enuNot Then
                        'Some operators have 2 parameters, some have only one:
                        For nContentIndex = nSearch - 1 To 0 Step -1
                            If oExprs(nContentIndex) IsNot Nothing Then Exit For
                        Next nContentIndex
                        ' Both operands must exist in distinct slots; a leading binary operator,
                        ' as in '* 2', has only one and fails.
                        If nContentIndex >= 0 AndAlso nSearch >= 0 AndAlso nContentIndex < nSearch Then
                            oExprs(nContentIndex) = New CExprOperator(oExprs(nContentIndex), enOperator, _
                                                                      oExprs(nSearch))
                            ' The right operand's slot is cleared so no later operator takes it
                            ' again.
                            oExprs(nSearch) = Nothing
                        Else
                            'Error!
                            SetStatus(oInfo, nLineNumber, "Syntax error, missing operand.")
                            Return Nothing
                        End If
                    Else
                        'If it's a NOT operator, create a NOT expression with a ' ' text expression, since ' ' doesn't
                        'convert to any text: 
                        If nSearch < 0 Then
                            'Error: missing operand.
                            SetStatus(oInfo, nLineNumber, "Syntax error, missing operand.")
                            Return Nothing
                        Else
                            ' Not takes only the nearest operand, with an empty literal standing
                            ' on its left.
                            oExprs(nSearch) = New CExprOperator(New CExprLiteral(""), enOperator, oExprs(nSearch))
                        End If
                    End If

                Case enuTokenType.enuFunction
                    'Build array with the arguments for the function call:
                    ReDim oExpr(0 To oRPN(nIndex).nNumArguments - 1)
                    ' Arguments are collected right to left into oExpr. After the loop nCommaIndex
                    ' is the slot of the first argument, which receives the call; a call without
                    ' arguments stays at its own index.
                    nCommaIndex = nIndex
                    For nCount = oRPN(nIndex).nNumArguments - 1 To 0 Step -1
                        For nCommaIndex = nCommaIndex - 1 To 0 Step -1
                            If oExprs(nCommaIndex) IsNot Nothing Then Exit For
                        Next nCommaIndex
                        If nCommaIndex < 0 Then
                            'Error: missing '(' before start of function.
                            SetStatus(oInfo, nLineNumber, "Syntax error, missing operands for function.")
                            Return Nothing
                        End If
                        oExpr(nCount) = oExprs(nCommaIndex)
                        ' Each argument's slot is cleared as it is taken, so the next search skips
                        ' it.
                        oExprs(nCommaIndex) = Nothing
                    Next nCount

                    'Create a function call object to hold the function call expression:
                    oExprs(nCommaIndex) = New CExprFunctionCall(oRPN(nIndex).sToken, oExpr)

                Case enuTokenType.enuNumeric
                    oExprs(nIndex) = New CExprLiteral(oRPN(nIndex).sToken)

                Case enuTokenType.enuStringLiteral
                    oExprs(nIndex) = New CExprLiteral(oRPN(nIndex).sToken)

                Case enuTokenType.enuVariable
                    oExprs(nIndex) = New CExprVariableReference(oRPN(nIndex).sToken)

                Case Else
                    SetStatus(oInfo, nLineNumber, "Syntax error: enuTokenType not implemented: " & CInt(oRPN(0).nType))
                    Return Nothing
            End Select
        Next nIndex

        'Find the expressions only the first expression should not be null; add all NOT the first entries and add this
        'one or more expressions to the ReturnSub collection:
        If oExprs Is Nothing OrElse oExprs(0) Is Nothing Then
            'Error: no expressions found (sub is empty):
            SetStatus(oInfo, nLineNumber, "Syntax error: no valid expression found.")
            ' An empty tree yields a literal '0' after the error is recorded, rather than Nothing.
            Return New CExprLiteral("0")
        Else
            'Error: invalid expression found:
            For i = 1 To oExprs.Length - 1
                ' More than one filled slot means values were left without an operator between
                ' them, as in 'a b'.
                If oExprs(i) IsNot Nothing Then
                    SetStatus(oInfo, nLineNumber, "Syntax error: invalid expression.")
                End If
            Next i
            oExprs(0).SetUnassignedLineNumbers(nLineNumber)
            Return oExprs(0)
        End If
    End Function

    'Break SUB into different words, identify the different part of language for future use:
    Private Shared Function GetWords(ByVal sLine As String, ByRef sComment As String) As String()
        ' Puts a space on both sides of every operator, bracket, ',', ':' and '#' outside string
        ' literals, then splits on quotes so literal text is never broken up, and joins each
        ' literal back as one word. The comment is cut off first and returned in sComment.
        Dim anc() As Char = "^+-*/\&<>={}()[],:#".ToCharArray
        Dim asWords(-1) As String, asParts() As String, asTmp() As String
        Dim sToken As String
        Dim bInsideQuotesBlock As Boolean = False, bQuotesExist As Boolean
        Dim nStart As Integer = 0, nEnd As Integer
        Dim nLine As Integer, nToken As Integer, i As Integer

        'Cut off comment parts from line sLine:
        sComment = GetComment(sLine)

        'Find text in quotes and skip tokenizing that:
        bQuotesExist = (sLine.IndexOf(""""c, 0) >= 0)

        'Loop through the line until no processing chars are found anymore:
        nEnd = sLine.IndexOfAny(anc, 0)
        ' bInsideQuotesBlock is updated by counting the quotes between nStart and the current
        ' special character; characters found inside a literal are left untouched.
        While nEnd >= 0
            If bQuotesExist Then
                Do
                    nLine = sLine.IndexOf(""""c, nStart)
                    If nLine >= 0 Then
                        If nLine <= nEnd Then bInsideQuotesBlock = Not bInsideQuotesBlock
                        nStart = nLine + 1
                    End If
                Loop While nLine >= 0 AndAlso nLine <= nEnd
                nStart = nEnd
            End If
            If Not bInsideQuotesBlock Then
                'Not inside a string literal block: 
                sToken = sLine.Substring(nEnd, 1)

                'Don't add space between "&" and "H"/"O" to get the full hex/octal number:
                If sToken <> "&" OrElse nEnd + 1 >= sLine.Length OrElse (StrComp(sLine.Substring(nEnd, 2), "&H", CompareMethod.Text) <> 0 AndAlso _
                        StrComp(sLine.Substring(nEnd, 2), "&O", CompareMethod.Text) <> 0) Then
                    'Break line but keep operator which is added as a break point:
                    sLine = sLine.Substring(0, nEnd) & " " & sToken & " " & sLine.Substring(nEnd + 1)
                End If
                ' The inserted space moves the character to nEnd + 1, so the search resumes at
                ' nEnd + 2. A '&' that starts '&H' or '&O' is not spaced, so a hex or octal number
                ' stays one word.
                nEnd = sLine.IndexOfAny(anc, nEnd + 2)
            Else
                'Inside quotes block, don't break the line:
                nEnd = sLine.IndexOfAny(anc, nEnd + 1)
            End If
        End While

        'Now we have sLine with space added before and after every processing character.
        'Split the code line into "words", i.e. each word is either a string literal, or points to a function, variable, 
        'value, special symbol,... (erverything that's not whitespace):
        'Note: splitting will turn use 3 double quotes for one double quote in the code, e.g., """" gets turned
        '      into '"""' by splitting.
        asParts = sLine.Split(New Char() {""""c})

        'Rather than splitting at every double quote, combine the words with a double quote in between them again:
        'Remove odd tabs and spaces:
        For i = 0 To asParts.Length - 1 Step 2
            ' Even indexes of the quote split are code, odd ones literal contents. Tabs become
            ' spaces and runs of spaces collapse, so the Replace calls below see exactly one space
            ' inside a split operator.
            If asParts(i).Length > 0 Then
                asParts(i) = InfiniteReplace(asParts(i), vbTab, " ")
                asParts(i) = InfiniteReplace(asParts(i), "  ", " ")

                'Fix odd things like "< =" for "<=":
                asParts(i) = asParts(i).Replace("^ =", "^=")
                asParts(i) = asParts(i).Replace("* =", "*=")
                asParts(i) = asParts(i).Replace("/ =", "/=")
                asParts(i) = asParts(i).Replace("\ =", "\=")
                asParts(i) = asParts(i).Replace("+ =", "+=")
                asParts(i) = asParts(i).Replace("- =", "-=")
                asParts(i) = asParts(i).Replace("& =", "&=")
                asParts(i) = asParts(i).Replace("> >", ">>")
                asParts(i) = asParts(i).Replace("< <", "<<")
                asParts(i) = asParts(i).Replace("< >", "<>")
                asParts(i) = asParts(i).Replace("> =", ">=")
                asParts(i) = asParts(i).Replace("= >", "=>")
                asParts(i) = asParts(i).Replace("< =", "<=")
                asParts(i) = asParts(i).Replace("= <", "=<")
            End If
        Next i

        'Split line into words: 
        'Copy words tokens into sToken variable, and if it's a string literal,
        'put it back together:
        For i = 0 To asParts.Length - 1
            If i Mod 2 = 0 Then
                'Words token:
                'Split token into words:
                If asParts(i).Length > 0 Then
                    ' Splitting on both space and tab with empty entries removed leaves only real
                    ' words.
                    asTmp = asParts(i).Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)

                    'Copy token words tokens into sToken variable:
                    nToken = asWords.Length
                    ReDim Preserve asWords(nToken + asTmp.Length - 1)
                    Array.ConstrainedCopy(asTmp, 0, asWords, nToken, asTmp.Length)
                End If
            Else
                'String literal token: allow for "This is a string literal of one "" char for double
                'double quotes:
                If i = 0 OrElse asParts(i - 1).Length > 0 OrElse asWords.Length = 0 Then
                    ReDim Preserve asWords(asWords.Length)
                    asWords(asWords.Length - 1) = ""
                End If
                asWords(asWords.Length - 1) &= """" & asParts(i) & """"
            End If
        Next i

        Return asWords
    End Function

    'Function returns comment from line: if the first character is a "'" and the comment
    'is a comment, then the full line is the comment:
    Public Shared Function GetComment(ByRef sLine As String) As String
        Dim sRet As String = "", nCur As Integer, anc() As Char, bInsideString As Boolean

        'Find comment:
        anc = sLine.ToCharArray
        For nCur = 0 To anc.Length - 1
            If anc(nCur) = """"c Then
                bInsideString = Not bInsideString
            ElseIf Not bInsideString AndAlso anc(nCur) = "'"c Then
                sRet = sLine.Substring(nCur)
                sLine = sLine.Substring(0, nCur).Trim
                Exit For
            End If
        Next nCur
        Return sRet
    End Function

    Private Shared Function InfiniteReplace(ByVal sLine As String, ByVal sSearch As String, _
                                            ByVal sReplace As String) As String
        Dim sRet As String = sLine
        Do
            sLine = sRet
            sRet = sLine.Replace(sSearch, sReplace)
        Loop While sRet <> sLine
        Return sRet
    End Function

    'Token contains a VBA string constant (enclosed in double quotes):
    Private Shared Function IsStringLiteral(ByVal sToken As String) As Boolean
        Dim acToken() As Char = sToken.Trim.ToCharArray
        Return sToken.Length >= 2 AndAlso acToken(0) = """" AndAlso acToken(acToken.Length - 1) = """"
    End Function

    'Token contains a valid variable name 
    'NB: '.' may exist inside variable name or in the last character (function call):
    'e.g. "f1." and "x.VALUE"
    Friend Shared Function IsName(ByVal sToken As String, ByVal bAllowDots As Boolean) As Boolean
        Dim anc() As Char = sToken.ToCharArray
        Dim bValidCharFound As Boolean

        'First char has to be a letter or underscore:
        If Not (Char.IsLetter(anc(0)) Or anc(0) = "_"c) Then
            Return False
        Else
            For i As Integer = 1 To anc.Length - 1
                If Not (Char.IsLetterOrDigit(anc(i)) Or anc(i) = "_"c) Then
                    If anc(i) = "." AndAlso bAllowDots AndAlso i < anc.Length - 1 Then
                        'In the middle of a variable can have a .: xxx.yyy
                        ' allow
                    Else
                        Return False
                    End If
                End If
            Next i
        End If

        'Variable cannot start with an underscore "_myvar" and have no other legal character: ("_()")
        If anc(0) = "_"c Then
            For i As Integer = 1 To anc.Length - 1
                If Char.IsLetterOrDigit(anc(i)) Then
                    bValidCharFound = True
                    Exit For
                End If
            Next i
            If Not bValidCharFound Then Return False
        End If

        'Maximum name length in OmniLanguage is 1023:
        If sToken.Length > 1023 Then
            Return False
        End If

        Return True
    End Function
    Private Shared Function IsVariable(ByVal sToken As String, ByVal colVars As SortedList(Of String, TypeDeclInfo)) As Boolean
        Return colVars.ContainsKey(FixVariableNames(sToken)) AndAlso IsName(sToken, False)
    End Function

    'Token contains a function name and the 'sToken(' construct:
    Private Shared Function IsFunctionWithParenthesis(ByVal sToken As String, ByVal asChars() As Char, ByVal nIndex As Integer) As Boolean
        Return nIndex + 1 < asChars.Length AndAlso IsName(sToken, True) AndAlso asChars(nIndex + 1) = "("
    End Function

    'Token contains a number:
    Friend Shared Function IsNumber(ByVal sToken As String) As Boolean
        Static c As CultureInfo
        Dim sValue, sType As String
        If c Is Nothing Then c = New CultureInfo("en-US")

        If IsNumeric(sToken) Then Return True

        'IsNumeric does not work with scientific numbers (i.e. 412e-10):
        Dim fVal As Single
        If Single.TryParse(sToken, NumberStyles.Any, c, fVal) Then
            Return True
        End If

        'Supports:
        '   123, 123.456 -> no suffixes
        '   123.0s		-> NSE short suffix
        '   123.0i		-> NSE integer suffix
        '   123.0%		-> NSE integer suffix
        '   123.0l		-> NSE long suffix
        '   123.0&		-> NSE long suffix
        '   123.0f		-> NSE float suffix
        '   123.0F		-> NSE float suffix
        '	123.0r		-> NSE float suffix
        '   123.0d		-> NSE double suffix
        '	&H1234		-> NSE hexadecimal integer
        If sToken.Length >= 2 Then
            'Get value and (optional) suffix:
            sValue = sToken.Substring(0, sToken.Length - 1)
            If Not IsNumeric(sValue) Then Return False
            sType = sToken.Substring(sToken.Length - 1)

            'Char is a number suffix:
            Select Case sType
                Case "s", "i", "%", "l", "&", "f", "!", "r", "#", "d"
                    Return True
                Case Else
                    If sValue.StartsWith("&H") Then
                        Return True
                    Else
                        Return False
                    End If
            End Select
        End If

        Return False
    End Function

    'Token contains comment command:
    Private Shared Function IsComment(ByVal sLine As String) As Boolean
        Return sLine.StartsWith("'")
    End Function

    'Token contains the character sequence '=':
    Private Shared Function IsAssignment(ByVal asWords() As String, ByRef nAssignment As Integer) As Boolean
        Dim i, nBrackets As Integer
        nBrackets = 0
        nAssignment = -1

        'Find '=' before any brackets:
        For i = 1 To asWords.Length - 1
            If asWords(i) = "(" Then
                nBrackets += 1
            ElseIf asWords(i) = ")" Then
                nBrackets -= 1
            ElseIf nBrackets = 0 AndAlso (asWords(i) = "=" OrElse asWords(i).EndsWith("=")) Then
                nAssignment = i
                Return True
            End If
        Next i
        Return False
    End Function

    'Function checks if an expression uses the BarOffset [] operator:
    Private Shared Function UsesBaroffset(ByVal oExpr As CExprBase) As Boolean
        If TypeOf (oExpr) Is CExprOperator AndAlso CType(oExpr, CExprOperator).Operand = CExprOperator.enuOperator.enuBarOffset Then
            UsesBaroffset = True
        Else
            For Each oChild As CExprBase In oExpr.TopExpressions
                If UsesBaroffset(oChild) Then Return True
            Next oChild
            Return False
        End If
    End Function

    'Check if a name is a reserved keyword:
    Private Shared Function IsReservedKeyword(ByVal oInfo As CParseInfo, ByVal sName As String, ByVal oReturnType As System.Type) As Boolean
        Select Case sName
            Case "Open", "High", "Low", "Close", "Volume", "Bar"
                Return True
            Case "Signal", "SignalPane", "LongSignal", "ShortSignal", "ExitSignal"
                Return True
            Case "NumRec"
                Return True
        End Select

        'Is it a return type keyword (Ind1, Sig1,...)?
        If sName = GetReturnVarName(oReturnType) Then
            Return True
        ElseIf oInfo.delIsNETKeyword IsNot Nothing AndAlso oInfo.delIsNETKeyword(sName) Then
            Return True
        ElseIf oInfo.delIsOmniLanguageKeyword IsNot Nothing AndAlso oInfo.delIsOmniLanguageKeyword(sName) Then
            Return True
        End If
        Return False
    End Function
    Private Shared Function IsVBConstant(ByVal oInfo As CParseInfo, ByVal sToken As String) As Boolean
        Dim oType As System.Type = Nothing
        Dim bRet As Boolean = False
        If oInfo.delIsNETConstant IsNot Nothing Then bRet = oInfo.delIsNETConstant(sToken, oType)
        Return bRet
    End Function

    'Check if sToken has an operator:
    Private Shared Function IsOperator(ByVal sToken As String) As Boolean
        Return InStr(";+;-;*;/;\;&;^;>>;<<;<;>;=;>=;=>;<=;=<;<>;Mod;Not;And;AndAlso;Or;OrElse;XOR;To;[;", _
                     ";" & sToken & ";", CompareMethod.Text) > 0
    End Function

    'Convert string sToken to a operator enum enuOperator:
    Private Shared Function OperatorToEnum(ByVal sToken As String) As CExprOperator.enuOperator
        Select Case sToken
            Case "+" : Return CExprOperator.enuOperator.enuAdd
            Case "-" : Return CExprOperator.enuOperator.enuSubstract
            Case "*" : Return CExprOperator.enuOperator.enuMultiply
            Case "/" : Return CExprOperator.enuOperator.enuDivide
            Case "\" : Return CExprOperator.enuOperator.enuIntDivide
            Case "^" : Return CExprOperator.enuOperator.enuPowerOf
            Case "<<" : Return CExprOperator.enuOperator.enuBitwiseShiftLeft
            Case ">>" : Return CExprOperator.enuOperator.enuBitwiseShiftRight
            Case "Mod" : Return CExprOperator.enuOperator.enuModulo

            Case "And" : Return CExprOperator.enuOperator.enuAND
            Case "AndAlso" : Return CExprOperator.enuOperator.enuANDALSO
            Case "OR" : Return CExprOperator.enuOperator.enuOR
            Case "OrElse" : Return CExprOperator.enuOperator.enuORELSE
            Case "XOR" : Return CExprOperator.enuOperator.enuXOR
            Case "Not" : Return CExprOperator.enuOperator.enuNot

            Case ">" : Return CExprOperator.enuOperator.enuLarger
            Case ">=" : Return CExprOperator.enuOperator.enuLargerOrEqual
            Case "=" : Return CExprOperator.enuOperator.enuEqual
            Case "<" : Return CExprOperator.enuOperator.enuSmaller
            Case "<=" : Return CExprOperator.enuOperator.enuSmallerOrEqual
            Case "<>" : Return CExprOperator.enuOperator.enuUnEqual
            Case "&" : Return CExprOperator.enuOperator.enuConcatenate

            Case "[" : Return CExprOperator.enuOperator.enuBarOffset
            Case "To" : Return CExprOperator.enuOperator.enuSelectCaseTo

            Case Else : Return CExprOperator.enuOperator.enuNone
        End Select
    End Function

    'Compare two tokens returns true if sToken1 is lower precedence that sToken2:
    '(e.g. if sToken2 is [ or ^ or unary -, and sToken1 is *, - ' x = 20 - (-9 * 8 + [-2])'):
    Private Shared Function LowerPrecedence(ByVal sToken1 As String, ByVal sToken2 As String, _
                                            ByVal bPriorTokenIsValue As Boolean) As Boolean
        Return OperatorPrecendence(sToken1, bPriorTokenIsValue) < OperatorPrecendence(sToken2, True) OrElse _
                (OperatorPrecendence(sToken1, bPriorTokenIsValue) = OperatorPrecendence(sToken2, True) _
                 AndAlso sToken1 <> "Not")
    End Function

    'Get operator precedence:
    Private Shared Function OperatorPrecendence(ByVal sToken As String, ByVal bPriorTokenIsValue As Boolean) As Integer
        Select Case sToken
            Case "[" : Return 13
            Case "^" : Return 12
            Case "*", "/" : Return 11
            Case "\" : Return 10
            Case "Mod" : Return 9
            Case "+", "-"
                If bPriorTokenIsValue Then
                    Return 8
                Else
                    Return 50
                End If
            Case "&" : Return 7
            Case ">>", "<<" : Return 6
            Case "=", "<>", "<", "<=", "=<", ">", ">=", "=>" : Return 5
            Case "Not" : Return 4
            Case "And", "AndAlso" : Return 3
            Case "Or", "OrElse" : Return 2
            Case "XOR" : Return 1

            Case "To" : Return -1

            Case Else : Return 0
        End Select
    End Function
    Private Shared Function FixVariableNames(ByVal sVariable As String) As String
        Select Case sVariable
            Case "O" : Return "Open"
            Case "H" : Return "High"
            Case "L" : Return "Low"
            Case "C" : Return "Close"
            Case "V" : Return "Volume"
        End Select

        Return sVariable
    End Function

    'Fix function names that changed in the new OmniScript and translate function calls in general:
    Private Shared Sub FixFunctionNames(ByVal oVBA As CStatements, ByVal delTranslate As CParser.DelegateTranslateFunctionName)
        Dim oExprs() As CExprBase = oVBA.Expressions
        Dim oFunctionCall As CExprFunctionCall
        Dim oParameters(), osParameters() As CExprBase
        Dim sFunction As String
        Dim i As Integer

        'Fix parameters for functions where the '()' are optional and not given:
        For i = 0 To oExprs.Length - 1
            If TypeOf oExprs(i) Is CExprFunctionCall Then
                sFunction = ""
                oFunctionCall = CType(oExprs(i), CExprFunctionCall)
                oParameters = oFunctionCall.TopExpressions
                osParameters = Nothing

                'Fix 'Signal', 'SignalPane', 'ExitLevel' and 'ProfitLevel':
                Select Case oFunctionCall.FunctionName
                    Case "Signal"                           'Signal name changed to: Signal.Type
                        sFunction = "Signal.Type"
                        CExprBase.AddExpressions(osParameters, New CExprVariableReference("Bar"))
                    Case "SignalPane"                       'SignalPane() --> Signal.SignalPane(Bar)
                        sFunction = "Signal.SignalPane"
                        CExprBase.AddExpressions(osParameters, New CExprVariableReference("Bar"))
                    Case "ExitLevel", "Signal.ExitLevel"    'ExitLevel() --> Signal.ExitLevel(Bar)
                        sFunction = "Signal.ExitLevel"
                        If oFunctionCall.NumParameters = 0 Then
                            CExprBase.AddExpressions(osParameters, New CExprVariableReference("Bar"))
                        End If
                    Case "ProfitLevel", "Signal.ProfitLevel"    'ProfitLevel() --> Signal.ProfitLevel(Bar)
                        sFunction = "Signal.ProfitLevel"
                        If oFunctionCall.NumParameters = 0 Then
                            CExprBase.AddExpressions(osParameters, New CExprVariableReference("Bar"))
                        End If

                    Case Else
                        'Let the parser add the function call translations and add underscore if
                        'function is a Plot function:
                        If delTranslate IsNot Nothing Then
                            sFunction = delTranslate(oFunctionCall.FunctionName, True)

                            'Add underscore to newly renamed plot functions:
                            If sFunction.ToLower.StartsWith("plot") AndAlso Not sFunction.ToLower.EndsWith("trendline") Then
                                sFunction = "_" & sFunction
                            End If
                        Else
                            'Add underscore to newly renamed plot functions:
                            If oFunctionCall.FunctionName.ToLower.StartsWith("plot") AndAlso _
                                Not oFunctionCall.FunctionName.ToLower.EndsWith("trendline") Then
                                sFunction = "_" & oFunctionCall.FunctionName
                            End If
                        End If
                End Select
                CExprBase.AddExpressions(osParameters, oParameters)
                oFunctionCall.TopExpressions = osParameters
                If sFunction.Length > 0 Then oFunctionCall.FunctionName = sFunction
            End If
        Next i
    End Sub

    'Replace Bar[x] by Bar-x:
    Private Shared Sub FixBarDereference(ByVal oVBA As CStatements)
        Dim oExprs() As CExprBase = oVBA.Expressions
        Dim oExprOperator As CExprOperator
        Dim i As Integer

        'Replace Bar[x] expression by Bar-x:
        For i = 0 To oExprs.Length - 1
            If TypeOf oExprs(i) Is CExprOperator Then
                oExprOperator = CType(oExprs(i), CExprOperator)
                If oExprOperator.Operand = CExprOperator.enuOperator.enuBarOffset AndAlso oExprOperator.LeftExpression.GenerateCode() = "Bar" Then
                    oExprOperator.Operand = CExprOperator.enuOperator.enuSubstract
                End If
            End If
        Next i
    End Sub

    'Make sure char case is fixed (e.g., "close" -> "Close"):
    Private Shared Function FixVariableCase(ByVal sVariable As String, ByVal colVars As SortedList(Of String, TypeDeclInfo)) As String
        If colVars.ContainsKey(sVariable) Then
            Return colVars(sVariable).sVarName
        Else
            Return sVariable
        End If
    End Function

    'Make sure that "SYstem.Text.strIng" == "System.Text.String":
    Private Shared Function FixTypeCase(ByVal sType As String) As String
        Dim asParts() As String, i As Integer
        asParts = sType.Split(New Char() {"."c})
        For i = 0 To asParts.Length - 1
            asParts(i) = asParts(i).ToLower
            Mid(asParts(i), 1, 1) = Mid(asParts(i), 1, 1).ToUpper
        Next i
        Return String.Join(".", asParts)
    End Function

    'Dump the reverse polish notation tokens to string:
    Private Shared Function DumpRPN(ByVal oRPN As List(Of TypeRPN)) As String
        Dim sRet As String = ""
        Dim i As Integer

        For i = 0 To oRPN.Count - 1
            sRet &= oRPN(i).sToken & " "
        Next i
        Return sRet.Trim
    End Function

    'Convert the expressions of a collection of CStatements to a string:
    Friend Shared Function DumpExpressionsFromStatements(ByVal oVBA As CStatements) As String
        Dim sRet As String = ""
        Dim oExprs() As CExprBase = oVBA.Expressions, i As Integer

        For i = 0 To oExprs.Length - 1
            sRet &= oExprs(i).ToString & vbCrLf
        Next i

        Return sRet.Trim
    End Function

    'Convert a collection of CStatements to a string:
    Friend Shared Function DumpTokens(ByVal oVBA As CStatements) As String
        Dim sRet As String = ""
        Dim oStmts() As CStatementBase = oVBA.Statements, i As Integer
        For i = 0 To oStmts.Length - 1
            sRet &= oStmts(i).ToString & vbCrLf
        Next i
        Return sRet.Trim
    End Function

End Class
