' Stores per-country, per-symbol-type market data files: binary corrections and splits files,
' whole-text corporate-action and fundamentals files, and update calls that hand an input file to
' the symbols database returned by GetSymbolsDatabase. Binary updates follow one sequence.
' OpenFile holds the file under FileShare.None, its bytes are copied into a MemoryStream and
' loaded into a SortedList keyed by symbol, and new records are merged in. The list is written
' back through the same locked stream, and CloseFile then releases it. The timestamp flag in a
' file header decides whether new records with empty posted dates get the update date. Two header
' builders write the Version line and the pipe-separated name:type:length column list used by
' fundamentals text files.
Imports CallaRo.modNSGlobal
Imports CallaRo
Imports PelviLix.modAppUtils
Imports System.IO
Imports CallaRo.modLocalize
Imports NSVDates
Imports PrilaVik.modDataUtils
Imports PrilaVik.modFileUtils
Imports System.Linq
Imports System.Collections.Generic
Imports System.Text
Imports System.Collections
Imports PelviLix
Imports System.Data
Imports CallaRo.CSymbol
Imports System.Runtime.Serialization.Formatters.Binary
Imports CallaRo.modNSDStrings
Imports CallaRo.modNSWFormating
Imports PrilaVik.modPrilaVikStorage
Imports PelviLix.modFormSupport
Imports System.Collections.Specialized
Imports PelviLix.modStringUtils
Imports PelviLix.modNumericsUtils
Imports System.Math
Imports System.Windows.Forms
Imports System.ComponentModel.Design

''' <summary>
'''   Part 3 of CFileDatabase, containing:
'''   - Corrections, 
'''   - Splits, 
'''   - DivAnn, 
'''   - CorpAction, 
'''   - Update
'''   - Fundamentals
''' </summary>
''' <remarks></remarks>
Partial Public Class CFileDatabase
  Inherits COmniDatabase

  ''' <summary>
  ''' Only SaveFundamentalsFile appends this extension itself; the other fundamentals routines take
  ''' their path from GetFundamentalsFileName.
  ''' </summary>
  Public Const FUNDAMENTAL_EXT As String = ".fun"

#Region " Corrections "

  ''' <summary>
  ''' Save new Corrections updating/adding them to the existing ones in the file
  ''' </summary>
  Public Overloads Sub UpdateCorrections(ByVal bCacheCorr As Boolean, ByVal dDate As Date, ByVal bTimeStamps As Boolean,
                               ByVal oCorrections As SortedList(Of String, CSymbolCorrection))
    ' A Nothing or empty list returns before any file is opened or locked.
    If oCorrections Is Nothing OrElse oCorrections.Count = 0 Then
      Return
    End If

    'Process one country/type at a time
    Dim newCorr As New SortedList
    ' corrFile stays open and exclusively locked while records of one country/type group are
    ' collected. It is closed only when the group changes or the loop ends.
    Dim corrFile As FileStream = Nothing
    ' The impossible type -1 and a Nothing country make the first record start a group. Groups
    ' follow the key order of oCorrections, so records of one country/type are merged in a single
    ' pass only if their keys are adjacent. A later run of the same group reopens the file and
    ' reloads what the earlier run saved.
    Dim nType As enuSymbolType = CType(-1, enuSymbolType)
    Dim sCountry As String = Nothing
    Dim sFileName As String
    Dim oExistingCorrections As SortedList = Nothing
    Dim stemStream As MemoryStream
    Dim bCorrectionsTimeStamps As Boolean
    Dim ePriceType As enuPriceType

    For Each oSymbolCorrections As CSymbolCorrection In oCorrections.Values
      If oSymbolCorrections.tSymbol.nType <> nType Or oSymbolCorrections.tSymbol.sCountry <> sCountry Then
        'Process the previous corrections
        If newCorr.Count > 0 Then
          Try
            ' Merges the collected records into the list loaded from the file. The file is
            ' rewritten only when this overload returns True.
            If UpdateCorrections(newCorr, oExistingCorrections, , Now) Then
              ' The Or keeps timestamps in a file that already had them, even when the caller does
              ' not ask for them.
              SaveCorrections(corrFile, ePriceType, bTimeStamps Or bCorrectionsTimeStamps, oExistingCorrections)
            End If
            ' The Clear runs only if the merge and save succeed. On an exception, Finally still
            ' closes and unlocks the file, and the exception propagates.
            newCorr.Clear()
          Finally
            CloseFile(corrFile, mbFileLocking)
            corrFile = Nothing
          End Try
        End If

        nType = oSymbolCorrections.tSymbol.nType
        ePriceType = SymbolTypeToPriceType(nType)
        sCountry = oSymbolCorrections.tSymbol.sCountry
        ' The file name is derived from country, type, the cache flag and dDate, so each group
        ' maps to one file.
        sFileName = GetCorrectionsFileName(sCountry, nType, bCacheCorr, dDate)
        ' OpenOrCreate yields an empty file for a new group. FileShare.None keeps other writers
        ' out from load through save.
        corrFile = OpenFile(sFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
        ' A fresh list is made for each group, so an empty or new file merges against nothing and
        ' every collected record is added.
        oExistingCorrections = New SortedList
        bCorrectionsTimeStamps = False
        If corrFile.Length > 0 Then
          'Read and load existing file in a SortedList
          Dim corrData(CInt(corrFile.Length) - 1) As Byte
          corrFile.Read(corrData, 0, corrData.Length)
          stemStream = New MemoryStream(corrData)
          Try
            bCorrectionsTimeStamps = False
            ' The flag is reset first, so a file whose header has no timestamps cannot inherit the
            ' previous group's setting.
            LoadCorrections(stemStream, sFileName, sCountry, nType, bCorrectionsTimeStamps, oExistingCorrections)
          Finally
            stemStream.Close()
            stemStream = Nothing
          End Try
        End If

      End If

      'Now, change date to (dDate.Date in the date found in the file is 0
      'AND TimeStamps are not being saved
      If bCorrectionsTimeStamps And Not bTimeStamps Then
        ' This runs only when the file stores timestamps and the caller did not ask for them.
        ' Posted dates at or before the sentinel in the code are replaced by dDate.Date, dropping
        ' dDate's time of day. The records are changed in place, so the caller's objects see the
        ' new dates.
        For i As Integer = 0 To oSymbolCorrections.nNumCorrections - 1
          If oSymbolCorrections.atCorrections(i).dDatePosted <= #1/1/1900# Then
            oSymbolCorrections.atCorrections(i).dDatePosted = dDate.Date
          End If
        Next i
      End If

      ' SortedList.Add throws ArgumentException on a duplicate key, so two records with the same
      ' symbol in one group stop the update.
      newCorr.Add(oSymbolCorrections.tSymbol.sSymbol, oSymbolCorrections)
    Next oSymbolCorrections

    'Last one
    If newCorr.Count > 0 Then
      ' The loop flushes a group only when the next group starts, so the last group is merged and
      ' saved here.
      Try
        If UpdateCorrections(newCorr, oExistingCorrections, , Now) Then
          SaveCorrections(corrFile, ePriceType, bTimeStamps Or bCorrectionsTimeStamps, oExistingCorrections)
        End If
      Finally
        CloseFile(corrFile, mbFileLocking)
        corrFile = Nothing
      End Try
    End If

  End Sub

  ''' <summary>
  ''' Loads time stamps options only. 
  ''' The file does not have to be open(unlocked), it is left as found: opened or closed.
  ''' This is much faster than calling LoadCorrections and avoids locking the file when it is not needed.
  ''' </summary>
  Public Function CorrectionsTimeStamps(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal bCacheCorr As Boolean, ByVal dDate As Date) As Boolean
    Dim sFileName As String
    Dim corrFile As FileStream
    Dim binReader As BinaryReader
    Dim tHeader As TypeCorrectionsHeader

    ' If the file is missing, the method returns False without creating it.
    If Not CorrectionsExists(sCountry, nType, bCacheCorr, dDate) Then
      Return False
    End If

    sFileName = GetCorrectionsFileName(sCountry, nType, bCacheCorr, dDate)
    ' A plain FileStream with FileShare.Read takes no OpenFile lock. It still fails if another
    ' process holds the file with FileShare.None.
    corrFile = New FileStream(sFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
    binReader = New BinaryReader(corrFile, System.Text.Encoding.ASCII)
    Try
      ' Only the header is parsed; the correction records are never read.
      tHeader.FromBinary(binReader)
      ' Corrections headers accept versions up to 3; splits headers stop at 2.
      If tHeader.nVersion > 3 Then
        Throw New ApplicationException(sFileName & ": Invalid file version (" & CStr(tHeader.nVersion) & "). Possible corrupted file.")
      End If
      Return tHeader.bTimeStamps
    Finally
      corrFile.Close()
      corrFile = Nothing
      binReader.Close()
      binReader = Nothing
    End Try
  End Function

#End Region

#Region " Splits "

  ''' <summary>
  ''' Load just one split for the symbol
  ''' </summary>
  Public Function LoadSplit(ByVal dDate As Date, ByVal bArchive As Boolean, ByVal tSymbol As TypeSymbol, ByVal bDividend As Boolean, ByRef oSplit As CSymbolSplit) As Boolean
    Dim listSplits As SortedList = Nothing
    Dim bTimeStamps As Boolean = False

    ' LoadSplits reads the whole file for the country and type. False means no file or no records
    ' loaded.
    If Not LoadSplits(tSymbol.sCountry, tSymbol.nType, dDate, bArchive, bDividend, bTimeStamps, listSplits) Then
      Return False
    End If

    ' The SortedList indexer returns Nothing for an absent key, so a symbol without splits gives
    ' Nothing and a False result.
    oSplit = CType(listSplits(tSymbol.sSymbol), CSymbolSplit)

    Return (oSplit IsNot Nothing)
  End Function

  Public Sub SaveSplit(ByVal dDate As Date, ByVal bArchive As Boolean, ByVal oSplit As CSymbolSplit, ByVal bDividend As Boolean)
    Dim oSplits As SortedList = Nothing
    Dim bTimeStamps As Boolean
    Dim sFileName As String = GetSplitsFileName(oSplit.tSymbol.sCountry, oSplit.tSymbol.nType, dDate, bArchive, bDividend)
    ' The exclusive lock taken here lasts until the Finally below, so the read, replace and write
    ' form one step for other OpenFile users.
    Dim noteFile As FileStream = OpenFile(sFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)

    Try

      If noteFile.Length > 0 Then
        Dim stemStream As MemoryStream

        'Read and load existing file in a SortedList
        Dim notesData(CInt(noteFile.Length) - 1) As Byte
        noteFile.Read(notesData, 0, notesData.Length)

        stemStream = New MemoryStream(notesData)
        Try
          ' The existing records are parsed from an in-memory copy, so noteFile stays locked and
          ' open for the rewrite.
          LoadSplits(stemStream, sFileName, oSplit.tSymbol.sCountry, oSplit.tSymbol.nType, bTimeStamps, oSplits)
        Finally
          stemStream.Close()
          stemStream = Nothing
        End Try

        'Remove old split if present
        If oSplits.Contains(oSplit.tSymbol.sSymbol) Then
          ' The old entry is removed first because the Add below throws on an existing key. The
          ' new split replaces the symbol's whole entry.
          oSplits.Remove(oSplit.tSymbol.sSymbol)
        End If
      Else
        ' With an empty or new file there is no header to copy, so timestamps are switched on and
        ' a one-slot list is created.
        bTimeStamps = True  'This shouldn't happen
        oSplits = New SortedList(1)
      End If

      oSplits.Add(oSplit.tSymbol.sSymbol, oSplit)

      ' The whole list is written back through the locked stream, not just the changed symbol.
      SaveSplits(noteFile, bTimeStamps, oSplits)

    Finally
      CloseFile(noteFile, mbFileLocking)
      noteFile = Nothing
    End Try
  End Sub

  Public Overloads Function LoadSplits(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, ByVal bDividends As Boolean,
                             ByRef bTimeStamps As Boolean, ByRef listSplits As SortedList) As Boolean
    ' A missing file still gives callers an empty list, so they can enumerate it without a Nothing
    ' check.
    If Not SplitsExists(sCountry, nType, dDate, bArchive, bDividends) Then
      listSplits = New SortedList
      Return False
    End If

    Dim sFileName As String = GetSplitsFileName(sCountry, nType, dDate, bArchive, bDividends)
    ' OpenFile is called with FileShare.Read, so concurrent readers are allowed but exclusive
    ' writers must wait.
    Dim splitsFile As FileStream = OpenFile(sFileName, FileMode.Open, FileAccess.Read, FileShare.Read, mbFileLocking, LOCK_TIMEOUT)
    Dim splitsData As Byte()
    Try
      ' The bytes are copied and the file is closed before parsing, so the lock is held only for
      ' the read.
      ReDim splitsData(CInt(splitsFile.Length) - 1)
      splitsFile.Read(splitsData, 0, splitsData.Length)
    Finally
      CloseFile(splitsFile, mbFileLocking)
      splitsFile = Nothing
    End Try

    Dim stemStream As New MemoryStream(splitsData)
    Try
      ' The Return value is kept while Finally closes the memory stream.
      Return LoadSplits(stemStream, sFileName, sCountry, nType, bTimeStamps, listSplits)
    Finally
      stemStream.Close()
      stemStream = Nothing
    End Try
  End Function

  Public Overloads Sub SaveSplits(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, ByVal bDividends As Boolean,
                        ByVal bTimeStamps As Boolean, ByVal listSplits As SortedList)
    ' The directory is created on first save of a country/type, so the file creation below does
    ' not fail on a missing folder.
    Dim sSplitsDir As String = GetSplitsPath(sCountry, nType)

    If Not DirectoryExists(sSplitsDir) Then
      MkDir(sSplitsDir)
    End If

    ' The capacity is an estimate: header size plus, per split, the record size and 8 more bytes.
    ' For example, 10 splits reserve the header plus 10 times that sum. MemoryStream grows if more
    ' is written.
    Dim stemStream As New MemoryStream(TypeSplitsHeader.Size + listSplits.Count * (TypeSplit.Size(bTimeStamps) + 8)) 'Not Accurate size but just a fitting guess

    ' Serializing to memory first means a failure here leaves the real file untouched.
    SaveSplits(stemStream, bTimeStamps, listSplits)

    Dim sFileName As String = GetSplitsFileName(sCountry, nType, dDate, bArchive, bDividends)
    Dim sFileNameTMP As String = sFileName & "TMP"
    Dim splitsStream As New FileStream(sFileNameTMP, FileMode.Create, FileAccess.Write)
    Try
      ' GetBuffer returns the whole internal buffer, which can be longer than the data, so only
      ' Length bytes are written.
      splitsStream.Write(stemStream.GetBuffer, 0, CInt(stemStream.Length))
      ' The target is locked before it is deleted, so users honouring LockFile see either the old
      ' file or the new one.
      LockFile(sFileName, FileShare.None, LOCK_TIMEOUT)
      IO.File.Delete(sFileName)
      ' The temporary file must be closed before the rename, because an open handle blocks the
      ' move.
      splitsStream.Close()  ' To allow to be moved.
      RenameFile(sFileNameTMP, sFileName, 3)

    Finally
      ' The second Close is harmless when the stream is already closed, and it closes the stream
      ' on paths that failed earlier.
      splitsStream.Close()
      ' The temporary file survives only when something failed before or during the rename, so it
      ' is removed here.
      If IO.File.Exists(sFileNameTMP) Then
        IO.File.Delete(sFileNameTMP)
      End If
      ' The lock taken above is released on every path, including failures.
      UnlockFile(sFileName)
      stemStream.Close()
    End Try
  End Sub

  Public Overloads Sub UpdateSplits(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, ByVal bDividends As Boolean,
                          ByVal bTimeStamps As Boolean, ByVal newSplits As SortedList)
    Dim sFileName As String = GetSplitsFileName(sCountry, nType, dDate, bArchive, bDividends)
    ' As in SaveSplit, the exclusive lock covers the load, merge and save.
    Dim oSplitFile As FileStream = OpenFile(sFileName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, mbFileLocking, LOCK_TIMEOUT)
    Dim oExistingSplits As SortedList = Nothing
    Dim bSplitsTimeStamps As Boolean

    Try
      If oSplitFile.Length > 0 Then
        'Read and load existing file in a SortedList
        Dim splitsData(CInt(oSplitFile.Length) - 1) As Byte
        oSplitFile.Read(splitsData, 0, splitsData.Length)
        Dim stemStream As New MemoryStream(splitsData)
        Try
          If LoadSplits(stemStream, sFileName, sCountry, nType, bSplitsTimeStamps, oExistingSplits) Then
            'Now, change date to (dDate.Date in the date found in the file is 0
            'AND TimeStamps are not being saved
            If bSplitsTimeStamps And Not bTimeStamps Then
              For Each oSymbolSplits As CSymbolSplit In newSplits.Values
                For i As Integer = 0 To oSymbolSplits.nNumSplits - 1
                  If oSymbolSplits.atSplits(i).dDatePosted <= #1/1/1900# Then
                    oSymbolSplits.atSplits(i).dDatePosted = dDate.Date
                  End If
                Next i
              Next oSymbolSplits
            End If
            ' The file's own flag replaces the caller's so the rewritten file keeps its format. An
            ' empty file keeps the caller's value.
            bTimeStamps = bSplitsTimeStamps
          End If
        Finally
          stemStream.Close()
          stemStream = Nothing
        End Try
      Else
        ' A new or empty file merges against an empty list, so every new split is added.
        oExistingSplits = New SortedList
      End If

      ' The file is rewritten only when the merge reports a change, so an update that changes
      ' nothing leaves the file as it was.
      If UpdateSplits(newSplits, oExistingSplits, , Now) Then
        SaveSplits(oSplitFile, bTimeStamps, oExistingSplits)
      End If

    Finally
      CloseFile(oSplitFile, mbFileLocking)
      oSplitFile = Nothing
    End Try

  End Sub

  ''' <summary>
  ''' Loads time stamps options only. 
  ''' The file does not have to be open(unlocked), it is left as found: opened or closed.
  ''' This is much faster than calling LoadSplits and avoids locking the file when it is not needed.
  ''' </summary>
  Public Function SplitsTimeStamps(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal bArchive As Boolean, ByVal bDividends As Boolean) As Boolean
    Dim sFileName As String
    Dim splitsFile As FileStream
    Dim binReader As BinaryReader
    Dim tHeader As TypeSplitsHeader

    If Not SplitsExists(sCountry, nType, dDate, bArchive, bDividends) Then
      Return False
    End If

    sFileName = GetSplitsFileName(sCountry, nType, dDate, bArchive, bDividends)
    splitsFile = New FileStream(sFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
    binReader = New BinaryReader(splitsFile, System.Text.Encoding.ASCII)
    Try
      tHeader.FromBinary(binReader)
      ' Splits headers are rejected above version 2.
      If tHeader.nVersion > 2 Then
        Throw New ApplicationException(sFileName & ": Invalid file version (" & CStr(tHeader.nVersion) & "). Possible corrupted file.")
      End If
      Return tHeader.bTimeStamps
    Finally
      splitsFile.Close()
      splitsFile = Nothing
      binReader.Close()
      binReader = Nothing
    End Try
  End Function

#End Region

#Region " Corporate Actions "

  Public Function LoadCorporateActions(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByRef sCAData As String) As Boolean
    Dim sFileName As String = GetCorporateActionsFileName(sCountry, nType, dDate)
    ' A missing file gives an empty string and False, not an exception.
    If Not File.Exists(sFileName) Then
      sCAData = String.Empty
      Return False
    End If

    ' StreamReader uses UTF-8 by default and detects a byte-order mark if one is present.
    Dim sr As New StreamReader(sFileName)
    Try
      sCAData = sr.ReadToEnd
    Finally
      sr.Close()
    End Try
    ' An existing but empty file also returns False.
    Return ((sCAData IsNot Nothing) AndAlso (sCAData.Length > 0))
  End Function

#End Region

#Region " DIVANN "

  Public Sub SaveCorporateActions(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal sCAData As String)

    Dim sFileName As String = GetCorporateActionsFileName(sCountry, nType, dDate)

    ' The old file is removed and the whole text is written again; nothing is merged.
    If File.Exists(sFileName) Then File.Delete(sFileName)
    Dim sw As New StreamWriter(sFileName)
    Try
      sw.Write(sCAData)
    Finally
      sw.Close()
    End Try
  End Sub

#End Region
#Region " Corporate Actions V2 "

  Public Sub SaveCorporateActionsV2(sCountry As String, nType As enuSymbolType, dDate As Date, sCAData As String)
    ' This method differs from SaveCorporateActions only in the file name supplied by
    ' GetCorporateActionsFileNameV2.
    Dim sFileName As String = GetCorporateActionsFileNameV2(sCountry, nType, dDate)

    If File.Exists(sFileName) Then File.Delete(sFileName)
    Dim sw As New StreamWriter(sFileName)
    Try
      sw.Write(sCAData)
    Finally
      sw.Close()
    End Try
  End Sub

#End Region

#Region " UPDATE "

  Public Function UpdateCorporateActions(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal dUpdateDate As Date,
                                ByVal bRemoveProcessedCommand As Boolean) As Boolean
    Dim sFileName As String = GetCorporateActionsFileName(sCountry, nType, dDate)
    ' The rename outputs are passed as Nothing, so any rename records produced by the update are
    ' not returned to the caller.
    Return UpdateSymbolInformation(sCountry, nType, sFileName, dUpdateDate, bRemoveProcessedCommand, Nothing, Nothing)
  End Function

  Public Function UpdateDatabaseDefinition(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sInfoFile As String, ByVal bCheckOnly As Boolean) As Boolean
    ' False covers both a missing definition file and a missing database. Otherwise the database's
    ' own result is returned.
    If Not File.Exists(sInfoFile) Then
      Return False
    End If
    Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
    If oDB IsNot Nothing Then
      Return oDB.UpdateDatabaseDefinition(sInfoFile, bCheckOnly)
    End If

    Return False
  End Function

  Public Function ProcessSQLCommands(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sSQLFile As String) As Boolean
    If Not File.Exists(sSQLFile) Then
      Return False
    End If
    Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
    If oDB IsNot Nothing Then
      oDB.ProcessSQLCommands(sSQLFile)
    End If
    ' True is returned whenever the SQL file exists, even if no database was found for the country
    ' and type.
    Return True
  End Function

  Public Function UpdateFundamentals(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date) As Boolean
    Dim sFileName As String = GetFundamentalsFileName(sCountry, nType, dDate)
    ' The fundamentals file for dDate is applied through UpdateFundamentalInformation, which
    ' returns False if that file does not exist.
    Return UpdateFundamentalInformation(sCountry, nType, sFileName)
  End Function

  Public Function UpdateFundamentalInformation(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sInfoFile As String) As Boolean
    ' The list of updated fields is local, so this caller discards it.
    Dim colFieldsUpdated As New StringCollection
    If Not File.Exists(sInfoFile) Then
      Return False
    End If
    Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
    If oDB IsNot Nothing Then
      Dim ticks As Long = Now.Ticks
      ' Rows go into the "Symbols" table. This call passes False for the third argument, while
      ' UpdateSubscriptionsData passes True.
      oDB.UpdateTableDataDAO(sInfoFile, "Symbols", False, colFieldsUpdated)
      TraceTiming(ticks, "UpdateTableData for Fundamentals took ")
    End If
    Return True
  End Function

  ''' <summary>
  ''' Unlike UpdateFundamentalInformation, this call names no table and uses the generic DAO update.
  ''' </summary>
  Public Function UpdateFundamentalHistory(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sHistoryFile As String) As Boolean
    Dim colFieldsUpdated As New StringCollection
    If Not File.Exists(sHistoryFile) Then
      Return False
    End If
    Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
    If oDB IsNot Nothing Then
      Dim ticks As Long = Now.Ticks
      oDB.UpdateTableDataGenericDAO(sHistoryFile, colFieldsUpdated)
      TraceTiming(ticks, "UpdateTableDataDAO for Fundamentals History took ")
    End If
    Return True
  End Function

  ''' <summary>
  ''' Here the caller's collection receives the names of the fields that were updated.
  ''' </summary>
  Public Function UpdateSubscriptionsData(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sInfoFile As String, ByRef colFieldsUpdated As StringCollection) As Boolean
    If Not File.Exists(sInfoFile) Then
      Return False
    End If
    Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
    If oDB IsNot Nothing Then
      Dim ticks As Long = Now.Ticks
      oDB.UpdateTableDataDAO(sInfoFile, "Symbols", True, colFieldsUpdated)
      TraceTiming(ticks, "Update pattern scans data took ")
    End If
    Return True
  End Function

  ''' <summary>
  ''' The file name appears in the timing trace so several generic updates can be told apart.
  ''' </summary>
  Public Function UpdateGenericData(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sUpdateFile As String, ByRef colFieldsUpdated As StringCollection) As Boolean
    If Not File.Exists(sUpdateFile) Then
      Return False
    End If
    Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
    If oDB IsNot Nothing Then
      Dim ticks As Long = Now.Ticks
      oDB.UpdateTableDataGeneric(sUpdateFile, colFieldsUpdated)

      TraceTiming(ticks, String.Format("{0}: Update generic data took ", sUpdateFile))
    End If

    Return True
  End Function

  ''' <summary>
  ''' True is returned whenever the info file exists, whether or not a database was found.
  ''' </summary>
  Public Function UpdateSymbolInformation(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sInfoFile As String, ByVal dUpdateDate As Date,
                                          ByVal bRemoveProcessedCommand As Boolean, ByRef atRenameRecs As TypeRenameRec(), ByRef nNumRenameRecs As Integer) As Boolean
    If Not File.Exists(sInfoFile) Then
      Return False
    End If
    Dim oDB As CClientDatabase = GetSymbolsDatabase(sCountry, nType)
    If oDB IsNot Nothing Then
      oDB.UpdateSymbolInfo(sInfoFile, dUpdateDate, bRemoveProcessedCommand, atRenameRecs, nNumRenameRecs)
    End If
    Return True
  End Function

#End Region

#Region " Fundamentals "

  ''' <summary>
  ''' This overload returns only the Boolean from the text loader. bTimeStamps and listCorrections
  ''' are not assigned, and the loaded text is dropped.
  ''' </summary>
  Public Function LoadFundamentals(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByRef bTimeStamps As Boolean, ByRef listCorrections As SortedList) As Boolean
    Dim sFunData As String = Nothing
    Return LoadFundamentals(sCountry, nType, dDate, sFunData)
  End Function

  Public Function LoadFundamentals(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByRef sFunData As String) As Boolean
    Dim sFileName As String = GetFundamentalsFileName(sCountry, nType, dDate)
    Return LoadDataFile(sFileName, sFunData)
  End Function

  Public Function LoadFundamentalsHistory(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByRef sFunHistData As String) As Boolean
    Dim sFileName As String = GetFundamentalsHistoryFileName(sCountry, nType, dDate)
    Return LoadDataFile(sFileName, sFunHistData)
  End Function

  ''' <summary>
  ''' A missing file is logged and yields an empty string and False. Otherwise True means the file
  ''' had any text.
  ''' </summary>
  Public Function LoadDataFile(ByVal sFileName As String, ByRef sData As String) As Boolean
    If Not File.Exists(sFileName) Then
      sData = ""
      LogMsg("LoadDataFile", " {0}: No Data File for this date.", sFileName)
      Return False
    End If

    Dim sr As New StreamReader(sFileName)
    Try
      sData = sr.ReadToEnd
    Finally
      sr.Close()
    End Try
    Return ((sData IsNot Nothing) AndAlso (sData.Length > 0))
  End Function

  ''' <summary>
  ''' The target path is built directly from the root path, the date text and FUNDAMENTAL_EXT. If
  ''' the source file does not exist, the old target is still deleted and nothing replaces it.
  ''' </summary>
  Public Sub SaveFundamentalsFile(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal sFundamentalFile As String)
    Dim sFileName As String = GetFundamentalsPath(msRootPath, sCountry, nType) & "\" & DateToFile(dDate) & FUNDAMENTAL_EXT

    If File.Exists(sFileName) Then File.Delete(sFileName)
    If File.Exists(sFundamentalFile) Then File.Copy(sFundamentalFile, sFileName)
  End Sub

  Public Sub SaveFundamentals(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal dDate As Date, ByVal sFunData As String)
    Dim sFileName As String = GetFundamentalsFileName(sCountry, nType, dDate)

    ' Existing content is deleted first, so the file holds only sFunData afterwards.
    If File.Exists(sFileName) Then File.Delete(sFileName)
    Dim sw As New StreamWriter(sFileName)
    Try
      sw.Write(sFunData)
    Finally
      sw.Close()
    End Try
  End Sub

  ''' <summary>
  ''' Values are compared as text, so 5 as Integer and "5" as String count as equal.
  ''' </summary>
  Public Function AreDifferentDBValues(ByVal oNewField As Object, ByVal oOldField As Object) As Boolean
    ' DBNull.ToString returns an empty string, so these calls do not fail for DBNull inputs.
    Dim sNewField As String = oNewField.ToString
    Dim sOldField As String = oOldField.ToString

    If IsDBNull(oNewField) Or IsDBNull(oOldField) Then
      ' Two nulls count as the same; a null against a value counts as different.
      Return IsDBNull(oNewField) Xor IsDBNull(oOldField)
    Else
      Return sNewField.CompareTo(sOldField) <> 0
    End If
  End Function

  Public Sub ConvertNullToDefaultValue(ByRef oNewField As Object, ByVal oOldField As Object)
    If IsDBNull(oNewField) Then
      ' Select Case True takes the first case whose test is True.
      Select Case True
        Case oOldField.GetType.Equals(GetType(Date))
          ' Date columns get the sentinel date, formatted by ServerDateFormatToUS.
          oNewField = ServerDateFormatToUS(Convert.ToDateTime("1/1/1900"))
        Case oOldField.GetType.Equals(GetType(String)), oOldField.GetType.Equals(GetType(DBNull))
          ' Old String or DBNull values make a null become "*", the same text
          ' CheckEmptyStringField writes for empty strings.
          oNewField = "*"
        Case oOldField.GetType.Equals(GetType(Boolean)), oOldField.GetType.Equals(GetType(Long)), oOldField.GetType.Equals(GetType(Integer)),
             oOldField.GetType.Equals(GetType(Short)), oOldField.GetType.Equals(GetType(Single)), oOldField.GetType.Equals(GetType(Decimal))
          ' Boolean and integer or single-precision numeric types get 0. A type not listed here,
          ' such as Double, falls to Case Else and throws.
          oNewField = 0
        Case Else
          Throw New ApplicationException(TL("ConvertNullToValue: Data type not handled [%1]", oOldField.GetType.ToString))
      End Select
    End If
  End Sub

  ''' <summary>
  ''' This overload decides from the column's declared DataType instead of the old value's runtime
  ''' type, so DBNull has no case here.
  ''' </summary>
  Public Sub ConvertNullToDefaultValue(ByRef oNewField As Object, ByVal oColumn As DataColumn)
    If IsDBNull(oNewField) Then
      Select Case True
        Case oColumn.DataType.Equals(GetType(Date))
          oNewField = ServerDateFormatToUS(Convert.ToDateTime("1/1/1900"))
        Case oColumn.DataType.Equals(GetType(String))
          oNewField = "*"
        Case oColumn.DataType.Equals(GetType(Boolean)), oColumn.DataType.Equals(GetType(Long)), oColumn.DataType.Equals(GetType(Integer)),
             oColumn.DataType.Equals(GetType(Short)), oColumn.DataType.Equals(GetType(Single)), oColumn.DataType.Equals(GetType(Decimal))
          oNewField = 0
        Case Else
          Throw New ApplicationException(TL("ConvertNullToValue: Data type not handled [%1]", oColumn.DataType.ToString))
      End Select
    End If
  End Sub

  Public Sub CheckEmptyStringField(ByVal oColumn As DataColumn, ByRef oDBField As Object)
    ' Read-only columns and non-string columns are left as they are.
    If Not oColumn.ReadOnly AndAlso oColumn.DataType Is GetType(String) Then
      ' OrElse short-circuits, so CStr runs only on a non-null, non-DBNull value.
      If oDBField Is Nothing OrElse IsDBNull(oDBField) OrElse CStr(oDBField).Length = 0 Then
        oDBField = "*"
      End If
    End If
  End Sub

  Public Sub SaveFundamentalsHeader(ByVal bGenericFile As Boolean, ByVal sTableInfo As String, ByVal oWriter As StreamWriter, ByVal asColumnNames As String(),
                                    ByVal asColumnTypes As String(), ByVal asColumnLen As Integer(), ByVal drRow As DataRow, ByVal dccColumns As DataColumnCollection)
    Dim nIndex As Integer
    Dim sHeader As String = ""

    ' The Version line depends only on bGenericFile; only the generic form adds the table-info
    ' line.
    oWriter.WriteLine("Version=" & CStr(IIf(bGenericFile, "2010.1", "2005.1")))
    If bGenericFile Then
      oWriter.WriteLine(sTableInfo)
    End If

    ' Each descriptor is name:type:length. Every file starts with a one-character string Operation
    ' column.
    sHeader &= "Operation:S:1|"
    Dim oColumn As DataColumn
    ' nIndex walks asColumnNames, asColumnTypes and asColumnLen in column order, so each array
    ' needs at least one entry per column.
    For Each oColumn In dccColumns
      sHeader &= asColumnNames(nIndex).ToString
      Select Case True
        ' The type code comes from the sample row's value, not the column type. Only strings get a
        ' length, for example "Name:S:20|" against "Price:N:|".
        Case drRow(oColumn).GetType.Equals(GetType(Boolean))
          sHeader &= ":B:"
        Case drRow(oColumn).GetType.Equals(GetType(Date))
          sHeader &= ":D:"
        Case drRow(oColumn).GetType.Equals(GetType(String))
          sHeader = sHeader & ":S:" & asColumnLen(nIndex).ToString
        Case drRow(oColumn).GetType.Equals(GetType(Long))
          sHeader &= ":L:"
        Case drRow(oColumn).GetType.Equals(GetType(Integer))
          sHeader &= ":I:"
        Case drRow(oColumn).GetType.Equals(GetType(Short))
          sHeader &= ":I:"
        Case drRow(oColumn).GetType.Equals(GetType(Double))
          sHeader &= ":N:"
        Case drRow(oColumn).GetType.Equals(GetType(Single))
          sHeader &= ":F:"
        Case drRow(oColumn).GetType.Equals(GetType(Decimal))
          sHeader &= ":N:"
        Case drRow(oColumn).GetType.Equals(GetType(DBNull))
          ' A DBNull sample falls back to the SQL type name: "bigint" gives L, "int" gives I,
          ' "real" gives F. Any other name is logged and written as X.
          If asColumnTypes(nIndex).CompareTo("bigint") = 0 Then
            sHeader &= ":L:"
          ElseIf asColumnTypes(nIndex).CompareTo("int") = 0 Then
            sHeader &= ":I:"
          ElseIf asColumnTypes(nIndex).CompareTo("real") = 0 Then
            sHeader &= ":F:"
          Else
            LogMsg("SaveFundamentalsHeader", TL("[%1] Not valid type", asColumnTypes(nIndex)))
            sHeader &= ":X:"
          End If
        Case Else
          LogMsg("SaveFundamentalsHeader", TL("[%1] Not valid type", asColumnTypes(nIndex)))
          sHeader &= ":X:"
      End Select
      sHeader &= "|"
      nIndex += 1
    Next oColumn

    ' This removes the last "|". With no columns the header is just "Operation:S:1".
    sHeader = sHeader.Substring(0, sHeader.Length - 1)
    oWriter.WriteLine(sHeader)
  End Sub

  Public Sub SaveFundamentalsHeader(ByVal bGenericFile As Boolean, ByVal sTableInfo As String, ByVal asKeys As String(), ByVal asKeyType As String(),
                                    ByVal oWriter As StreamWriter, ByVal dccColumns As DataColumnCollection)
    oWriter.WriteLine("Version=" & CStr(IIf(bGenericFile, "2010.1", "2005.1")))
    If bGenericFile Then
      oWriter.WriteLine(sTableInfo)
    End If

    Dim sHeader As String = "Operation:S:1|"
    Dim oColumn As DataColumn
    Dim i As Integer

    ' Key columns are written first. String keys get the column's MaxLength, and other keys get
    ' their code without a length, for example "Date:D|".
    If asKeyType IsNot Nothing Then
      For i = 0 To asKeys.Length - 1
        If asKeyType(i) = "S" Then
          sHeader = sHeader & asKeys(i) & ":S:" & CStr(dccColumns(asKeys(i)).MaxLength) & "|"
        Else
          sHeader = sHeader & asKeys(i) & ":" & asKeyType(i) & "|"
        End If
      Next i
    Else
      ' Without key types only the first key is written, as a string. For example, key "Symbol"
      ' with MaxLength 12 gives "Operation:S:1|Symbol:S:12|".
      sHeader = sHeader & asKeys(0) & ":S:" & CStr(dccColumns(asKeys(0)).MaxLength) & "|"
    End If

    For Each oColumn In dccColumns
      ' Keys were already written above, so they are skipped here to keep each column once.
      If Not modDBUtils.IsKeyColumn(oColumn.ColumnName, asKeys) Then
        sHeader &= oColumn.ColumnName
        Select Case True
          Case oColumn.DataType.Equals(GetType(Boolean))
            sHeader &= ":B:"
          Case oColumn.DataType.Equals(GetType(Date))
            sHeader &= ":D:"
          Case oColumn.DataType.Equals(GetType(String))
            sHeader = sHeader & ":S:" & oColumn.MaxLength.ToString
          ' Codes here follow the column DataType and differ from the row-based overload: Long
          ' maps to N and Decimal to F.
          Case oColumn.DataType.Equals(GetType(Long))
            sHeader &= ":N:"
          Case oColumn.DataType.Equals(GetType(Integer))
            sHeader &= ":I:"
          Case oColumn.DataType.Equals(GetType(Short))
            sHeader &= ":I:"
          Case oColumn.DataType.Equals(GetType(Single))
            sHeader &= ":F:"
          Case oColumn.DataType.Equals(GetType(Decimal))
            sHeader &= ":F:"
          Case oColumn.DataType.Equals(GetType(Double))
            sHeader &= ":N:"
          ' Types with no code throw instead of writing X, so no header is written with an unknown
          ' column.
          Case oColumn.DataType.Equals(GetType(DBNull))
            Throw New ApplicationException(TL("Data type not handled[%1]", oColumn.DataType.ToString))
          Case Else
            Throw New ApplicationException(TL("Data type not handled[%1]", oColumn.DataType.ToString))
        End Select
        sHeader &= "|"
      End If
    Next oColumn

    ' The trailing "|" left after the last descriptor is removed before the header line is
    ' written.
    sHeader = sHeader.Substring(0, sHeader.Length - 1)
    oWriter.WriteLine(sHeader)
  End Sub

#End Region

End Class
