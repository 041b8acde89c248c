' Keeps the one shared set of signal ranks for a folder, sorted by name, and ties it to the rank
' files and the compiled SignalRank scripts. Load runs only once. It prepares the folder, reads
' Settings.sr.txt, loads every other *.sr.txt file as a rank and calls Compile. Compile writes
' each rank's two scripts, deletes other project scripts and compiles. Remove, rename and save-as
' touch rank files at once. Save backs up the folder, then rewrites every writable rank and the
' settings file. Load must run first because it sets the folder path the file methods build on.
Imports NSVotingEngine
Imports CallaRo
Imports PelviLix
Imports CALMEVIA
Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace Global.NSVotingEngine
Public Class CDSSSignalRankManager : Implements IDisposable
	''' <summary>
	''' SaveSettings writes this as SignalRankFileVersion, and LoadSettings reads the stored value
	''' into mnMFFileVersion.
	''' </summary>
	Private Const CURRENT_DSS_SR_FILE_VERSION As Integer = 1

#Region "Class Members"
    Private Const GENERIC_FILE_EXTENSION As String = ".txt"
    Private Const SIGNAL_RANK_FILE_EXTENSION As String = ".sr.txt"
    Private msPath As String
    Private mnMFFileVersion As Integer 'Version 1 - check for FileVersion = -1!!!
    ''' <summary>
    ''' Keyed by rank name, which Load takes from the file name. SortedList keeps SignalRanks in key
    ''' order.
    ''' </summary>
    Private mcolSignalRanks As New SortedList(Of String, CDSSSignalRank)
    Private mbLoaded As Boolean
#End Region

#Region "Constructors"
    Private Sub New()
        'nothing here
    End Sub
#End Region

#Region "Static Constructors"
    ''' <summary>
    ''' Together with the private constructor, this makes Instance return the one manager. It stays
    ''' empty until Load fills it.
    ''' </summary>
    Private Shared moInstance As New CDSSSignalRankManager()
#End Region

#Region "Destructors"
    ''' <summary>
    ''' Only releases each rank's script instances. The list and the files stay as they are.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each oSignalRank As CDSSSignalRank In mcolSignalRanks.Values
            oSignalRank.Dispose()
        Next
    End Sub
#End Region

#Region "Properties"
    Public Shared ReadOnly Property Instance() As CDSSSignalRankManager
        Get
            Instance = moInstance
        End Get
    End Property

    Public ReadOnly Property SignalRanks As List(Of CDSSSignalRank) ' Sorted by name
		Get
			Return mcolSignalRanks.Values.ToList
		End Get
	End Property
#End Region

#Region "Public AddSignalRank & Removesignalrank & RenameSignalRank functions"

    ''' <summary>
    ''' Replaces any rank with the same name. The key is read from the rank itself, so rename a rank
    ''' before adding it.
    ''' </summary>
    Public Function AddSignalRank(ByVal oSignalRank As CDSSSignalRank) As Boolean
        If mcolSignalRanks.ContainsKey(oSignalRank.Name) Then mcolSignalRanks.Remove(oSignalRank.Name)
        mcolSignalRanks.Add(oSignalRank.Name, oSignalRank)
    End Function

    ''' <summary>
    ''' Deletes the file at once, unlike Save, and does so even when the name is not in the list.
    ''' </summary>
    Public Sub RemoveSignalRank(sRankName As String)
        Dim sFileName = GetSignalRankFileName(sRankName)
        If mcolSignalRanks.ContainsKey(sRankName) Then mcolSignalRanks.Remove(sRankName)
        If System.IO.File.Exists(sFileName) Then System.IO.File.Delete(sFileName)
    End Sub

    Public Sub RenameSignalRank(sOldName As String, sNewName As String)
        Dim oSignalRank As CDSSSignalRank

        ' The order matters. RemoveSignalRank drops the old key and file, Rename sets the name
        ' that the new file and key come from, and only then is the new file written.
        If TryGetSignalRank(sOldName, oSignalRank) = False Then Exit Sub
        RemoveSignalRank(sOldName)
        oSignalRank.Rename(sNewName) 'change the name INSIDE the SignalRank
        oSignalRank.Save(GetSignalRankFileName(sNewName))
        AddSignalRank(oSignalRank)
    End Sub

    Public Sub SignalRankSaveAs(sOldName As String, sNewName As String)
        Dim oSignalRank As CDSSSignalRank, oCopy As CDSSSignalRank, sFileName As String
        If TryGetSignalRank(sOldName, oSignalRank) = False Then Exit Sub
        sFileName = GetSignalRankFileName(sNewName)
        oSignalRank.Save(sFileName) 'save as the new name
        ' The copy is loaded from the file just written, so it shares no state with the original,
        ' and Load takes its name from that file name. The original's LastModified now reflects
        ' the new file.
        oCopy = New CDSSSignalRank(sNewName)
        oCopy.Load(sFileName)
        AddSignalRank(oCopy)
    End Sub

#End Region

#Region "Public Methods"

    Public Function ContainsSignalRank(ByVal sRankName As String) As Boolean
        Return mcolSignalRanks.ContainsKey(sRankName)
    End Function

    Public Function TryGetSignalRank(ByVal sRankName As String, ByRef oSignalRank As CDSSSignalRank) As Boolean
        Return mcolSignalRanks.TryGetValue(sRankName, oSignalRank)
    End Function

    Public Function GetSignalRankFileName(sSignalRankName As String) As String
        Return msPath & "\" & sSignalRankName & SIGNAL_RANK_FILE_EXTENSION
    End Function

    Public Sub Load(sPath As String)
        ' This guard makes repeated calls do nothing, so a different path passed later is ignored.
        If mbLoaded Then Exit Sub '2 consecutive Loads DO happen!
        msPath = sPath
        ' msPath must end with a backslash, because Load and Save append file names to it
        ' directly.
        If Not msPath.EndsWith("\") Then msPath &= "\"
        If System.IO.Directory.Exists(msPath) = False Then
            ' A new folder has no files, so replacement and settings are skipped and the search
            ' below finds nothing.
            System.IO.Directory.CreateDirectory(msPath)
        Else
            ' Runs before any file is read, so whatever it changes in the folder is what gets
            ' loaded.
            ReplaceSignalRankFiles()
            Dim sFile = msPath & "Settings.sr.txt"
            If System.IO.File.Exists(sFile) Then
                LoadSettings(sFile)
            End If
        End If

        Dim sFiles() As String = System.IO.Directory.GetFiles(msPath, "*" + SIGNAL_RANK_FILE_EXTENSION, System.IO.SearchOption.TopDirectoryOnly)
		mcolSignalRanks = New SortedList(Of String, CDSSSignalRank)(sFiles.Length)

		'load the Signal Ranks
		For Each sRankfile As String In sFiles
			' Settings.sr.txt matches the rank pattern but holds settings, so it is skipped,
			' compared ignoring case.
			If String.Equals(System.IO.Path.GetFileName(sRankfile), "Settings.sr.txt", StringComparison.OrdinalIgnoreCase) Then Continue For
			Dim oSignalRank = New CDSSSignalRank()
			oSignalRank.Load(sRankfile)
			' The key comes from the file name, so "Trend.sr.txt" gives "Trend".
			mcolSignalRanks.Add(oSignalRank.Name, oSignalRank)
        Next

        ' mbLoaded is set even when compiling fails, because Compile reports failure by returning
        ' False rather than throwing.
        Compile()
        mbLoaded = True
	End Sub

	Public Function Compile() As Boolean
		' For speed reasons we don't want to cache the function here, because otherwise we'll always have to:
		' a) at the start of the panel, determine all functions to cache, and then
		' b) clear the cache + reload
		Dim sFunctionName As String
        ' Starts at the default Date, so after the loop it holds the newest LastModified of any
        ' rank, or the default when there are none.
        Dim dtLastModified As DateTime
		Dim colExceptFiles As New HashSet(Of String)

		'First DISPOSE all VBA scripts!!!!
		For Each oSignalRank As CDSSSignalRank In mcolSignalRanks.Values
			' Scripts are written before the instances are disposed. Later reads of the
			' FunctionInstance properties then build new instances.
			oSignalRank.SaveScripts(colExceptFiles)
			If oSignalRank.LastModified > dtLastModified Then
				dtLastModified = oSignalRank.LastModified
			End If
			oSignalRank.DisposeVBA()
		Next
        CIDE.DeleteProjectScripts(enuVBACompileProject.SignalRank, String.Empty, colExceptFiles)

        ' On failure, the message shows whatever sFunctionName holds after this call.
        If CIDE.GetInstance.Compile(enuVBACompileProject.SignalRank, "", False, False, False, False, dtLastModified, sFunctionName) = False Then
            MsgBox("Compile error" & ": " & vbCrLf & sFunctionName, MsgBoxStyle.Exclamation, "Signal Ranks Compile Errors")
            Return False
        End If

        Return True
    End Function

	Public Sub Save()
		' msPath ends with a backslash, so this is a _Backup_ subfolder inside the rank folder. A
		' failed delete is only logged.
		Dim sTEMPDir = msPath & "_Backup_"
		If System.IO.Directory.Exists(sTEMPDir) Then
			Try
				System.IO.Directory.Delete(sTEMPDir, True) 'recursive delete
			Catch ex As Exception
				Log("Couldn't delete the backup dir {0} - {1}.", sTEMPDir, ex.Message)
			End Try
		End If
		Try
			' A failed copy is only logged, and the rank files are still deleted and rewritten
			' below.
			CopyDirectory(msPath, True, sTEMPDir, False, False, enuOverwriteMode.Overwrite)
		Catch ex As Exception
			Log("Couldn't copy the files to the backup dir {0}->{1} - {2}.", msPath, sTEMPDir, ex.Message)
        End Try
        'don't "update" the SignalRanks -> they are refreshed when loading the panel -> "CDSSSignalRank.Save()" !!!!!!!!!!!!!!!!!

        DeleteAllSignalRankFiles()

        ' Every rank file but those of read-only ranks was deleted just above, so only ranks still
        ' in the list get a file again.
        For Each oSignalRank As CDSSSignalRank In mcolSignalRanks.Values
            If oSignalRank.IsReadOnly = False Then
                oSignalRank.Save(msPath & oSignalRank.Name & SIGNAL_RANK_FILE_EXTENSION)
            End If
        Next
        ' Settings.sr.txt matches the rank pattern and was deleted along with the rank files, so
        ' it is written again here.
        SaveSettings(msPath & "Settings.sr.txt")
    End Sub

    ''' <summary>
    ''' Lists every *.sr.txt in the folder, Settings.sr.txt included. File names are compared
    ''' ignoring case.
    ''' </summary>
    Private Sub DeleteAllSignalRankFiles()
        Dim colFiles() As String
        colFiles = System.IO.Directory.GetFiles(msPath, "*" & SIGNAL_RANK_FILE_EXTENSION)
        ' Read-only ranks are not written again by Save, so their files are kept.
        Dim oKeepFiles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each oSignalRank As CDSSSignalRank In mcolSignalRanks.Values
            If oSignalRank.IsReadOnly Then oKeepFiles.Add(oSignalRank.Name & SIGNAL_RANK_FILE_EXTENSION)
        Next
        For Each sFile As String In colFiles
            If Not oKeepFiles.Contains(Path.GetFileName(sFile)) Then File.Delete(sFile)
        Next
    End Sub

    ''' <summary>
    ''' Hands the folder, the rank extension and the OT.otd path to CUtility.ReplaceFiles, which
    ''' decides what gets replaced.
    ''' </summary>
    Private Sub ReplaceSignalRankFiles()
        With New CUtility()
            .ReplaceFiles(msPath, "ReplacedSignalRankFiles", SIGNAL_RANK_FILE_EXTENSION, UserAppPath & "\\OT.otd", "INI", "SignalRankVersion",
                          TL("Dalriza has made some important improvements to the installed Signal Rank Files:"), TL("Replaced Signal Rank Files"), False)
        End With
    End Sub
#End Region

#Region "Private Methods"

    Private Sub LoadSettings(sFile As String)
        Dim xmlDoc As New XmlDocument

        xmlDoc.Load(sFile)
        If xmlDoc.InnerXml.Length = 0 Then Return

        Dim xmlSettings As XmlNode
        Dim xmlDefaults As XmlNode
        Dim sFileVersion As String

        xmlSettings = xmlDoc.SelectSingleNode("/Settings")
        sFileVersion = GetXMLValue(xmlSettings, "@SignalRankFileVersion")
        ' A missing attribute counts as version 0. CInt throws on non-numeric text, and with no
        ' Try here the error reaches the caller of Load.
        If sFileVersion = "" Then
            'no FileVersion yet - messageFormula file = VERSION=0
            mnMFFileVersion = 0
        Else
            mnMFFileVersion = CInt(sFileVersion)
        End If

        xmlDefaults = xmlDoc.SelectSingleNode("/Settings/Defaults")

    End Sub

    ''' <summary>
    ''' Writes only the current file version, to Settings.sr.txttmp and then renamed, the same way
    ''' CDSSSignalRank.Save does.
    ''' </summary>
    Private Sub SaveSettings(sFile As String)

        Dim oWriter As XmlTextWriter, sTEMPFile As String = sFile & "tmp"

        If System.IO.File.Exists(sTEMPFile) Then System.IO.File.Delete(sTEMPFile)
        oWriter = New XmlTextWriter(sTEMPFile, Encoding.UTF8)
        Try
            With oWriter
                .WriteStartDocument()
                XMLNewLine(oWriter, 0)
                .WriteStartElement("Settings")
                .WriteAttributeString("SignalRankFileVersion", CURRENT_DSS_SR_FILE_VERSION.ToString)
                XMLNewLine(oWriter, 0)
                .WriteEndElement() 'Settings
                .WriteEndDocument()
            End With
            If System.IO.File.Exists(sFile) Then System.IO.File.Delete(sFile)
            ' The writer is closed before Rename so the temp file is no longer held open.
            oWriter.Close()
            oWriter = Nothing
            Rename(sTEMPFile, sFile)
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        Finally
            If oWriter IsNot Nothing Then oWriter.Close()
        End Try

    End Sub

#End Region

End Class
End Namespace
