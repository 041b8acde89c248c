' Stores per-symbol price history as binary files, each a header followed by fixed-size bars whose
' size depends on the header's price type, and forwards symbol metadata queries to the symbols
' database returned by GetSymbolsDatabase for a country and symbol type. Reads seek straight to
' the bars they need. Appends either write in place or fall back to UpdateHistory, and both
' UpdateHistory and DeleteHistory load the whole series, edit it in memory and rewrite the file
' through SaveHistory. SaveHistory then pushes the resulting history info into the symbols
' database. History files are opened through OpenFile and CloseFile using mbFileLocking and
' LOCK_TIMEOUT, while SaveBinaryData writes through a temporary file and a rename.
Imports ICSharpCode.SharpZipLib.Zip
Imports System.IO
Imports System.Text
Imports CallaRo
Imports PelviLix

Partial Public Class CFileDatabase
  Inherits COmniDatabase

  ''' <summary>
  ''' Extension of history files, also used as the "*.his" mask when scanning folders in
  ''' GetSymbolListFromFiles.
  ''' </summary>
  Public Const HISTORY_EXT As String = ".his"

#Region " History access methods "

  ''' <summary>
  ''' Loads up to nNumBarsToLoad bars ending at the bar GetBarPosition finds for dEndDate, without
  ''' reading the rest of the file. Returns False for a non-positive count, a missing file, a failed
  ''' lookup or when no bars decode. On success the bars are split- and dividend-adjusted when those
  ''' flags are set.
  ''' </summary>
  Public Overloads Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nNumBarsToLoad As Integer, ByRef atBars() As TypeBar, ByRef nNumBars As Integer) As Boolean
    Dim tHeader As TypeHistHeader, lFilePos As Long
    Dim oFileReader As BinaryReader = Nothing, oMemReader As BinaryReader = Nothing
    Dim oInFile As FileStream, oInMemory As MemoryStream

    nNumBars = 0
    atBars = New TypeBar() {}

    If nNumBarsToLoad <= 0 Then
      Return False
    End If

    If Not Me.HistoryExists(tSymbol) Then
      Return False
    End If

    Dim sFileName As String = Me.GetHistoryFileName(tSymbol)
    oInFile = Me.OpenFile(sFileName, FileMode.Open, FileAccess.Read, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
    Try
      oFileReader = New BinaryReader(oInFile, Encoding.ASCII)

      ' On failure the file is closed here, because the Catch block only runs on exceptions.
      If Not GetBarPosition(sFileName, oFileReader, dEndDate, tHeader, lFilePos) Then
        Me.CloseFile(oInFile, mbFileLocking)
        oFileReader.Close()
        Return False
      End If

      ' GetBarPosition gives the offset where the end bar starts; adding one bar size gives the
      ' offset just past it, which is where the read window ends.
      lFilePos = lFilePos + TypeBar.Size(tHeader.nPriceType)
      Dim nNeedBars As Integer, lNewPos As Long
      ' Very large counts mean "everything": the start becomes -1 and is clamped to the header
      ' below, so the count times the bar size is never computed for huge requests.
      If nNumBarsToLoad >= &H3FFFFFFF Then
        lNewPos = -1
      Else
        lNewPos = lFilePos - (nNumBarsToLoad * TypeBar.Size(tHeader.nPriceType))
      End If
      ' Clamps the window to the first bar after the header and recounts. With a 100-byte header,
      ' 20-byte bars and the end bar at 200 (end 220), asking for 10 bars gives 20, which clamps
      ' to 100, so (220-100)/20 = 6 bars are read.
      If lNewPos < tHeader.nSize Then
        lNewPos = tHeader.nSize
        nNeedBars = CInt((lFilePos - lNewPos) / TypeBar.Size(tHeader.nPriceType))
      Else
        nNeedBars = nNumBarsToLoad
      End If

      oFileReader.BaseStream.Seek(lNewPos, SeekOrigin.Begin)

      ' Reads the whole window in one call and decodes it from memory through the stream overload,
      ' which fills atBars and nNumBars.
      Dim abyData(nNeedBars * TypeBar.Size(tHeader.nPriceType)) As Byte
      oFileReader.BaseStream.Read(abyData, 0, nNeedBars * TypeBar.Size(tHeader.nPriceType))

      oInMemory = New MemoryStream(abyData)
      oMemReader = New BinaryReader(oInMemory)

      LoadHistory(oMemReader, nNeedBars, tHeader.nPriceType, atBars, nNumBars)

      Me.CloseFile(oInFile, mbFileLocking)
      oFileReader.Close()
      oMemReader.Close()
    Catch exp As Exception
      Me.CloseFile(oInFile, mbFileLocking)
      If oFileReader IsNot Nothing Then
        oFileReader.Close()
      End If
      If oMemReader IsNot Nothing Then
        oMemReader.Close()
      End If

      ' Exceptions are handed to HandleDecodingException with the file details. Afterwards the
      ' nNumBars check still decides the return value.
      HandleDecodingException("LoadHistory", exp, tSymbol.sCountry, tSymbol.nType, sFileName, enuFileType.enuHistory)
    End Try

    If nNumBars <= 0 Then
      Return False
    End If

    If mbSplitsAdjustment Then
      Me.ApplySplits(tSymbol, atBars, nNumBars)
    End If

    If mbDividendAdjustment Then
      Me.ApplyDividends(tSymbol, atBars, nNumBars)
    End If

    Return True
  End Function

  ''' <summary>
  ''' Resolves the symbol's history file name and delegates. An empty bar set leaves the file
  ''' untouched.
  ''' </summary>
  Public Overloads Sub SaveHistory(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer, ByVal bAppend As Boolean)
    If nNumBars = 0 Then
      Exit Sub
    End If

    Dim sFileName As String = Me.GetHistoryFileName(tSymbol)
    Me.SaveHistory(tSymbol, sFileName, atBars, nNumBars, bAppend)
  End Sub

  ''' <summary>
  ''' Writes bars to a given history file, creating the symbol's folder if needed. bAppend only
  ''' picks the open mode: OpenOrCreate with read/write keeps existing content, while Create
  ''' truncates. The stream overload does the writing and returns the history info, which is copied
  ''' to the symbols database only when that database already lists the symbol. The file is closed
  ''' in Finally even if writing fails.
  ''' </summary>
  Public Overloads Sub SaveHistory(ByVal tSymbol As TypeSymbol, ByVal sHistFile As String, ByVal atBars() As TypeBar, ByVal nNumBars As Integer, ByVal bAppend As Boolean)
    Dim oFile As FileStream
    Dim sPath As String

    If nNumBars = 0 Then
      Exit Sub
    End If

    sPath = Me.GetHistoryPath(tSymbol)
    If Not modAppUtils.DirectoryExists(sPath) Then
      MkDir(sPath)
    End If

    If bAppend Then
      oFile = Me.OpenFile(sHistFile, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
    Else
      oFile = Me.OpenFile(sHistFile, FileMode.Create, FileAccess.Write, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
    End If

    Dim oDB As CClientDatabase
    Dim tInfo As TypeHistoryInfo

    Try
      Me.SaveHistory(oFile, tSymbol, sHistFile, atBars, nNumBars, tInfo)

      oDB = Me.GetSymbolsDatabase(tSymbol.sCountry, tSymbol.nType)
      If oDB IsNot Nothing Then
        If oDB.Contains(tSymbol.sSymbol) Then
          oDB.SetHistoryInfo(tSymbol.sSymbol, tInfo, False)
        End If
      End If
    Finally
      Me.CloseFile(oFile, mbFileLocking)
    End Try
  End Sub

  ''' <summary>
  ''' Writes one bar. If GetLastBarPosition locates a position for the bar's date, the file is
  ''' opened for writing and the bar goes at lFilePos. If the bar is older than the file's last
  ''' date, it is merged through UpdateHistory. Otherwise it is appended.
  ''' </summary>
  Public Sub AppendBar(ByVal tSymbol As TypeSymbol, ByVal tBar As TypeBar)
    Dim tHeader As TypeHistHeader
    Dim sFileName As String
    Dim oFile As FileStream
    Dim oBinFile As BinaryWriter = Nothing
    Dim sPath As String
    Dim atBars(0) As TypeBar
    Dim dLastDate As Date
    Dim lFilePos As Long

    sPath = Me.GetHistoryPath(tSymbol)
    If Not modAppUtils.DirectoryExists(sPath) Then
      MkDir(sPath)
    End If

    sFileName = Me.GetHistoryFileName(tSymbol)

    If GetLastBarPosition(tSymbol, tBar.dDate, tHeader, dLastDate, lFilePos) Then
      oFile = Me.OpenFile(sFileName, FileMode.Open, FileAccess.Write, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
    Else
      ' #1/1/1900# is the "no date" value, so a file without a known last date never triggers the
      ' merge path.
      If dLastDate <> #1/1/1900# AndAlso tBar.dDate < dLastDate Then
        atBars(0) = tBar
        Me.UpdateHistory(tSymbol, atBars, 1, False)
        Exit Sub
      Else
        oFile = Me.OpenFile(sFileName, FileMode.Append, FileAccess.Write, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
      End If
    End If

    Try
      oBinFile = New BinaryWriter(oFile, Encoding.ASCII)
      ' A new or empty file first gets a version 2 header holding the symbol and the price type
      ' derived from its type. The bar is then encoded with that same price type.
      If oFile.Length = 0 Then
        tHeader.nVersion = 2
        tHeader.nPriceType = SymbolTypeToPriceType(tSymbol.nType)
        tHeader.tSymbol = tSymbol
        tHeader.ToBinary(oBinFile)
      Else
        ' Seeking only when lFilePos is positive means a zero offset leaves the stream where the
        ' open mode put it.
        If lFilePos > 0 Then
          oBinFile.BaseStream.Seek(lFilePos, SeekOrigin.Begin)
        End If
      End If

      tBar.ToBinary(oBinFile, tHeader.nPriceType)

    Finally
      Me.CloseFile(oFile, mbFileLocking)
      oFile = Nothing
      If oBinFile IsNot Nothing Then
        oBinFile.Close()
        oBinFile = Nothing
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Writes a block of bars keyed on the first bar's date, so atBars must hold at least one bar and
  ''' should be in date order. A first bar older than the file's last date sends the whole block to
  ''' UpdateHistory for a sorted merge. Otherwise the bars are written from the found position, or
  ''' appended when no position is found.
  ''' </summary>
  Public Sub AppendHistory(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
    Dim tHeader As TypeHistHeader
    Dim sFileName As String
    Dim oFile As FileStream
    Dim oBinFile As BinaryWriter = Nothing
    Dim sPath As String
    Dim nLoop As Integer
    Dim lFilePos As Long

    sPath = Me.GetHistoryPath(tSymbol)
    If Not modAppUtils.DirectoryExists(sPath) Then
      MkDir(sPath)
    End If

    sFileName = Me.GetHistoryFileName(tSymbol)

    Dim dLastDate As Date
    Dim bUpdate As Boolean

    If GetBarPosition(tSymbol, atBars(0).dDate, tHeader, dLastDate, lFilePos) Then
      If atBars(0).dDate < dLastDate Then
        bUpdate = True
      Else
        oFile = Me.OpenFile(sFileName, FileMode.Open, FileAccess.Write, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
      End If
    ElseIf dLastDate <> #1/1/1900# AndAlso atBars(0).dDate < dLastDate Then
      bUpdate = True
    Else
      oFile = Me.OpenFile(sFileName, FileMode.Append, FileAccess.Write, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
    End If

    If bUpdate Then
      Me.UpdateHistory(tSymbol, atBars, nNumBars, False)
      Exit Sub
    End If

    Try
      oBinFile = New BinaryWriter(oFile, Encoding.ASCII)
      If oFile.Length = 0 Then
        tHeader.nVersion = 2
        tHeader.nPriceType = SymbolTypeToPriceType(tSymbol.nType)
        tHeader.tSymbol = tSymbol
        tHeader.ToBinary(oBinFile)
      Else
        If lFilePos > 0 Then
          oBinFile.BaseStream.Seek(lFilePos, SeekOrigin.Begin)
        End If
      End If

      For nLoop = 0 To nNumBars - 1
        atBars(nLoop).ToBinary(oBinFile, tHeader.nPriceType)
      Next nLoop

    Finally
      ' oFile is only set on the paths that reach the Try block, but it is checked here anyway
      ' before closing.
      If oFile IsNot Nothing Then
        Me.CloseFile(oFile, mbFileLocking)
        oFile = Nothing
      End If
      If oBinFile IsNot Nothing Then
        oBinFile.Close()
        oBinFile = Nothing
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Single-bar convenience form that wraps the bar in a one-element array.
  ''' </summary>
  Public Sub AppendHistory(ByVal tSymbol As TypeSymbol, ByVal tBar As TypeBar)
    Dim atBars(0) As TypeBar

    atBars(0) = tBar
    Me.AppendHistory(tSymbol, atBars, 1)
  End Sub

  ''' <summary>
  ''' Merges bars into the stored series by date and rewrites the whole file when anything changed.
  ''' The return value tells whether a save happened. If nothing can be loaded, the given bars
  ''' become the new file and True is returned.
  ''' </summary>
  Public Function UpdateHistory(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer, ByVal bAppendOnly As Boolean) As Boolean
    Dim atOutBars() As TypeBar
    Dim nOutNumBars As Integer, nNewBar As Integer, nLoop As Integer
    Dim sPath As String
    Dim bInsertedBar As Boolean

    If nNumBars = 0 Then
      Return False
    End If

    sPath = Me.GetHistoryPath(tSymbol)
    If Not modAppUtils.DirectoryExists(sPath) Then
      MkDir(sPath)
    End If

    If Not Me.LoadHistory(tSymbol, atOutBars, nOutNumBars) Then
      Me.SaveHistory(tSymbol, atBars, nNumBars, False)
      Return True
    End If

    ' With bAppendOnly, stored bars dated before the first new bar are dropped first. With stored
    ' dates D1..D5 and new bars from D3, the search gives 2, D3..D5 move to the front and the
    ' count becomes 3.
    If bAppendOnly Then
      ' Search for the first date >= this date
      nNewBar = Array.BinarySearch(atOutBars, atBars(0).dDate)
      If nNewBar < 0 Then
        nNewBar = Not nNewBar
      End If

      If nNewBar > 0 Then
        Array.Copy(atOutBars, nNewBar, atOutBars, 0, nOutNumBars - nNewBar)
        nOutNumBars = nOutNumBars - nNewBar
        ReDim Preserve atOutBars(nOutNumBars - 1)
        bInsertedBar = True
      End If
    End If

    For nLoop = 0 To nNumBars - 1
      ' Search for the first date >= this date
      nNewBar = Array.BinarySearch(atOutBars, atBars(nLoop).dDate)

      ' Missing date: grow the array by one, shift the tail right from the insertion point and
      ' fall through to store the new bar there. Each insertion keeps the array length equal to
      ' the count.
      If nNewBar < 0 Then
        nNewBar = Not nNewBar
        If nNewBar < 0 Then
          nNewBar = 0
        End If

        ' Insert the bar
        ReDim Preserve atOutBars(nOutNumBars)

        Array.Copy(atOutBars, nNewBar, atOutBars, nNewBar + 1, nOutNumBars - nNewBar)
        nOutNumBars = nOutNumBars + 1
        bInsertedBar = True
      ElseIf atOutBars(nNewBar).CompareTo(atBars(nLoop)) = 0 Then
        Continue For ' no need to save if the bars are the same
      End If

      atOutBars(nNewBar) = atBars(nLoop)
      bInsertedBar = True
    Next nLoop

    If bInsertedBar Then
      Me.SaveHistory(tSymbol, atOutBars, nOutNumBars, False)
    End If
    Return bInsertedBar
  End Function

  ''' <summary>
  ''' Removes bars dated from dStartDate through dEndDate, inclusive, by shifting the rest left. The
  ''' file is deleted if no bars remain and rewritten otherwise. Nothing is saved when no bar falls
  ''' in the range.
  ''' </summary>
  Public Sub DeleteHistory(ByVal tSymbol As TypeSymbol, ByVal dStartDate As Date, ByVal dEndDate As Date)
    Dim atBars() As TypeBar, nNumBars As Integer
    Dim nLoop As Integer, nStartLoop As Integer, bDeleted As Boolean

    If Not Me.LoadHistory(tSymbol, atBars, nNumBars) Then
      Exit Sub
    End If

    ' Search for the first date >= this date
    nStartLoop = Array.BinarySearch(atBars, dStartDate)
    If nStartLoop < 0 Then
      nStartLoop = Not nStartLoop
      ' A start position past the last bar means every bar is older than the range.
      If nStartLoop >= nNumBars Then 'if beyond last date then no need to delete
        Exit Sub
      End If

      If nStartLoop < 0 Then
        nStartLoop = 0
      End If
    End If

    ' The For limit is evaluated once, so the explicit count check is what stops the loop after
    ' deletions shrink the series.
    For nLoop = nStartLoop To nNumBars - 1
      If nLoop >= nNumBars Then
        Exit For
      End If
      If atBars(nLoop).dDate > dEndDate Then
        Exit For
      End If
      If atBars(nLoop).dDate >= dStartDate Then
        'delete the entry
        If nLoop + 1 < nNumBars Then
          Array.Copy(atBars, nLoop + 1, atBars, nLoop, nNumBars - nLoop - 1)
        End If
        nNumBars = nNumBars - 1
        bDeleted = True
        ' Steps back so the bar just shifted into this slot is tested next. With dates 1..5 and
        ' range 2..3, index 1 is removed twice, then date 4 ends the loop, leaving 3 bars.
        nLoop = nLoop - 1
      End If
    Next nLoop

    If bDeleted Then
      If nNumBars <= 0 Then
        Me.DeleteHistory(tSymbol, False, False)
      Else
        Me.SaveHistory(tSymbol, atBars, nNumBars, False)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Removes the symbol from its symbols database, if there is one, and deletes its history file
  ''' without a backup.
  ''' </summary>
  Public Sub DeleteSymbol(ByVal tSymbol As TypeSymbol)
    Dim oDB As CClientDatabase

    oDB = Me.GetSymbolsDatabase(tSymbol.sCountry, tSymbol.nType)
    If oDB IsNot Nothing Then
      oDB.DeleteSymbol(tSymbol)
    End If

    Me.DeleteHistory(tSymbol, False, False)
  End Sub

  ''' <summary>
  ''' Deletes the symbol's history file, optionally backing it up first. Returns False only when
  ''' there is no file.
  ''' </summary>
  Public Function DeleteHistory(ByVal tSymbol As TypeSymbol, ByVal bBackupOriginal As Boolean, ByVal bForceBackup As Boolean) As Boolean
    Dim sFile As String

    sFile = Me.GetHistoryFileName(tSymbol)
    If Not System.IO.File.Exists(sFile) Then
      Return False
    End If

    If bBackupOriginal Then
      Me.BackupHistory(tSymbol, bForceBackup)
    End If

    System.IO.File.Delete(sFile)
    Return True
  End Function

  ''' <summary>
  ''' Copies the history file to a ".bak" file beside it. An existing backup is kept, and True is
  ''' still returned, unless bForceBackup replaces it. Returns False when there is no history file.
  ''' </summary>
  Public Function BackupHistory(ByVal tSymbol As TypeSymbol, ByVal bForceBackup As Boolean) As Boolean
    Dim sFile As String, sBackupFile As String

    sFile = Me.GetHistoryFileName(tSymbol)
    If Not System.IO.File.Exists(sFile) Then
      Return False
    End If

    sBackupFile = sFile & ".bak"
    If System.IO.File.Exists(sBackupFile) Then
      If bForceBackup Then
        System.IO.File.Delete(sBackupFile)
      Else
        Return True
      End If
    End If

    System.IO.File.Copy(sFile, sBackupFile)
    Return True
  End Function

#End Region

#Region " Binary files access methods "

  ''' <summary>
  ''' Builds the target file name from type, country, symbol type, date and archive flag. It refuses
  ''' null or empty data with a log message instead of writing an empty file.
  ''' </summary>
  Public Function SaveBinaryData(ByVal nFileType As enuFileType, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, ByVal abyData() As Byte) As Boolean
    Dim sFileName As String

    sFileName = Me.GetFileName(nFileType, sCountry, nSymbolType, dDate, bArchive)

    If abyData Is Nothing OrElse abyData.Length = 0 Then
      LogMsg("SaveBinaryData", "Empty file. Data not saved (" & sFileName & ").")

      Return False
    End If

    Return SaveBinaryData(sFileName, abyData)
  End Function

  ''' <summary>
  ''' Replaces a file by writing the data to a sibling with "TMP" appended, locking the target,
  ''' deleting it, then renaming the temporary file into place. The result is whether the target
  ''' exists at the end.
  ''' </summary>
  Public Function SaveBinaryData(ByVal sFileName As String, ByVal abyData() As Byte) As Boolean
    Dim sTmpFileName As String = sFileName & "TMP"
    Dim bDeleted As Boolean
    Dim oFile As New System.IO.FileStream(sTmpFileName, IO.FileMode.Create, FileAccess.Write)

    Try
      oFile.Write(abyData, 0, abyData.Length)

      ' The data is written before the lock is taken, so the target is only held for the
      ' delete-and-rename step.
      LockFile(sFileName, FileShare.None, LOCK_TIMEOUT)

      File.Delete(sFileName)
      bDeleted = True

      ' The temporary stream must be closed before the rename. The second Close in Finally does
      ' nothing when the stream is already closed.
      oFile.Close()

      modAppUtils.RenameFile(sTmpFileName, sFileName, 3)
    Finally
      oFile.Close()
      ' Removes any leftover temp file unless the target is gone, so the new data is kept.
      ' False is returned when the target is missing after the rename.
      If File.Exists(sTmpFileName) AndAlso (Not bDeleted OrElse File.Exists(sFileName)) Then
        File.Delete(sTmpFileName)
      End If

      ' The lock taken before the delete is released on every path, including failures.
      UnlockFile(sFileName)
    End Try

    Return File.Exists(sFileName)
  End Function

#End Region

#Region " Symbols access methods "

  ''' <summary>
  ''' Concatenates the unfiltered symbol lists for every type in manAllTypes. atSymbols stays
  ''' Nothing when none are found.
  ''' </summary>
  Public Sub GetSymbolList(ByVal sCountry As String, ByRef atSymbols() As TypeHistoryInfo, ByRef nNumSymbols As Integer)
    Dim nLoop As Integer
    Dim atCurSymbols() As TypeHistoryInfo, nCurNumSymbols As Integer

    nNumSymbols = 0
    atSymbols = Nothing

    For nLoop = 0 To manAllTypes.Length - 1
      Me.GetFilteredSymbolList(sCountry, manAllTypes(nLoop), False, 0, 0, atCurSymbols, nCurNumSymbols)
      If nCurNumSymbols > 0 Then
        ReDim Preserve atSymbols(nNumSymbols + nCurNumSymbols - 1)
        atCurSymbols.CopyTo(atSymbols, nNumSymbols)
        nNumSymbols = nNumSymbols + nCurNumSymbols
      End If
    Next nLoop
  End Sub

  ''' <summary>
  ''' Maps a list name to a symbol type and returns that type's unfiltered list.
  ''' </summary>
  Public Sub GetSymbolList(ByVal sCountry As String, ByVal sList As String, ByRef atSymbols() As TypeHistoryInfo, ByRef nNumSymbols As Integer)
    Me.GetFilteredSymbolList(sCountry, SymbolListToTypeEx(sList), False, 0, 0, atSymbols, nNumSymbols)
  End Sub

  ''' <summary>
  ''' Fund queries first copy mnFundsGroups onto the symbols database. When no database exists, the
  ''' output arguments keep whatever values the caller passed in.
  ''' </summary>
  Public Sub GetFilteredSymbolList(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal bETFFilter As Boolean, ByVal nFamilyID As Integer, ByVal nCategoryID As Integer, ByRef atSymbols() As TypeHistoryInfo, ByRef nNumSymbols As Integer)
    Dim oDB As CClientDatabase

    oDB = Me.GetSymbolsDatabase(sCountry, nType)
    If oDB IsNot Nothing Then
      If nType = enuSymbolType.enuFund Then
        oDB.FundsGroups = mnFundsGroups
      End If
      oDB.GetFilteredSymbolList(nType, bETFFilter, nFamilyID, nCategoryID, atSymbols, nNumSymbols)
    End If
  End Sub

  Public Sub GetSymbolListSQL(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sFilter As String, ByVal bCustomList As Boolean, ByVal bActiveOnly As Boolean, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer)
    Dim oDB As CClientDatabase

    oDB = Me.GetSymbolsDatabase(sCountry, nType)
    If oDB IsNot Nothing Then
      oDB.GetSymbolList(sFilter, bCustomList, bActiveOnly, atSymbols, nNumSymbols)
    End If
  End Sub

  Public Sub GetSymbolListFullSQL(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sSQL As String, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer)
    Dim oDB As CClientDatabase

    oDB = Me.GetSymbolsDatabase(sCountry, nType)
    If oDB IsNot Nothing Then
      oDB.GetSymbolListFullSQL(sSQL, atSymbols, nNumSymbols)
    End If
  End Sub

  Public Sub GetHistoryInfoSQL(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sFilter As String, ByVal bActiveOnly As Boolean, ByRef atSymbols() As TypeHistoryInfo, ByRef nNumSymbols As Integer)
    Dim oDB As CClientDatabase

    oDB = Me.GetSymbolsDatabase(sCountry, nType)
    If oDB IsNot Nothing Then
      oDB.GetHistoryInfoSQL(sFilter, bActiveOnly, atSymbols, nNumSymbols)
    End If
  End Sub

  Public Sub GetNumSymbolSQL(ByVal nType As enuSymbolType, ByVal sFilter As String, ByVal bActiveOnly As Boolean, ByRef nNumSymbols As Integer)
    Dim oDB As CClientDatabase

    ' Uses an empty country when looking up the symbols database for the count.
    oDB = Me.GetSymbolsDatabase("", nType)
    If oDB IsNot Nothing Then
      oDB.GetNumberOfSymbols(sFilter, bActiveOnly, nNumSymbols)
    End If
  End Sub

  ''' <summary>
  ''' Tries the symbols database of each type in manAllTypes order and returns the first match, so a
  ''' symbol listed under several types resolves to the earliest type.
  ''' </summary>
  Public Function GetSymbolInfo(ByVal sCountry As String, ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
    Dim nType As Integer
    Dim oDB As CClientDatabase

    For nType = 0 To manAllTypes.Length - 1
      oDB = Me.GetSymbolsDatabase(sCountry, manAllTypes(nType))
      If Not oDB Is Nothing Then
        If oDB.GetSymbolInfo(sSymbol, tInfo) Then
          Return True
        End If
      End If
    Next nType

    Return False
  End Function

  ''' <summary>
  ''' Same search as GetSymbolInfo but calls GetSymbolInfoDirect on each database.
  ''' </summary>
  Public Function GetSymbolInfoDirect(ByVal sCountry As String, ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
    Dim nType As Integer
    Dim oDB As CClientDatabase

    For nType = 0 To manAllTypes.Length - 1
      oDB = Me.GetSymbolsDatabase(sCountry, manAllTypes(nType))
      If Not oDB Is Nothing Then
        If oDB.GetSymbolInfoDirect(sSymbol, tInfo) Then
          Return True
        End If
      End If
    Next nType

    Return False
  End Function

  ''' <summary>
  ''' Looks in the given type's database only. Returns False when that database is unavailable.
  ''' </summary>
  Public Function GetSymbolInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
    Dim oDB As CClientDatabase

    oDB = Me.GetSymbolsDatabase(sCountry, nType)
    If oDB Is Nothing Then
      Return False
    End If

    Return oDB.GetSymbolInfo(sSymbol, tInfo)
  End Function

  Public Sub SetSymbolInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sSymbol As String, ByVal tInfo As TypeHistoryInfo, ByVal bRefresh As Boolean)
    Dim oDB As CClientDatabase

    oDB = Me.GetSymbolsDatabase(sCountry, nType)
    If oDB Is Nothing Then
      Exit Sub
    End If

    oDB.SetSymbolInfo(sSymbol, tInfo, bRefresh)
  End Sub

  Public Sub SetHistoryStartDate(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sSymbol As String, ByVal dStartDate As Date)
    Dim oDB As CClientDatabase

    oDB = Me.GetSymbolsDatabase(sCountry, nType)
    If oDB Is Nothing Then
      Exit Sub
    End If

    oDB.SetHistoryStartDate(sSymbol, dStartDate, False)
  End Sub

  Public Sub SetSymbolInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal asSymbols() As String, ByVal nNumSymbols As Integer, ByVal atInfo() As TypeHistoryInfo)
    Dim oDB As CClientDatabase

    oDB = Me.GetSymbolsDatabase(sCountry, nType)
    If oDB Is Nothing Then
      Exit Sub
    End If

    oDB.SetSymbolInfo(asSymbols, nNumSymbols, atInfo)
  End Sub

  Public Function SetHistoryInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sSymbol As String, ByVal tInfo As TypeHistoryInfo, ByVal bRefresh As Boolean) As Boolean
    Dim oDB As CClientDatabase

    oDB = Me.GetSymbolsDatabase(sCountry, nType)
    If oDB Is Nothing Then
      Return False
    End If

    Return oDB.SetHistoryInfo(sSymbol, tInfo, bRefresh)
  End Function

  ''' <summary>
  ''' Derives history info from a bar series and stores it. With bars dated D1, D2, D3 the end date
  ''' is D3, the previous close is D2's close and the last bar is D3's quote. The start date is D1
  ''' only when bStartDate is set, otherwise #1/1/1900#. A single bar gets Single.MinValue as the
  ''' previous close.
  ''' </summary>
  Public Sub SetHistoryInfo(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer, ByVal bStartDate As Boolean, ByVal bRefresh As Boolean)
    Dim tInfo As TypeHistoryInfo

    If nNumBars = 0 Then
      Exit Sub
    End If

    tInfo.tSymbol = tSymbol

    If bStartDate Then
      tInfo.dStartDate = atBars(0).dDate
    Else
      tInfo.dStartDate = #1/1/1900#
    End If
    tInfo.dEndDate = atBars(nNumBars - 1).dDate
    If nNumBars > 1 Then
      tInfo.fPrevClose = atBars(nNumBars - 2).tQuote.fClose
    Else
      tInfo.fPrevClose = Single.MinValue
    End If

    tInfo.tLastBar = atBars(nNumBars - 1).tQuote
    Me.SetHistoryInfo(tSymbol.sCountry, tSymbol.nType, tSymbol.sSymbol, tInfo, False)
  End Sub

  Public Sub SetHistoryInfo(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal asSymbols() As String, ByVal nNumSymbols As Integer, ByVal atInfo() As TypeHistoryInfo)
    Dim oDB As CClientDatabase

    oDB = Me.GetSymbolsDatabase(sCountry, nType)
    If oDB Is Nothing Then
      Exit Sub
    End If

    oDB.SetHistoryInfo(asSymbols, nNumSymbols, atInfo)
  End Sub

  Public Function GetFieldDouble(ByVal tSymbol As TypeSymbol, ByVal sField As String, ByRef dValue As Double) As Boolean
    Dim oDB As CClientDatabase

    oDB = Me.GetSymbolsDatabase(tSymbol.sCountry, tSymbol.nType)
    If oDB Is Nothing Then
      Return False
    End If

    Return oDB.GetFieldDouble(tSymbol, sField, dValue)
  End Function

  Public Sub RefreshSymbolInfo(ByVal sCountry As String, ByVal nType As enuSymbolType)
    Dim oDB As CClientDatabase

    oDB = Me.GetSymbolsDatabase(sCountry, nType)
    If Not oDB Is Nothing Then
      oDB.Refresh(True)
    End If
  End Sub

  ''' <summary>
  ''' Concatenates file-based symbol lists for every type in manAllTypes, scanning folders instead
  ''' of querying the symbols database.
  ''' </summary>
  Public Sub GetSymbolListFromFiles(ByVal sCountry As String, ByRef atSymbols() As TypeHistoryInfo, ByRef nNumSymbols As Integer, ByVal oThread As CThread)
    Dim nLoop As Integer
    Dim atCurSymbols() As TypeHistoryInfo, nCurNumSymbols As Integer

    nNumSymbols = 0
    atSymbols = Nothing

    For nLoop = 0 To manAllTypes.Length - 1
      Me.GetSymbolListFromFiles(sCountry, manAllTypes(nLoop), atCurSymbols, nCurNumSymbols, oThread)
      If nCurNumSymbols > 0 Then
        ReDim Preserve atSymbols(nNumSymbols + nCurNumSymbols - 1)
        atCurSymbols.CopyTo(atSymbols, nNumSymbols)
        nNumSymbols = nNumSymbols + nCurNumSymbols
      End If
    Next nLoop
  End Sub

  ''' <summary>
  ''' Converts the symbol type to its history folder name.
  ''' </summary>
  Public Sub GetSymbolListFromFiles(ByVal sCountry As String, ByVal nType As enuSymbolType, ByRef atSymbols() As TypeHistoryInfo, ByRef nNumSymbols As Integer, ByVal oThread As CThread)
    Me.GetSymbolListFromFiles(sCountry, modPrilaVikStorage.SymbolTypeToPath(nType), atSymbols, nNumSymbols, oThread)
  End Sub

  Public Sub GetSymbolListFromFiles(ByVal sCountry As String, ByVal sList As String, ByRef atSymbols() As TypeHistoryInfo, ByRef nNumSymbols As Integer, ByVal oThread As CThread)
    Me.GetSymbolListFromFiles(sCountry, sList, atSymbols, nNumSymbols, oThread, "", "", #1/1/1900#, Nothing)
  End Sub

  ''' <summary>
  ''' Scans each subfolder of the country's History\&lt;list&gt; folder for history files and reads
  ''' symbol info from each one. The array is grown by each folder's file count up front and trimmed
  ''' to the real count at the end. A start symbol without a start letter uses its first character
  ''' as the letter.
  ''' </summary>
  Public Sub GetSymbolListFromFiles(ByVal sCountry As String, ByVal sList As String, ByRef atSymbols() As TypeHistoryInfo, ByRef nNumSymbols As Integer, ByVal oThread As CThread, ByVal sStartWithLetter As String, ByVal sStartSymbol As String, ByVal dCutOffDate As Date, ByRef oList As List(Of String))
    Dim sDir As String
    Dim oRootDirInfo As DirectoryInfo, oDirInfo As DirectoryInfo, aoFiles() As FileInfo
    Dim nLoop As Integer
    Dim nType As enuSymbolType
    Dim nStartLoop As Integer
    Dim bFound As Boolean
    Dim bAdd As Boolean
    Dim tSkipped As TypeHistoryInfo
    Dim aoSubDirs() As DirectoryInfo

    nNumSymbols = 0

    sDir = msRootPath & sCountry & "\History\" & sList
    oRootDirInfo = New DirectoryInfo(sDir)
    If Not oRootDirInfo.Exists Then
      Return
    End If

    nType = SymbolListToTypeEx(sList)
    aoSubDirs = oRootDirInfo.GetDirectories
    If sStartWithLetter.Length = 0 AndAlso sStartSymbol.Length > 0 Then
      sStartWithLetter = Left(sStartSymbol, 1)
    End If

    For Each oDirInfo In aoSubDirs
      If sStartWithLetter.Length > 0 Then
        ' Subfolders whose names sort before the start letter (case-insensitive) are skipped.
        If StrComp(oDirInfo.Name, sStartWithLetter, CompareMethod.Text) < 0 Then
          Continue For
        End If

        aoFiles = oDirInfo.GetFiles("*" & HISTORY_EXT)
        ' Until the start symbol has been found, files are read starting just after its file in
        ' the current listing. Once bFound is set, later folders start from their first file.
        If sStartSymbol.Length > 0 AndAlso Not bFound Then
          For nLoop = 0 To aoFiles.Length - 1
            If StrComp(System.IO.Path.GetFileNameWithoutExtension(aoFiles(nLoop).FullName), sStartSymbol, CompareMethod.Text) = 0 Then
              nStartLoop = nLoop + 1
              bFound = True
              Exit For
            End If
          Next nLoop
        Else
          nStartLoop = 0
        End If
        ReDim Preserve atSymbols(nNumSymbols + aoFiles.Length - 1 - nStartLoop)
        For nLoop = nStartLoop To aoFiles.Length - 1
          bAdd = True
          If dCutOffDate <> #1/1/1900# Then
            ' Files last written more than five days before the cut-off are left out. Their
            ' symbols are collected in oList when a list is supplied.
            If aoFiles(nLoop).LastWriteTime.AddDays(5) < dCutOffDate Then
              bAdd = False
              If oList IsNot Nothing Then
                If Me.GetSymbolInfoFromFileInternal(aoFiles(nLoop).FullName, nType, tSkipped) Then
                  oList.Add(tSkipped.tSymbol.sSymbol)
                End If
              End If
            End If
          End If

          If bAdd Then
            If Me.GetSymbolInfoFromFileInternal(aoFiles(nLoop).FullName, nType, atSymbols(nNumSymbols)) Then
              nNumSymbols = nNumSymbols + 1
            End If
          End If

          ' Sleeps briefly every 100 files when a worker thread is supplied.
          If Not oThread Is Nothing AndAlso nLoop Mod 100 = 0 Then
            oThread.Sleep(1)
          End If
        Next nLoop
      Else
        aoFiles = oDirInfo.GetFiles("*" & HISTORY_EXT)
        ReDim Preserve atSymbols(nNumSymbols + aoFiles.Length - 1)
        For nLoop = 0 To aoFiles.Length - 1
          bAdd = True
          If dCutOffDate <> #1/1/1900# Then
            If aoFiles(nLoop).LastWriteTime.AddDays(5) < dCutOffDate Then
              bAdd = False
              If oList IsNot Nothing Then
                If Me.GetSymbolInfoFromFileInternal(aoFiles(nLoop).FullName, nType, tSkipped) Then
                  oList.Add(tSkipped.tSymbol.sSymbol)
                End If
              End If
            End If
          End If

          If bAdd Then
            If Me.GetSymbolInfoFromFileInternal(aoFiles(nLoop).FullName, nType, atSymbols(nNumSymbols)) Then
              nNumSymbols = nNumSymbols + 1
            End If
          End If

          If Not oThread Is Nothing AndAlso nLoop Mod 100 = 0 Then
            oThread.Sleep(1)
          End If
        Next nLoop
      End If
    Next oDirInfo

    ' Shrinks the array when some files were skipped or could not be read.
    If nNumSymbols > 0 AndAlso atSymbols.Length <> nNumSymbols Then
      ReDim Preserve atSymbols(nNumSymbols - 1)
    End If
  End Sub

  ''' <summary>
  ''' Builds the history file path from the root, country, type folder and the symbol's path and
  ''' file names, then reads the info from it.
  ''' </summary>
  Public Function GetSymbolInfoFromFile(ByVal tSymbol As TypeSymbol, ByRef tInfo As TypeHistoryInfo) As Boolean
    Dim sRootDir As String = msRootPath & tSymbol.sCountry & "\History\", sFile As String

    sFile = sRootDir & modPrilaVikStorage.SymbolTypeToPath(tSymbol.nType) & "\" & Me.SymbolToPath(tSymbol.sSymbol) & "\" & Me.SymbolToFile(tSymbol.sSymbol) & HISTORY_EXT
    Return GetSymbolInfoFromFileInternal(sFile, tSymbol.nType, tInfo)
  End Function

  ''' <summary>
  ''' Uses the fixed "US" country and tries each type's folder in manAllTypes order until a file
  ''' yields info.
  ''' </summary>
  Public Function GetSymbolInfoFromFile(ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
    Dim sRootDir As String = msRootPath & "US\History\", sFile As String
    Dim nType As Integer

    For nType = 0 To manAllTypes.Length - 1
      sFile = sRootDir & modPrilaVikStorage.SymbolTypeToPath(manAllTypes(nType)) & "\" & Me.SymbolToPath(sSymbol) & "\" & Me.SymbolToFile(sSymbol) & HISTORY_EXT
      If GetSymbolInfoFromFileInternal(sFile, manAllTypes(nType), tInfo) Then
        Return True
      End If
    Next nType

    Return False
  End Function

  ''' <summary>
  ''' Returns the latest of the per-type "US" last-quote dates. Date.MinValue is the starting value.
  ''' </summary>
  Public Function GetLastQuotesDate(ByVal bCorrections As Boolean) As Date
    Dim nType As Integer
    Dim dDate, dMax As Date

    dMax = Date.MinValue

    For nType = 0 To manAllTypes.Length - 1
      dDate = GetLastQuotesDate(bCorrections, "US", manAllTypes(nType))
      If dDate > dMax Then
        dMax = dDate
      End If
    Next nType

    Return dMax
  End Function

#End Region

End Class
