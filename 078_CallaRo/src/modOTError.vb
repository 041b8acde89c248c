Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' The program's error log. InitError names the folder and file; every Log, Trace and error
''' call appends a time-stamped line there. Exceptions whose type (and error number) were added
''' with AddFilterException only set the ErrorOccurred flag. ErrorOccurred is reset once read.
''' </summary>
Public Module modOTError

    Public gbKillingApplication As Boolean
    Public gbExitingApplication As Boolean
    Public SilentReport As Boolean

    Private msLogFile As String = ""
    Private mbErrorOccurred As Boolean
    Private moTaskException As Exception
    Private ReadOnly moFilters As New List(Of KeyValuePair(Of String, Integer))
    Private ReadOnly moLock As New Object

    Public Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        If sPath <> "" AndAlso Not Directory.Exists(sPath) Then Directory.CreateDirectory(sPath)
        ' The file is named below the folder, also where it begins with a separator ("\Logs\BrivaNo.log")
        msLogFile = Path.Combine(sPath, sLogFile.TrimStart("\"c, "/"c))
    End Sub

    Public Sub Log(ByVal sFormat As String, ByVal ParamArray aoArgs() As Object)
        WriteLine("", sFormat, aoArgs)
    End Sub

    ' The error that VB's Err object holds: its number, source and description
    Public Sub Log(ByVal oErr As ErrObject)
        WriteLine("", "Error {0} in {1}: {2}", New Object() {oErr.Number, oErr.Source, oErr.Description})
    End Sub

    ' A line as it stands (a line of a script's source, braces and all)
    Public Sub WLog(ByVal sText As String)
        WriteLine("", sText, Nothing)
    End Sub

    Public Sub TraceInfo(ByVal sFormat As String, ByVal ParamArray aoArgs() As Object)
        WriteLine("Info: ", sFormat, aoArgs)
    End Sub

    Public Sub TraceVerbose(ByVal sFormat As String, ByVal ParamArray aoArgs() As Object)
        WriteLine("Verbose: ", sFormat, aoArgs)
    End Sub

    Public Sub TraceWarning(ByVal sFormat As String, ByVal ParamArray aoArgs() As Object)
        WriteLine("Warning: ", sFormat, aoArgs)
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String, Optional ByVal nErrorNr As Integer = 0)
        moFilters.Add(New KeyValuePair(Of String, Integer)(sExceptionTypeName, nErrorNr))
    End Sub

    Public Sub LogException(ByVal ex As Exception, Optional ByVal bReport As Boolean = False)
        LogError(ex, 0, ex.Message, bReport)
    End Sub

    Public Sub LogError(ByVal ex As Exception, ByVal nErrorNr As Integer, ByVal sDescription As String, Optional ByVal bReport As Boolean = False)
        mbErrorOccurred = True
        moTaskException = ex
        If ex IsNot Nothing Then
            For Each oFilter As KeyValuePair(Of String, Integer) In moFilters
                If oFilter.Key = ex.GetType().FullName AndAlso (oFilter.Value = 0 OrElse oFilter.Value = nErrorNr) Then Exit Sub
            Next
        End If
        WriteLine("Error: ", "{0} ({1}) {2}", New Object() {sDescription, nErrorNr, If(ex Is Nothing, "", ex.ToString())})
        If bReport Then Report(sDescription)
    End Sub

    ''' <summary>
    ''' The forms 076 and 075 call: an error with its stack trace (which the exception's text holds)
    ''' and whether it is reported silently, to the log alone, without a message box.
    ''' </summary>
    Public Sub LogError(ByVal ex As Exception, ByVal nErrorNr As Integer, ByVal sDescription As String, ByVal sStackTrace As String, ByVal bReport As Boolean, ByVal bSilent As Boolean)
        LogError(ex, nErrorNr, sDescription, bReport, bSilent)
    End Sub

    Public Sub LogError(ByVal ex As Exception, ByVal nErrorNr As Integer, ByVal sDescription As String, ByVal bReport As Boolean, ByVal bSilent As Boolean)
        LogError(ex, nErrorNr, sDescription, bReport AndAlso Not bSilent)
        If bReport AndAlso bSilent Then WriteLine("Report: ", sDescription, Nothing)
    End Sub

    ''' <summary>The head of a log session: the program, its ID and version, the system and the user's line</summary>
    Public Sub LogHeader(ByVal sInfo As String, ByVal sAppName As String, ByVal sAppID As String, ByVal sOSVersion As String, ByVal sVersion As String)
        WriteLine("", "{0} {1} ({2}) on {3}", New Object() {sAppName, sVersion, sAppID, sOSVersion})
        WriteLine("", sInfo, Nothing)
    End Sub

    Public Sub Report(ByVal sMessage As String)
        WriteLine("Report: ", sMessage, Nothing)
        If Not SilentReport Then MsgBox(sMessage, MsgBoxStyle.Exclamation)
    End Sub

    Public Function ErrorOccurred() As Boolean
        ErrorOccurred = mbErrorOccurred
        mbErrorOccurred = False
    End Function

    Public Sub ResetError()
        mbErrorOccurred = False
    End Sub

    ''' <summary>Flags (or clears) an error that was logged without an exception</summary>
    Public Sub SetErrorOccurred(ByVal bErrorOccurred As Boolean)
        mbErrorOccurred = bErrorOccurred
    End Sub

    Public Function TaskErrorOccurred() As Boolean
        Return moTaskException IsNot Nothing
    End Function

    Public Function TaskException() As Exception
        Return moTaskException
    End Function

    Public Sub ResetTaskError()
        moTaskException = Nothing
    End Sub

    ' Reports are modal message boxes, closed by the user; no error form stays open to close.
    Public Sub CloseAllErrorForms()
    End Sub

    ' Starts the program anew and ends this instance; False where it cannot be restarted.
    Public Function RestartApp() As Boolean
        Try
            Application.Restart()
            Return True
        Catch ex As NotSupportedException
            Return False
        End Try
    End Function

    Private Sub WriteLine(ByVal sLevel As String, ByVal sFormat As String, ByVal aoArgs() As Object)
        If msLogFile = "" Then Exit Sub
        Dim sText As String = sFormat
        If aoArgs IsNot Nothing AndAlso aoArgs.Length > 0 Then sText = String.Format(sFormat, aoArgs)
        SyncLock moLock
            File.AppendAllText(msLogFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & sLevel & sText & Environment.NewLine)
        End SyncLock
    End Sub

End Module
