' Coordinates access to shared data files through an OpenFiles.INI registry kept in each folder,
' and keeps per-symbol-type caches of split and dividend files used to adjust price bars.
' LockFile, UnlockFile and UnlockAllFiles read and rewrite one INI entry per file name. The
' share-string helpers build and parse that entry's value as a machine list, a share mode and a
' timestamp. The file request and corrupted-data methods resolve a CClientDatabase for a country
' and symbol type and forward to it. ApplySplits, ApplyDividends and ApplyDividendsEx read only
' the cached lists in moListCachedTypes, which LoadSplitFiles and LoadDividendFiles fill, and they
' leave bars untouched when no cache exists for the type.
Option Strict Off
Option Explicit On

Imports System.IO
Imports CallaRo
Imports CallaRo.Types
Imports PelviLix
Imports NSIndicators
Imports PrilaVik.modPrilaVikStorage
Imports System.Threading
Imports ICSharpCode.SharpZipLib.Zip

Partial Public Class CFileDatabase
    Inherits COmniDatabase

#Region "Lock file methods"

    ''' <summary>
    ''' This locks sPath by writing an entry, keyed by its file name, into OpenFiles.INI in the same
    ''' folder. It returns once the entry is written, or throws a timeout CPriviNix.
    ''' </summary>
    Public Shared Sub LockFile(ByVal sPath As String, ByVal nShare As FileShare, ByVal nTimeout As Integer)
        ' Polls the INI entry until it can claim the file. An empty entry, or one stamped more
        ' than 120 seconds ago, is overwritten with this machine alone. A Read lock met by a Read
        ' request gets this machine appended. Any other case, including an IOException, waits 10
        ' ms and retries. The Do loop tests its condition at the end, so even nTimeout = 0 makes
        ' one attempt.
        Dim oFileInfo As FileInfo = New FileInfo(sPath)
        Dim sLockedBy As String = Nothing
        Dim nNumTrials As Integer
        Dim nDateTimeBegin As DateTime = DateTime.Now
        Dim nTimeSpanToWait As TimeSpan = TimeSpan.FromMilliseconds(nTimeout)

        Dim nStartDate As Date, nLockedShare As FileShare, asMachines() As String

        Do
            Try
                ' The entry sits in the file's own folder and is keyed by the bare file name. An
                ' empty result is taken to mean nobody holds the file.
                sLockedBy = LoadStringFromIni(oFileInfo.DirectoryName & "\" & "OpenFiles.INI", "OpenFiles", oFileInfo.Name)
                If sLockedBy.Length = 0 Then
                    'The file is not locked
                    WPPS("OpenFiles", oFileInfo.Name, BuildShareString(Nothing, nShare, Now()), oFileInfo.DirectoryName & "\" & "OpenFiles.INI")
                    Return
                Else
                    ParseShareString(sLockedBy, asMachines, nLockedShare, nStartDate)
                    ' Staleness is judged by the timestamp from the last write, so a holder that
                    ' wants to keep its lock must rewrite the entry within 120 seconds. For
                    ' example, an entry stamped 121 seconds ago is taken over, but one stamped
                    ' exactly 120 seconds ago is not.
                    If DateDiff(DateInterval.Second, nStartDate, Now()) > 120 Then
                        'The file was kept open too long by a client, so just unlock it
                        LogMsg("LockFile", "{0} unlocked because it was kept locked too long by {1}", sPath, sLockedBy)
                        WPPS("OpenFiles", oFileInfo.Name, BuildShareString(Nothing, nShare, Now()), oFileInfo.DirectoryName & "\" & "OpenFiles.INI")
                        Return
                    ElseIf nLockedShare = FileShare.Read AndAlso nShare = FileShare.Read Then
                        AddThisMachineToShare(asMachines)
                        ' The timestamp is refreshed to now, which restarts the 120-second
                        ' staleness clock for every reader listed.
                        WPPS("OpenFiles", oFileInfo.Name, BuildShareString(asMachines, nShare, Now()), oFileInfo.DirectoryName & "\" & "OpenFiles.INI")
                        Return
                    End If
                End If

                nNumTrials += 1
            Catch ex As IOException
                ' The failed read or write counts as a trial and is retried rather than rethrown,
                ' so only the timeout ends the wait.
                NSLogException(ex)
                nNumTrials += 1
            End Try
            System.Threading.Thread.Sleep(10)
        Loop While nTimeSpanToWait >= (DateTime.Now - nDateTimeBegin)
        ' The message carries the last entry seen and the attempt count, which shows who held the
        ' file when waiting stopped.
        Throw New CPriviNix(enuGardaRix.enuTimeout, String.Format("Lock {0} timeout. Locket By={1}, NumTrials={2}", sPath, sLockedBy, nNumTrials))
    End Sub

    ''' <summary>
    ''' Removes this machine from the file's entry. When no machine is left, the key is written with
    ''' 0; otherwise the remaining readers are kept with a fresh timestamp. An absent entry is left
    ''' untouched. A list that does not name this machine is rewritten unchanged, apart from its
    ''' timestamp.
    ''' </summary>
    Public Shared Sub UnlockFile(ByVal sPath As String)
        Dim oFileInfo As FileInfo, sLock As String, asMachines() As String, nShare As FileShare, nStartDate As Date

        oFileInfo = New FileInfo(sPath)

        sLock = LoadStringFromIni(oFileInfo.DirectoryName & "\" & "OpenFiles.INI", "OpenFiles", oFileInfo.Name)
        If sLock.Length = 0 Then
            'Strange...
        Else
            ParseShareString(sLock, asMachines, nShare, nStartDate)
            RemoveThisMachineFromShare(asMachines)
            ' RemoveThisMachineFromShare shrinks a one-name list to a zero-length array, which is
            ' the signal that the last holder has gone.
            If asMachines.Length = 0 Then
                'No more locks, so delete the lock
                WPPS("OpenFiles", oFileInfo.Name, 0, oFileInfo.DirectoryName & "\" & "OpenFiles.INI")
            Else
                WPPS("OpenFiles", oFileInfo.Name, BuildShareString(asMachines, nShare, Now()), oFileInfo.DirectoryName & "\" & "OpenFiles.INI")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Unlike LockFile and UnlockFile, sPath here is the folder holding OpenFiles.INI, not a file
    ''' path. This machine is removed from every entry in the section. Entries left empty are
    ''' cleared and logged. Entries still naming other machines are rewritten with their original
    ''' start date, so their staleness clock is not reset.
    ''' </summary>
    Public Shared Sub UnlockAllFiles(ByVal sPath As String)
        Dim nIndex As Integer, sFile As String, asMachines() As String, nShare As FileShare, nStartDate As Date
        'This method should only be called if the openFiles.ini was locked by the CLient itself.
        'The client should call this if he knows his process was ended
        'But before he restarts, should he call it ? just to cleanup the file: he should know it
        Dim sLocks As SortedList = LoadSectionFromIni(sPath & "\" & "OpenFiles.INI", "OpenFiles")
        Dim sLock As String

        For nIndex = 0 To sLocks.Count - 1
            sFile = CStr(sLocks.GetKey(nIndex)) 'Each item is a file Name
            sLock = CStr(sLocks.GetByIndex(nIndex))
            ParseShareString(sLock, asMachines, nShare, nStartDate)
            RemoveThisMachineFromShare(asMachines)
            If asMachines.Length = 0 Then
                LogMsg("UnlockAllFiles", "Unlocked the file {0}, locked by {1}", sFile, sLock)
                WPPS("OpenFiles", sFile, 0, sPath & "\" & "OpenFiles.INI")
            Else
                'This should never happen
                sLock = BuildShareString(asMachines, nShare, nStartDate)
                WPPS("OpenFiles", sFile, sLock, sPath & "\" & "OpenFiles.INI")
                LogMsg("UnlockAllFiles", "Couldn't unlock the file {0}, locked by {1}", sFile, sLock)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reads one INI value into a null-filled buffer that grows by 50 characters whenever the
    ''' returned count reaches nLen - 1, which is treated as truncation. A 70-character value
    ''' therefore takes a 50- and then a 100-character buffer. The result is cut at the first null
    ''' by CString and trimmed, so leading and trailing spaces in the stored value are lost.
    ''' </summary>
    Public Shared Function LoadStringFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, _
                                    Optional ByVal sDefault As String = "") As String
        Dim sBuffer As String, nRet As Integer
        Dim nLen As Integer

        Do
            nLen += 50
            sBuffer = New String(Chr(0), nLen)
            nRet = GPPS(sSection, sItem, sDefault, sBuffer, nLen, sPath)
        Loop While nRet >= nLen - 1

        Return Trim(CString(sBuffer))
    End Function

    ''' <summary>
    ''' Mirrors LoadStringFromIni's argument order, with the path first, and passes the arguments on
    ''' to WPPS in that call's own order.
    ''' </summary>
    Public Shared Sub SaveStringToIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, _
                                    ByVal sValue As String)
        WPPS(sSection, sItem, sValue, sPath)
    End Sub

    ''' <summary>
    ''' Reads the section's item names by passing Nothing as the item. The buffer grows by 256 until
    ''' the count falls below lSize - 2. Each name is then looked up with LoadStringFromIni, and the
    ''' result maps names to values sorted by name. A count of 0 returns the list empty.
    ''' </summary>
    Public Shared Function LoadSectionFromIni(ByVal sPath As String, _
                                        ByVal sSection As String) As SortedList
        Dim lSize As Integer, sBuffer As String, nRet As Integer
        Dim vItems() As String, lIndex As Integer, sTempValue As String, cValues As New SortedList

        Do
            lSize += 256
            sBuffer = New String(Chr(0), lSize)
            nRet = GPPS(sSection, Nothing, "", sBuffer, lSize, sPath)
        Loop While nRet >= lSize - 2

        If nRet > 0 Then
            ' The names are null-separated, and dropping the last character before Split removes
            ' the trailing separator, so no empty name appears. For example, "A", null, "B", null
            ' with a count of 4 becomes "A", null, "B" and splits into A and B.
            sBuffer = Left(sBuffer, nRet - 1)
            vItems = Split(sBuffer, vbNullChar)

            For lIndex = 0 To vItems.GetLength(0) - 1
                sTempValue = LoadStringFromIni(sPath, sSection, vItems(lIndex))
                ' Names must be unique, because SortedList.Add rejects a duplicate key with an
                ' ArgumentException.
                cValues.Add(vItems(lIndex), sTempValue)
            Next lIndex
        End If

        Return cValues
    End Function

    ''' <summary>
    ''' Cuts a fixed-size buffer at its first null character. A string with no null comes back
    ''' unchanged, and "abc" followed by nulls becomes "abc".
    ''' </summary>
    Public Shared Function CString(ByVal sz As String) As String
        Dim lSep As Integer

        lSep = InStr(sz, Chr(0))
        If lSep > 0 Then sz = Left(sz, lSep - 1)
        Return sz
    End Function

#End Region
#Region "Lock file helper functions"

    'Return a share string built from the list of machine, a file share and a start date
    '<List_of_Machines><SHARE_SEPARATOR><File_Share><SHARE_SEPARATOR><Start_Date>
    Private Shared Function BuildShareString(ByVal asMachines() As String, ByVal nShare As FileShare, _
            ByVal dTimeStamp As Date) As String
        ' Joins the machine list, the share code and the US-formatted timestamp with
        ' SHARE_SEPARATOR, and Nothing stands for this machine alone. Callers here pass either
        ' Nothing or a non-empty array. The Substring drops the separator appended after the last
        ' name, so A and B become A, MACHINE_SEPARATOR, B.
        Dim sMachine As String = Nothing

        If asMachines Is Nothing Then
            sMachine = Environment.MachineName
        Else
            For I As Integer = 0 To asMachines.Length - 1
                sMachine &= asMachines(I) & MACHINE_SEPARATOR
            Next
            sMachine = sMachine.Substring(0, sMachine.Length - 1)
        End If
        Return sMachine & SHARE_SEPARATOR & FileShareToString(nShare) & SHARE_SEPARATOR & DateFormatToUS(dTimeStamp)
    End Function

    ''' <summary>
    ''' Inverse of BuildShareString: it expects the three fields in the same order. It always yields
    ''' at least a one-element machine array, because String.Split never returns an empty array.
    ''' </summary>
    Private Shared Sub ParseShareString(ByVal sShare As String, ByRef asMachines() As String, ByRef nShare As FileShare, ByRef dTimestamp As Date)
        Dim asFields() As String = sShare.Split(SHARE_SEPARATOR)

        asMachines = asFields(0).Split(MACHINE_SEPARATOR)
        nShare = StringToFileShare(asFields(1))
        dTimestamp = DateStringToUS(asFields(2))
    End Sub

    ''' <summary>
    ''' Appends this machine only when FindString does not already find it. Repeated Read locks from
    ''' one machine therefore list it once, and a single UnlockFile releases it.
    ''' </summary>
    Private Shared Sub AddThisMachineToShare(ByRef asMachines() As String)
        If asMachines Is Nothing OrElse asMachines.Length = 0 Then
            ReDim asMachines(0)
            asMachines(0) = Environment.MachineName
            Return
        End If

        Dim sMachine As String = Environment.MachineName
        If FindString(asMachines, sMachine, True) >= 0 Then
            Return
        End If

        ReDim Preserve asMachines(asMachines.Length)
        asMachines(asMachines.Length - 1) = Environment.MachineName
    End Sub

    ''' <summary>
    ''' Removes the first match of this machine by shifting later names left and trimming the last
    ''' slot. With A, B, C and this machine as B, the index is 1, the shift gives A, C, C, and the
    ''' trim gives A, C. A one-name list becomes zero-length through ReDim to -1. A name not found
    ''' leaves the array unchanged.
    ''' </summary>
    Private Shared Sub RemoveThisMachineFromShare(ByRef asMachines() As String)
        If asMachines Is Nothing OrElse asMachines.Length = 0 Then _
            Return

        Dim sMachine As String, nIndex As Integer

        sMachine = Environment.MachineName
        nIndex = FindString(asMachines, sMachine, True)
        If nIndex < 0 Then _
            Return

        For I As Integer = nIndex To asMachines.Length - 2
            asMachines(I) = asMachines(I + 1)
        Next

        ReDim Preserve asMachines(asMachines.Length - 2)
    End Sub

    ''' <summary>
    ''' These are the codes written into the INI. Any other value, such as a combination with
    ''' Delete, is stored as NONE. StringToFileShare maps unknown codes back to None, so only these
    ''' five values survive a round trip.
    ''' </summary>
    Private Shared Function FileShareToString(ByVal nShare As FileShare) As String
        Select Case nShare
            Case FileShare.Read
                Return "R"
            Case FileShare.ReadWrite
                Return "RW"
            Case FileShare.Write
                Return "W"
            Case FileShare.None
                Return "NONE"
            Case FileShare.Inheritable
                Return "I"
            Case Else
                Return "NONE"
        End Select
    End Function

    Private Shared Function StringToFileShare(ByVal sShare As String) As FileShare
        Select Case sShare
            Case "R"
                Return FileShare.Read
            Case "RW"
                Return FileShare.ReadWrite
            Case "W"
                Return FileShare.Write
            Case "NONE"
                Return FileShare.None
            Case "I"
                Return FileShare.Inheritable
            Case Else
                Return FileShare.None
        End Select
    End Function

#End Region
#Region "Rename functions"

    ''' <summary>
    ''' Loads the old symbol's bars from one day before the rename date. Only when LoadHistory
    ''' succeeds are they saved under the new symbol, with the same country and type. The old
    ''' symbol's history is left in place here.
    ''' </summary>
    Public Sub RenameSymbol(ByVal sCountry As String, ByVal nType As enuSymbolType, _
                ByVal sOldSymbol As String, ByVal sNewSymbol As String, ByVal dRenameDate As Date)
        Dim oBars() As TypeBar, nNumBars As Integer
        Dim dStartDate As Date = dRenameDate.AddDays(-1)
        Dim tOldSymbol As New TypeSymbol(sOldSymbol, sCountry, "", nType)
        Dim tNewSymbol As New TypeSymbol(sNewSymbol, sCountry, "", nType)

        If LoadHistory(tOldSymbol, dStartDate, 1000000, oBars, nNumBars) Then
            SaveHistory(tNewSymbol, oBars, nNumBars, False)
        End If
    End Sub

#End Region
#Region "Requested file section"

    ''' <summary>
    ''' This method and the request and corrupted-data methods below follow one pattern: resolve the
    ''' CClientDatabase for the country and symbol type, then forward the call. When none is found,
    ''' subs do nothing and functions return 0 without assigning their ByRef arrays.
    ''' </summary>
    Public Sub AddFileRequest(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal nFileType As enuFileType, _
                                    ByVal sFileName As String, ByVal sReason As String)
        Dim tClientDB As CClientDatabase

        tClientDB = GetSymbolsDatabase(sCountry, nType)
        If tClientDB IsNot Nothing Then
            tClientDB.AddFileRequest(nFileType, sFileName, sReason)
        End If
    End Sub

    Public Function GetFileRequests(ByVal sCountry As String, ByVal nType As enuSymbolType, _
                ByRef adDateRecorded() As DateTime, ByRef asFileNames() As String, _
                ByRef anFileTypes() As enuFileType, ByRef asReasons() As String) As Integer
        Dim tClientDB As CClientDatabase

        tClientDB = GetSymbolsDatabase(sCountry, nType)
        If tClientDB Is Nothing Then _
            Return 0

        Return tClientDB.GetFileRequests(adDateRecorded, asFileNames, anFileTypes, asReasons)
    End Function

    Public Function GetFileRequests(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal nFileType As enuFileType, _
                ByRef adDateRecorded() As DateTime, ByRef asFileNames() As String, ByRef asReasons() As String) As Integer
        Dim tClientDB As CClientDatabase

        tClientDB = GetSymbolsDatabase(sCountry, nType)
        If tClientDB Is Nothing Then _
            Return 0

        Return tClientDB.GetFileRequests(nFileType, adDateRecorded, asFileNames, asReasons)
    End Function

    Public Sub DeleteFileRequests(ByVal sCountry As String, ByVal nType As enuSymbolType)
        Dim tClientDB As CClientDatabase

        tClientDB = GetSymbolsDatabase(sCountry, nType)
        If tClientDB IsNot Nothing Then
            tClientDB.DeleteFileRequests()
        End If
    End Sub

    Public Sub DeleteFileRequests(ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal nFileType As enuFileType)
        Dim tClientDB As CClientDatabase

        tClientDB = GetSymbolsDatabase(sCountry, nType)
        If tClientDB IsNot Nothing Then
            tClientDB.DeleteFileRequests(nFileType)
        End If
    End Sub

    Public Sub DeleteFileRequest(ByVal tSymbol As TypeSymbol)
        Dim tClientDB As CClientDatabase

        tClientDB = GetSymbolsDatabase(tSymbol.sCountry, tSymbol.nType)
        If tClientDB IsNot Nothing Then
            tClientDB.DeleteFileRequest(tSymbol)
        End If
    End Sub

#End Region
#Region "Corrupted data section"

    Public Sub SetSymbolCacheCorrupted(ByVal tSymbol As TypeSymbol, ByVal nCorrupted As enuCorruptedData, _
                                    ByVal sDescription As String)
        Dim tClientDB As CClientDatabase

        tClientDB = GetSymbolsDatabase(tSymbol.sCountry, tSymbol.nType)
        If tClientDB IsNot Nothing Then
            tClientDB.SetSymbolCacheCorrupted(tSymbol, nCorrupted, sDescription)
        End If
    End Sub

    Public Function GetSymbolCorruptedRecords(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, _
            ByRef adDateRecorded() As DateTime, ByRef atSymbol() As TypeSymbol, ByRef anCorruptedFlag() As enuCorruptedData, _
                                    ByRef asDescription() As String) As Integer
        Dim tClientDB As CClientDatabase

        tClientDB = GetSymbolsDatabase(sCountry, nSymbolType)
        If tClientDB Is Nothing Then _
            Return 0

        Return tClientDB.GetSymbolCorruptedRecords(adDateRecorded, atSymbol, anCorruptedFlag, asDescription)
    End Function

    Public Sub DeleteSymbolCorruptedRecords(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        Dim tClientDB As CClientDatabase

        tClientDB = GetSymbolsDatabase(sCountry, nSymbolType)
        If tClientDB IsNot Nothing Then
            tClientDB.DeleteSymbolCorruptedRecords()
        End If
    End Sub

    Public Sub DeleteSymbolCorruptedRecord(ByVal tSymbol As TypeSymbol)
        Dim tClientDB As CClientDatabase

        tClientDB = GetSymbolsDatabase(tSymbol.sCountry, tSymbol.nType)
        If tClientDB IsNot Nothing Then
            tClientDB.DeleteSymbolCorruptedRecord(tSymbol)
        End If
    End Sub

#End Region
#Region "File info and decoding errors"

    ''' <summary>
    ''' Collects files in sPath that carry the file type's extension and have a date for which
    ''' CompareDates against dStartDate is positive. The date comes from LastWriteTime when
    ''' bModifiedDate is set, or from the name via FileToDate otherwise, and Date.MinValue dates are
    ''' skipped. The array is sized for every listed file, then trimmed to nNumFiles and sorted.
    ''' With no matches it becomes zero-length and the result is False.
    ''' </summary>
    Private Function GetFileInfoInternal(ByVal sPath As String, ByVal nFileType As enuFileType, ByVal sCountry As String, _
            ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal bModifiedDate As Boolean, _
            ByRef atFileInfo() As TypeFileInfo, ByRef nNumFiles As Integer) As Boolean
        nNumFiles = 0
        Dim sExt As String, oDirInfo As DirectoryInfo, aoFiles() As FileInfo, I As Integer
        Dim dFileDate As Date = Date.MinValue

        oDirInfo = New DirectoryInfo(sPath)
        If Not oDirInfo.Exists Then _
            Return False

        sExt = GetFileExt(nFileType)
        aoFiles = oDirInfo.GetFiles("*" & sExt)
        ReDim atFileInfo(aoFiles.Length - 1)
        For I = 0 To aoFiles.Length - 1
            ' A wildcard pattern can return names whose extension only begins with sExt. This
            ' exact, case-insensitive comparison keeps only true matches.
            If String.Compare(aoFiles(I).Extension, sExt, True) = 0 Then
                If bModifiedDate Then
                    dFileDate = aoFiles(I).LastWriteTime
                Else
                    dFileDate = FileToDate(aoFiles(I).Name)
                End If
                If dFileDate <> Date.MinValue And CompareDates(dFileDate, dStartDate) > 0 Then
                    atFileInfo(nNumFiles).sFileName = aoFiles(I).FullName
                    ' A name such as data.arc.ext counts as an archive, because the part before
                    ' the last extension ends in .ARC once upper-cased.
                    atFileInfo(nNumFiles).bArchive = Path.GetFileNameWithoutExtension(aoFiles(I).FullName).ToUpper().EndsWith(".ARC")
                    atFileInfo(nNumFiles).dFileDate = dFileDate
                    atFileInfo(nNumFiles).nFileSize = aoFiles(I).Length
                    atFileInfo(nNumFiles).dLastUpdated = aoFiles(I).LastWriteTime
                    nNumFiles += 1
                End If
            End If
        Next I

        ReDim Preserve atFileInfo(nNumFiles - 1)
        Array.Sort(atFileInfo)
        Return nNumFiles > 0
    End Function

    ''' <summary>
    ''' Always ends by throwing an ApplicationException that wraps e, so callers never continue past
    ''' it. For a decoding error only, it first records a file request with the reason. It then
    ''' moves the file into ERRFILES! under the country folder, leaving it only in that folder.
    ''' </summary>
    Friend Overrides Sub HandleDecodingException(ByVal sSource As String, ByVal e As Exception, ByVal sCountry As String, _
            ByVal nSymbolType As enuSymbolType, ByVal sFileName As String, ByVal nFileType As enuFileType)
        If IsDecodingException(e) Then
            LogMsg(sSource, "Failed to load the file {0}. Possible corrupted file. Backing up the file...", sFileName)
            AddFileRequest(sCountry, nSymbolType, nFileType, sFileName, "DECODING ERROR: " & e.ToString())
            If File.Exists(sFileName) Then
                Dim sErrFolder As String = msRootPath & sCountry & "\ERRFILES!\"
                If Not DirectoryExists(sErrFolder) Then
                    MkDir(sErrFolder)
                End If
                Dim sBackupFile As String = sErrFolder & Path.GetFileName(sFileName)
                ' File.Copy with overwrite set replaces an earlier backup of the same name, which
                ' a plain move would refuse. The delete follows the copy, so the original is
                ' removed only after the copy succeeds.
                File.Copy(sFileName, sBackupFile, True)
                File.Delete(sFileName)
                LogMsg(sSource, "{0} file successfully backed up.", sFileName)
            Else
                LogMsg(sSource, "{0} file not found !!!.", sFileName)
            End If
        End If
        Throw New ApplicationException("DECODING FILE ERROR: " & e.Message, e)
    End Sub

#End Region
#Region "Cached Datafiles"
    ''' <summary>
    ''' Holds one loaded split or dividend file: its TypeFileInfo, with the parsed data in colData,
    ''' plus the country, symbol type and file type needed to write it back through SaveData.
    ''' LastUpdated keeps the file's write time from listing and is compared by LoadDataFiles to
    ''' spot changed files.
    ''' </summary>
    Private Class CCachedFile
        Private msCountry As String
        Private mnSymbolType As enuSymbolType
        Private mnFileType As enuFileType
        Private mtFileInfo As TypeFileInfo

        Public Sub New(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, _
                       ByVal nFileType As enuFileType, ByVal tFileInfo As TypeFileInfo)
            msCountry = sCountry
            mnSymbolType = nSymbolType
            mnFileType = nFileType
            mtFileInfo = tFileInfo
        End Sub

        Public ReadOnly Property Data() As SortedList
            Get
                Return mtFileInfo.colData
            End Get
        End Property

        Public ReadOnly Property LastUpdated() As DateTime
            Get
                Return mtFileInfo.dLastUpdated
            End Get
        End Property

        Public ReadOnly Property FileDate() As Date
            Get
                Return mtFileInfo.dFileDate
            End Get
        End Property

        Public ReadOnly Property Archive() As Boolean
            Get
                Return mtFileInfo.bArchive
            End Get
        End Property

        ''' <summary>
        ''' Data hands out the same SortedList this method saves, so edits made through Data are
        ''' what get written.
        ''' </summary>
        Public Sub Save(ByVal oDB As CFileDatabase)
            oDB.SaveData(mnFileType, msCountry, mnSymbolType, mtFileInfo.dFileDate, mtFileInfo.bArchive, _
                            mtFileInfo.bTimeStamps, mtFileInfo.colData)
        End Sub
    End Class
#End Region
#Region "Multi-file loading"
    ''' <summary>
    ''' Refreshes the cached split files for the symbol type, as LoadDividendFiles does for dividend
    ''' files. Both create the type's CCachedData on first use through GetCacheDataObject.
    ''' </summary>
    Public Sub LoadSplitFiles(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        Dim tCachedData As CCachedData

        tCachedData = GetCacheDataObject(nSymbolType)
        LoadDataFiles(sCountry, nSymbolType, enuFileType.enuSplits, tCachedData.SplitFiles)
    End Sub

    Public Sub LoadDividendFiles(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType)
        Dim tCachedData As CCachedData

        tCachedData = GetCacheDataObject(nSymbolType)
        LoadDataFiles(sCountry, nSymbolType, enuFileType.enuDividends, tCachedData.DividendFiles)
    End Sub

    ''' <summary>
    ''' Walks weekdays from dStartDate through dEndDate inclusive and keeps each date for which
    ''' LoadSplits succeeds, keyed by that date. dStartDate is tried even if it falls on a weekend,
    ''' because stepping happens after the first load. It differs from GetSplitsHistory only in
    ''' passing True as LoadSplits' fifth argument.
    ''' </summary>
    Public Sub GetDividendsHistory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bArchive As Boolean, _
                                   ByVal dStartDate As Date, ByVal dEndDate As Date, _
                                   ByRef colDividendsHistory As SortedList)
        Dim dCurrentDate As Date, colData As SortedList

        colDividendsHistory = New SortedList(50)
        dCurrentDate = dStartDate
        While dCurrentDate <= dEndDate
            If LoadSplits(sCountry, nSymbolType, dCurrentDate, bArchive, True, False, colData) Then
                colDividendsHistory.Add(dCurrentDate, colData)
            End If
            dCurrentDate = NextWeekdayDate(dCurrentDate)
        End While
    End Sub

    ''' <summary>
    ''' Same walk as GetDividendsHistory, with False as LoadSplits' fifth argument. An end date
    ''' before the start date returns an empty list.
    ''' </summary>
    Public Sub GetSplitsHistory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bArchive As Boolean, _
                                   ByVal dStartDate As Date, ByVal dEndDate As Date, _
                                   ByRef colSplitsHistory As SortedList)
        Dim dCurrentDate As Date, colData As SortedList

        colSplitsHistory = New SortedList(50)
        dCurrentDate = dStartDate
        While dCurrentDate <= dEndDate
            If LoadSplits(sCountry, nSymbolType, dCurrentDate, bArchive, False, False, colData) Then
                colSplitsHistory.Add(dCurrentDate, colData)
            End If
            dCurrentDate = NextWeekdayDate(dCurrentDate)
        End While
    End Sub

    ''' <summary>
    ''' Brings the cached list for one file type into line with the files on disk. Entries whose
    ''' file is gone are dropped, and entries whose LastUpdated differs from the file's write time
    ''' are dropped and reloaded. Files not yet cached are added. The file matching the newest
    ''' cached date is reloaded every time, even if unchanged.
    ''' </summary>
    Private Sub LoadDataFiles(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, _
            ByVal nFileType As enuFileType, ByVal lstCachedFiles As SortedList)
        Dim dCachedDate As Date, nNumFiles As Integer
        Dim bOnCache As Boolean, bLatestFile As Boolean
        Dim atFilesInfo() As TypeFileInfo

        If lstCachedFiles.Count > 0 Then
            ' The list is sorted by date, so its last key is the newest cached date.
            dCachedDate = CDate(lstCachedFiles.GetKey(lstCachedFiles.Count - 1))
        Else
            ' Nothing for a Date is Date.MinValue, so with an empty cache no listed file counts as
            ' the latest.
            dCachedDate = Nothing
        End If

        GetFileInfo(nFileType, sCountry, nSymbolType, Nothing, False, atFilesInfo, nNumFiles)

        CleanupNotFoundFiles(lstCachedFiles, atFilesInfo, nNumFiles)

        For I As Integer = 0 To nNumFiles - 1
            bLatestFile = (atFilesInfo(I).dFileDate = dCachedDate)
            bOnCache = lstCachedFiles.Contains(atFilesInfo(I).dFileDate)
            If bOnCache Then
                If CDate(CType(lstCachedFiles(atFilesInfo(I).dFileDate), CCachedFile).LastUpdated) <> _
                            atFilesInfo(I).dLastUpdated Then
                    lstCachedFiles.Remove(atFilesInfo(I).dFileDate)
                    bOnCache = False
                End If
            End If
            ' If the reload fails, an entry dropped as outdated stays dropped, and the date is
            ' absent from the cache until a later refresh loads it.
            If bLatestFile OrElse Not bOnCache Then
                AddFilesToCache(lstCachedFiles, sCountry, nSymbolType, nFileType, atFilesInfo(I), bLatestFile)
            End If
        Next I
    End Sub

    Private Sub AddFilesToCache(ByVal lstCachedFiles As SortedList, _
                            ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, _
                            ByVal nFileType As enuFileType, _
                            ByVal tFileInfo As TypeFileInfo, ByVal bRemoveOld As Boolean)
        If LoadData(nFileType, sCountry, nSymbolType, tFileInfo.dFileDate, _
                        tFileInfo.bArchive, tFileInfo.bTimeStamps, tFileInfo.colData) Then

            ' The existing key is cleared first because SortedList.Add throws on a duplicate date.
            ' Remove on a key that is already gone does nothing.
            If bRemoveOld Then _
                lstCachedFiles.Remove(tFileInfo.dFileDate)

            lstCachedFiles.Add(tFileInfo.dFileDate, New CCachedFile(sCountry, nSymbolType, nFileType, tFileInfo))
        End If
    End Sub
    ''' <summary>
    ''' Creates and registers the CCachedData for a symbol type the first time it is asked for.
    ''' Later calls and the apply methods then share one instance per type.
    ''' </summary>
    Private Function GetCacheDataObject(ByVal nSymbolType As enuSymbolType) As CCachedData
        Dim tCachedData As CCachedData

        tCachedData = CType(moListCachedTypes(nSymbolType), CCachedData)
        If tCachedData Is Nothing Then
            tCachedData = New CCachedData()
            moListCachedTypes.Add(nSymbolType, tCachedData)
        End If

        Return tCachedData
    End Function
    ''' <summary>
    ''' Removes cached entries whose date has no match among the first nNumFiles entries of
    ''' atFileInfo. Dates are gathered first and removed in a second pass, because removing by index
    ''' inside the first loop would shift later entries and skip some.
    ''' </summary>
    Public Sub CleanupNotFoundFiles(ByVal oListFiles As SortedList, _
                                    ByVal atFileInfo() As TypeFileInfo, ByVal nNumFiles As Integer)
        Dim nFileDate As Date, bFound As Boolean, I As Integer, J As Integer
        Dim aoDatesToRemove(oListFiles.Count - 1) As Object, nNumRemoves As Integer

        For J = 0 To oListFiles.Count - 1
            nFileDate = CDate(oListFiles.GetKey(J))
            bFound = False
            For I = 0 To nNumFiles - 1
                If atFileInfo(I).dFileDate = nFileDate Then
                    bFound = True
                    Exit For
                End If
            Next I
            If Not bFound Then
                aoDatesToRemove(nNumRemoves) = nFileDate
                nNumRemoves += 1
            End If
        Next J

        For J = 0 To nNumRemoves - 1
            oListFiles.Remove(aoDatesToRemove(J))
        Next J
    End Sub

#End Region

#Region "ApplySplitsDividends"
    ''' <summary>
    ''' Applies every split listed for this symbol, in every cached split file, to all bars. Files
    ''' are taken in date order and splits in list order within each file. The cache is looked up
    ''' under the type SymbolTypeToFileType returns. A symbol absent from a file's Data gets Nothing
    ''' from the SortedList indexer and is skipped.
    ''' </summary>
    Private Sub ApplySplits(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
        Dim nSplitsDividendsHistory As enuSymbolType, tSplits As CSymbolSplit, dSplitDate As DateTime
        Dim nSplitFile As Integer, nCurSplit As Integer
        Dim tCachedData As CCachedData
        Dim tCachedFile As CCachedFile

        nSplitsDividendsHistory = SymbolTypeToFileType(tSymbol.nType)
        'If we don't have bars for the symbol, no need to apply the splits:
        If nNumBars = 0 Then _
            Return

        tCachedData = CType(moListCachedTypes(nSplitsDividendsHistory), CCachedData)
        If tCachedData IsNot Nothing Then
            For nSplitFile = 0 To tCachedData.SplitFiles.Count - 1
                tCachedFile = CType(tCachedData.SplitFiles.GetByIndex(nSplitFile), CCachedFile)
                tSplits = CType(tCachedFile.Data.Item(tSymbol.sSymbol), CSymbolSplit)
                dSplitDate = CDate(tCachedData.SplitFiles.GetKey(nSplitFile))
                If tSplits IsNot Nothing Then
                    For nCurSplit = 0 To tSplits.nNumSplits - 1
                        AdjustForSplit(atBars, 0, nNumBars, tSplits.atSplits(nCurSplit).dDate, _
                            tSplits.atSplits(nCurSplit).fRatio, False, False, tSymbol.nType)
                    Next nCurSplit
                End If
            Next nSplitFile
        End If
    End Sub

    ''' <summary>
    ''' Adjusts all bars for each dividend of this symbol across the cached dividend files. It
    ''' passes True to AdjustForSplit where ApplySplits passes False.
    ''' </summary>
    Private Sub ApplyDividends(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
        Dim nSplitsDividendsHistory As enuSymbolType, tDividends As CSymbolSplit, dDividendDate As DateTime
        Dim nDividendFile As Integer, nSplitOnDate As Integer, nSplitToCheck As Integer, nCurDividend As Integer
        Dim oListSplits As SortedList, tSplits As CSymbolSplit, dSplitRatio As Single
        Dim tCachedData As CCachedData
        Dim tCachedFile As CCachedFile

        nSplitsDividendsHistory = SymbolTypeToFileType(tSymbol.nType)
        'If we don't have bars for the symbol, no need to apply the dividends:
        If nNumBars = 0 Then _
            Return

        tCachedData = CType(moListCachedTypes(nSplitsDividendsHistory), CCachedData)
        If tCachedData IsNot Nothing Then
            For nDividendFile = 0 To tCachedData.DividendFiles.Count - 1
                tCachedFile = CType(tCachedData.DividendFiles.GetByIndex(nDividendFile), CCachedFile)
                tDividends = CType(tCachedFile.Data.Item(tSymbol.sSymbol), CSymbolSplit)
                dDividendDate = CDate(tCachedData.DividendFiles.GetKey(nDividendFile))
                If tDividends IsNot Nothing Then
                    For nCurDividend = 0 To tDividends.nNumSplits - 1
                        dSplitRatio = tDividends.atSplits(nCurDividend).fRatio
                        ' When mbSplitsAdjustment is set, the dividend ratio is multiplied by the
                        ' ratio of each split of this symbol dated strictly after the dividend,
                        ' across all cached split files. For example, a ratio of 0.5 with later
                        ' splits of 2 and 3 becomes 0.5 * 2 * 3 = 3. A split on the dividend date
                        ' itself is not counted.
                        If mbSplitsAdjustment Then
                            For nSplitOnDate = 0 To tCachedData.SplitFiles.Count - 1
                                oListSplits = CType(tCachedData.SplitFiles.GetByIndex(nSplitOnDate), CCachedFile).Data
                                If oListSplits.ContainsKey(tSymbol.sSymbol) Then
                                    tSplits = CType(oListSplits(tSymbol.sSymbol), CSymbolSplit)
                                    For nSplitToCheck = 0 To tSplits.nNumSplits - 1
                                        If tDividends.atSplits(nCurDividend).dDate < tSplits.atSplits(nSplitToCheck).dDate Then
                                            dSplitRatio *= tSplits.atSplits(nSplitToCheck).fRatio
                                        End If
                                    Next nSplitToCheck
                                End If
                            Next nSplitOnDate
                        End If
                        AdjustForSplit(atBars, 0, nNumBars, tDividends.atSplits(nCurDividend).dDate, _
                            dSplitRatio, True, False, tSymbol.nType)
                    Next nCurDividend
                End If
            Next nDividendFile
        End If
    End Sub

    ''' <summary>
    ''' Public variant of ApplyDividends that always folds later splits into each dividend ratio,
    ''' whatever mbSplitsAdjustment holds. Its steps and results otherwise match ApplyDividends.
    ''' </summary>
    Public Sub ApplyDividendsEx(ByVal tSymbol As TypeSymbol, ByVal atBars() As TypeBar, ByVal nNumBars As Integer)
        Dim nSplitsDividendsHistory As enuSymbolType, tDividends As CSymbolSplit
        Dim nDividendFile As Integer, nSplitOnDate As Integer, nSplitToCheck As Integer, nCurDividend As Integer
        Dim oListSplits As SortedList, tSplits As CSymbolSplit, dSplitRatio As Single
        Dim tCachedData As CCachedData

        nSplitsDividendsHistory = SymbolTypeToFileType(tSymbol.nType)
        'If we don't have bars for the symbol, no need to apply the dividends:
        If nNumBars = 0 Then _
            Return

        tCachedData = CType(moListCachedTypes(nSplitsDividendsHistory), CCachedData)
        If tCachedData IsNot Nothing Then
            For nDividendFile = 0 To tCachedData.DividendFiles.Count - 1
                tDividends = CType(CType(tCachedData.DividendFiles.GetByIndex(nDividendFile), _
                                        CCachedFile).Data.Item(tSymbol.sSymbol), CSymbolSplit)
                If tDividends IsNot Nothing Then
                    For nCurDividend = 0 To tDividends.nNumSplits - 1
                        dSplitRatio = tDividends.atSplits(nCurDividend).fRatio
                        For nSplitOnDate = 0 To tCachedData.SplitFiles.Count - 1
                            oListSplits = CType(tCachedData.SplitFiles.GetByIndex(nSplitOnDate), CCachedFile).Data
                            If oListSplits.ContainsKey(tSymbol.sSymbol) Then
                                tSplits = CType(oListSplits(tSymbol.sSymbol), CSymbolSplit)
                                For nSplitToCheck = 0 To tSplits.nNumSplits - 1
                                    If tDividends.atSplits(nCurDividend).dDate < tSplits.atSplits(nSplitToCheck).dDate Then
                                        dSplitRatio *= tSplits.atSplits(nSplitToCheck).fRatio
                                    End If
                                Next nSplitToCheck
                            End If
                        Next nSplitOnDate
                        AdjustForSplit(atBars, 0, nNumBars, tDividends.atSplits(nCurDividend).dDate, _
                            dSplitRatio, True, False, tSymbol.nType)
                    Next nCurDividend
                End If
            Next nDividendFile
        End If
    End Sub

#End Region
End Class
