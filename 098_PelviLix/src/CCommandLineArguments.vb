' Collects switch names, builds one regular expression from them and matches it against a command
' line, so callers can ask whether a switch appeared and what value followed it. The constructor
' fixes the text, AddArgument registers each name in two parallel arrays, and Parse turns them
' into the pattern and stores the resulting matches. Match and NumMatches only read that stored
' collection, so they report nothing before Parse runs, and names added later count only after
' Parse is called again.
Option Explicit On
' -------------------------------------------------------------------------------
' Parsing of multiple command line parameters intended to handle most formats.
' Successfully handles ? and individual Windows-style characters from <trl>C/<trl>X.
'
' The following constructs are handled:
'   /OptionA                    {OptionA=true}
'   /OptionB Datum              {OptionB="Datum"}
'   /OptionC "Complex Datum"    {OptionC="Complex Datum"}
'   /OptionD myfile.xxx/OptionE {OptionD="myfile.xxx/OptionE"}
'
' Example code:
'   oCmd = New CCommandLineArguments() ' Default to the global command line text
'   oCmd.AddArgument("vehiclekey", True)
'   oCmd.AddArgument("verbose", False)
'   oCmd.Parse(True, "")
'   oCmd.Match("verbose") ' Returns TRUE if /verbose was found
'   oCmd.Match("vehiclekey", sVehicleKey) ' Returns TRUE with sVehicle key set to the vehicle
' -------------------------------------------------------------------------------

Imports System.Text.RegularExpressions

Public Class CCommandLineArguments
  Private msCommand As String
  ''' <summary>
  ''' Parallel arrays sharing one index: a switch name and whether it may take a value; upper bound
  ''' -1 makes them start empty.
  ''' </summary>
  Private masArguments(-1) As String
  Private mabData(-1) As Boolean
  ''' <summary>
  ''' Result of the last Parse; while it is Nothing, Match returns False and NumMatches returns 0.
  ''' </summary>
  Private mcolMatches As MatchCollection

  ' -------------------------------------------------------------------------------
  Public Sub New()

    ' Trimmed because every branch must start with - or /, so under strict parsing a leading space
    ' would stop matching at position 0.
    msCommand = Command().Trim
  End Sub

  ' -------------------------------------------------------------------------------
  Public Sub New(ByVal sCommand As String)

    msCommand = sCommand
    If IsNothing(msCommand) Then msCommand = ""
  End Sub

  ' -------------------------------------------------------------------------------
  Public Sub New(ByVal asCmdArgs() As String)

    ' Elements are joined with single spaces, so an element containing spaces reaches Parse
    ' unquoted and is split like any other text.
    msCommand = String.Join(" ", asCmdArgs)
    If IsNothing(msCommand) Then msCommand = ""
  End Sub

  ' -------------------------------------------------------------------------------
  Public Sub AddArgument(ByVal sArgument As String, ByVal bData As Boolean)

    Dim nUBound As Integer

    ' Length is the new last index: with two names stored it is 2, and ReDim Preserve adds slot 2.
    ' Duplicate names are not checked.
    nUBound = masArguments.Length
    ReDim Preserve masArguments(nUBound)
    ReDim Preserve mabData(nUBound)
    masArguments(nUBound) = sArgument
    mabData(nUBound) = bData
  End Sub

  ' -------------------------------------------------------------------------------
  Public Function Parse(ByVal bStrict As Boolean, ByRef sInvalid As String) As Boolean

    ' Returns True when the whole line is consumed, otherwise puts the unmatched tail in sInvalid.
    ' With bStrict every branch starts with \G, so each match must begin where the previous one
    ' ended and the first unrecognised token ends the scan.
    Dim sRegex As String
    Dim sTestNonData As String
    Dim nIndex As Integer

    sRegex = ""
    sTestNonData = ""
    sInvalid = ""
    ' This is used only in the lookbehind of the unquoted-data alternative. With names readonly
    ' and path it becomes "\s[\-/](readonly|path)".
    For nIndex = 0 To masArguments.Length - 1
      ' Escaping keeps names such as ? or {help} literal and also escapes spaces and #, which
      ' IgnorePatternWhitespace would otherwise drop or read as a comment.
      sTestNonData &= Regex.Escape(masArguments(nIndex))
      If (nIndex < masArguments.Length - 1) Then sTestNonData &= "|"
    Next
    sTestNonData = "\s[\-/](" & sTestNonData & ")"
    For nIndex = 0 To masArguments.Length - 1
      If mabData(nIndex) Then
        ' Alternation takes the first branch that succeeds, so a quoted value is tried before an
        ' unquoted one and both before the bare switch. Tabs, CRLF and (?#...) text are ignored in
        ' this mode and only lay out the pattern.
        If (bStrict) Then sRegex &= "\G"
        sRegex &= "[\-/]" & Regex.Escape(masArguments(nIndex)) & "\s+""[^""\r\n]*""\s+|" & vbTab & vbTab & "(?#Argument with data enclosed in quotes)" & vbCrLf
        If (bStrict) Then sRegex &= "\G"
        ' The lookbehind rejects a value that is itself a registered switch: in '/path /readonly'
        ' this branch fails and the bare '/path ' matches, while '/path /readonly/myfile.txt'
        ' keeps the whole token as its value.
        sRegex &= "[\-/]" & Regex.Escape(masArguments(nIndex)) & "\s+ ([^""\r\n\s]+)(?<!" & sTestNonData & ")\s+|" & vbTab & vbTab & "(?#Argument with data, not enclosed in quotes. Data cannot contain CRLF, quote, or white space)" & vbCrLf
      End If
      If (bStrict) Then sRegex &= "\G"
      sRegex &= ("[\-/]" & Regex.Escape(masArguments(nIndex)) & "\s+")
      ' A separator is added only between names; the value branches already end in | and lead into
      ' this bare branch.
      If (nIndex < masArguments.Length - 1) Then sRegex &= "|"
      sRegex &= (vbTab & vbTab & "(?#Argument without data )" & vbCrLf)
    Next nIndex
    ' The appended space lets the last switch satisfy its trailing \s+.
    mcolMatches = Regex.Matches(msCommand & " ", sRegex, RegexOptions.IgnoreCase Or RegexOptions.IgnorePatternWhitespace)
    If IsNothing(msCommand) OrElse msCommand.Length = 0 Then
      Return True ' No command line was provided, which is valid
    ElseIf mcolMatches.Count = 0 Then
      sInvalid = msCommand
      Return False
    ElseIf mcolMatches(mcolMatches.Count - 1).Index + mcolMatches(mcolMatches.Count - 1).Length < msCommand.Length Then
      sInvalid = msCommand.Substring(mcolMatches(mcolMatches.Count - 1).Index +
                                     mcolMatches(mcolMatches.Count - 1).Length)
      Return False
    Else
      Return True
    End If
  End Function

  ' -------------------------------------------------------------------------------
  Public Function Match(ByVal sArgument As String) As Boolean

    If mcolMatches Is Nothing Then
      Return False
    Else
      For nIndex = mcolMatches.Count - 1 To 0 Step -1
        ' Requires whitespace after the name, so asking for 'pat' does not match '/path'; case is
        ' ignored.
        If Regex.IsMatch(mcolMatches(nIndex).Value, "^[\-/]" & Regex.Escape(sArgument) & "\s+", RegexOptions.IgnoreCase) Then
          Return True
        End If
      Next
      Return False
    End If
  End Function

  ' -------------------------------------------------------------------------------
  Public Function Match(ByVal sArgument As String, ByRef sData As String) As Boolean

    Dim oReg As System.Text.RegularExpressions.Match

    ' Cleared first, so the value is empty whenever the method returns False.
    sData = ""
    If mcolMatches Is Nothing Then
      Return False
    Else
      ' Scans from the last match backwards, so a repeated switch reports its final value; the
      ' three forms are tried in the order Parse used.
      For nIndex = mcolMatches.Count - 1 To 0 Step -1
        oReg = Regex.Match(mcolMatches(nIndex).Value, "^[\-/]" & Regex.Escape(sArgument) & "\s+""(?<data>[^""\r\n]*)""\s+", RegexOptions.IgnoreCase)
        If oReg.Success Then
          ' Only the text inside the quotes is returned, inner spaces kept: '" /readonly "' gives
          ' ' /readonly '.
          sData = oReg.Groups("data").Value
          Return True
        End If

        oReg = Regex.Match(mcolMatches(nIndex).Value, "^[\-/]" & Regex.Escape(sArgument) & "\s+(?<data>[^""\r\n\s]+)\s+", RegexOptions.IgnoreCase)
        If oReg.Success Then
          sData = oReg.Groups("data").Value.Trim
          Return True
        End If

        ' A switch without a value still returns True with an empty value, which is how non-data
        ' names report presence.
        oReg = Regex.Match(mcolMatches(nIndex).Value, "^[\-/]" & Regex.Escape(sArgument) & "\s+", RegexOptions.IgnoreCase)
        If oReg.Success Then
          sData = ""
          Return True
        End If
      Next
      Return False
    End If
  End Function

  ' -------------------------------------------------------------------------------
  Public ReadOnly Property NumMatches As Integer
    Get
      If mcolMatches Is Nothing Then
        Return 0
      Else
        Return mcolMatches.Count
      End If
    End Get
  End Property

  ' -------------------------------------------------------------------------------
  Public Shared Sub Test(ByVal bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)

    ' Each call is one case: command line, names with data flags, expected Parse result and match
    ' count, then names to query with expected presence and value.
    Test(bErrorOnFailure, nNumTests, nNumFailed, "/readonly /path myfile.txt /sensitivity 3", {"readonly", "path", "sensitivity"}, {False, True, True}, True, 3, {"readonly", "path", "sensitivity", "nomatch"}, {True, True, True, False}, {"", "myfile.txt", "3", ""})
    Test(bErrorOnFailure, nNumTests, nNumFailed, "/readonly /path myfile.txt /sensitivity 3", {"readonly", "path", "sensitivity"}, {False, False, True}, False, 2, {"readonly", "path", "sensitivity", "nomatch"}, {True, True, False, False}, {"", "", "", ""})
    Test(bErrorOnFailure, nNumTests, nNumFailed, "/path /readonly/myfile.txt /sensitivity 3", {"readonly", "path", "sensitivity"}, {False, True, True}, True, 2, {"readonly", "path", "sensitivity", "nomatch"}, {False, True, True, False}, {"", "/readonly/myfile.txt", "3", ""})
    Test(bErrorOnFailure, nNumTests, nNumFailed, "/path /myfile.txt/readonly /sensitivity 3", {"readonly", "path", "sensitivity"}, {False, True, True}, True, 2, {"readonly", "path", "sensitivity", "nomatch"}, {False, True, True, False}, {"", "/myfile.txt/readonly", "3", ""})
    Test(bErrorOnFailure, nNumTests, nNumFailed, "/readonly /path ""myfile.txt"" /sensitivity 3", {"readonly", "path", "sensitivity"}, {False, True, True}, True, 3, {"readonly", "path", "sensitivity", "nomatch"}, {True, True, True, False}, {"", "myfile.txt", "3", ""})
    Test(bErrorOnFailure, nNumTests, nNumFailed, "/path ""/readonly"" /sensitivity 3", {"readonly", "path", "sensitivity"}, {False, True, True}, True, 2, {"readonly", "path", "sensitivity", "nomatch"}, {False, True, True, False}, {"", "/readonly", "3", ""})
    Test(bErrorOnFailure, nNumTests, nNumFailed, "/path "" /readonly "" /sensitivity 3", {"readonly", "path", "sensitivity"}, {False, True, True}, True, 2, {"readonly", "path", "sensitivity", "nomatch"}, {False, True, True, False}, {"", " /readonly ", "3", ""})
    Test(bErrorOnFailure, nNumTests, nNumFailed, "/path /readonly/sensitivity /sensitivity", {"readonly", "path", "sensitivity"}, {False, True, False}, True, 2, {"readonly", "path", "sensitivity", "nomatch"}, {False, True, True, False}, {"", "/readonly/sensitivity", "", "", ""})
    Test(bErrorOnFailure, nNumTests, nNumFailed, "/? /{help} /[\^$.|?*+(){}]", {"?", "{help}", "[\^$.|?*+(){}]"}, {False, False, False}, True, 3, {"?", "{help}", "[\^$.|?*+(){}]", "nomatch"}, {True, True, True, False}, {"", "", "", ""})
  End Sub

  ' -------------------------------------------------------------------------------
  Public Shared Sub Test(ByVal bErrorOnFailure As Boolean,
                         ByRef nNumTests As Integer, ByRef nNumFailed As Integer,
                         ByVal sCommandLine As String,
                         ByVal asArgs() As String, ByVal abData() As Boolean,
                         ByVal bSuccess As Boolean, ByVal nNumMatches As Integer,
                         ByVal asTest() As String, ByVal abSuccess() As Boolean, ByVal asData() As String)
    Dim sInvalid As String : sInvalid = ""
    Dim oCommand As CCommandLineArguments
    Dim sReturnData As String
    Dim nIndex As Integer

    ' Each check returns at its first failure, so a case adds at most one to nNumFailed.
    nNumTests += 1

    oCommand = New CCommandLineArguments(sCommandLine)
    For nIndex = 0 To asArgs.Length - 1
      oCommand.AddArgument(asArgs(nIndex), abData(nIndex))
    Next

    If (oCommand.Parse(True, sInvalid) <> bSuccess) Then nNumFailed += 1 : Return
    If oCommand.NumMatches <> nNumMatches Then nNumFailed += 1 : Return
    For nIndex = 0 To asTest.Length - 1
      If oCommand.Match(asTest(nIndex)) <> abSuccess(nIndex) Then nNumFailed += 1 : Return
      sReturnData = Nothing
      ' Both Match overloads must agree on presence for every queried name.
      If oCommand.Match(asTest(nIndex)) <> oCommand.Match(asTest(nIndex), sReturnData) Then nNumFailed += 1 : Return
      ' CompareMethod.Text ignores case differences in returned values.
      If StrComp(sReturnData, asData(nIndex), CompareMethod.Text) <> 0 Then nNumFailed += 1 : Return
    Next
  End Sub
End Class
