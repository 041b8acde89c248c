' Keeps the single shared set of market filters, keyed by name and backed by a folder of ".mf.txt"
' files. Load must run first: it fixes the folder, applies any file replacement, reads the
' Settings file, loads each filter file and then compiles all filter scripts. Compile writes each
' filter's script, deletes the project's other scripts and compiles the project. The add, remove,
' rename and save-as methods change the dictionary and the files on disk together. Save backs up
' the folder and then rewrites the files of writable filters.
Imports NSVotingEngine
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports CallaRo
Imports PelviLix
Imports CALMEVIA
Imports System.Xml
Namespace Global.NSVotingEngine
Public Class CDSSMarketFilterManager
    Implements IDisposable


    Private Const GENERIC_FILE_EXTENSION As String = ".txt"

    ''' <summary>
    ''' Combines to ".mf.txt"; CDSSMarketFilter.Load relies on the inner ".mf" being exactly three
    ''' characters when it derives a name from a file.
    ''' </summary>
    Private Const MARKET_FILTER_FILE_EXTENSION As String = ".mf" & GENERIC_FILE_EXTENSION

    Private Const CURRENT_DSS_MF_FILE_VERSION As Integer = 1

    Private msPath As String
    Private mnMFFileVersion As Integer

    Private mcolMarketFilters As New Dictionary(Of String, CDSSMarketFilter)

    Private mbLoaded As Boolean

    ''' <summary>
    ''' The private constructor means this shared object is the only instance, reached through
    ''' Instance.
    ''' </summary>
    Private Shared moInstance As New CDSSMarketFilterManager

    Private Sub New()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each oMarketFilter As CDSSMarketFilter In mcolMarketFilters.Values
            oMarketFilter.Dispose()
        Next
    End Sub

    Public Shared ReadOnly Property Instance() As CDSSMarketFilterManager
        Get
            Return moInstance
        End Get
    End Property

    Public ReadOnly Property MarketFilters() As List(Of CDSSMarketFilter)
        Get
            ' Returns a new list on each call, so adding or removing items in it does not change
            ' the manager.
            Return mcolMarketFilters.Values.ToList
        End Get
    End Property

    Public Function GetMarketFilterFileName(sMarketFilterName As String) As String
        Return msPath & "\" & sMarketFilterName & MARKET_FILTER_FILE_EXTENSION
    End Function

    Public Shared Function GetMarketFilterFunctionName(sMarketFilterName As String) As String
        Return CIDE.ScriptNameFix("_" & sMarketFilterName)
    End Function

    Public Function AddMarketFilter(oMarketFilter As CDSSMarketFilter) As Boolean
        ' A filter with the same name replaces the stored one, so the last one added wins.
        If mcolMarketFilters.ContainsKey(oMarketFilter.Name) Then mcolMarketFilters.Remove(oMarketFilter.Name)
        mcolMarketFilters.Add(oMarketFilter.Name, oMarketFilter)
    End Function

    ''' <summary>
    ''' Deletes the file even when no filter of that name is stored.
    ''' </summary>
    Public Sub RemoveMarketFilter(ByVal sRankName As String)
        Dim sFile As String = GetMarketFilterFileName(sRankName)
        If mcolMarketFilters.ContainsKey(sRankName) Then mcolMarketFilters.Remove(sRankName)
        If File.Exists(sFile) Then File.Delete(sFile)
    End Sub

    Public Sub RenameMarketFilter(ByVal sOldName As String, ByVal sNewName As String)
        Dim oOldMarketFilter As CDSSMarketFilter = Nothing

        ' An unknown old name is ignored without error.
        If Not TryGetMarketFilter(sOldName, oOldMarketFilter) Then Return

        ' Removes the old dictionary entry and deletes the old file before the object takes the
        ' new name and function name and is saved under the new file.
        RemoveMarketFilter(sOldName)

        oOldMarketFilter.Rename(sNewName)
        oOldMarketFilter.Save(GetMarketFilterFileName(sNewName))

        AddMarketFilter(oOldMarketFilter)
    End Sub

    Public Sub MarketBalanceSaveAs(ByVal sOldName As String, ByVal sNewName As String)
        Dim oOldMarketFilter As CDSSMarketFilter = Nothing
        Dim oNewMarketFilter As CDSSMarketFilter

        If Not TryGetMarketFilter(sOldName, oOldMarketFilter) Then Return

        Dim sNewFile As String = GetMarketFilterFileName(sNewName)

        ' The new file is written from the existing filter, then read back into a new object. That
        ' gives the copy its own fields and a name derived from the new file, while the original
        ' stays stored under its old name.
        oOldMarketFilter.Save(sNewFile)

        oNewMarketFilter = New CDSSMarketFilter(sNewName)
        oNewMarketFilter.Load(sNewFile)
        AddMarketFilter(oNewMarketFilter)
    End Sub

    Public Function ContainsMarketFilter(ByVal sRankName As String) As Boolean
        Return mcolMarketFilters.ContainsKey(sRankName)
    End Function

    Public Function TryGetMarketFilter(ByVal sRankName As String, ByRef oMarketFilter As CDSSMarketFilter) As Boolean
        Return mcolMarketFilters.TryGetValue(sRankName, oMarketFilter)
    End Function

    Public Sub Load(ByVal sPath As String)
        ' Only the first call does anything; later calls return even if they pass a different
        ' path.
        If mbLoaded Then Return
        msPath = sPath
        If Not msPath.EndsWith("\") Then
            msPath &= "\"
        End If

        ' A folder that did not exist has no files to replace and no settings, so both steps are
        ' skipped.
        If Not Directory.Exists(msPath) Then
            Directory.CreateDirectory(msPath)
        Else
            ReplacedMarketFilterFiles()
            Dim sSettingsFile As String = msPath & "Settings" & MARKET_FILTER_FILE_EXTENSION
            If File.Exists(sSettingsFile) Then LoadSettings(sSettingsFile)
        End If

        Dim asMFFiles As String() = Directory.GetFiles(msPath, "*" & MARKET_FILTER_FILE_EXTENSION, SearchOption.TopDirectoryOnly)
        ' The dictionary is rebuilt here, so filters added before Load are dropped.
        mcolMarketFilters = New Dictionary(Of String, CDSSMarketFilter)(asMFFiles.Length)
        Dim oMarketFilter As CDSSMarketFilter

        For Each sFile As String In asMFFiles
            ' The Settings file shares the extension, so it is skipped in any letter case.
            If String.Equals(Path.GetFileName(sFile), "Settings" & MARKET_FILTER_FILE_EXTENSION, StringComparison.OrdinalIgnoreCase) Then Continue For
            oMarketFilter = New CDSSMarketFilter
            oMarketFilter.Load(sFile)
            mcolMarketFilters.Add(oMarketFilter.Name, oMarketFilter)
        Next

        ' mbLoaded is set only after compiling succeeds without an exception, so a failed Load can
        ' be retried.
        Compile()

        mbLoaded = True
    End Sub

    Public Function Compile() As Boolean

        Dim sErrorString As String
        Dim dtLastModified As Date
        Dim asExceptFiles As New HashSet(Of String)
        For Each oMarketFilter As CDSSMarketFilter In mcolMarketFilters.Values
            oMarketFilter.SaveScript(asExceptFiles)
            ' Tracks the newest save time among all filters; with no filters it stays at Date's
            ' default value.
            If oMarketFilter.LastModified > dtLastModified Then dtLastModified = oMarketFilter.LastModified
            ' Drops each cached script instance so FunctionInstance loads the newly compiled
            ' script.
            oMarketFilter.DisposeVBA()
        Next

        ' Scripts of filters that no longer exist are deleted, because only the names collected by
        ' SaveScript are kept.
        CIDE.DeleteProjectScripts(enuVBACompileProject.evcpDSSMarketFilter, "", asExceptFiles)
        If Not CIDE.GetInstance.Compile(enuVBACompileProject.evcpDSSMarketFilter, "", False, False, False, False, dtLastModified, sErrorString) Then
            ' Compile errors are shown in a message box and reported as False rather than thrown.
            MsgBox("Compile error: " & vbCrLf & sErrorString, MsgBoxStyle.Exclamation, "Market Filters Compile Errors")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies the folder to a "_Backup_" subfolder, replacing any earlier backup. It then deletes
    ''' every filter file except the settings file and those of read-only filters, and writes the
    ''' other stored filters again, so files of removed or renamed filters disappear.
    ''' </summary>
    Public Sub Save()
        Dim sBackupDir As String = msPath & "_Backup_"

        If Directory.Exists(sBackupDir) Then
            Try
                Directory.Delete(sBackupDir, True)
            Catch ex As Exception
                ' A backup folder that cannot be deleted is only logged, and the save continues.
                Log("Couldn't delete the backup dir {0} - {1}.", sBackupDir, ex.Message)
            End Try
        End If

        Try
            ' Copy failures are logged as well, so the filter files are still rewritten even
            ' without a complete backup.
            CopyDirectory(msPath, True, sBackupDir, False, False, modFileUtils.enuOverwriteMode.None)
        Catch ex As Exception
            Log("Couldn't copy the files to the backup dir {0}->{1} - {2}.", msPath, sBackupDir, ex.Message)
        End Try

        ' Clears the folder first, so files of filters no longer in the dictionary do not survive
        ' the rewrite.
        DeleteAllMarketFilterFiles()

        Dim sFile As String

        For Each oMarketFilter As CDSSMarketFilter In mcolMarketFilters.Values
            If Not oMarketFilter.IsReadOnly Then
                sFile = msPath & oMarketFilter.Name & MARKET_FILTER_FILE_EXTENSION
                oMarketFilter.Save(sFile)
            End If
        Next

    End Sub

    Private Sub DeleteAllMarketFilterFiles()
        Dim asFiles As String() = Directory.GetFiles(msPath, "*" & MARKET_FILTER_FILE_EXTENSION)

        ' Nothing is deleted when no file matches the pattern.
        If asFiles.Length = 0 Then Return

        ' The comparison ignores letter case, matching how file names are compared on Windows.
        ' Read-only filters are kept because their Save writes nothing, so deleting their files
        ' would lose them.
        Dim oKeepFiles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        oKeepFiles.Add("Settings" & MARKET_FILTER_FILE_EXTENSION)
        For Each oMarketFilter As CDSSMarketFilter In mcolMarketFilters.Values
            If oMarketFilter.IsReadOnly Then oKeepFiles.Add(oMarketFilter.Name & MARKET_FILTER_FILE_EXTENSION)
        Next

        For Each sFile As String In asFiles
            If Not oKeepFiles.Contains(Path.GetFileName(sFile)) Then File.Delete(sFile)
        Next
    End Sub

    Private Sub ReplacedMarketFilterFiles()
        Dim oUtil As New CUtility
        ' Runs before any filter file is read, so whatever files CUtility.ReplaceFiles puts in
        ' place are the ones Load then reads.
        oUtil.ReplaceFiles(msPath, "ReplacedMarketFilterFiles", MARKET_FILTER_FILE_EXTENSION, UserAppPath & "\\OT.otd", "INI", "MarketFilterVersion", TL("Dalriza has made some important improvements to the installed Market Filter Files:"), TL("Replaced Market Filter Files"), False)
    End Sub

    Private Sub LoadSettings(ByVal sFile As String)
        Dim oDoc As New XmlDocument
        oDoc.Load(sFile)
        If oDoc.InnerXml.Length = 0 Then Return
        Dim oMainNode As XmlNode
        oMainNode = oDoc.SelectSingleNode("/Settings")

        Dim sVersion As String
        sVersion = GetXMLValue(oMainNode, "@MarketFilterFileVersion")
        ' A missing version attribute counts as version 0. A non-numeric value makes CInt throw,
        ' and nothing here catches it, so the exception propagates out of Load.
        If sVersion = "" Then
            mnMFFileVersion = 0
        Else
            mnMFFileVersion = CInt(sVersion)
        End If

        Dim oDefaultsNode As XmlNode = oDoc.SelectSingleNode("/Settings/Defaults")

    End Sub

    Private Sub SaveSettings(ByVal sFile As String)
        Dim oWriter As Xml.XmlTextWriter
        Dim sTmp As String = sFile & "tmp"

        If File.Exists(sTmp) Then File.Delete(sTmp)
        oWriter = New Xml.XmlTextWriter(sTmp, System.Text.Encoding.UTF8)
        Try

            With oWriter

                .WriteStartDocument()

                XMLNewLine(oWriter, 0)
                .WriteStartElement("Settings")

                ' Always writes the current file version constant, not the value read by
                ' LoadSettings.
                .WriteAttributeString("MarketFilterFileVersion", CURRENT_DSS_MF_FILE_VERSION.ToString)

                XMLNewLine(oWriter, 0)
                .WriteEndElement()

                .WriteEndDocument()

            End With

            '
            'Replace original file with temp file
            '
            If File.Exists(sFile) Then File.Delete(sFile)
            oWriter.Close()
            oWriter = Nothing
            ' Uses the same pattern as CDSSMarketFilter.Save: write to a "tmp" file, delete the
            ' target, close the writer, then rename.
            Rename(sTmp, sFile)

        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        Finally
            If oWriter IsNot Nothing Then oWriter.Close()
        End Try
    End Sub
End Class
End Namespace
