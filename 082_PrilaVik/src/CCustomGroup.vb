' Keeps one named list of symbols in a text file with one symbol per line, and holds the parsed
' symbols in memory. The file name carries both the group's name and its symbol. One Initialize
' overload builds that name from path, symbol and name; the other parses symbol and name back out
' of an existing file name. Load reads and parses the file into a case-insensitive sorted list,
' Save writes that list back in the same colon-separated form, and Rename and Delete act on the
' file. Initialize must run first, because every file operation uses msFileName.
Imports System.IO
Imports CallaRo
Imports PelviLix.modAppUtils
Imports PelviLix
Imports PelviLix.modDBUtils

<ComClass("17DF8065-8353-4978-8062-246D25320FE0", "3FC71E94-7A9D-48C2-A134-A2D4366BB1A0", "F78BC0A5-2538-4E50-BEEB-0A58EA609FCF")> _
Public Class CCustomGroup
    '---------------------------------------------------------------------------
    Private msPath As String
    Private msSymbol As String = ""
    Private msName As String = ""
    Private msFileName As String = ""
    ''' <summary>
    ''' Keys come from CNSSymbol.Key and compare case-insensitively, so two symbols whose keys
    ''' differ only in case count as one entry, and the first one added is kept.
    ''' </summary>
    Private mcolSymbols As SortedList '.NET SymbolKey -> CNSSymbol
    '---------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()
        ' The initial capacity of 10 is only a starting size; the list grows as symbols are added.
        mcolSymbols = New SortedList(New CaseInsensitiveComparer, 10)
    End Sub
    '---------------------------------------------------------------------------
    Public Sub Initialize(ByVal sPath As String, ByVal sSymbol As String, ByVal sName As String)
        msPath = sPath : msSymbol = sSymbol : msName = sName
        ' The file name is derived the same way as in ToFileName, so a group created here and
        ' later reloaded by scanning the folder gets its symbol and name back through
        ' ParseFileName.
        msFileName = ToFileName(sPath, sSymbol, sName)
    End Sub
    '---------------------------------------------------------------------------
    Public Sub Initialize(ByVal sFileName As String)
        msFileName = sFileName
        ' The folder comes from the file's directory, so Rename and ToFileName keep new files in
        ' that folder.
        msPath = Path.GetDirectoryName(sFileName)
        ' ParseFileName's result is ignored; it returns True on every path anyway.
        ParseFileName(sFileName, msSymbol, msName)
    End Sub
    '---------------------------------------------------------------------------
    ReadOnly Property Symbol() As String
        Get
            Return msSymbol
        End Get
    End Property
    '---------------------------------------------------------------------------
    ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property
    '---------------------------------------------------------------------------
    ReadOnly Property DisplayName() As String
        Get
            ' For example, name "Tech" and symbol "TK" give "Tech (TK)".
            Return String.Format("{0} ({1})", msName, msSymbol)
        End Get
    End Property
    '---------------------------------------------------------------------------
    ReadOnly Property Count() As Integer
        Get
            Return mcolSymbols.Count
        End Get
    End Property
    '---------------------------------------------------------------------------
    Public Sub Rename(ByVal sNewName As String)
        ' Only the name changes; the path and symbol are kept, so the new file name differs only
        ' in its name part.
        Dim sNewFileName As String = ToFileName(msPath, msSymbol, sNewName)
        If System.IO.File.Exists(msFileName) Then
            RenameFile(msFileName, sNewFileName, enuFileOverwriteMode.Rename)
        End If
        ' The fields are updated even when no file exists yet, so the next Save writes under the
        ' new name.
        msName = sNewName : msFileName = sNewFileName
    End Sub
    '---------------------------------------------------------------------------
    Public Sub Load()
        ' Clearing first makes Load replace the in-memory list instead of merging into it.
        Unload()

        Dim oReader As IO.StreamReader
        Dim sText As String
        Dim asPairs() As String
        Dim sSymbol As String, sCountry As String, sExchange As String, sType As enuSymbolType
        Dim oSymbol As CNSSymbol

        If System.IO.File.Exists(msFileName) Then
            'init reader
            oReader = New IO.StreamReader(msFileName, True)
            'read data
            Try
                sText = oReader.ReadToEnd
            Finally
                oReader.Close()
            End Try
            'parse data
            If sText Is Nothing OrElse sText.Trim.Length = 0 Then Exit Sub
            ' Lines are split on CRLF. The trailing line break written by Save produces a final
            ' empty element, which ParseSymbol rejects.
            asPairs = Split(sText, vbCrLf, -1)
            'process data
            For i As Integer = 0 To asPairs.Length - 1
                If ParseSymbol(asPairs(i), sSymbol, sCountry, sExchange, sType) Then
                    oSymbol = New CNSSymbol(sSymbol, sCountry, sExchange, sType)
                    ' A duplicate key later in the file is skipped, so the first occurrence wins.
                    If Not mcolSymbols.Contains(oSymbol.Key) Then
                        mcolSymbols.Add(oSymbol.Key, oSymbol)
                    End If
                End If
            Next i
        End If
    End Sub
    '---------------------------------------------------------------------------
    Public Sub Save()
        Dim oWriter As IO.StreamWriter
        Dim oSymbol As CNSSymbol

        ' The writer replaces any existing file. Values come out of the SortedList in key order,
        ' so the saved file is sorted.
        oWriter = New IO.StreamWriter(msFileName)
        Try
            For Each oSymbol In mcolSymbols.Values
                oWriter.WriteLine(SymbolToString(oSymbol))
            Next
        Finally
            oWriter.Close()
        End Try
    End Sub
    '---------------------------------------------------------------------------
    Public Sub Unload()
        ' Only the in-memory list is cleared; the file on disk is untouched.
        mcolSymbols.Clear()
    End Sub
    '---------------------------------------------------------------------------
    Public Sub Delete()
        If System.IO.File.Exists(msFileName) Then
            File.Delete(msFileName)
        End If
        ' The file name fields are kept, so a later Save recreates the file at the same place.
        Unload()
    End Sub
    '---------------------------------------------------------------------------
    Public Sub AddSymbol(ByVal oSymbol As CNSSymbol)
        ' Adding a symbol whose key is already present does nothing.
        If Not mcolSymbols.Contains(oSymbol.Key) Then
            mcolSymbols.Add(oSymbol.Key, oSymbol)
        End If
    End Sub
    '---------------------------------------------------------------------------
    Public Sub RemoveSymbol(ByVal sKey As String)
        If mcolSymbols.Contains(sKey) Then
            mcolSymbols.Remove(sKey)
        End If
    End Sub
    '---------------------------------------------------------------------------
    Public Function SymbolExists(ByVal sKey As String) As Boolean
        Return mcolSymbols.Contains(sKey)
    End Function
    '---------------------------------------------------------------------------
    Public Function GetSymbols(ByRef aoSymbols() As CNSSymbol) As Integer
        ' With no symbols this is ReDim to -1, which yields a zero-length array, and the function
        ' returns 0.
        ReDim aoSymbols(mcolSymbols.Count - 1)
        mcolSymbols.Values.CopyTo(aoSymbols, 0)
        Return mcolSymbols.Count
    End Function
    '---------------------------------------------------------------------------
    Public Function GetNumSymbols() As Integer
        Return mcolSymbols.Count
    End Function
    '---------------------------------------------------------------------------
    Public Shared Function ToFileName(ByVal sPath As String, ByVal sSymbol As String, ByVal sName As String) As String
        ' Both parts pass through CFileDatabase.SymbolToFile before use. When the symbol is empty
        ' or equals the name ignoring case, only the name is used; otherwise the symbol goes in
        ' parentheses. For example, if SymbolToFile leaves them unchanged, path "D:\Lists", symbol
        ' "TK" and name "Tech" give "D:\Lists\Tech(TK).TXT".
        sSymbol = CFileDatabase.SymbolToFile(sSymbol)
        sName = CFileDatabase.SymbolToFile(sName)
        If sSymbol = String.Empty OrElse String.Compare(sSymbol, sName, True) = 0 Then
            Return Path.Combine(sPath, sName & ".TXT")
        Else
            Return Path.Combine(sPath, sName & "(" & sSymbol & ").TXT")
        End If
    End Function
    '---------------------------------------------------------------------------
    Public Shared Function ParseFileName(ByVal sFullFileName As String, ByRef sSymbol As String, ByRef sName As String) As Boolean
        Dim sFileNoExt As String = Path.GetFileNameWithoutExtension(sFullFileName)
        ' The name is passed through CFileDatabase.MakeReadableFileName before any parsing.
        sFileNoExt = CFileDatabase.MakeReadableFileName(sFileNoExt)
        ' The last "(" and last ")" are used, so a name containing parentheses of its own still
        ' yields the final bracketed part as the symbol.
        Dim nOpen As Integer = sFileNoExt.LastIndexOf("("c)
        Dim nClose As Integer = sFileNoExt.LastIndexOf(")"c)
        If nOpen >= 0 AndAlso nClose >= 0 AndAlso nClose > nOpen Then
            'parse symbol
            Dim sSymbolName As String() = sFileNoExt.Substring(nOpen + 1, nClose - nOpen - 1).Split(","c)
            sSymbol = sSymbolName(0).Trim()
            sName = sFileNoExt.Substring(0, nOpen).Trim()
        Else
            ' Without brackets, the symbol equals the name, which mirrors the ToFileName case that
            ' writes the name alone.
            sName = sFileNoExt.Trim()
            sSymbol = sName
        End If
        Return True
    End Function
    '---------------------------------------------------------------------------
    Public Shared Function SymbolToString(ByVal oSymbol As CNSSymbol) As String
        ' This produces "SYM", "EX:SYM" or "CO:EX:SYM". A country with an empty exchange gives
        ' "CO::SYM", which ParseSymbol reads back as three parts with an empty exchange.
        If oSymbol.Country Is Nothing OrElse oSymbol.Country.Length = 0 Then
            If oSymbol.Exchange Is Nothing OrElse oSymbol.Exchange.Length = 0 Then
                Return oSymbol.Symbol
            Else
                Return oSymbol.Exchange & ":" & oSymbol.Symbol
            End If
        Else
            Return oSymbol.Country & ":" & oSymbol.Exchange & ":" & oSymbol.Symbol
        End If
    End Function
    '---------------------------------------------------------------------------
    Public Overloads Function ToString() As String
        ' AddGroup in CCustomGroupManager uses this text in its "already exists" message.
        Return msSymbol & "-" & msName
    End Function
    '---------------------------------------------------------------------------
    Private Function ParseSymbol(ByVal sFullSymbol As String, ByRef sSymbol As String, ByRef sCountry As String, _
                                 ByRef sExchange As String, ByRef nSymbolType As enuSymbolType) As Boolean
        Dim parts As String()

        ' Blank lines return False, so Load skips them.
        If sFullSymbol Is Nothing Or sFullSymbol.Trim.Length = 0 Then Return False
        parts = sFullSymbol.Split(":"c)
        ' The number of colon-separated parts decides the layout. For example, "ABC" takes both
        ' defaults, "EX:ABC" takes only the default country, and "CO:EX:ABC" uses all three parts;
        ' any parts past the third are ignored.
        Select Case parts.Length
            Case 1 'symbol
                'list with no country/exchange; use defaults
                sCountry = CCustomGroupManager.msDefCountry
                sExchange = CCustomGroupManager.msDefExchange
                sSymbol = parts(0)
            Case 2 'exchange/symbol
                sCountry = CCustomGroupManager.msDefCountry
                sExchange = parts(0)
                sSymbol = parts(1)
            Case Else 'country/exchange/symbol
                sCountry = parts(0)
                sExchange = parts(1)
                sSymbol = parts(2)
        End Select
        ' The symbol type is always derived from the symbol text; CCustomGroupManager's default
        ' symbol type is not consulted here.
        nSymbolType = CNSSymbol.TypeFromSymbol(sSymbol)
        Return True
    End Function

End Class
