' Text helpers for a translator that rewrites a line-oriented script into VB source. They match
' brackets and quotes, strip parentheses, split argument lists at top-level commas, swap
' identifiers by whole-word regex, replace relational and logical operators with '|' separators,
' and produce numbered temporary names. Most members are Shared string functions; the instance
' members share the tables held on the object. InitLineNumberAndCheckReturn fills moOriFile (line
' text to line numbers) and moSortedOriFile (line number to text), and AddToErrors, FindOriLines,
' FindOriLineNum, IsExpInOriFile and GetEndLineForInequation search those tables, so it has to run
' on the script before those lookups find anything. Option Compare Text makes plain string '='
' tests and Select Case on strings case-insensitive throughout.
Option Compare Text

Imports System.Text.RegularExpressions
Imports CallaRo

''' <summary>
''' Holds Shared helpers, which touch no object state, next to instance members that work on the
''' line, keyword and error tables below.
''' </summary>
Public Class CParserUtils

    ''' <summary>
    ''' Prefixes for generated names. TempVarName, TempArrayVarName and GetTheLargest append a
    ''' running number to them, and GetInternalFnNameOnly and the error code look for them in text.
    ''' </summary>
    Public Const FUNCNAME = "_NAFunction"
    Public Const EXPARRVAR = "_NAExpArrVar"
    Public Const EXPVAR = "_NAExpVar"
    Public Const LANGARRVAR = "_NAArrVar"
    Public Const LANGVAR = "_NAVar"
    Public Const LANGLOOP = "_NALoopVar"
    Public Const EXPLOOP = "_NAExpLoopVar"
    Public Const BOOLVAR = "_NABoolVar"

    ''' <summary>
    ''' Shared instance returned by GetInstance. The constructor overwrites it, so the most recently
    ''' built object is the one handed out.
    ''' </summary>
    Private Shared moUtils As CParserUtils
    ''' <summary>
    ''' Maps trimmed script line text to its line number. When the same text occurs on several
    ''' lines, the value becomes the numbers joined by '|', e.g. '3|17'. Keys are compared
    ''' case-insensitively.
    ''' </summary>
    Private moOriFile As Hashtable
    Private moErrors As ArrayList
    Private moConvFile As Hashtable
    ''' <summary>
    ''' Maps each line number to its trimmed text, blank lines included. It is kept in number order
    ''' so GetEndLineForInequation can walk the script by index.
    ''' </summary>
    Private moSortedOriFile As SortedList
    ''' <summary>
    ''' Names of array variables, consulted by GetBarNum. It stays Nothing until a caller assigns
    ''' ArrayVariableNamesList.
    ''' </summary>
    Private moArrVarNamesList As SortedList
    Private gbDebug As Boolean = True
    Private mbIIFFlag As Boolean
    Private msLoopInit As String
    Private msLoopEnd As String
    ''' <summary>
    ''' Maps an expression to the bar script built for it. AddToCombinedOptList keeps the first
    ''' value given for a key, and FindOriLineNum substitutes that value before searching the
    ''' original lines.
    ''' </summary>
    Private moCombinedOptLists As SortedList
    ''' <summary>
    ''' Keyword table. ReverseExp reads the values under 'H', 'L', 'O', 'C' and 'V', and ConvertExp
    ''' reads the one under 'bar'.
    ''' </summary>
    Private moKeyWordTable As SortedList
    Private moExtraLines As Hashtable
    ''' <summary>
    ''' Key is the original function call text and value is the generated variable name.
    ''' FindFnCallByInternalVariable reads it in reverse to recover the call from a generated name.
    ''' </summary>
    Private moExpFunc As SortedList
    ''' <summary>
    ''' Bar keyword as written in the script, set by SetBarVarName and used by ReplaceBar.
    ''' msBarLoopVar is the loop variable that replaces it in FindOriLineNum.
    ''' </summary>
    Private msBar As String
    Private msBarLoopVar As String
    ''' <summary>
    ''' Upper-cased, trimmed names without duplicates. AddVariableIntoLoopConditionList fills it and
    ''' CompareVariableToLoopCondition searches it.
    ''' </summary>
    Private moConditionVariableList As ArrayList
    ''' <summary>
    ''' When set, FindTheMaxNumOfBars records every non-numeric bar index into the loop condition
    ''' list.
    ''' </summary>
    Private mbNeedToCompare As Boolean
    ''' <summary>
    ''' Chooses the open|close pair that GetBracketType returns, and so what FindClosingPosition
    ''' matches.
    ''' </summary>
    Public Enum enumBracketType
        enumSquare
        enumParenthesis
        enumCurly
    End Enum

    ''' <summary>
    ''' The line and keyword tables use case-insensitive comparers, so lookups ignore case.
    ''' moArrVarNamesList and moExpFunc stay Nothing until assigned through their properties.
    ''' </summary>
    Friend Sub New()
        moOriFile = New Hashtable(New CaseInsensitiveHashCodeProvider(), New CaseInsensitiveComparer())
        moSortedOriFile = New SortedList(New CaseInsensitiveComparer())
        moCombinedOptLists = New SortedList(New CaseInsensitiveComparer())
        moKeyWordTable = New SortedList(New CaseInsensitiveComparer())
        moErrors = New ArrayList
        moExtraLines = New Hashtable
        moConditionVariableList = New ArrayList
        ' Registers this object as the shared instance, replacing any earlier one.
        moUtils = Me
    End Sub

    ''' <summary>
    ''' Hands out the internal list itself, so callers see the live contents and can change them.
    ''' </summary>
    Public  ReadOnly Property LoopConditionVariables As ArrayList
        Get
            Return moConditionVariableList
        End Get
    End Property

    Public  Property NeedToCompareLoopCondition As Boolean
        Get
            Return mbNeedToCompare
        End Get
        Set( value As Boolean)
            mbNeedToCompare = value
        End Set
    End Property

    ''' <summary>
    ''' Reset to False by InitLineNumberAndCheckReturn at the start of each run.
    ''' </summary>
    Public ReadOnly Property HadIIF() As Boolean
        Get
            Return mbIIFFlag
        End Get
    End Property

    Public Property FunctionVariable() As SortedList
        Get
            Return moExpFunc
        End Get
        Set(ByVal Value As SortedList)
            moExpFunc = Value
        End Set
    End Property

    Public Property KeyWordPairTable() As SortedList
        Get
            Return moKeyWordTable
        End Get
        Set(ByVal Value As SortedList)
            moKeyWordTable = Value
        End Set
    End Property

    Public Property LoopInitValue() As String
        Get
            Return msLoopInit
        End Get
        Set(ByVal Value As String)
            msLoopInit = Value
        End Set
    End Property

    Public Property LoopEndValue() As String
        Get
            Return msLoopEnd
        End Get
        Set(ByVal Value As String)
            msLoopEnd = Value
        End Set
    End Property

    Public ReadOnly Property ExtraLines() As Hashtable
        Get
            Return moExtraLines
        End Get
    End Property

    Public Property OriFile() As Hashtable
        Get
            Return moOriFile
        End Get
        Set(ByVal Value As Hashtable)
            moOriFile = Value
        End Set
    End Property

    Public Property ArrayVariableNamesList() As SortedList
        Get
            Return moArrVarNamesList
        End Get
        Set(ByVal value As SortedList)
            moArrVarNamesList = value
        End Set
    End Property

    ''' <summary>
    ''' Messages built by AddToErrors, each starting with 'Line:' or 'Line '.
    ''' </summary>
    Public Property ErrorList() As ArrayList
        Get
            Return moErrors
        End Get
        Set(ByVal value As ArrayList)
            moErrors = value
        End Set
    End Property

    ''' <summary>
    ''' The expression is a pair parentheses and has nothing in between them
    ''' </summary>
    ''' <param name="sExp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function IsEmptyParenthese(sExp As String) As Boolean
        ' After the outer trim, only one '(' at the start and one ')' at the end are removed, and
        ' inner spaces are not trimmed. So '()' gives True, '( )' leaves ' ' and gives False, a
        ' lone '(' gives False, and a lone ')' gives True.
        If sExp Is Nothing OrElse sExp.Length = 0 Then
            Return False
        End If

        sExp = sExp.Trim()
        If sExp.Length = 0 Then
            Return False
        End If

        If sExp(0) = "(" Then
            sExp = Right(sExp, sExp.Length - 1)
        End If

        If sExp Is Nothing OrElse sExp.Length = 0 Then
            Return False
        End If

        If sExp(sExp.Length - 1) = ")" Then
            sExp = Left(sExp, sExp.Length - 1)
        End If

        If sExp Is Nothing OrElse sExp.Length = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Discards the prefix that the other overload reports.
    ''' </summary>
    Friend Shared Function RemoveOuterParentheses(ByVal sStr As String, ByVal bPairOnly As Boolean) As String
        Return RemoveOuterParentheses(sStr, Nothing, bPairOnly)

    End Function

    ''' <summary>
    ''' Peels wrapping parentheses in a loop and reports through sPref the part of the trimmed input
    ''' that comes before the result. With bPairOnly, only a leading '(' whose match is the last
    ''' character is removed: '((a+b))' becomes 'a+b' and '(a)+(b)' is left alone. Without it, stray
    ''' or unmatched parentheses at either end are cut as well.
    ''' </summary>
    Friend Shared Function RemoveOuterParentheses(ByVal sStr As String, ByRef sPref As String, ByVal bPairOnly As Boolean) As String
        Dim nOpen As Integer, nClose As Integer
        Dim sOriStr As String

        ' '()' is returned exactly as given, before any trimming.
        If IsEmptyParenthese(sStr) Then
            Return sStr
        End If

        If sStr Is Nothing Then
            Return sStr
        End If

        ' Trimmed copy of the input, kept so the prefix can be found after the loop.
        sOriStr = sStr.Trim
        If sStr Is Nothing OrElse sStr.Length = 0 Then
            Return sStr
        End If

        sStr = sStr.Trim()
        If sStr.Length = 0 Then
            Return sStr
        End If

        Do
            nOpen = 0

            ' FindClosingPosition rewrites nOpen. On a clean match it equals the returned close;
            ' when another ')' follows with no later '(', it lands beyond the returned close. The
            ' branches below rely on that.
            If sStr(0) = "(" Then
                ' The loop starts with (
                nClose = FindClosingPosition(sStr, nOpen)
                ' Three cases. The first '(' may close at the last character, in which case the
                ' pair is stripped and the loop repeats. An extra ')' may follow the match: '(a))'
                ' gives nClose 2 and nOpen 3 and becomes 'a'. Or the '(' never closes, so '(a+b'
                ' loses its leading '('. The last two apply only when bPairOnly is False; anything
                ' else ends the loop.
                If nClose <> -1 AndAlso nClose = sStr.Length - 1 Then
                    'The loop starts with ( and ends with )
                    sStr = sStr.Substring(1, nClose - 1)
                ElseIf Not bPairOnly AndAlso nClose <> -1 AndAlso nOpen > nClose AndAlso nClose - 1 > 0 Then
                    ' Removing duplicated )
                    sStr = sStr.Substring(1, nClose - 1)
                ElseIf Not bPairOnly AndAlso nClose = -1 AndAlso sStr.Length - 1 > nOpen Then
                    ' No closing ) for the leading (
                    sStr = Right(sStr, sStr.Length - nOpen - 1).Trim()
                Else
                    Exit Do
                End If
            Else

                ' Input that does not start with '('. With no '(' at all, text from the first ')'
                ' onward is cut, so 'a+b)' becomes 'a+b'. Otherwise the text is cut before the
                ' first '(' only when a surplus ')' follows its match, so 'f(x))' becomes 'f'
                ' while 'f(x)' stays.
                If Not bPairOnly Then
                    nOpen = sStr.IndexOf("(")
                    If nOpen = -1 Then
                        ' There is no ( occurred. Handles ).
                        nClose = sStr.IndexOf(")")
                        If nClose <> -1 Then
                            sStr = (sStr.Substring(0, nClose)).Trim()
                        End If
                        Exit Do
                    End If
                    nClose = FindClosingPosition(sStr, nOpen)
                    If nClose <> nOpen AndAlso nClose > 0 Then
                        sStr = sStr.Substring(0, nOpen)
                    End If
                End If
                Exit Do
            End If
        Loop
        ' The prefix is whatever precedes the first occurrence of the result in the trimmed input,
        ' e.g. '(' for '(a)'.
        nOpen = sOriStr.IndexOf(sStr)  ' Find the prefix part
        sPref = sOriStr.Substring(0, nOpen)

        Return sStr.Trim()

    End Function


    ''' <summary>
    ''' Form a longest function variable first substring set.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function FormSubSet(ByVal asVars() As String, ByVal sVar As String, ByVal nIndex As Integer) As ArrayList
        Dim alSubSet As New ArrayList
        Dim nTemp, nSub As Integer
        Dim sSubVar As String
        Dim bSuccess As Boolean = False
        ' Builds the list of later names that contain sVar, each placed before the first entry it
        ' contains, and then adds sVar itself last. With sVar '_NAFunction1' and later names
        ' '_NAFunction12' and 'x', the result is '_NAFunction12', '_NAFunction1'.
        sVar = RemoveOuterParentheses(sVar, False).Trim

        ' First loop contains only substrings
        For nTemp = (nIndex + 1) To asVars.Length - 1
            sSubVar = asVars(nTemp).Trim()
            ' Only entries after nIndex are examined. An entry equal to sVar, ignoring case, is
            ' skipped because sVar is appended at the end.
            If StrComp(sSubVar, sVar, CompareMethod.Text) <> 0 Then
                ' Make sure it contains __NAFunction...
                If InStr(sSubVar, sVar, CompareMethod.Text) < 1 Then
                    '__NAFunction... doesn't include this variable. 
                    'We do not handle the case if the variable is not first one., for example:  _NAFunction1 + 1, 
                    'It is up to the user to change layout of script.
                    Continue For
                End If
                ' ArrayList.Contains compares with Equals, so this duplicate test is
                ' case-sensitive, unlike the InStr tests around it.
                If Not alSubSet.Contains(sSubVar) Then
                    bSuccess = False
                    For nSub = 0 To alSubSet.Count - 1
                        ' Inserting ahead of the first entry it contains keeps every longer name
                        ' before the shorter names inside it.
                        If InStr(sSubVar, CStr(alSubSet(nSub)), CompareMethod.Text) >= 1 Then 'If Instr is less than 1, if means the later is not a substring of former. We will skip.
                            '_NAFunction -->    _NAFunction, _NAFunction1
                            '_NAFunction1 -->  _NAFunction1
                            alSubSet.Insert(nSub, sSubVar)
                            bSuccess = True
                            Exit For
                        End If
                    Next
                    If Not bSuccess Then
                        alSubSet.Add(sSubVar)
                    End If
                End If

            End If

        Next
        'Final loop contains variable itself
        alSubSet.Add(sVar)
        Return alSubSet
    End Function

    ''' <summary>
    ''' Form longest function variable names first list;
    ''' If Variable array size isn't changed after one loop, quit the loop;
    ''' </summary>
    ''' <param name="asVars">Array Stores function variable names</param>
    ''' <returns>String array</returns>
    ''' <remarks></remarks>
    Public Shared Function MoveLongestFnFront(ByVal asVars() As String) As String()
        Dim sVar As String
        Dim nVar, nSub As Integer
        Dim asTemp(asVars.Length - 1) As String
        Dim alSubSet As ArrayList
        Dim alVars As New ArrayList

        ' Works on a copy, so the caller's array is untouched. Numbers are added once as they are.
        ' Every other name brings in the longer later names that contain it, placed before itself.
        ' So {'_NAFunction1', '_NAFunction12'} comes back as {'_NAFunction12', '_NAFunction1'},
        ' and a replace done in that order never hits the shorter name inside the longer one
        ' first.
        Array.Copy(asVars, asTemp, asVars.Length)

        'First loop contains ONLY substrings
        For nVar = 0 To asVars.Length - 1
            sVar = asTemp(nVar).Trim

            If IsNumeric(sVar) Then
                ' Number does not need to be loaded
                If Not alVars.Contains(sVar) Then
                    alVars.Add(sVar)
                End If
            Else
                alSubSet = FormSubSet(asTemp, sVar, nVar)
                For nSub = 0 To alSubSet.Count - 1
                    If Not alVars.Contains(alSubSet(nSub)) Then
                        alVars.Add(alSubSet(nSub))
                    End If
                Next
            End If

            ' Stops as soon as the output holds as many entries as the input. With repeated or
            ' case-variant names that count may never be reached, and every element is then
            ' visited.
            If alVars.Count = asVars.Length Then
                ' We should have all variables collected before this
                ' and exit.
                Exit For
            End If
        Next
        asTemp = CType(alVars.ToArray(GetType(String)), String())
        Return asTemp
    End Function

    ''' <summary>
    ''' Find the leftmost occurence of any of the strings given by asStr().
    ''' Return -1 if none of the strings exist in sSource
    ''' </summary>
    ''' <param name="sSource">String to be</param>
    ''' <param name="bBitWise">Text to be converted if bitwise </param>
    ''' <remarks>8/19/04</remarks>
    Public Shared Function IndexOfAnyInString(ByVal sSource As String, ByVal asStr() As String, ByVal bBitWise As Boolean) As Integer
        ' Searches from the start of sSource.
        Return (IndexOfAnyInString(0, sSource, asStr, bBitWise))
    End Function

    ''' <summary>
    ''' Returns the 0-based position of the leftmost token of asStr found at or after nStartPos,
    ''' ignoring case, or -1 if none is found. Hits inside the first quoted span of sSource are
    ''' dropped. With bBitWise each token must be followed by a space, so 'And' matches in 'a And b'
    ''' but not in 'AndAlso'. Only the first occurrence of each token is tested.
    ''' </summary>
    Friend Shared Function IndexOfAnyInString(ByVal nStartPos As Integer, ByVal sSource As String, ByVal asStr() As String, ByVal bBitWise As Boolean) As Integer
        Dim nCnt As Integer, nPos As Integer
        Dim nLeft As Integer = -1
        Dim sQuote As String = """"
        Dim nQuo As Integer = sSource.IndexOf(sQuote)
        Dim nEnd As Integer
        Dim nPairedQuote As Boolean

        ' Only the first quote and its closing partner are located. When that quote never closes,
        ' nEnd is -1 and every hit from the quote onward is rejected.
        If nQuo > -1 Then  ' It should always start at outside a string
            nEnd = FindClosedQuote(sSource, nQuo, nPairedQuote)
        End If

        For nCnt = 0 To asStr.Length - 1
            If bBitWise Then
                ' InStr is 1-based, hence nStartPos + 1 here and the - 1 on the way out.
                nPos = InStr(nStartPos + 1, sSource, asStr(nCnt) & " ", CompareMethod.Text)
            Else
                nPos = InStr(nStartPos + 1, sSource, asStr(nCnt), CompareMethod.Text)
            End If


            ' Worked case, bitwise, with token 'or' in 'a "x or" or b'. The quote at 2 closes at
            ' 7. 'or ' first appears at 1-based 10, which is beyond 7, so the result is 9.
            If nQuo = -1 OrElse nPos < nQuo OrElse (nEnd <> -1 AndAlso nPos > nEnd) Then
                ' We make sure string are not in a string
                If nPos > 0 AndAlso (nPos < nLeft OrElse nLeft = -1) Then
                    nLeft = nPos
                End If
            End If
        Next

        If nLeft = -1 Then
            Return nLeft
        Else
            Return nLeft - 1
        End If
    End Function

    ''' <summary>
    ''' Build a case-insensitive pattern for a variable name
    ''' </summary>
    ''' <param name="sVar"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function VarPatterns(sVar As String) As String

        Dim nIdx As Integer
        Dim [cChar] As Char
        Dim sTempVar As String = Nothing
        ' Gives each character its own regex class. Letters list both cases, so 'Hi' becomes
        ' '[hH][iI]'. '^' and '[' get an extra '[' in their class so they are read literally.
        ' Anything else, such as '.', becomes '[.]' and matches only itself.
        For nIdx = 0 To sVar.Length - 1
            [cChar] = sVar(nIdx)
            sTempVar &= "["
            If Char.IsLetter([cChar]) Then
                sTempVar &= Char.ToLower([cChar])
                sTempVar &= Char.ToUpper([cChar])
            ElseIf [cChar] = "^"c OrElse [cChar] = "["c Then   ' ^
                sTempVar &= "[" & [cChar]
            Else
                sTempVar &= [cChar]
            End If
            sTempVar &= "]"
        Next
        Return sTempVar
    End Function
    ''' <summary>
    ''' Replace a string with another. No bracket around for sOld
    ''' </summary>
    ''' <param name="sOriExp"></param>
    ''' <param name="sOld"></param>
    ''' <param name="sNew"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReplaceStringWith(sOriExp As String, sOld As String, sNew As String) As String
        ' Uses the pattern that also refuses a name followed by '['.
        Return ReplaceStringWith(sOriExp, sOld, sNew, True)
    End Function
    ''' <summary>
    ''' Replace a string with another
    ''' </summary>
    ''' <param name="sOriExp"></param>
    ''' <param name="sOld"></param>
    ''' <param name="sNew"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReplaceStringWith(sOriExp As String, sOld As String, sNew As String, bPatternWithBracket As Boolean) As String

        Dim re As Regex
        Dim sExpPattern As String
        Dim cMatch, mNext As Match
        Dim sReplacer As String
        Dim sWord As String = Nothing
        ' Nothing changes when sOld is blank or equals sNew ignoring case. Those early returns
        ' hand back the input without the padding added below.
        sOld = sOld.Trim()
        sNew = sNew.Trim()
        If sOld Is Nothing OrElse sOld.Length = 0 Then
            Return sOriExp
        End If

        If StrComp(sOld, sNew, CompareMethod.Text) = 0 Then
            Return sOriExp
        End If


        sOld = VarPatterns(sOld)


        ' Replace old variable name with new one
        ' We only allow a @#$.()! character followed by the variable name
        ' This is to avoid variable name being a substring of another variable
        If bPatternWithBracket Then
            ' The pattern is one character that is not a dot or word character, then the name,
            ' then one character outside the listed set. So 'x' is replaced in 'a+x*2' but not in
            ' 'y.x', 'xy', 'x(' or 'x!'. With bPatternWithBracket, 'x[1]' is refused too; without
            ' it, that 'x' is replaced.
            sExpPattern = "[^.\w]" & sOld & "[^a-zA-Z0-9._([!&#@%]"
        Else
            sExpPattern = "[^.\w]" & sOld & "[^a-zA-Z0-9._(!&#@%]"
        End If
        ' The padding gives a name at either end of the text a neighbour character to match, and
        ' it stays in the returned string.
        sOriExp = " " & sOriExp & " "
        ' Matches cannot share a boundary character. In ' a+a ', the first pass changes only the
        ' first 'a', because its match consumed the '+'. The second pass, run on the updated text,
        ' gets the other one, so replacing a with b gives ' b+b '.
        For nCnt As Int16 = 0 To 1
            re = New Regex(sExpPattern, RegexOptions.IgnoreCase)
            cMatch = re.Match(sOriExp)

            While cMatch.Success
                ' The whole match, boundaries included, is rewritten, and then every copy of it in
                ' the string is replaced. This also covers other occurrences with the same
                ' boundary characters.
                sReplacer = cMatch.Value
                re = New Regex(sOld, RegexOptions.IgnoreCase)
                mNext = re.Match(sReplacer)
                If mNext.Success Then
                    sWord = sReplacer.Replace(mNext.Value, sNew)
                End If
                sOriExp = sOriExp.Replace(sReplacer, sWord)
                ' NextMatch keeps walking the text as it was when this pass began.
                cMatch = cMatch.NextMatch
            End While
        Next

        Return sOriExp
    End Function

    ''' <summary>
    ''' Replace a substring which is not nested in {} or "" with another
    ''' </summary>
    ''' <param name="sLine"></param>
    ''' <param name="sOld"></param>
    ''' <param name="sNew"></param>
    ''' <returns></returns>
    ''' <remarks>7/5/05</remarks>
    Friend Shared Function ReplaceNonString(ByVal sLine As String, ByVal sOld As String, ByVal sNew As String, ByVal bInFunction As Boolean) As String
        Dim nPos, nCnt As Integer
        Dim bOpenQuote, bCloseQuote As Boolean
        Dim nOldQuotePos As Integer = -1
        sLine = sLine.Trim()
        Dim sInQuoteString, sOriInQuoteString As String
        Dim nAfter As Integer
        Dim bBeginInstringFlag As Boolean
        ' Positions are read from sLine while edits go into the copy sTempReplocate. A match must
        ' be followed by the end of the line, a space, ',', ')' or ']'; the character before it is
        ' not checked.
        Dim sTempReplocate As String = sLine
        sOld = sOld.Trim()
        'This function will just replace a string if the string is
        '(1)Not a part of another string
        '(2)Not in Quotes of a function variable.
        If bInFunction Then
            ' With bInFunction the scan starts just after the first '(', so a function name in
            ' front is never touched. With no '(', IndexOf gives -1 and the scan starts at 0.
            nAfter = sLine.IndexOf("(") + 1
            If nAfter < 0 Then Return Nothing

        End If
        For nPos = nAfter To sLine.Length - 1
            Dim [cChar] As Char
            [cChar] = sLine(nPos)
            ' Quote state works as follows. Before any quote both flags are False. The first quote
            ' opens a string, a closing quote sets bCloseQuote, and a further quote clears it so
            ' the string is open again. Matching runs only in the two outside states.
            If [cChar] = """" Then
                If Not bOpenQuote Then


                    bOpenQuote = True
                    If nPos > nAfter Then 'Make sure the last qoute is closed and the old string is found between the quotes
                        ' On the first quote, the text before it is handed to ReplaceStrInRange.
                        ' That text starts at the line start, or just past a match found earlier.
                        sTempReplocate = ReplaceStrInRange(sTempReplocate, nOldQuotePos + 1, nPos - 1, sOld, sNew, bBeginInstringFlag)
                    End If
                Else
                    If bCloseQuote Then

                        bCloseQuote = False
                    Else
                        '(1) The quote is the last character
                        '(2) The quote is not a doubled quote

                        If nPos = sLine.Length - 1 Then
                            bCloseQuote = True
                            nOldQuotePos = nPos
                        ElseIf sLine(nPos - 1) <> """" AndAlso sLine(nPos + 1) <> """" Then
                            bCloseQuote = True
                            nOldQuotePos = nPos
                        End If
                    End If

                End If
            End If

            If (bOpenQuote AndAlso bCloseQuote) OrElse Not bOpenQuote AndAlso Not bCloseQuote Then
                ' nCnt counts how many characters of sOld have matched in a row, ignoring case.
                ' Any mismatch restarts it at 0.
                If Char.ToLower([cChar]) = Char.ToLower(sOld(nCnt)) Then
                    nCnt += 1
                    If nCnt = sOld.Length Then
                        If nPos = sLine.Length - 1 OrElse (sLine(nPos + 1) = " "c OrElse sLine(nPos + 1) = ","c OrElse sLine(nPos + 1) = ")"c OrElse sLine(nPos + 1) = "]"c) Then
                            '(a):  bar ... at the end of string 
                            ' (b): bar ... before quote 
                            ' (c) before space
                            If nPos = sLine.Length - 1 Then
                                ' After a closed string, the segment runs from just past the last
                                ' quote or match through the match, one character further when not
                                ' at the end, and every copy of it is replaced. Before any quote,
                                ' only the matched characters are replaced, in place.
                                If bOpenQuote AndAlso bCloseQuote Then
                                    ' This means it has already been replaced.
                                    sOriInQuoteString = sLine.Substring(nOldQuotePos + 1, nPos - nOldQuotePos)
                                Else
                                    sOriInQuoteString = sLine.Substring(nPos - sOld.Length + 1, sOld.Length)
                                End If
                            Else

                                If bOpenQuote AndAlso bCloseQuote Then
                                    sOriInQuoteString = sLine.Substring(nOldQuotePos + 1, nPos - nOldQuotePos + 1)
                                Else

                                    sOriInQuoteString = sLine.Substring(nPos - sOld.Length + 1, sOld.Length)
                                End If
                            End If

                            sInQuoteString = sOriInQuoteString
                            ' The segment is lower-cased before the replace, so its other
                            ' characters come back lower-case. In 'Print("bar", bar)' with sOld
                            ' 'bar' and sNew 'i', the quoted bar is inside a string and skipped.
                            ' The second one gives the segment ', bar)', and the result is
                            ' 'Print("bar", i)'.
                            sInQuoteString = sInQuoteString.ToLower.Replace(sOld.ToLower, sNew)

                            If bOpenQuote AndAlso bCloseQuote Then 'part of a quote string
                                sTempReplocate = sTempReplocate.Replace(sOriInQuoteString, sInQuoteString)
                            Else

                                sTempReplocate = ReplacePartOfString(nPos - sOld.Length + 1, nPos + 1, sLine, sOriInQuoteString, sInQuoteString)
                            End If

                            ' Later segments start after this match.
                            nOldQuotePos = nPos
                            nCnt = 0
                        Else
                            nCnt = 0
                        End If

                    End If
                Else
                    nCnt = 0
                End If

            Else

                nCnt = 0
            End If

        Next
        Return sTempReplocate.Trim()
    End Function

    ''' <summary>
    ''' Removing space between variable and ( , parameter and ) for nonstrings.For example, 
    ''' if PreviousClose() -(bar()*12+1)=40 then
    ''' </summary>
    ''' <param name="sExpression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function RemoveSpaceForNonStrings(sExpression As String, nLineNum As Integer) As String
        Dim nFreq As Integer, nSncFreq As Integer
        Dim sSubStr As String

        Dim bSucess As Boolean

        Dim asSubStr As String() = Nothing
        Dim sChar As String
        Dim nIdx, nValIndex As Integer
        Dim sNewString As String = Nothing, sEndOfString As String = Nothing
        ' Without quotes, every space goes. Otherwise the text is cut into pairs of (text before a
        ' quote, quoted string) using FindClosedQuote. Spaces are removed from the unquoted pieces
        ' only, and whatever follows the last closing quote is appended as it is. So 'If a = "x y"
        ' Then' becomes 'Ifa="x y" Then'.
        nFreq = sExpression.IndexOf(""""c)
        nValIndex = 0 'next valid index
        If nFreq = -1 Then

            Return sExpression.Replace(" ", "")
        End If
        While nFreq <> -1
            nSncFreq = FindClosedQuote(sExpression, nFreq, bSucess)
            ' An unclosed quote returns the input unchanged.
            If Not bSucess Then
                Return sExpression
            End If

            If asSubStr Is Nothing Then
                ' The array grows by two slots each round: one for the text before the quote and
                ' one for the quoted string.
                ReDim asSubStr(1)
            Else
                ReDim Preserve asSubStr(asSubStr.Length + 1)
            End If


            sSubStr = sExpression.Substring(nValIndex, nFreq - nValIndex)

            sChar = sExpression.Substring(nFreq, nSncFreq - nFreq + 1)
            asSubStr(asSubStr.Length - 2) = sSubStr
            asSubStr(asSubStr.Length - 1) = sChar


            nValIndex = nSncFreq + 1 'Skip last qoute
            If nValIndex < sExpression.Length Then
                nFreq = sExpression.IndexOf(""""c, nValIndex)
            Else
                Exit While
            End If

        End While

        If nValIndex < sExpression.Length Then
            sEndOfString = sExpression.Substring(nValIndex)
        End If
        If asSubStr Is Nothing OrElse asSubStr.Length = 0 Then
            Return sExpression
        End If

        For nIdx = 0 To asSubStr.Length - 1
            ' Quoted pieces are recognised by their leading quote and kept verbatim.
            If asSubStr(nIdx).Trim().StartsWith("""") Then
                sNewString &= asSubStr(nIdx)
            Else
                sNewString &= asSubStr(nIdx).Replace(" ", "")
            End If

        Next
        sNewString &= sEndOfString


        Return sNewString.Trim
    End Function


    ''' <summary>
    ''' Replaces sOld as a whole word within nStart..nEnd, ignoring case. Each match must be
    ''' followed by the span end or by a space, ',', ')' or ']'. The piece from the range start, or
    ''' from just after the previous full match, through this match is lower-cased and has sOld
    ''' swapped for sNew. Every copy of its trimmed original in the front part is then replaced.
    ''' bSuccess reports whether any match was replaced.
    ''' </summary>
    Friend Shared Function ReplaceStrInRange(ByVal sLine As String, ByVal nStart As Integer, ByVal nEnd As Integer, ByVal sOld As String, _
                                      ByVal sNew As String, ByRef bSuccess As Boolean) As String
        Dim nPos As Integer
        Dim nCnt As Integer
        Dim sInString As String
        Dim sOriInString As String
        Dim nBeginIdx As Integer
        bSuccess = False
        nBeginIdx = nStart
        ' Only the text before nEnd is edited; the remainder is copied back unchanged.
        Dim sBeginStr As String = sLine.Substring(0, nEnd)
        Dim sEndStr As String = sLine.Substring(nEnd)
        For nPos = nStart To nEnd
            If Char.ToLower(sLine(nPos)) = Char.ToLower(sOld(nCnt)) Then
                nCnt += 1

                If nCnt = sOld.Length Then
                    '(a):  bar ... at the end of string 
                    ' (b): bar ... before quote 
                    ' (c) before space
                    If nPos = nEnd OrElse (sLine(nPos + 1) = " "c OrElse sLine(nPos + 1) = ","c OrElse sLine(nPos + 1) = ")"c OrElse sLine(nPos + 1) = "]"c) Then

                        sInString = sLine.Substring(nBeginIdx, Math.Max(nCnt, nPos - nBeginIdx + 1))
                        sOriInString = sInString.Trim()
                        sInString = sInString.ToLower.Replace(sOld.ToLower, sNew)
                        sBeginStr = sBeginStr.Replace(sOriInString, sInString)
                        bSuccess = True
                        nBeginIdx = nPos + 1
                        nCnt = 0
                    Else
                        nBeginIdx = nPos + 1
                        nCnt = 0
                    End If

                End If

            Else
                nCnt = 0
            End If
        Next
        Return sBeginStr & sEndStr
    End Function

    ''' <summary>
    ''' Whether a script of the given type needs a Return statement
    ''' </summary>
    ''' <param name="nScriptType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function NeedReturnStmt(nScriptType As enumVBAScriptType) As Boolean
        ' True for the twelve script types listed, False for every other value.
        Select Case nScriptType
            Case enumVBAScriptType.vbaAddIn, enumVBAScriptType.vbaBroker, enumVBAScriptType.vbaChart, enumVBAScriptType.vbaCustom, enumVBAScriptType.vbaFormula, _
                enumVBAScriptType.vbaFunction, enumVBAScriptType.vbaIndicator, enumVBAScriptType.vbaStrategy, enumVBAScriptType.vbaPaperTrading, enumVBAScriptType.vbaRuleOrder, _
                enumVBAScriptType.vbaTechAnalysis, enumVBAScriptType.vbaStudy
                Return True
            Case Else
                Return False
        End Select

    End Function


    ''' <summary>
    ''' Creates an object only when none exists; the constructor stores itself in moUtils.
    ''' </summary>
    Friend Shared Function GetInstance() As CParserUtils
        If moUtils Is Nothing Then
            moUtils = New CParserUtils
        End If
        Return moUtils
    End Function

    ''' <summary>
    ''' Collect all corresponding line names for each Plot function.
    ''' </summary>
    ''' <param name="sScript"></param>
    ''' <param name="sErrorLine"></param>
    ''' <param name="nScriptType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetPlotLineNames(ByVal sScript As String, ByRef sErrorLine As String, nScriptType As enumVBAScriptType, ByRef nErrorFlag As enumErrorFlag) As String()
        Dim sQuotedLineName As String
        Dim asLineNames() As String = Nothing
        Dim sTemp As String = Nothing
        ' Splits on LF only; the Trim below strips a trailing CR.
        Dim asLines() As String = sScript.Split(ControlChars.Lf)
        Dim nIdx As Integer
        Dim oFnLineNames As SortedList = New SortedList(New CaseInsensitiveComparer())

        Dim sCombinedFnName As String = Nothing, sUuExistFnName As String
        Dim sNames As String

        For nIdx = 0 To asLines.Length - 1
            sTemp = asLines(nIdx).Trim()

            If sTemp.Length = 0 Then
                Continue For
            End If
            If sTemp.ToLower.StartsWith("plot") Then

                ' sCombinedFnName carries over between iterations and is not reset.
                ' GetPlotLineName leaves it unchanged when the line has no '(' past its first
                ' character.
                sQuotedLineName = GetPlotLineName(sTemp, sCombinedFnName, nScriptType = enumVBAScriptType.vbaStop)
                ' In a stop script, any plot line that yields a function name but no line name
                ' ends here. GetPlotLineName produces exactly that for 'plot', 'plothist' and
                ' 'plottrendline', and also for any call whose first argument is not a quoted
                ' string.
                If sQuotedLineName Is Nothing AndAlso Not sCombinedFnName Is Nothing AndAlso nScriptType = enumVBAScriptType.vbaStop Then
                    sErrorLine = sCombinedFnName
                    nErrorFlag = enumErrorFlag.InvalidInStop
                    Return Nothing
                ElseIf Not sQuotedLineName Is Nothing Then
                    If asLineNames Is Nothing Then
                        ReDim asLineNames(0)
                        asLineNames(0) = sQuotedLineName
                        ' oFnLineNames maps each function name to the names it used, joined by
                        ' '|'.
                        oFnLineNames.Add(sCombinedFnName, sQuotedLineName)

                    Else
                        If Not IsElementInArray(sQuotedLineName, asLineNames) Then
                            ReDim Preserve asLineNames(asLineNames.Length)
                            asLineNames(asLineNames.Length - 1) = sQuotedLineName

                            If oFnLineNames.Contains(sCombinedFnName) Then
                                sUuExistFnName = CStr(oFnLineNames(sCombinedFnName))
                                sUuExistFnName = sUuExistFnName & "|" & sQuotedLineName
                                oFnLineNames(sCombinedFnName) = sUuExistFnName
                            Else
                                oFnLineNames.Add(sCombinedFnName, sQuotedLineName)
                            End If

                        Else
                            ' A name already collected is accepted again only from a function that
                            ' used it before. 'Plot("A", x)' twice passes, but 'Plot("A", x)'
                            ' followed by 'PlotHist("A", y)' reports a duplicate.
                            sNames = "|" & CStr(oFnLineNames(sCombinedFnName)) & "|"
                            If InStr(sNames, "|" & sQuotedLineName & "|", CompareMethod.Text) = 0 Then
                                sErrorLine = sTemp
                                nErrorFlag = enumErrorFlag.DuplicatdLineName
                                Return Nothing
                            End If

                        End If


                    End If
                Else

                    ' A recognised plot function with no quoted name is an error, except
                    ' PlotLabel. Unrecognised names were set to Nothing and pass.
                    If Not sCombinedFnName Is Nothing AndAlso StrComp(sCombinedFnName, "PlotLabel", CompareMethod.Text) <> 0 Then
                        sErrorLine = sTemp
                        nErrorFlag = enumErrorFlag.MissingLineName
                        Return Nothing
                    End If

                End If
            End If

        Next
        If Not asLineNames Is Nothing Then
            Array.Sort(asLineNames)
        End If

        Return asLineNames
    End Function

    ''' <summary>
    ''' Get plot Lineanme func(...., "", ....)
    ''' </summary>
    ''' <param name="sLine"></param>
    ''' <param name="sFnName">Function name</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetPlotLineName(ByVal sLine As String, ByRef sFnName As String, bStop As Boolean) As String
        Dim nBeginPos, nClosePos As Integer
        Dim nPos As Integer
        Dim sLineName As String = Nothing, bQuoteOpen As Boolean = False
        sLine = sLine.Trim
        ' The function name is everything before the first '(', which must not be at index 0.
        nBeginPos = sLine.IndexOf("(")

        If nBeginPos <= 0 Then
            Return Nothing
        End If
        sFnName = sLine.Substring(0, nBeginPos).Trim

        ' After the '(', spaces are skipped and the first other character must open a quote. A
        ' comma inside the quotes returns Nothing, and a closing quote ends the scan. For 'Plot (
        ' "Fast Line" , x)' the name starts at 8 and closes at 17, giving 'Fast Line'.
        For nPos = nBeginPos + 1 To sLine.Length - 1

            If sLine(nPos) = """"c AndAlso Not bQuoteOpen Then
                bQuoteOpen = True
                nBeginPos = nPos + 1

            ElseIf sLine(nPos) = """"c AndAlso bQuoteOpen Then

                nClosePos = nPos
                Exit For
            ElseIf sLine.Chars(nPos) = " "c Then
                'If it is a blank, just skip it
                Continue For
            ElseIf sLine(nPos) = ","c AndAlso bQuoteOpen Then
                Return Nothing
            ElseIf Not bQuoteOpen Then
                Return Nothing
            End If
        Next

        ' Outside stop scripts, seven plot functions yield a name. Any other function name is set
        ' to Nothing, so the caller treats the line as no plot call.
        If Not bStop Then
            ' Under Option Compare Text the Case labels match regardless of case, so 'plotVolume'
            ' catches the lower-cased 'plotvolume'.
            Select Case sFnName.ToLower()
                Case "plot", "plotprice", "plotVolume", "plottrendline", "plotpricetrendline", "plotvolumetrendline", "plothist"
                    sLineName = sLine.Substring(nBeginPos, nClosePos - nBeginPos).Trim
                Case Else
                    sFnName = Nothing
            End Select
        Else
            ' In stop scripts, four functions yield a name. 'plot', 'plothist' and 'plottrendline'
            ' keep the function name but return no line name, which the caller reports as not
            ' allowed.
            Select Case sFnName.ToLower()
                Case "plotVolume", "plotprice", "plotpricetrendline", "plotvolumetrendline"
                    sLineName = sLine.Substring(nBeginPos, nClosePos - nBeginPos).Trim

                Case "plot", "plothist", "plottrendline"
                Case Else
                    sFnName = Nothing

            End Select
        End If


        Return sLineName
    End Function

    ''' <summary>
    ''' Compares case-insensitively after trimming both sides. A Nothing array holds nothing.
    ''' </summary>
    Public Shared Function IsElementInArray(ByVal sName As String, ByVal asString() As String) As Boolean
        Dim nIdx As Integer
        If asString Is Nothing Then
            Return False
        End If
        For nIdx = 0 To asString.Length - 1
            If StrComp(asString(nIdx).Trim, sName.Trim, CompareMethod.Text) = 0 Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Find first closing bracket, parenthsis or quotes
    ''' </summary>
    ''' <param name="sExp">()</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function FindClosingPosition(ByVal sExp As String, ByRef nStartPos As Integer) As Integer
        ' Matches parentheses.
        Return FindClosingPosition(sExp, nStartPos, enumBracketType.enumParenthesis)
    End Function

    ''' <summary>
    ''' Find the pair for first open bracket, parenthsis or quotes
    ''' </summary>
    ''' <param name="sExp"></param>
    ''' <param name="nType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function FindClosingPosition(ByVal sExp As String, ByRef nStartPos As Integer, ByVal nType As enumBracketType) As Integer
        'Return:  >=0  Success
        '         <0    error
        Dim nOpenPos As Integer
        Dim stLens As New Stack

        Dim nEndPos, nPrevEndPos As Integer

        ' Finds the first opening bracket of the chosen type at or after nStartPos and returns the
        ' index of its partner, or -1. nStartPos is rewritten as follows: -2 when no opener
        ' exists; an unmatched opener's index on failure; the returned index on a clean match; and
        ' the index of a further closer when one follows the match with no later opener.
        ' RemoveOuterParentheses and PickArrayVar read that last case as a surplus ')'. Quotes are
        ' not considered.
        Dim asBracketType() As String = Split(GetBracketType(nType), "|", , CompareMethod.Text)
        nOpenPos = sExp.IndexOf(asBracketType(0), nStartPos)
        If nOpenPos = -1 Then
            nStartPos = -2
            Return -1
        Else
            stLens.Push(nOpenPos)
        End If
        nEndPos = sExp.IndexOf(asBracketType(1), nOpenPos)

        If nEndPos = -1 Then
            nStartPos = CInt(stLens.Pop())
            Return -1
        End If
        nOpenPos = sExp.IndexOf(asBracketType(0), nOpenPos + 1)

        ' The stack holds open positions still waiting for a partner. Each round either pushes the
        ' next opener, when it comes before the current closer, or pops one against the closer.
        While stLens.Count > 0
            ' No openers remain, so each pop consumes the current closer. When the stack empties,
            ' the next closer is looked up only to report it through nStartPos. Trace of
            ' '(a(b))c': 0 and 2 are pushed, closers 4 and 5 pop them, and no closer follows, so 5
            ' is returned and nStartPos is 5.
            If nOpenPos = -1 Then

                stLens.Pop()
                nPrevEndPos = nEndPos
                nEndPos = sExp.IndexOf(asBracketType(1), nEndPos + 1)

                If nEndPos = -1 Then

                    If stLens.Count = 0 Then
                        nStartPos = nPrevEndPos
                        Return nPrevEndPos
                    Else
                        ' Closers ran out with openers still pending. For '(a(b)', nStartPos gets
                        ' 0 and -1 is returned.
                        nStartPos = CInt(stLens.Pop())
                        Return -1
                    End If

                Else
                    If stLens.Count = 0 Then
                        nStartPos = nEndPos
                        Return nPrevEndPos
                    End If
                End If
            Else

                ' An opener before the current closer nests one level deeper.
                If nOpenPos < nEndPos Then
                    stLens.Push(nOpenPos)
                    nOpenPos = sExp.IndexOf(asBracketType(0), nOpenPos + 1)
                Else

                    If stLens.Count > 0 Then
                        stLens.Pop()

                        If stLens.Count = 0 Then
                            nStartPos = nEndPos
                            Return nEndPos
                        Else
                            nPrevEndPos = nEndPos
                            nEndPos = sExp.IndexOf(asBracketType(1), nEndPos + 1)

                        End If
                    End If
                End If


            End If

        End While
        Return -1
    End Function

    ''' <summary>
    ''' Returns the pair as 'open|close' for Split. An unknown value gives an empty string.
    ''' </summary>
    Private Shared Function GetBracketType(nType As enumBracketType) As String
        Dim sBrackets As String
        Select Case nType
            Case enumBracketType.enumCurly
                sBrackets = "{|}"
            Case enumBracketType.enumParenthesis
                sBrackets = "(|)"
            Case enumBracketType.enumSquare
                sBrackets = "[|]"
            Case Else
                sBrackets = ""
        End Select
        Return sBrackets
    End Function
    ''' <summary>
    ''' Get a repeated string, like ||||. || is used a separator and we will double '|' used in adding single character
    ''' </summary>
    ''' <param name="nNum"></param>
    ''' <param name="nChar"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function FormatStringWithRepeatedChar(ByVal nNum As Integer, ByVal nChar As Char) As String
        ' Returns nNum copies of the character; 3 and '|' give '|||'.
        Dim strBuilder As New System.Text.StringBuilder
        strBuilder.Append(nChar, nNum)
        Return strBuilder.ToString.Trim

    End Function

    ''' <summary>
    ''' This Function will replace all individual logical operators for bWise =false
    ''' via a special separator. The reason we use bWise=false is to use patial splitting method to
    ''' get the list of Conditional Operands. The following function will return a list of
    ''' Conditional Operands located in between VBOperators. 
    ''' </summary>
    ''' <param name="sExp">Original expression contains the @ replacment</param>
    ''' <param name="anPos">The position of each IIF... </param>
    ''' <param name="asOpts">Combined operators list</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ReplaceLogicalBitWiseOperators(anPos() As Integer, ByVal sExp As String, ByVal asOpts() As String, bBitWise As Boolean) As String
        Dim nCurIdx As Integer, nPos As Integer, nOldPos As Integer = 0, sOpt, sSepa As String
        Dim nNestIIF As Integer = 0
        Dim sTempString As String
        Dim nStartPos As Integer = 0
        Dim nEndPos, nFromPos As Integer
        Dim bLastIIF, bFirstTime As Boolean
        Dim nOldIIFEnd As Integer
        sTempString = sExp
        nPos = IndexOfAnyInString(nStartPos, sExp, asOpts, bBitWise)
        nCurIdx = anPos(nNestIIF) + 1 + "iif".Length ' To jump to ( of IIF(...
        If sExp(nCurIdx) <> "(" Then
            ' Don't convert here. Convert before calculate the value
        End If

        nStartPos = nCurIdx
        nEndPos = FindClosingPosition(sExp, nCurIdx)
        While nPos <> -1
            Dim bFirstFound As Boolean = False
            If nPos < nStartPos Then
                bFirstFound = True
                bLastIIF = False
            ElseIf nPos >= nEndPos OrElse nPos <= nStartPos Then

                'For case:  iif(...,... or ... and...., ...)  or iif(..., A and ... or ..., .)

                nNestIIF += 1
                ' Find the starting pos for the next rightest IIF() 
                ' The IIF() should be right side
                bLastIIF = True
                While nNestIIF < anPos.Length
                    ' if nestingIIF < anPos.Length means there are nested IIF functions in side.
                    nCurIdx = anPos(nNestIIF) + 1 + "iif".Length
                    If nCurIdx > nEndPos Then
                        nStartPos = nCurIdx
                        bFirstTime = False
                        Exit While
                    End If
                    nNestIIF += 1
                End While
                ' We reach the end of IIF. It means that nPos >= nEndPos  belongs to here
                If nNestIIF >= anPos.Length Then
                    bFirstTime = True
                End If
            Else
                'For case:  If iif(...{...or ...and....}, ...,..)    if iif(... and("...or..), ..., ...) ...
                bLastIIF = False
                bFirstFound = False

            End If
            If nPos < nStartPos OrElse bFirstTime OrElse bFirstFound Then
                If bBitWise Then ' If bBitWise is true, we will add more "|" to amend different length to same length.
                    nFromPos = sExp.IndexOf(" ", nPos)
                    sOpt = sExp.Substring(nPos, nFromPos - nPos).Trim
                    sSepa = FormatStringWithRepeatedChar(sOpt.Length, "|"c)
                    If sOpt.ToUpper.StartsWith("AND") Then
                        If sOpt.Length > "AndAlso".Length Then
                            sOpt = "AndAlso"
                            sSepa = "|||||||"
                        End If
                    ElseIf sOpt.ToUpper.StartsWith("OR") Then
                        If sOpt.Length > "OrElse".Length Then
                            sOpt = "OrElse"
                            sSepa = "||||||"
                        End If
                    End If
                Else ' No BitWise search 
                    sOpt = sExp(nPos)
                    sSepa = "|"
                    If IsCombinedOptBasedOnFirstOpt(sExp, nPos) Then
                        sOpt &= CChar(IIf(sExp(nPos + 1) = "="c, "="c, ">"c))
                        sSepa = "||"

                    End If
                End If


                If bFirstTime Then
                    sTempString = ReplaceOperatorsWithSep(nOldIIFEnd + 1, sTempString.Length - 1, sTempString, sOpt, sSepa, False)
                Else
                    sTempString = ReplaceOperatorsWithSep(nOldIIFEnd + 1, nStartPos, sTempString, sOpt, sSepa, False)
                End If
            End If
            nOldIIFEnd = nPos
            If Not bFirstTime AndAlso bLastIIF Then
                nEndPos = FindClosingPosition(sExp, nCurIdx)
            End If
            nOldPos = nPos + 2
            nPos = IndexOfAnyInString(nOldPos, sExp, asOpts, bBitWise)
        End While


        Return sTempString.Trim

    End Function

    Friend Shared Function IsCombinedOptBasedOnFirstOpt(sExp As String, nFrtLogOptPos As Integer) As Boolean
        Select Case sExp(nFrtLogOptPos)
            Case ">"c
                If sExp(nFrtLogOptPos + 1) = "="c Then
                    Return True
                End If

            Case "<"c
                If sExp(nFrtLogOptPos + 1) = "="c OrElse sExp(nFrtLogOptPos + 1) = ">"c Then
                    Return True
                End If
        End Select
        Return False
    End Function


    Friend Shared Function ReplaceOperatorsWithSep(ByVal nPos As Integer, ByVal nEndPos As Integer, ByVal sExp As String, ByVal sOpt As String, ByVal sep As String, ByVal bBitWise As Boolean) As String
        Dim sInString As String = sExp.Substring(nPos, nEndPos - nPos).Trim
        Dim sConInExp As String
        If bBitWise Then
            While InStr(sExp, sOpt, CompareMethod.Text) <> 0
                sConInExp = ReplaceNonString(sExp, sOpt, sep, False)
                If StrComp(sConInExp, sExp.Trim, CompareMethod.Text) = 0 Then
                    ' Nothing more could be replaced
                    sExp = " " & sConInExp & " "
                    Exit While
                End If
                sExp = " " & sConInExp & " "
            End While
        Else

            sConInExp = sInString.Replace(sOpt, sep)
            sExp = sExp.Replace(sInString, sConInExp)
        End If
        Return sExp
    End Function


    Friend Shared Function ReplaceOperatorsWithSep(ByVal sExp As String, ByVal sOpt As String, ByVal sep As String, ByVal bBitWise As Boolean) As String
        Return ReplaceOperatorsWithSep(0, sExp.Length - 1, sExp, sOpt, sep, bBitWise)

    End Function
    ''' <summary>
    ''' Find outmost string pair's location. We assume that the outmost string pair is not atered by 
    ''' other string. For example, If ..."...and...." 
    ''' </summary>
    ''' <param name="sSource"></param>
    ''' <param name="sStr2"></param>
    ''' <returns></returns>
    ''' <remarks>2/21/06</remarks>
    Public Shared Function InStrFn(ByVal sSource As String, ByVal sStr2 As String, ByVal asPrefix() As String, ByVal asSuffix() As String) As Integer()

        Dim re As Regex
        Dim mPos As Match
        Dim sPrefix As String = Nothing
        Dim sSuffix As String = Nothing
        Dim nCnt As Integer
        Dim sExpression As String
        ' We assume the word before is a break
        Dim nPosCnt As Integer
        Dim anPos() As Integer = Nothing
        For nCnt = 0 To asPrefix.Length - 1
            sPrefix &= asPrefix(nCnt)
        Next

        For nCnt = 0 To asSuffix.Length - 1
            sSuffix &= asSuffix(nCnt)
        Next

        sExpression = "[" & sPrefix & "]" & sStr2 & "[" & sSuffix & "]"

        re = New Regex(sExpression, RegexOptions.IgnoreCase)
        mPos = re.Match(sSource)
        If mPos.Success Then
            ReDim anPos(0)
            anPos(0) = mPos.Index
            nPosCnt = 1
            mPos = mPos.NextMatch
        End If

        While mPos.Success
            nPosCnt = anPos.Length
            ReDim Preserve anPos(nPosCnt)
            anPos(nPosCnt) = mPos.Index
            mPos = mPos.NextMatch
        End While

        Return anPos
    End Function

    Public Shared Function GetRelationalPiece(sExp As String) As String

        Dim asOpts() As String = New String() {"AndAlso", "OrElse", "Or", "And", "Xor", "Not"}
        Dim asCombinedOpts() As String = New String() {"<=", "<>", ">=", "<", ">", "="}
        Dim nCnt As Integer
        Dim nIIF() As Integer
        sExp = ReformatString(sExp.Trim)
        nIIF = InStrFn(sExp, "iif", {" ", "(", ",", "*", "/", "+", "-"}, {"("})
        If Not nIIF Is Nothing Then
            Return GetRelationalPieceWithIIF(nIIF, sExp, asOpts, asCombinedOpts)
        Else
            Dim bTraceNextOpt As Boolean
            If IsNumericOrLiteral(sExp, False, bTraceNextOpt) Then
                If bTraceNextOpt Then
                    sExp = sExp.Trim & "!"
                End If

                Return sExp
            Else
                ' Keep bit oper(and, or, not) as original because logical operators will be
                ' changed in seperator version.
                For nCnt = 0 To (asCombinedOpts.Length - 1)

                    sExp = ReplaceOperatorsWithSep(sExp, asCombinedOpts(nCnt), "|", False)

                    sExp = ReplaceOperatorsWithSep(sExp, " " & asOpts(nCnt) & " ", "|", True)
                Next
                sExp = ReplaceString(sExp, "  ", " ")
                Return (ReplaceString(sExp, "||", "|"))
            End If


        End If


    End Function

    Private Shared Function GetRelationalPieceWithIIF(ByVal anPos() As Integer, ByVal sExp As String, ByVal asKeywords() As String, ByVal asOpts() As String) As String
        ' The following statement will replace all individual logical operators with a special separator.
        Dim sTempValue As String
        sTempValue = ReplaceLogicalBitWiseOperators(anPos, sExp, asOpts, False)
        If sTempValue.Substring(0, 4).ToUpper.StartsWith("IIF(") Then
            sTempValue = " " & sTempValue
        End If
        ' We should not replace single word into seperator.like "or" "and"...
        ' Consider case to make things easier:
        ' iif( close or close)
        ' iif(close and close or .)
        ' Consider : iif(close ... , close and close , ...)
        ' Search iif... again
        Dim nIIF() As Integer = InStrFn(sTempValue, "iif", {" ", "(", ",", "*", "/", "+", "-"}, {"("})
        sTempValue = ReplaceLogicalBitWiseOperators(nIIF, sTempValue, asKeywords, True)

        sTempValue = ReplaceString(sTempValue, "  ", " ")
        sTempValue = ReplaceString(sTempValue, "||", "|")
        sTempValue = ReplaceString(sTempValue, "| |", "|")
        Return sTempValue.Trim
    End Function

    Friend Shared Function TempVarName(ByRef nNum As Integer, ByVal bInExpParser As Boolean, ByVal bLoopVar As Boolean) As String

        Return TempVarName(nNum, bInExpParser, bLoopVar, False)

    End Function

    Public Shared Function TempVarName(ByRef nNum As Integer, ByVal bInExpParser As Boolean, ByVal bLoopVar As Boolean, ByVal bBool As Boolean) As String

        nNum = nNum + 1
        If bBool Then
            Return BOOLVAR & nNum
        End If
        If bLoopVar Then
            If bInExpParser Then
                Return CParserUtils.EXPLOOP & nNum
            Else
                Return CParserUtils.LANGLOOP & nNum
            End If
        End If
        If bInExpParser Then
            Return CParserUtils.EXPVAR & nNum
        Else
            Return CParserUtils.LANGVAR & nNum
        End If

    End Function

    Public Shared Function TempArrayVarName(ByRef nNum As Integer, ByVal bInExp As Boolean) As String
        nNum = nNum + 1
        If bInExp Then
            Return EXPARRVAR & nNum
        Else
            Return LANGARRVAR & nNum
        End If
    End Function

    Public Shared Function IsNonQuoteCharPartOfString(ByVal sLine As String, ByVal sExp As String, _
                                                      nExpStartPos As Integer, ByRef bValid As Boolean) As Boolean
        'This function applies to only one quote "
        Dim nFreq, nSnd As Integer
        Dim bFound As Boolean
        If sExp.Length = 1 AndAlso sExp <> """" Then
            bValid = True
            nFreq = 0

            While nFreq <> -1
                nFreq = sLine.IndexOf(""""c, nFreq)
                If nFreq = -1 Then
                    bValid = True
                    Return False

                End If
                If nFreq > nExpStartPos Then
                    Return False
                End If
                nSnd = FindClosedQuote(sLine, nFreq, bFound)
                If nSnd = -1 Then
                    Exit While
                End If
                If nSnd > nExpStartPos AndAlso nFreq < nExpStartPos Then
                    ' Probably it can be considered as a string
                    Return True
                End If
                nFreq = nSnd + 1
            End While
            Return False
        Else

            bValid = False
            Return False
        End If
    End Function

    Friend Sub SetBarVarName(ByVal sName As String)
        msBar = sName
    End Sub

    Friend Sub SetBarReplacementVarName(ByVal sName As String)
        msBarLoopVar = sName
    End Sub

    Friend Sub AddVariableIntoLoopConditionList(ByVal sName As String)
        sName = sName.ToUpper.Trim
        If Not moConditionVariableList.Contains(sName) Then
            moConditionVariableList.Add(sName)
        End If
    End Sub


    Friend Function CopyArray(ByVal sSource As String, ByVal sDest As String) As String
        Dim strTemp As String
        strTemp = "ReDim " & sDest & "(" & sSource & ".Length - 1)" & vbCrLf & _
        "Array.Copy(" & sSource & ", " & sDest & ", " & sDest & ".Length)" & vbCrLf
        Return strTemp
    End Function

    Private Sub AddDataKeyWords()
        If Not moKeyWordTable.ContainsKey("H") Then
            moKeyWordTable.Add("H", "High")
        End If
        If Not moKeyWordTable.ContainsKey("L") Then
            moKeyWordTable.Add("L", "Low")
        End If
        If Not moKeyWordTable.ContainsKey("O") Then
            moKeyWordTable.Add("O", "Open")
        End If
        If Not moKeyWordTable.ContainsKey("C") Then
            moKeyWordTable.Add("C", "Close")
        End If
        If Not moKeyWordTable.ContainsKey("V") Then
            moKeyWordTable.Add("V", "Volume")
        End If
    End Sub
    Friend Function ReadLine(ByVal sInputFile As String, ByRef nStartPos As Integer) As String
        Return ReadLine(sInputFile, nStartPos, 0)
    End Function

    ''' <summary>
    ''' Read line but without any blank line
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ReadLine(ByVal sInputFile As String, ByRef nStartPos As Integer, ByRef nLines As Integer) As String
        Dim sAnotLine As String
        Dim nEnd As Integer
        Dim sPrevLine As String = Nothing
        Dim nRm As Integer

        If nStartPos > sInputFile.Length - 1 Then
            Return Nothing
        End If

        sAnotLine = "  "

        Do
            nEnd = sInputFile.IndexOf(vbCrLf, nStartPos)
            If Not nEnd < nStartPos Then
                sPrevLine = sInputFile.Substring(nStartPos, nEnd - nStartPos)
            End If
            If nEnd = -1 Then
                Return Nothing
            End If

            While nEnd = nStartPos OrElse nEnd <= nStartPos + 2 OrElse sPrevLine.Trim.Length = 0
                If Not sPrevLine Is Nothing AndAlso sPrevLine.Trim.Length > 0 Then
                    Exit While
                End If
                If nEnd - nStartPos = 1 Then
                    nStartPos = nEnd
                Else
                    nStartPos = nEnd + 2
                    nLines += 1
                End If
                nEnd = sInputFile.IndexOf(vbCrLf, nStartPos)

                If nEnd = -1 Then
                    Return Nothing
                End If
                sPrevLine = sInputFile.Substring(nStartPos, nEnd - nStartPos)

            End While

            If nEnd > 0 Then
                sAnotLine &= sInputFile.Substring(nStartPos, nEnd - nStartPos)
                nRm = sAnotLine.Trim.IndexOf("'")
                If nRm <> -1 Then

                    If nRm = 0 Then
                        nLines += 1


                        nStartPos = nEnd + 2
                        sAnotLine = ReadLine(sInputFile, nStartPos, nLines)
                        If sAnotLine Is Nothing Then
                            Return Nothing
                        End If

                        nEnd = nStartPos - 2

                    Else
                        sAnotLine = sAnotLine.Trim.Substring(0, nRm)

                    End If
                End If

                sAnotLine = ReformatString(sAnotLine)
            Else
                Return Nothing
            End If
            nStartPos = nEnd + 2
            If sAnotLine.Length >= 2 AndAlso sAnotLine(sAnotLine.Length - 2) = "_" Then
                sAnotLine = Left(sAnotLine, (sAnotLine.Length - 2)) & " "
                ' We remove _ and add a blank. Left side and right side are variables. Leave them separated.
            Else
                Exit Do
            End If
        Loop

        Return sAnotLine
    End Function

    ''' <summary>
    ''' Count the number of lines
    ''' </summary>
    ''' <param name="sCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function CountLines(ByVal sCode As String) As Integer
        Dim nCount, nStartPos As Integer
        nCount = 0
        If sCode Is Nothing OrElse sCode.Length = 0 Then
            Return 0
        End If
        nStartPos = sCode.IndexOf(vbCrLf, nStartPos)
        If nStartPos = -1 Then
            nCount = 1
        End If
        While nStartPos <> -1
            nCount = nCount + 1
            nStartPos = sCode.IndexOf(vbCrLf, nStartPos + 2)

        End While
        Return nCount
    End Function
    ''' <summary>
    ''' Surround one line with blanks and collapse double blanks
    ''' </summary>
    ''' <param name="SExp">one line of VBA translated code</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ReformatString(ByVal SExp As String) As String
        SExp = " " & SExp & " "
        SExp = ReplaceString(SExp, "  ", " ")
        Return SExp
    End Function


    ''' <summary>
    ''' Replace a string repeatedly until the length no longer changes
    ''' </summary>
    ''' <param name="sOriString"></param>
    ''' <param name="sReplaced"></param>
    ''' <param name="sReplaceWith"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ReplaceString(ByVal sOriString As String, ByVal sReplaced As String, ByVal sReplaceWith As String) As String
        Dim nCount As Integer = sOriString.Length
        Dim nNewCount As Integer = 0
        While nNewCount <> nCount
            nCount = sOriString.Length
            sOriString = sOriString.Replace(sReplaced, sReplaceWith)
            nNewCount = sOriString.Length
        End While
        Return sOriString
    End Function

    Friend Shared Function LoadFile(ByVal sPath As String) As String
        Dim sConvertFile As String = Nothing
        Dim dTextReader As IO.StreamReader

        dTextReader = IO.File.OpenText(sPath)
        sConvertFile &= dTextReader.ReadToEnd()

        dTextReader.Close()
        Return sConvertFile
    End Function

    Friend Function CodeHelper(ByVal sStr As String) As String

        ' Changed format 11/27/06
        Return vbTab & sStr & vbCrLf
    End Function

    Friend Function StripOffChars(ByVal sLine As String, ByVal bOneLevel As Boolean) As String
        Dim [cChar] As Char
        sLine = sLine.Trim
        If sLine Is Nothing OrElse sLine.Length = 0 Then
            Return sLine
        End If
        [cChar] = sLine(0)
        While Not Char.IsLetter([cChar]) AndAlso [cChar] <> "_"c
            If sLine.Length > 1 Then
                sLine = Right(sLine, sLine.Length - 1)
                [cChar] = sLine(0)
            Else
                Exit While
            End If

            If bOneLevel Then
                Exit While
            End If
        End While

        [cChar] = sLine(sLine.Length - 1)
        While Not (Char.IsLetterOrDigit([cChar]))
            If sLine.Length > 1 Then
                sLine = Left(sLine, sLine.Length - 1)
                [cChar] = sLine(sLine.Length - 1)
            Else
                Exit While
            End If
            If bOneLevel Then
                Exit While
            End If
        End While

        Return sLine
    End Function

    Friend Sub AddToErrors(sExp As String, sDesc As String, nLineNum As Integer)
        AddToErrors(sExp, sDesc, nLineNum, False)
    End Sub
    Friend Sub AddToErrors(sExp As String, sDesc As String, nLineNum As Integer, bFunction As Boolean)
        Dim enum1 As IEnumerator
        Dim sError As String = Nothing
        Dim asTemp() As String
        Dim sErr As String = "Line:"
        Dim bNewError As Boolean = True
        Dim nTemp As Integer

        Dim bFound As Boolean
        Dim nErrorLine As Integer
        If nLineNum > 0 Then
            sErr = "Line:" & nLineNum & ";"
            ' only display one error line
            If Not sExp Is Nothing AndAlso sExp.Length > 0 AndAlso InStr(sExp, LANGARRVAR, CompareMethod.Text) = 0 Then

                sErr &= """" & sExp & """" & ", " & sDesc
            Else
                sErr &= " , " & sDesc
            End If
            nErrorLine = nLineNum
        Else
            enum1 = moOriFile.Keys.GetEnumerator
            While enum1.MoveNext()
                sError = CStr(enum1.Current)
                If bFunction Then
                    bFound = Not sError.Trim.StartsWith("'") AndAlso (InStr(sError.Replace(" ", "").Trim, "=" & sExp & "(", CompareMethod.Text) > 0 OrElse _
                                    InStr(ReverseBack(sError).Replace(" ", "").Trim, "=" & ReverseBack(sExp).Trim & "(", CompareMethod.Text) > 0)
                Else
                    bFound = Not sError.Trim.StartsWith("'") AndAlso (InStr(sError, sExp, CompareMethod.Text) > 0 OrElse _
                                    InStr(ReverseBack(sError).Trim, ReverseBack(sExp).Trim, CompareMethod.Text) > 0)

                End If

                If bFound Then
                    asTemp = Split(CStr(moOriFile(sError)), "|", , CompareMethod.Text)
                    sErr = "Line:"
                    nErrorLine = CInt(asTemp(0))
                    For nTemp = 0 To asTemp.Length - 1
                        sErr = sErr & CInt(asTemp(nTemp)) & ";"
                    Next
                    sErr = sErr & """" & sExp & """" & ", " & sDesc
                    For nTemp = 0 To moErrors.Count - 1
                        If (InStr(CStr(moErrors.Item(nTemp)), nErrorLine & ";", CompareMethod.Text) = 0) OrElse _
                        InStr(CStr(moErrors.Item(nTemp)), sDesc, CompareMethod.Text) = 0 Then
                            bNewError = True
                        Else
                            bNewError = False
                            Exit For
                        End If
                    Next
                    If bNewError Then
                        moErrors.Add(sErr)
                    End If
                    Exit Sub
                End If
            End While

            ' Find the real line# of an expression

            asTemp = FindOriLines(sExp)

            If asTemp.Length = 0 Then
                Exit Sub
            End If

            sErr = "Line "
            nErrorLine = CInt(asTemp(0))
            For nTemp = 0 To asTemp.Length - 1
                ' We use CInt to remove quote in the number
                sErr = sErr & CInt(asTemp(nTemp)) & ", "

            Next
            sErr = sErr & """" & sError & """" & ",  " & sDesc
        End If


        For nTemp = 0 To moErrors.Count - 1
            If (InStr(CStr(moErrors.Item(nTemp)), nErrorLine & ";", CompareMethod.Text) = 0) OrElse (InStr(CStr(moErrors.Item(nTemp)), sDesc.Trim, CompareMethod.Text) = 0) Then
                bNewError = True
            Else
                bNewError = False
                Exit For
            End If
        Next
        If bNewError Then
            moErrors.Add(sErr)
        End If
    End Sub

    ''' <summary>
    ''' Find all possible variables related to the error expression
    ''' </summary>
    ''' <param name="sExp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindOriLines(sExp As String) As String()
        Dim enum1 As IEnumerator
        Dim sError As String
        Dim asTemp() As String = New String(-1) {}
        Dim sFnInternalName As String
        Dim sNonInternalName As String
        sExp = sExp.Trim
        If InStr(sExp, LANGARRVAR, CompareMethod.Text) > 0 Then

            sFnInternalName = FindFnCallByInternalVariable(sExp)
            sNonInternalName = ReverseBack(sFnInternalName).Trim
        Else
            sNonInternalName = ReverseBack(sExp).Trim
        End If
        enum1 = moOriFile.Keys.GetEnumerator
        While enum1.MoveNext
            sError = CStr(enum1.Current)
            If InStr(sError, sExp.Trim, CompareMethod.Text) > 0 OrElse InStr(sError, sNonInternalName.Trim, CompareMethod.Text) > 0 OrElse _
               InStr(sError.Replace(" ", ""), sExp.Replace(" ", "").Trim, CompareMethod.Text) > 0 OrElse InStr(sError.Replace(" ", ""), sNonInternalName.Replace(" ", "").Trim, CompareMethod.Text) > 0 Then
                ' Like: Value1=IF(Ref(close()>1,C<=+2),1,0))
                asTemp = Split(CStr(moOriFile.Item(sError)), "|", , CompareMethod.Text)
                Return asTemp
            End If
        End While
        Return asTemp
    End Function

    ''' <summary>
    ''' Find the original function call pattern with internal variable
    ''' </summary>
    ''' <param name="sExp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindFnCallByInternalVariable(sExp As String) As String
        Dim nStPos As Integer
        Dim sFnVar, sOriFn As String
        If moExpFunc Is Nothing Then
            Return sExp
        End If
        For nStPos = 0 To moExpFunc.Count - 1
            sFnVar = CStr(moExpFunc.GetByIndex(nStPos)).Trim
            If InStr(sExp, sFnVar, CompareMethod.Text) > 0 Then
                sOriFn = CStr(moExpFunc.GetKey(nStPos)).Trim
                sExp = sExp.Replace(sFnVar, sOriFn)
                Return sExp
            End If
        Next
        Return sExp
    End Function


    ''' <summary>
    ''' Record the original line numbers of every script line and
    ''' check whether the script returns a value.
    ''' </summary>
    ''' <param name="sFile"></param>
    ''' <param name="sConvtFile"></param>
    ''' <returns>True means script is a broker </returns>
    ''' <remarks></remarks>
    Friend Function InitLineNumberAndCheckReturn(sFile As String, sConvtFile As String) As Boolean
        Dim nPos, nTemp, nConversion, nLineNum As Integer
        Dim sVBAScript, sOneLine As String
        Dim nCnt As Integer
        Dim bReturnBroker As Boolean = False

        mbIIFFlag = False
        moExtraLines.Clear()
        nLineNum = 0

        If moOriFile Is Nothing Then
            moOriFile = New Hashtable(New CaseInsensitiveHashCodeProvider(), New CaseInsensitiveComparer())
        Else
            '  Else we clear the previous convertion.
            moOriFile.Clear()
            moSortedOriFile.Clear()
        End If
        Dim nStart As Integer = 0
        nPos = sFile.IndexOf(vbCrLf, nPos)

        nConversion = sConvtFile.IndexOf(vbCrLf, nConversion)

        While nPos <> -1
            sOneLine = ""
            nLineNum += 1
            nCnt += 1

            If nPos <> nStart Then

                sVBAScript = sFile.Substring(nStart, nPos - nStart)

                sOneLine = sVBAScript.Trim
                ' To process _ line
                If sOneLine.Trim.EndsWith("_") Then

                    sOneLine = ReadLine(sFile, nStart).Trim
                    nPos = nStart - 2

                End If
                nTemp = sOneLine.IndexOf("'")
                If nTemp > 0 Then
                    sOneLine = sOneLine.Substring(0, nTemp)
                End If

                sOneLine = sOneLine.Trim()
                If sOneLine.ToLower.StartsWith("return") Then
                    bReturnBroker = True
                End If
                If Not moOriFile.ContainsKey(sOneLine) Then
                    moOriFile.Add(sOneLine, nLineNum)
                Else
                    moOriFile.Item(sOneLine) = CStr(moOriFile.Item(sOneLine)) & "|" & CStr(nLineNum)
                End If
            End If

            moSortedOriFile.Add(nLineNum, sOneLine)
            nStart = nPos + 2
            nPos = sFile.IndexOf(vbCrLf, nPos + 2)
        End While
        Return bReturnBroker
    End Function

    Private Sub AddExtraLines(ByRef nTemp As Integer)
        Dim nCnt As Integer = 0
        While nCnt <= 2

            nTemp = nTemp + 1
            moSortedOriFile.Add(nTemp, " ")
            nCnt = nCnt + 1
        End While
    End Sub

    Friend Sub UpdateConvertedFile(ByVal sKey As String, ByVal sValue As String)
        sKey = sKey.Trim
        sValue = sValue.Trim
        If moConvFile.ContainsKey(sKey) Then
            If InStr(CStr(moConvFile(sKey)), sValue, CompareMethod.Text) = 0 Then
                moConvFile(sKey) = CStr(moConvFile(sKey)) & sValue & "|"
            End If
        Else
            moConvFile.Add(sKey, sValue)
        End If

    End Sub

    Friend Sub addVars(ByVal asVars() As String, ByRef oVars As ArrayList)
        Dim nCnt As Integer
        For nCnt = 0 To asVars.Length - 1
            If asVars(nCnt) <> "" AndAlso asVars(nCnt) <> "," Then
                oVars.Add(asVars(nCnt).Trim())

            End If
        Next
    End Sub

    ''' <summary>
    ''' Add simple variable names, such as Macd, bonus into array list first.
    ''' Later the variables will be copied to an array
    ''' </summary>
    ''' <param name="asVars"></param>
    ''' <param name="oVars"></param>
    ''' <remarks></remarks>
    Friend Sub addToVars(ByRef asVars() As String, ByVal oVars As ArrayList)
        If oVars.Count = 0 Then
            Return
        End If
        Dim nEnd As Integer
        Dim nBegin As Integer = 0
        Dim nTemp As Integer
        Dim sFind As String

        nTemp = 0
        If asVars Is Nothing Then
            nEnd = 0
        Else
            nEnd = asVars.Length
        End If

        ReDim Preserve asVars(nEnd - 1 + oVars.Count)


        For nBegin = nEnd To asVars.Length - 1
            asVars(nBegin) = ""
            sFind = RemoveParentheses(CStr(oVars.Item(nTemp)), False)
            nEnd = Array.BinarySearch(asVars, sFind)
            If nEnd < 0 Then
                asVars(nBegin) = CStr(oVars.Item(nTemp)).Trim()
            Else

                asVars(nEnd) = CStr(oVars.Item(nTemp)).Trim()

            End If

            nTemp += 1

        Next

    End Sub

    Friend Function RemoveParentheses(ByVal sStr As String, ByVal bSquare As Boolean) As String
        Return RemoveParentheses(sStr, bSquare, Nothing)
    End Function
    ''' <summary>
    ''' If a variable ends with ) or ], remove them except function or array variable with 
    ''' single input such as bar(1) or bar[1]
    ''' </summary>
    ''' <param name="sStr"></param>
    ''' <param name="bSquare"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function RemoveParentheses(ByVal sStr As String, ByVal bSquare As Boolean, ByRef sTail As String) As String
        Dim nBeginBracket As Integer
        sStr = sStr.Trim
        Dim sType As String
        If bSquare Then ' []
            sType = GetBracketType(enumBracketType.enumSquare)
        Else    ' ()
            sType = GetBracketType(enumBracketType.enumParenthesis)
        End If
        Dim sBrackets() As String = Split(sType, "|", , CompareMethod.Text)
        'Find the position of the open bracket
        nBeginBracket = sStr.IndexOf(sBrackets(0))
        If nBeginBracket = -1 Then
            Return sStr
        End If
        If sStr.LastIndexOf(sBrackets(1)) <> sStr.Length - 1 AndAlso bSquare Then
            'The closing bracket is not at the end. Stop here
            Return sStr
        End If

        If nBeginBracket > 0 Then
            sTail = sStr.Substring(nBeginBracket).Trim()
            sStr = sStr.Substring(0, nBeginBracket).Trim()
        ElseIf nBeginBracket = 0 Then
            If sStr.IndexOf(sBrackets(1)) = -1 Then
                Return sStr
            End If
            sStr = sStr.Substring(1, sStr.LastIndexOf(sBrackets(1)) - 1)

        Else
            sTail = ""

        End If

        Return sStr

    End Function


    Friend Function GetBarNum(ByVal sVarOperand As String, ByVal sLoopVar As String, _
                              ByVal nLineNum As Integer) As String
        Return GetBarNum(sVarOperand, True, sLoopVar, nLineNum)

    End Function

    ''' <summary>
    ''' Looking for [] code, such as Macd[nBar]
    ''' </summary>
    ''' <param name="sVarOperand"></param>
    ''' <param name="sLoopVar">Loop variable</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetBarNum(ByVal sVarOperand As String, ByVal bSquare As Boolean, ByVal sLoopVar As String, _
                              ByVal nLineNum As Integer) As String
        'There is a possibility that formular occurs.
        'MACD[2] + 1 . it is equivalent to MACD[2] + 1[0]
        Dim nBarNum As Integer
        Dim nBeginPos As Integer
        Dim scBeforeBar As String
        Dim sOpenBrackets, sCloseBrackets As String
        sOpenBrackets = CStr(IIf(bSquare, "[", "("))
        sCloseBrackets = CStr(IIf(bSquare, "]", ")"))
        nBeginPos = sVarOperand.IndexOf(sOpenBrackets)
        Dim nEndPos As Integer
        If nBeginPos <> -1 Then
            nEndPos = sVarOperand.IndexOf(sCloseBrackets)
            If nEndPos = -1 Then
                AddToErrors(sVarOperand, "Missing Closing " & sCloseBrackets, nLineNum)
                Return Nothing
            Else
                scBeforeBar = sVarOperand.Substring(nBeginPos + 1, nEndPos - nBeginPos - 1)
                If IsNumeric(scBeforeBar) Then
                    Try
                        nBarNum = Integer.Parse(scBeforeBar)
                        If nBarNum > 0 Then
                            Return scBeforeBar
                        End If
                    Catch ex As FormatException
                        AddToErrors("[" & scBeforeBar & "]", "[" & scBeforeBar & "] contains invalid value", nLineNum)
                        Return Nothing
                    Catch ex As OverflowException
                        AddToErrors("[" & scBeforeBar & "]", "[" & scBeforeBar & "] contains overflow value", nLineNum)
                        Return Nothing
                    Catch ex As ArithmeticException
                        AddToErrors("[" & scBeforeBar & "]", "[" & scBeforeBar & "] contains invalid arighmetic expression", nLineNum)
                        Return Nothing
                    End Try
                Else
                    If FindTheFirstLetter(scBeforeBar) < 0 Then
                        AddToErrors(scBeforeBar, "Invalid bar number", nLineNum)
                        Return Nothing
                    End If
                    'BAR[Day((VOL()))+300]
                    'A[B()], A is an array. B is a loop variant in the array.
                    'BAR [1]

                    If scBeforeBar.IndexOf("(") <> -1 Then
                        Dim sTempNoFN As String
                        sTempNoFN = RemoveParentheses(scBeforeBar, False)

                        If sTempNoFN.IndexOfAny(New Char() {"+"c, "-"c, "*"c, "/"c, "\"c}) = -1 AndAlso Not moArrVarNamesList Is Nothing Then
                            If moArrVarNamesList.ContainsKey(sTempNoFN) Then
                                'Array variable 
                                'Change H()[10] to H(bar-10)
                                scBeforeBar = ReplaceArrayVariable(scBeforeBar, sLoopVar)
                                Return scBeforeBar
                            End If
                        Else
                            AddToErrors("", "No function used in bar number", nLineNum)

                            Return Nothing
                        End If
                    Else
                        Return scBeforeBar
                    End If

                End If

                AddToErrors(sVarOperand, "Missing Closing " & sCloseBrackets, nLineNum)
                Return Nothing
            End If
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Replace first occanace of sOld string in sOriExp with sNew
    ''' </summary>
    ''' <param name="sOriExp"></param>
    ''' <param name="sOld"></param>
    ''' <param name="sNew"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ReplaceFirstFound(ByVal sOriExp As String, ByVal sOld As String, ByVal sNew As String) As String
        Dim nPos As Integer
        nPos = sOriExp.IndexOf(sOld)
        If nPos <> -1 Then
            sOriExp = ReplacePartOfString(0, nPos + sOld.Length, sOriExp, sOld, sNew)
        End If
        Return sOriExp

    End Function


    ''' <summary>
    ''' Expand a combined assignment operator, such as +=
    ''' </summary>
    ''' <param name="sExp">H+=L+Vol</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ReplaceCombinedOperators(ByVal sExp As String) As String
        Dim nPos, nCnt As Integer
        Dim asCombinedOpts As String() = New String() {"+=", "-=", "*=", "/="}
        Dim sReplaceOpt, sNewPart, sBar As String
        Dim sVariable As String = Nothing
        For nCnt = 0 To asCombinedOpts.Length - 1

            nPos = sExp.IndexOf(asCombinedOpts(nCnt))
            If nPos <> -1 Then
                sReplaceOpt = " " & sExp.Substring(0, nPos).Trim
                sNewPart = Right(sExp, sExp.Length - nPos - 2).Trim

                If sReplaceOpt.IndexOf(":"c) = -1 Then
                    sBar = sReplaceOpt.Substring(0, sReplaceOpt.LastIndexOf(" "c))
                    sReplaceOpt = sReplaceOpt.Substring(sReplaceOpt.LastIndexOf(" "c)).Trim
                Else
                    sBar = (sReplaceOpt.Substring(0, sReplaceOpt.LastIndexOf(":"c)))
                    sReplaceOpt = sReplaceOpt.Substring(sReplaceOpt.LastIndexOf(":"c))
                End If
                If sNewPart.IndexOf(":"c) <> -1 Then
                    sVariable = sNewPart.Substring(sNewPart.IndexOf(":"c))
                    sNewPart = sNewPart.Substring(0, sNewPart.IndexOf(":"c)).Trim
                End If

                Select Case asCombinedOpts(nCnt)
                    Case "+="
                        sNewPart = sReplaceOpt & " + " & sNewPart
                    Case "-="
                        sNewPart = sReplaceOpt & " - " & sNewPart
                    Case "*="
                        sNewPart = sReplaceOpt & " * " & sNewPart
                    Case "/="
                        sNewPart = sReplaceOpt & " / " & sNewPart
                    Case Else
                        'Should not get to here
                End Select
                sExp = sBar & " " & sReplaceOpt & " = " & sNewPart & " " & sVariable
                Return sExp
            End If

        Next

        Return sExp
    End Function

    Friend Function ParseExpWithSep(ByVal sExp As String, ByVal sSep As String, ByVal nLineNum As Integer) As String()
        Dim asParams() As String
        Dim sTempTarget As String
        Dim alTargets As New ArrayList
        Dim nPos, nOpenBrac, nCloseNac, nEndExp, nBeginExp As Integer
        Dim acBrackets() As Char = New Char() {"("c, "{"c}

        sExp = RemoveOuterParentheses(sExp, True).Trim
        nOpenBrac = sExp.IndexOfAny(acBrackets)
        nPos = InStr(1, sExp, sSep, CompareMethod.Text) - 1

        If nOpenBrac = -1 OrElse nPos = -1 Then
            asParams = Split(sExp, sSep, , CompareMethod.Text)
            Return asParams
        End If

        Dim enBrackType As CParserUtils.enumBracketType = DetermineBracketType(sExp(nOpenBrac))
        nCloseNac = FindClosingPosition(sExp, nEndExp, enBrackType)

        If nCloseNac = -1 Then
            AddToErrors(sExp, "Missing closing bracket or parentheis", nLineNum)
            Return Nothing
        End If


        While nPos <> -1

            If nOpenBrac = -1 Then
                sTempTarget = sExp.Substring(nBeginExp + 1, nPos - nBeginExp - 1)
                alTargets.Add(sTempTarget)
                nBeginExp = nPos
                nPos = InStr(nPos + 2, sExp, sSep, CompareMethod.Text) - 1
            ElseIf nPos < nCloseNac AndAlso nPos > nOpenBrac Then

                ' Find first close bracket after nCloseBrac+1
                nPos = InStr(nPos + 2, sExp, sSep, CompareMethod.Text) - 1    ' For the repeated ,
            ElseIf nPos > nCloseNac Then
                nOpenBrac = sExp.IndexOfAny(acBrackets, nCloseNac)
                If nOpenBrac > nPos OrElse nOpenBrac = -1 Then
                    ' Plus(Sum(H>2, H)  Sum(H>2) + Sum(L  > 2)
                    ' The thing following nOpenBrac will be separated
                    sTempTarget = sExp.Substring(CInt(IIf(nBeginExp = 0, nBeginExp, nBeginExp + 1)), CInt(IIf(nBeginExp = 0, nPos, nPos - nBeginExp - 1)))
                    alTargets.Add(sTempTarget)
                    nBeginExp = nPos

                    nPos = InStr(nPos + 2, sExp, sSep, CompareMethod.Text) - 1

                Else
                    nOpenBrac = sExp.IndexOfAny(acBrackets, nCloseNac)
                    enBrackType = DetermineBracketType(sExp(nOpenBrac))
                    nCloseNac = FindClosingPosition(sExp, nEndExp, enBrackType)
                    If nCloseNac = -1 Then
                        AddToErrors(sExp, "Missing Closing Bracket", nLineNum)
                        Return Nothing
                    End If
                End If
            Else
                sTempTarget = sExp.Substring(CInt(IIf(nBeginExp = 0, nBeginExp, nBeginExp + 1)), CInt(IIf(nBeginExp = 0, nPos, nPos - nBeginExp - 1)))
                alTargets.Add(sTempTarget)
                nBeginExp = nPos

                nPos = InStr(nPos + 2, sExp, sSep, CompareMethod.Text) - 1

            End If
            If nPos = -1 Then
                If nBeginExp = 0 Then
                    sTempTarget = sExp.Substring(nBeginExp)
                Else
                    sTempTarget = sExp.Substring(nBeginExp + sSep.Length)
                End If


                alTargets.Add(sTempTarget)
                Exit While

            End If

        End While

        addToVars(asParams, alTargets)

        Return asParams
    End Function


    Private Function DetermineBracketType(nChar As Char) As CParserUtils.enumBracketType
        Dim enBrackType As CParserUtils.enumBracketType
        Select Case nChar
            Case "("c, ")"c
                enBrackType = CParserUtils.enumBracketType.enumParenthesis

            Case "["c, "]"c
                enBrackType = CParserUtils.enumBracketType.enumSquare
            Case "{"c, "}"c
                enBrackType = CParserUtils.enumBracketType.enumCurly

        End Select
        Return enBrackType
    End Function

    ''' <summary>
    ''' remove all numbers within ()
    ''' </summary>
    ''' <param name="sExp"></param>
    ''' <returns></returns>
    ''' <remarks>5/18/2005</remarks>

    Friend Function ReturnEmptyBracket(sExp As String) As String
        Dim reg As New Regex("[\d]")
        sExp = sExp.Trim
        If sExp(0) <> "("c Then
            RemoveParentheses(sExp, False, sExp)
        End If
        If sExp(0) = "("c Then
            sExp = reg.Replace(sExp, "")
        End If
        Return sExp.Trim
    End Function

    Friend Function ReplaceArrayVariable(ByVal sArrVar As String, ByVal sLoopVar As String) As String
        Return ReplaceArrayVariable(sArrVar, sLoopVar, Nothing)
    End Function
    ''' <summary>
    ''' Replace the [] short for bar part with () one
    ''' </summary>
    ''' <param name="sArrVar"></param>
    ''' <param name="sLoopVar">Currentl loop variable</param>
    ''' <param name="sBar">start bar for the loop. Null meas it starts right from </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ReplaceArrayVariable(ByVal sArrVar As String, ByVal sLoopVar As String, ByVal sBar As String) As String
        Dim sNewVar As String
        Dim sTail As String = Nothing
        sNewVar = RemoveParentheses(sArrVar, False, sTail)

        ' Remove one level of []
        ' Vol()[]

        If Not sTail Is Nothing AndAlso sTail.IndexOf("[") <> -1 AndAlso Not sBar Is Nothing Then
            sTail = RemoveParentheses(sTail, True)
        End If
        If sBar Is Nothing Then
            sArrVar = sNewVar & "(" & sLoopVar & ")" & sTail

        Else
            sArrVar = sNewVar & "(" & sLoopVar & "-" & sBar & ")" & sTail
        End If

        Return sArrVar.Trim

    End Function

    Friend Function FindTheMaxNumOfBars(ByVal sExpression As String, ByRef nBars As Integer, ByRef sBars As String, _
     ByRef bFunc As Boolean, ByVal nLineNum As Integer) As Boolean
        Dim nBeginPos, nEndPos, nTempNum As Integer
        Dim sNumOfBars As String

        bFunc = False
        nBars = 0
        sBars = Nothing
        While nBeginPos < sExpression.Length
            nBeginPos = sExpression.IndexOf("[", nEndPos)
            nEndPos = sExpression.IndexOf("]", nEndPos)


            If nBeginPos <> -1 AndAlso nEndPos <> -1 AndAlso nEndPos >= nBeginPos Then
                sNumOfBars = (sExpression.Substring(nBeginPos + 1, nEndPos - nBeginPos - 1)).Trim

                If IsNumber(sNumOfBars) Then
                    Try

                        nTempNum = Integer.Parse(sNumOfBars)

                    Catch ex As FormatException
                        AddToErrors("[" & sNumOfBars & "]", "[" & sNumOfBars & "] contains invalud bar value", nLineNum)
                        Return False
                    Catch ex As OverflowException
                        AddToErrors("[" & sNumOfBars & "]", "[" & sNumOfBars & "] contains a overflow value", nLineNum)
                        Return False
                    Catch ex As ArithmeticException
                        AddToErrors("[" & sNumOfBars & "]", "[" & sNumOfBars & "] contains invalid arithemetic expression", nLineNum)
                        Return False
                    End Try

                    If nTempNum < 1 Then
                        Return False
                    End If
                Else
                    If mbNeedToCompare Then AddVariableIntoLoopConditionList(sNumOfBars)
                    If sBars Is Nothing Then
                        sBars &= (sNumOfBars)

                    Else
                        If Not ContainsBar(sBars, sNumOfBars) Then
                            sBars &= ("|" & sNumOfBars)


                            bFunc = True
                        End If
                    End If
                End If

                If nBars < nTempNum Then
                    nBars = nTempNum
                End If
                nEndPos += 1

            Else
                Return True

            End If
        End While
        Return True

    End Function

    Private Function ContainsBar(sBars As String, sNBars As String) As Boolean
        sBars = "|" & sBars & "|"
        If InStr(sBars, "|" & sNBars & "|", CompareMethod.Text) > 0 Then
            Return True
        End If
        Return False
    End Function

    Friend Sub GetTheLargest(sBars As String, ByRef sFuncHead As String, ByRef sCode As String, ByRef nCounter As Integer, bLang As Boolean)
        nCounter = nCounter + 1

        Dim asBars() As String, nCnt As Integer
        Dim sFuncName As String = FUNCNAME & CStr(IIf(bLang, "Lang" & nCounter, "Exp" & nCounter))

        Dim asInputParms() As String
        asBars = Split(sBars, "|", , CompareMethod.Text)
        ReDim asInputParms(asBars.Length - 1)
        sCode = Nothing
        If bLang Then
            asInputParms(0) = TempVarName(nCounter, Not bLang, False)
            sCode &= "Private Function " & sFuncName & "Largest( ByVal " & asInputParms(0) & " As Integer "
        Else
            sCode &= "Private Function " & sFuncName & "Largest( ByVal " & asBars(0) & " As Integer "

        End If
        sFuncHead = Nothing

        sFuncHead = sFuncName & "Largest( " & asBars(0)
        For nCnt = 1 To asBars.Length - 1
            If bLang Then
                asInputParms(nCnt) = TempVarName(nCounter, Not bLang, False)
                sCode &= ",  ByVal " & asInputParms(nCnt) & " As Integer "
            Else
                sCode &= ",  ByVal " & asBars(nCnt) & " As Integer "
            End If

            sFuncHead &= ", " & asBars(nCnt)
        Next

        sFuncHead &= ")"

        sCode &= ") As Integer" & vbCrLf
        If bLang Then
            asBars = asInputParms
        End If
        sCode &= CodeHelper("Dim nLarge    As Integer") & vbCrLf

        sCode &= CodeHelper("nLarge = " & asBars(0))
        For nCnt = 0 To asBars.Length - 2
            sCode &= CodeHelper("If nLarge < " & asBars(nCnt + 1) & " Then")
            sCode &= vbTab & CodeHelper(" nLarge = " & asBars(nCnt + 1))
            sCode &= CodeHelper("End If")
        Next

        sCode &= CodeHelper("Return nLarge")

        sCode &= "End Function" & vbCrLf   ' Use CrLf because they are in function

    End Sub

    ''' <summary>
    ''' Find array variable for a bar variable. For example, find ONLY o() from o()[1] but not from o([0])
    ''' </summary>
    ''' <param name="sexp"></param>
    ''' <param name="bwithbracket">Vol()[0].
    '''       if bWithBracket = True, it returns Vol()[0]
    '''       if bWithBracket = False, it returns Vol() only; No Vol()[0 and Vol()[low-1; This is called when [] is followed by []</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function PickArrayVar(ByVal sexp As String, ByVal bwithbracket As Boolean, nLineNum As Integer) As String

        sexp = RemoveOuterParentheses(sexp, True)
        Dim nBegin As Integer = sexp.IndexOf("("c)
        Dim nEnd As Integer

        If nBegin <= 0 Then
            'No function at the beginning.
            Return Nothing
        End If
        While True
            nEnd = FindClosingPosition(sexp, nBegin)
            If nEnd = -1 AndAlso nBegin = -2 Then
                Return Nothing

            End If
            If nEnd = -1 AndAlso (nBegin >= 0) Then
                AddToErrors(sexp, "missing closing )", nLineNum)
                Return Nothing

            Else
                If nEnd <> nBegin AndAlso nEnd > 0 Then
                    sexp = sexp.Substring(0, nBegin)
                    If bwithbracket Then
                        Return sexp
                    Else
                        sexp = RemoveParentheses(sexp, True)
                        Return sexp
                    End If

                Else

                    nBegin = sexp.IndexOf("("c, nEnd)

                    If nBegin = -1 Then
                        Exit While
                    End If
                End If
            End If

        End While

        Return sexp

    End Function
    ''' <summary>
    ''' Find the only variable names in the expression
    ''' </summary>
    ''' <param name="sStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetNameOnly(ByVal sStr As String) As String
        Dim nLetterPos As Integer
        Dim nBegin As Integer
        sStr = RemoveOuterParentheses(sStr, True)
        If IsNumericOrLiteral(sStr, False) Then
            Return sStr
        End If

        nLetterPos = FindTheFirstLetter(sStr)

        nBegin = sStr.IndexOf("["c)
        If nBegin <> -1 AndAlso nBegin > nLetterPos Then
            sStr = Left(sStr, nBegin)
        End If
        nBegin = sStr.IndexOf("("c)
        If nBegin <> -1 AndAlso nBegin > nLetterPos Then
            sStr = Left(sStr, nBegin)
        End If

        nBegin = sStr.IndexOf(")"c)
        If nBegin <> -1 AndAlso nBegin > nLetterPos Then
            sStr = Left(sStr, nBegin)
        End If
        nBegin = sStr.IndexOf("]"c)
        If nBegin <> -1 AndAlso nBegin > nLetterPos Then
            sStr = Left(sStr, nBegin)
        End If
        If Not IsNumericOrLiteral(sStr, False) Then
            sStr = StripOffChars(sStr, False)
        End If
        Return sStr

    End Function

    Friend Shared Function IsBoolExp(sExp As String) As Boolean

        Dim acSigns() As Char = New Char() {">"c, "<"c}
        Dim asOpts() As String = New String() {"And", "Or", "Not", "Xor", "AndAlso", "OrElse"}
        If sExp.IndexOfAny(acSigns) <> -1 OrElse IndexOfAnyInString(sExp, asOpts, True) <> -1 Then
            Return True
        End If

        Return False

    End Function

    Friend Shared Function IsNumericOrLiteral(sExp As String, bLiteralOnly As Boolean) As Boolean
        Return IsNumericOrLiteral(sExp, bLiteralOnly, False)
    End Function
    ''' <summary>
    ''' Test if a string is a constant value or string. We also need to Remove (), as; (1), (1-1)
    ''' 30 -bar or H-L as a string. We will not considered. You should not give a expression to be detected
    ''' Because the reson check numeric against date format, we should give all minus signs.
    ''' </summary>
    ''' <param name="sExp">Identifier with the dates format, causing e.g  30 - bar  to be date</param>
    ''' <param name="bDoubleNum">Set when the value is a decimal number without a type character</param>
    ''' <returns></returns>
    ''' <remarks>12/28/05</remarks>
    Friend Shared Function IsNumericOrLiteral(sExp As String, bLiteralOnly As Boolean, ByRef bDoubleNum As Boolean) As Boolean

        If sExp Is Nothing OrElse sExp.Length = 0 Then
            Return False
        End If
        sExp = sExp.Trim
        If sExp.IndexOfAny(New Char() {"+"c, "-"c, "*"c, "/"c}) <> -1 Then
            Return False
        End If

        If Not bLiteralOnly Then
            If IsNumber(sExp, bDoubleNum) Then
                Return True
            End If
        End If


        If StrComp(sExp, "True", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(sExp, "False", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(sExp, "Nothing", CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(sExp, "SymbolData.NumRec", CompareMethod.Text) = 0 Then
            ' Map DotNet's number of record
            Return True
        End If

        'Look for a string
        sExp = ReformatString(sExp)

        Dim nQuote As Integer
        Dim nSecQuote As Integer
        nQuote = sExp.IndexOf(""""c)
        If nQuote = -1 Then
            Return False


        End If

        nSecQuote = sExp.LastIndexOf(""""c)

        If nQuote = 1 Then 'First quote exists first letter
            If nSecQuote = sExp.Length - 2 Then
                Return True
            End If
            If nSecQuote = sExp.Length - 3 AndAlso Char.ToLower(sExp(sExp.Length - 2)) = "c"c Then
                Return True
            End If


        End If
        Return False

    End Function
    Friend Shared Function IsNumber(sStr As String) As Boolean

        Return IsNumber(sStr, False)

    End Function

    ''' <summary>
    ''' Determine  if a string is numeric. Only check if it starts with number like 5C or 6$
    ''' </summary>
    ''' <param name="sStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function IsNumber(sStr As String, ByRef bDoubleNumber As Boolean) As Boolean
        Dim nPos As Integer

        Dim sNumeric As String
        Dim acSignes() As Char = New Char() {"&"c, "!"c, "#"c, "%"c, "@"c}
        Dim sMaxMin As String

        bDoubleNumber = False
        If sStr Is Nothing OrElse sStr.Length = 0 Then
            Return False
        End If


        sStr = sStr.Replace(" ", "")

        nPos = FindTheFirstLetter(sStr)


        If nPos > 0 Then
            '5C or 6&
            sNumeric = sStr.Substring(0, nPos)
        Else
            ' for -1 or +1
            sNumeric = sStr.Trim()

        End If

        If IsNumeric(sNumeric) Then
            If nPos < 0 Then
                If sNumeric.IndexOf(".") > -1 AndAlso sNumeric.IndexOfAny(acSignes) = -1 Then
                    bDoubleNumber = True
                End If
                Return True
                ' Differernt in DotNet. We only allow 5c without space. 5 c does not work anymore.
            ElseIf nPos = sStr.Length - 1 Then
                Return True
            ElseIf sNumeric = sStr Then
                Return True
            ElseIf Not Char.IsLetterOrDigit(sStr(nPos + 1)) Then
                Return True
            End If
        ElseIf nPos < 0 AndAlso IsLastCharOneOfTheSpecials(sNumeric, acSignes) Then
            If IsNumber(Left(sNumeric, sNumeric.Length - 1)) Then
                Return True
            End If

        Else
            sMaxMin = Right(sNumeric, sNumeric.Length - 1).Trim
            sMaxMin = sNumeric.Substring(sNumeric.IndexOf(".") + 1)
            If (StrComp(sMaxMin, "maxvalue", CompareMethod.Text) = 0 OrElse StrComp(sMaxMin, "minvalue", CompareMethod.Text) = 0) AndAlso (sNumeric(0) = "-"c OrElse sNumeric(0) = "+"c OrElse sNumeric(0) = sMaxMin(0)) Then
                Return True
            End If
        End If

        Return False

    End Function

    Private Shared Function IsLastCharOneOfTheSpecials(sExp As String, acSpecial() As Char) As Boolean
        Dim nIdx As Integer
        Dim [cChar] As Char = sExp(sExp.Length - 1)
        For nIdx = 0 To acSpecial.Length - 1
            If [cChar] = acSpecial(nIdx) Then
                Return True
            End If

        Next
        Return False
    End Function

    ''' <summary>
    '''  Tricky! it treats 2C as a string
    ''' </summary>
    ''' <param name="sStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function FindTheFirstLetter(sStr As String) As Integer
        Return FindTheFirstLetter(sStr, False, False)
    End Function
    ''' <summary>
    ''' Find first Letter in A string
    ''' </summary>
    ''' <param name="sStr">1C or 2H+3</param>
    ''' <returns>If > 0 position of the first letter, = -1 there are no letters in the string or.</returns>
    ''' <remarks>2/21/06</remarks>
    Private Shared Function FindTheFirstLetter(sStr As String, ByVal bMinusPlus As Boolean, ByVal bDigits As Boolean) As Integer

        Dim nStr As Integer

        For nStr = 0 To sStr.Length - 1

            If bMinusPlus Then
                If sStr(nStr) = "+"c Or sStr(nStr) = "-"c Then
                    Return nStr
                End If
            ElseIf bDigits Then
                If Char.IsDigit(sStr(nStr)) Then
                    Return nStr

                End If
            Else
                If Char.IsLetter(sStr(nStr)) OrElse sStr(nStr) = "$"c Then
                    '$ should be considered as a letter too
                    'example: -$0.2, or 5$0.2 will generate an error message.
                    Return nStr

                End If
            End If
        Next
        Return -1
    End Function

    Friend Function GetLoopHeader(sLoopvar As String, sStart As String, sEnd As String) As String


        Return "For " & sLoopvar & " =  " & sStart & " To " & sEnd & "-1"

    End Function

    ''' <summary>
    ''' Find lines ( index ) end location based on the key word., such as while, end while...,etc.
    ''' </summary>
    ''' <returns>Position of correponding line number with end key word</returns>
    ''' <remarks></remarks>
    Friend Function GetEndLineForInequation(sKey As String, sline As String, nInit As Integer, ByVal sLoopVar As String, _
                                            nLineNum As Integer) As Integer
        Dim nCurPos, nLine As Integer
        Dim sEndKey As String
        Dim sLineCnt As String
        Dim stLens As New Stack

        Dim sFunction As String = FindFnCallByInternalVariable(sline)
        Select Case sKey.ToLower

            Case "if"
                sEndKey = "End If"
            Case "select"
                sEndKey = "End Select"
            Case "while"
                sEndKey = "End While"
            Case "for"
                sEndKey = "Next"
            Case "do"
                sEndKey = "Loop"

            Case Else
                sEndKey = ""
                Return 0

        End Select

        For nCurPos = nInit - 1 To moSortedOriFile.Count - 1

            sLineCnt = CStr(moSortedOriFile.GetByIndex(nCurPos)).Trim

            If Not sLoopVar Is Nothing Then
                sLineCnt = ConvertExp(sLineCnt, sLoopVar)
            End If
            If sLineCnt.Trim.StartsWith("'") Then Continue For


            If StrComp(sLineCnt.Trim, sline.Trim, CompareMethod.Text) = 0 Then

                stLens.Push(CInt(moSortedOriFile.GetKey(nCurPos)))

            ElseIf sLineCnt.Trim.ToLower.StartsWith(sKey.ToLower) AndAlso InStr(sLineCnt.Replace(" ", "").Trim, sFunction.Replace(" ", "").Trim, CompareMethod.Text) > 0 Then
                stLens.Push(CInt(moSortedOriFile.GetKey(nCurPos)))

            ElseIf InStr(sLineCnt.Trim, sEndKey, CompareMethod.Text) > 0 Then
                If stLens.Count > 0 Then
                    stLens.Pop()
                    If stLens.Count = 0 Then

                        nLine = CInt(moSortedOriFile.GetKey(nCurPos))

                        Return nLine
                    End If
                Else
                    Return 0
                End If
            ElseIf InStr(sLineCnt.Trim, sKey.Trim, CompareMethod.Text) > 0 Then
                If IsBeginKeyword(sLineCnt, sKey, nLineNum) Then
                    stLens.Push(moSortedOriFile.GetKey(nCurPos))
                End If

            End If

        Next
        If stLens.Count > 0 Then
            Return CInt(stLens.Pop())
        End If
        Return 0

    End Function

    Private Function ConvertExp(sExp As String, sLoopVar As String) As String
        Dim sKey As String = CStr(KeyWordPairTable("bar"))

        sExp = ReplaceStringWith(sExp, sKey, sLoopVar, False)

        Return sExp
    End Function

    Friend Function IsBeginKeyword(sLine As String, sKey As String, nLineNum As Integer) As Boolean
        Dim nPos As Integer
        If sLine Is Nothing Then
            Return False
        End If

        sLine = sLine.Trim & " "
        nPos = InStr(sLine, sKey & "(", CompareMethod.Text)
        If nPos > 0 AndAlso nPos <= 2 Then
            If StrComp(sKey, "For", CompareMethod.Text) = 0 Then
                AddToErrors(sLine, "Invalid Syntax. No () used in For loop", nLineNum)
                Return False
            ElseIf StrComp(sKey, "Dim", CompareMethod.Text) = 0 Then
                AddToErrors(sLine, "Invalid Syntax. No () used in Declaration", nLineNum)
                Return False
            ElseIf nPos = 2 And sLine(0) = " " Then
                Return True
            ElseIf nPos = 1 Then
                Return True
            Else
                Return False

            End If
        Else
            nPos = InStr(sLine, sKey & " ", CompareMethod.Text)
            If nPos > 0 Then
                If nPos = 1 Then
                    Return True
                Else
                    If nPos = 2 And sLine(0) = " " Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function


    Friend Function IsIIFEquation(sLine As String, ByRef sCode As String, ByVal nLineNum As Integer) As Boolean
        ' false= high=open(): True= iif(a>1,1,5))
        ' Not just one function but IIF( a+ iif(b> 5, 3, 1),2, (a>=1 and b >=3))

        Dim nEqual, nBeginIIF As Integer
        Dim sCondition, sTemp As String
        Dim asOneIIF As String()

        nEqual = sLine.IndexOf("=")

        nBeginIIF = InStr(sLine, "IIF", CompareMethod.Text)

        If nBeginIIF > 0 AndAlso nEqual <> -1 AndAlso nEqual < nBeginIIF Then

            sTemp = sLine.Substring(nEqual + 1).Trim

            sCondition = Right(sTemp, sTemp.Length - 3).Trim
            'The Condition should not belong to any () for the IIF
            'such as: (..., trendl(n>=1,1,3),....)


            sCondition = StripOffChars(sCondition, True).Trim()
            ' The condition is located between the first pair of parentheses
            asOneIIF = ParseExpWithSep(sCondition, ",", nLineNum)

            sCode = "If " & asOneIIF(0) & " Then "
            Return True
        End If

        Return False

    End Function


    Friend Function IsInArrayList(ByVal oArrayList As ArrayList, ByVal sVar As String) As Boolean
        Dim oTempArrayList As New ArrayList(oArrayList)

        If oArrayList.Contains(sVar) Then
            Return True

        End If
        oArrayList.Sort(New CaseInsensitiveComparer())
        If oArrayList.BinarySearch(sVar, New CaseInsensitiveComparer()) >= 0 Then

            Return True
        End If
        Return False
    End Function
    Friend Function FindOriLineNum(sExp As String, sKey As String) As String
        Dim sLineCnt As String

        sExp = sExp.Trim

        If moCombinedOptLists.ContainsKey(sExp) Then
            sExp = CStr(moCombinedOptLists(sExp))
        End If

        For Each sLineCnt In moOriFile.Keys
            If sLineCnt.IndexOf("'"c) <> -1 Then Continue For
            If Not StartWith(sLineCnt, sKey) Then Continue For
            Dim sOriLine As String = ReverseBack(sLineCnt)
            If StrComp(sOriLine, sExp, CompareMethod.Text) = 0 Then
                Return CStr(moOriFile(sLineCnt))
            ElseIf StrComp(sExp, ReplaceBar(sLineCnt, msBarLoopVar), CompareMethod.Text) = 0 Then
                Return CStr(moOriFile(sLineCnt))
            End If
        Next
        Return Nothing
    End Function

    Friend Function ReplaceBar(sFile As String, sLoopvar As String) As String
        Dim sBar As String
        Dim reg As Regex
        Dim sLineCnt As String
        Dim sWord As String = Nothing
        Dim sReplaced As String
        Dim mNextMatch As Match
        Dim bReplaced As Boolean
        Dim sVerifyLine As String
        sBar = VarPatterns(msBar)
        sVerifyLine = "[\W]" & sBar & "[\W]"
        reg = New Regex(sVerifyLine)
        For Each sLineCnt In moOriFile.Keys
            bReplaced = False
            If sLineCnt.IndexOf("'"c) <> -1 Then Continue For
            sWord = sLineCnt.Trim
            sLineCnt = " " & sLineCnt & " " 'To make sure the key word is a key not parts of other key.(Since BAR is part of BARfirst, H is part of NH) We will add some spaces before sExp and end of sExp.
            If sLineCnt.IndexOf("""") >= 0 AndAlso (sWord.ToLower.StartsWith("break") OrElse sWord.ToLower.StartsWith("debugmsg")) Then
                sLineCnt = ReplaceNonString(sWord, msBar, sLoopvar, True)
                bReplaced = True
            Else
                mNextMatch = reg.Match(sLineCnt)
                While mNextMatch.Success
                    sReplaced = System.Text.RegularExpressions.Regex.Replace(mNextMatch.Value, sBar, sLoopvar)
                    sLineCnt = sLineCnt.Replace(mNextMatch.Value, sReplaced)
                    mNextMatch = mNextMatch.NextMatch
                    bReplaced = True
                End While
            End If


            If bReplaced Then
                sFile = sFile.Replace(sWord, sLineCnt.Trim)

            End If

        Next
        Return sFile
    End Function


    Friend Function ReverseBack(ByVal sexp As String) As String
        Dim nLoop1 As Integer
        For nLoop1 = 0 To 1

            sexp = ReverseExp("H", sexp)
            sexp = ReverseExp("L", sexp)
            sexp = ReverseExp("V", sexp)
            sexp = ReverseExp("C", sexp)
            sexp = ReverseExp("O", sexp)
        Next

        Return sexp

    End Function


    Private Function ReverseExp(sKey As String, sexp As String) As String

        sexp = " " & sexp & " "
        Dim reOld As Regex, sOld As String
        Dim mlook As Match
        Dim sWord As String
        Select Case sKey
            Case "H"
                sOld = CStr(moKeyWordTable("H"))
            Case "L"
                sOld = CStr(moKeyWordTable("L"))
            Case "C"
                sOld = CStr(moKeyWordTable("C"))
            Case "O"
                sOld = CStr(moKeyWordTable("O"))
            Case "V"
                sOld = CStr(moKeyWordTable("V"))
            Case Else
                sOld = ""
                Return sexp
        End Select


        reOld = New Regex(sOld, RegexOptions.IgnoreCase)
        sOld = "[^_a-z0-9]" & sOld & "[^_a-z0-9]"
        Dim reg As New Regex(sOld, RegexOptions.IgnoreCase)
        mlook = reg.Match(sexp)

        While mlook.Success
            sWord = mlook.Value


            sWord = reOld.Replace(sWord, sKey)

            sexp = sexp.Replace(mlook.Value, sWord)
            mlook = mlook.NextMatch
        End While
        sexp = sexp.Substring(1, (sexp.Length - 2))


        Return sexp
    End Function

    Friend Sub AddToCombinedOptList(sKey As String, sValue As String)
        'Key is the expression and value is the bar script
        If Not moCombinedOptLists.Contains(sKey.Trim) Then
            moCombinedOptLists.Add(sKey.Trim, sValue.Trim)
        End If
    End Sub

    Friend Function StartWith(sLine As String, sStartWith As String) As Boolean
        Dim re As Regex
        Dim m As Match
        re = New Regex(sStartWith, RegexOptions.IgnoreCase)
        m = re.Match(sLine)
        If m.Success Then
            Dim sKey As String = m.Value
            If sLine.StartsWith(sKey) Then Return True
        End If
        Return False
    End Function

    Friend Sub Add(ByRef atArgs() As ArgumentsSet, ByVal sName As String, ByVal sType As String, sOriVar As String, bIsBar As Boolean, bArray As Boolean)
        Dim nSize As Integer
        If atArgs Is Nothing Then
            nSize = 0
        Else
            nSize = atArgs.Length
        End If

        If Not Contains(atArgs, sName, sType, 0, sOriVar, bIsBar, bArray) Then

            ReDim Preserve atArgs(nSize)
            atArgs(nSize) = New ArgumentsSet(sName, sType, bIsBar, bArray)
            atArgs(nSize).sOriArgument = sOriVar
        End If
    End Sub

    Friend Function Contains(ByRef atArgs() As ArgumentsSet, ByVal sName As String, ByVal sType As String, ByRef nIndex As Integer, _
                             ByVal sOriArg As String, ByVal bIsBar As Boolean, bArray As Boolean) As Boolean
        Dim nCnt As Integer

        If atArgs Is Nothing Then
            Return False
        End If
        For nCnt = 0 To atArgs.Length - 1
            If StrComp(atArgs(nCnt).sArgumentName, sName, CompareMethod.Text) = 0 Then

                If InStr(sOriArg, atArgs(nCnt).sOriArgument, CompareMethod.Text) > 0 AndAlso atArgs(nCnt).bIsArray = bArray Then
                    nIndex = nCnt
                    Return True
                End If

            End If
        Next

        Return False
    End Function

    Friend Function ContainsArgName(sName As String, sOriName As String, atArgs() As ArgumentsSet, bOriName As Boolean) As Integer
        If sName Is Nothing Then Return -1
        Dim nCnt As Integer
        For nCnt = 0 To atArgs.Length - 1
            If bOriName Then
                If String.Compare(atArgs(nCnt).sOriArgument, sName, True) = 0 Then
                    Return nCnt
                End If

            Else
                If String.Compare(atArgs(nCnt).sArgumentName, sName, True) = 0 AndAlso String.Compare(atArgs(nCnt).sOriArgument, sOriName, True) = 0 Then
                    Return nCnt
                End If
            End If

        Next

        Return -1

    End Function

    Friend Function GetInternalFnNameOnly(sLine As String) As String
        Dim nPos As Integer, sTemp As String
        nPos = InStr(sLine, FUNCNAME, CompareMethod.Text)
        If nPos > 0 Then
            sTemp = sLine.Substring(nPos - 1)
            nPos = sTemp.IndexOf("("c)

            If nPos > 0 Then
                Dim sName As String
                sName = sTemp.Substring(0, nPos)
                Return sName.Trim()
            End If
        End If
        Return Nothing
    End Function
    Friend Function GetFunctionParameters(sFuncPrototype As String, ByRef sFuncName As String, bGenedNameInside As Boolean, nLineNum As Integer) As String()

        sFuncPrototype = RemoveParentheses(sFuncPrototype, True)
        sFuncPrototype = sFuncPrototype.Trim()
        If bGenedNameInside Then
            sFuncName = GetNameOnly(sFuncPrototype)

        End If

        Dim sTemp As String = sFuncPrototype.Substring(sFuncName.Length)
        'True invalid parentheses unless the equation is ()
        If IsEmptyParenthese(sTemp) Then
            Return Nothing
        End If
        sTemp = RemoveOuterParentheses(sTemp, True)
        Return ParseExpWithSep(sTemp, ",", nLineNum)

    End Function


    Friend Function IsExpInOriFile(sExp As String, ByRef sOriLine As String) As Boolean
        Dim sLine As String
        sExp = ReverseBack(sExp).Trim

        For Each sLine In moOriFile.Keys
            If sLine.IndexOf("'"c) <> -1 Then Continue For

            If InStr(sLine, sExp, CompareMethod.Text) > 0 Then
                sOriLine = sLine
                Return True
            End If
            sOriLine = sLine
            sLine = ReverseBack(sLine).Trim
            If InStr(sLine, sExp, CompareMethod.Text) > 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Arange negative bar code up front in Min, max codes
    ''' </summary>
    ''' <param name="asVars"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function MoveNBarFront(ByVal asVars() As String) As String()
        Dim nFn As Integer, nCnt As Integer
        Dim asTemp(asVars.Length - 1) As String
        Dim sTempVar As String
        Array.Copy(asVars, asTemp, asVars.Length)
        nCnt = 0
        For nFn = 0 To asTemp.Length - 1
            If asTemp(nFn).IndexOf("["c) = -1 Then
                Continue For
            End If
            sTempVar = asTemp(nFn)

            ' To avoid re-change if symbolset return
            If nFn > nCnt Then

                asTemp(nFn) = asTemp(nCnt)
                asTemp(nCnt) = sTempVar
                nCnt += 1
            Else
                ' An expression can have more than one sym variable
                ' for example, if close>otlk_low[1] or close > otlk_low[2].
                If asTemp(nCnt).IndexOf("["c) <> -1 Then
                    nCnt += 1

                End If

            End If
        Next
        Return asTemp
    End Function


    Friend Function IsValidOperand(sOperand As String, bLogError As Boolean, nLineNum As Integer) As Boolean
        If Not IsEmptyParenthese(sOperand) Then
            sOperand = RemoveOuterParentheses(sOperand, True)
        End If
        sOperand = ReplaceStringWith(sOperand, " ", "")

        If IsNumeric(sOperand) Then
            Return True
        End If

        Dim reg As Regex = New Regex("^[_a-z]\w*([[][\da-z]+]){0,1}$", RegexOptions.IgnoreCase)
        If reg.IsMatch(sOperand) Then
            Return True
        End If

        If bLogError Then

            AddToErrors(sOperand, sOperand & " is not a valid operand", nLineNum)

        End If

        Return False

    End Function

    ''' <summary>
    ''' Find if the position of the given string is a plusminus sign
    ''' </summary>
    ''' <param name="sExp"></param>
    ''' <param name="nPos"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function IsPlusMinus(sExp As String, nPos As Integer) As Boolean

        Dim nPlusMinus As Integer = FindTheFirstLetter(sExp, True, False)
        Dim nFirstLetter As Integer = FindTheFirstLetter(sExp)
        Dim nFirstDigits As Integer = FindTheFirstLetter(sExp, False, True)

        If nFirstLetter >= 0 AndAlso sExp(nFirstLetter) <> "$"c AndAlso Not Char.IsLetter(sExp(nFirstLetter)) Then
            'Only Letter or $ is under consideration.
            nFirstLetter = sExp.Length - 1

        End If

        If nFirstDigits >= 0 AndAlso Not Char.IsDigit(sExp(nFirstDigits)) Then
            nFirstDigits = sExp.Length - 1
        End If

        ' The sign must be the first plus or minus and come before any letter and digit
        If nPlusMinus >= 0 AndAlso (nFirstLetter < 0 OrElse nPlusMinus <= nFirstLetter) AndAlso _
           (nFirstDigits < 0 OrElse nPlusMinus <= nFirstDigits) AndAlso nPlusMinus = nPos Then
            Return True
        End If
        Return False

    End Function

    Friend Sub AddNestedIIFs(sLine As String, ByRef nNum As Integer)
        Dim nPos() As Integer = InStrFn(sLine, "IIF", New String() {" ", ",", "="}, New String() {"("})
        Dim nCnt As Integer
        If nPos Is Nothing Then
            Return
        End If
        For nCnt = 1 To nPos.Length - 1
            'A[IIF()] is a temporary variable and needs one line
            'To make thing better, we only allow an IIF to be in an IIF. We do not allow three level of IIFs
            nNum = nNum + 4
        Next

    End Sub

    Friend Function RemoveUnderScore(sFile As String) As String
        Dim asLine() As String = Split(sFile, vbCrLf, , CompareMethod.Text)
        Dim nCnt As Integer, nNext As Integer, sLine As String
        For nCnt = 0 To asLine.Length - 1
            If asLine(nCnt).Length = 0 Then Continue For
            sLine = asLine(nCnt).Trim
            If sLine.EndsWith("_") Then
                asLine(nCnt) = Left(sLine, sLine.Length - 1).Trim()
                nNext = 1
                While asLine(nCnt + nNext).Trim().EndsWith("_")
                    asLine(nCnt) &= " " & Left(asLine(nCnt + nNext).Trim, asLine(nCnt + nNext).Trim.Length - 1)
                    asLine(nCnt + nNext) = ""
                    nNext += 1
                End While
                asLine(nCnt) &= " " & asLine(nCnt + nNext).Trim

                asLine(nCnt + nNext) = ""
            End If
        Next
        sFile = Join(asLine, vbCrLf)
        Return sFile
    End Function

    Friend Function WrapBarCondition(sBarCode As String, sCode As String) As String
        If sBarCode Is Nothing OrElse sBarCode.Length = 0 Then Return sCode


        sCode = sBarCode & vbCrLf & sCode & vbCrLf & vbTab & "End If " & vbCrLf

        Return sCode

    End Function

    'sName: Valid function and variable name'
    Friend Function IsAValidFnAndVarName(sName As String) As Boolean
        Dim sOpenBrac As String = "^[a-zA-Z_]\w*$"

        Dim regOpen As Regex = New Regex(sOpenBrac, RegexOptions.IgnoreCase)
        If regOpen.IsMatch(sName) Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Set Plot color default value for each plot function.
    ''' </summary>
    ''' <param name="asParams"></param>
    ''' <remarks></remarks>
    Friend Sub SetDefaultParams(nNum As Integer, ByRef asParams() As String, ByVal sDefaultValue As String)
        ReDim asParams(nNum - 1)
        Dim nCnt As Integer
        For nCnt = 0 To nNum - 1
            asParams(nCnt) = sDefaultValue
        Next
    End Sub

    Friend Function IsNamedFormula(sFnName As String, sPath As String) As Boolean

        If sPath Is Nothing OrElse sPath.Length = 0 Then
            Return False

        End If
        If Not IsAValidFnAndVarName(sFnName) Then
            Return False
        End If


        Dim nType As enumVBAScriptType = CIDE.DetermineScriptTypeFromFunctionName(sFnName, System.IO.Path.GetDirectoryName(sPath))

        Select Case nType
            Case enumVBAScriptType.vbaFormula
                Return True

            Case enumVBAScriptType.vbaFunction
                Return True

            Case enumVBAScriptType.vbaAddIn
                Return True

            Case enumVBAScriptType.vbaCustom
                Return True

            Case Else
                Return False
        End Select

    End Function


    Friend Function IsEquationInComparison(ByVal sLine As String) As Boolean
        sLine = sLine.Trim()
        sLine = ReplaceString(sLine, "  ", " ")
        If sLine.ToLower().StartsWith("if ") OrElse sLine.ToLower().StartsWith("elseif ") OrElse sLine.ToLower.StartsWith("else if ") Then

            Return True

        End If

        If sLine.ToLower.StartsWith("while ") Then
            Return True
        End If

        If sLine.ToLower.StartsWith("until ") Then
            Return True
        End If
        Return False
    End Function

    Friend Function IsValidExpression(sExp As String, bLogError As Boolean, nLineNum As Integer, sOriLine As String) As Boolean

        If sExp.IndexOfAny(New Char() {"("c, ")"c}) = -1 AndAlso sExp.IndexOf(","c) > -1 Then
            If bLogError Then
                AddToErrors(sOriLine, sOriLine & " is a invalid expression", nLineNum)
            End If

            Return False
        End If
        Return True
    End Function

    Friend Function CompareVariableToLoopCondition(sName As String) As Boolean
        sName = sName.ToUpper()
        Dim nCnt As Integer
        If moConditionVariableList.Count = 0 Then
            Return False
        End If
        If moConditionVariableList.Contains(sName) Then
            Return True
        End If
        Dim nPrefixIndexes() As Integer
        ' substring Case hl=(a-Length-avg(Length), n)
        ' substring Case hl=atr(a-Length, )+c
        For nCnt = 0 To moConditionVariableList.Count - 1
            If CStr(moConditionVariableList(nCnt)).IndexOfAny(New Char() {"+"c, "-"c, "/"c, "*"c}) <> -1 Then
                ' atr(c-period-1, 1)+c    - period
                nPrefixIndexes = InStrFn(CStr(moConditionVariableList(nCnt)), sName, New String() {" ", "+", "-", "*", "/", "(", ","}, New String() {" ", "+", "-", "*", "/", ")", ","})
                If Not nPrefixIndexes Is Nothing AndAlso nPrefixIndexes.Length > 1 Then
                    ' the variable itself is identified
                    Return True
                End If

            ElseIf CStr(moConditionVariableList(nCnt)) = sName Then
                Return True
            End If

        Next

        Return False

    End Function

    Private Function ReverseCombinedOpts(sExp As String) As String
        Dim nAssignSign, nSignPos As Integer
        Dim sVariable, sNewPart As String
        Dim csSign As Char
        nAssignSign = sExp.IndexOf("="c)

        sVariable = sExp.Substring(0, nAssignSign)
        nSignPos = sExp.IndexOfAny(New Char() {"+"c, "-"c, "*"c, "/"c})
        Dim sTest As String

        sTest = sExp.Substring(nAssignSign + 1, nSignPos - nAssignSign - 1)
        If StrComp(sVariable.Trim, sTest.Trim, CompareMethod.Text) = 0 Then
            csSign = sExp(nSignPos)
            sNewPart = sExp.Substring(nSignPos + 1)

            sExp = sVariable & csSign & "=" & sNewPart
        End If
        Return sExp
    End Function

    ''' <summary>
    ''' Write each keyword in the given spelling throughout the code
    ''' </summary>
    ''' <param name="asKeyWords"></param>
    ''' <param name="sOriginalCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function PrettyFormat(ByVal asKeyWords() As String, ByVal sOriginalCode As String) As String
        If asKeyWords Is Nothing Then
            Return sOriginalCode
        End If
        Dim sCode As String = sOriginalCode
        Dim nIdx As Integer
        For nIdx = 0 To asKeyWords.Length - 1
            sCode = ReformatKeywords(sCode, asKeyWords(nIdx), asKeyWords(nIdx))
        Next
        Return sCode
    End Function

    ''' <summary>
    ''' Replace whole-word occurences of a keyword that are not in quotes or comments
    ''' </summary>
    ''' <param name="sExp"></param>
    ''' <param name="sOld"></param>
    ''' <param name="sNew"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReformatKeywords(ByVal sExp As String, ByVal sOld As String, ByVal sNew As String) As String
        Dim re As Regex = New Regex(sOld.Trim, RegexOptions.IgnoreCase)
        Dim mWord As Match = re.Match(sExp)
        Dim sBefore As String
        Dim nComment As Integer
        Dim nLastEnd As Integer = 0
        Dim nLineStart As Integer
        Dim nLen As Integer = mWord.Value.Length
        While mWord.Success
            Dim nPos As Integer = mWord.Index
            If StrComp(sExp.Substring(nPos, nLen), sNew, CompareMethod.Binary) <> 0 Then
                sBefore = sExp.Substring(nLastEnd, nPos - nLastEnd)
                If sBefore.Trim.Length > 0 Then
                    ' Only whole words are reformatted
                    If (nPos = 0 OrElse Not Char.IsLetterOrDigit(sExp(nPos - 1))) AndAlso (sExp.Length = nPos + nLen OrElse Not Char.IsLetterOrDigit(sExp(nPos + nLen))) Then
                        nLineStart = sBefore.LastIndexOf(vbCrLf)
                        Dim nQuote As Integer
                        Dim sLine As String
                        If nLineStart <> -1 Then
                            sLine = sBefore.Substring(nLineStart).TrimStart()
                        Else
                            nLineStart = sExp.LastIndexOf(vbCrLf, nPos)
                            If nLineStart <> -1 Then
                                sLine = sExp.Substring(nLineStart, nPos - nLineStart).TrimStart()
                            Else
                                sLine = sBefore
                            End If
                        End If
                        nQuote = sLine.IndexOf("""")
                        nComment = sLine.IndexOf("'")
                        If nQuote <> -1 Then
                            Dim asQuotes() As String = CollectQuotes(sLine)
                            Dim anComments() As Integer = CollectComments(sLine)
                            ValidateQuotesOrComment(asQuotes, anComments)
                            anComments = CleanCommentsArray(anComments)
                            If anComments Is Nothing OrElse anComments.Length = 0 Then
                                nComment = -1
                            Else
                                nComment = anComments(anComments.Length - 1)
                            End If
                            If Not WordInQuotesOrComments(asQuotes, nComment, nPos) Then
                                sExp = ReplacePartOfString(nPos, nPos + nLen, sExp, sOld.Trim, sNew.Trim)
                            End If
                        Else
                            If nComment = -1 Then
                                sExp = ReplacePartOfString(nPos, nPos + nLen, sExp, sOld.Trim, sNew.Trim)
                            End If
                        End If
                    End If
                ElseIf Not Char.IsLetterOrDigit(sExp(nPos + nLen)) Then
                    sExp = ReplacePartOfString(nPos, nPos + nLen, sExp, sOld.Trim, sNew.Trim)
                End If
            End If
            nLastEnd = nPos + nLen
            mWord = mWord.NextMatch
        End While
        Return sExp
    End Function

    ''' <summary>
    ''' Whether a word lies in an unclosed quote or after a comment mark
    ''' </summary>
    ''' <param name="asQuotes">Quote positions as start|end</param>
    ''' <param name="nLastComment"></param>
    ''' <param name="nWord"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function WordInQuotesOrComments(ByVal asQuotes() As String, ByVal nLastComment As Integer, ByVal nWord As Integer) As Boolean
        Dim nQuoteStart As Integer
        Dim nQuoteEnd As Integer = -1
        Dim bQuotes As Boolean
        If asQuotes Is Nothing OrElse asQuotes.Length = 0 Then
            bQuotes = False
        Else
            bQuotes = True
            If asQuotes(asQuotes.Length - 1).IndexOf("|"c) = -1 Then
                nQuoteStart = CInt(asQuotes(asQuotes.Length - 1))
            Else
                nQuoteStart = CInt(asQuotes(asQuotes.Length - 1).Split("|"c)(0))
                nQuoteEnd = CInt(asQuotes(asQuotes.Length - 1).Split("|"c)(1))
            End If
        End If
        If Not bQuotes AndAlso nLastComment = -1 Then
            Return False
        ElseIf bQuotes AndAlso nLastComment = -1 Then
            ' An unclosed quote holds the word
            If nQuoteEnd = -1 Then
                Return True
            Else
                Return False
            End If
        ElseIf Not bQuotes AndAlso nLastComment > -1 Then
            Return True
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Remove the comment positions marked as invalid (-1)
    ''' </summary>
    ''' <param name="anComment"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CleanCommentsArray(ByVal anComment() As Integer) As Integer()
        Dim anClean() As Integer = Nothing
        If anComment Is Nothing Then
            Return Nothing
        End If
        Dim nIdx As Integer
        For nIdx = 0 To anComment.Length - 1
            If anComment(nIdx) > -1 Then
                If anClean Is Nothing Then
                    ReDim anClean(0)
                Else
                    ReDim Preserve anClean(anClean.Length)
                End If
                anClean(anClean.Length - 1) = anComment(nIdx)
            End If
        Next
        Return anClean
    End Function

    ''' <summary>
    ''' Drop quotes that follow a comment and comment marks that lie inside quotes
    ''' </summary>
    ''' <param name="asQuotes"></param>
    ''' <param name="anComments"></param>
    ''' <remarks></remarks>
    Public Shared Sub ValidateQuotesOrComment(ByRef asQuotes() As String, ByRef anComments() As Integer)
        If asQuotes Is Nothing OrElse anComments Is Nothing Then
            Return
        End If
        Dim nQuote, nComment, nQuoteStart, nQuoteEnd As Integer
        For nQuote = 0 To asQuotes.Length - 1
            If asQuotes(nQuote).IndexOf("|"c) <> -1 Then
                nQuoteStart = CInt(asQuotes(nQuote).Split("|"c)(0))
                nQuoteEnd = CInt(asQuotes(nQuote).Split("|"c)(1))
            Else
                nQuoteStart = CInt(asQuotes(nQuote).Split("|"c)(0))
                nQuoteEnd = -1
            End If
            For nComment = 0 To anComments.Length - 1
                If anComments(nComment) > -1 Then
                    If nQuoteStart > anComments(nComment) Then
                        ' The quote is in a comment
                        If nQuote = 0 Then
                            asQuotes = Nothing
                            Return
                        End If
                        ReDim Preserve asQuotes(nQuote - 1)
                        Return
                    End If
                    If nQuoteEnd > -1 AndAlso anComments(nComment) < nQuoteEnd Then
                        anComments(nComment) = -1
                    ElseIf nQuoteEnd = -1 Then
                        ReDim Preserve anComments(nComment - 1)
                        Return
                    End If
                    If nQuoteEnd > -1 AndAlso anComments(nComment) > nQuoteEnd Then
                        If nQuote = asQuotes.Length - 1 Then
                            ReDim Preserve anComments(nComment)
                            Return
                        End If
                        Exit For
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Collect the positions of all comment marks
    ''' </summary>
    ''' <param name="sExp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CollectComments(ByVal sExp As String) As Integer()
        Dim anComments() As Integer = Nothing
        Dim nStart As Integer = 0
        While nStart < sExp.Length - 1
            Dim nPos As Integer = sExp.IndexOf("'"c, nStart)
            If nPos <> -1 Then
                If anComments Is Nothing Then
                    ReDim anComments(0)
                Else
                    ReDim Preserve anComments(anComments.Length)
                End If
                anComments(anComments.Length - 1) = nPos
                nStart = nPos + 1
            Else
                Return anComments
            End If
        End While
        Return anComments
    End Function

    ''' <summary>
    ''' Collect the quote pairs as start|end, or start only for an unclosed quote
    ''' </summary>
    ''' <param name="sExp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CollectQuotes(ByVal sExp As String) As String()
        Dim asQuotes() As String = Nothing
        Dim nOpen, nClose As Integer
        Dim nStart As Integer = 0
        While nStart < sExp.Length
            nOpen = sExp.IndexOf(""""c, nStart)
            If nOpen <> -1 Then
                nClose = FindClosedQuote(sExp, nOpen, False)
                If asQuotes Is Nothing Then
                    ReDim asQuotes(0)
                Else
                    ReDim Preserve asQuotes(asQuotes.Length)
                End If
                If nClose = -1 Then
                    asQuotes(asQuotes.Length - 1) = nOpen.ToString()
                    Return asQuotes
                End If
                asQuotes(asQuotes.Length - 1) = nOpen.ToString() & "|" & nClose.ToString()
                nStart = nClose + 1
            Else
                Return asQuotes
            End If
        End While
        Return asQuotes
    End Function

    ''' <summary>
    ''' Find the quote closing the one at nStartPos. Doubled quotes are part of the string.
    ''' </summary>
    ''' <param name="sExp"></param>
    ''' <param name="nStartPos">Position of the opening quote</param>
    ''' <param name="bFound"></param>
    ''' <returns>Position of the closing quote or -1</returns>
    ''' <remarks></remarks>
    Public Shared Function FindClosedQuote(ByVal sExp As String, ByVal nStartPos As Integer, ByRef bFound As Boolean) As Integer
        Dim nClose As Integer
        bFound = False
        While Not bFound
            Dim nPos As Integer = sExp.IndexOf("""", nStartPos + 1)
            If nPos <> -1 AndAlso nPos < sExp.Length - 1 Then
                If sExp(nPos + 1) <> """"c Then
                    bFound = True
                    nClose = nPos
                    Exit While
                End If
                nStartPos = nPos + 1
            ElseIf nPos = -1 Then
                nClose = -1
                Exit While
            Else
                ' The closing quote is the last character
                bFound = True
                nClose = nPos
                Exit While
            End If
        End While
        Return nClose
    End Function

    ''' <summary>
    ''' Replace sOld with sNew in the part of sOriExp between nStart and nEnd
    ''' </summary>
    ''' <param name="nStart"></param>
    ''' <param name="nEnd"></param>
    ''' <param name="sOriExp"></param>
    ''' <param name="sOld"></param>
    ''' <param name="sNew"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function ReplacePartOfString(ByVal nStart As Integer, ByVal nEnd As Integer, ByVal sOriExp As String, ByVal sOld As String, ByVal sNew As String) As String
        Dim sHead, sPart As String
        If nStart <> 0 Then
            sHead = sOriExp.Substring(0, nStart)
            sPart = sOriExp.Substring(nStart, nEnd - nStart)
        Else
            sHead = ""
            If nEnd < sOriExp.Length - 1 Then
                sPart = sOriExp.Substring(0, nEnd)
            Else
                sPart = sOriExp.Substring(0, sOriExp.Length)
            End If
        End If
        Dim sTail As String
        If nEnd < sOriExp.Length - 1 Then
            sTail = sOriExp.Substring(nEnd, sOriExp.Length - nEnd)
        Else
            sTail = ""
        End If
        sPart = sPart.ToLower.Replace(sOld.ToLower.Trim, sNew.Trim)
        sOriExp = sHead & sPart & sTail
        Return sOriExp
    End Function
End Class
