Option Strict On

Imports System.IO
Imports CallaRo

' ReSharper disable once InconsistentNaming
''' <summary>
''' Logging  class for Application logging and Tracing.
''' </summary>
''' <remarks></remarks>
<System.Runtime.InteropServices.ComVisible(False)>
Public Class CFileLog

    ''' <summary>
    ''' All state is shared across the process and is set only by the first Initialize call.
    ''' </summary>
    Private Shared mtsTraceSwitch As TraceSwitch
    Private Shared msHeader As String
    Private Shared msLogPath As String
    Private Shared msLogName As String
    Private Shared mbAutoFileName As Boolean
    Private Shared moLogLock As CNSLock
    ''' <summary>
    ''' Number of Initialize calls not yet matched by Terminate. While it is zero, GetLogFileName
    ''' throws, so every write fails.
    ''' </summary>
    Private Shared mnRefCount As Integer

    ''' <summary>
    ''' Once an error entry is logged, this stays True until a later first-time Initialize clears
    ''' it.
    ''' </summary>
    Private Shared mbErrorsOccured As Boolean

    ''' <summary>
    ''' Has errors been reported since last Initialize.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property ErrorsOccured() As Boolean
        Get
            Return mbErrorsOccured
        End Get
    End Property

    ''' <summary>
    ''' Nothing until the first Initialize call.
    ''' </summary>
    Public Shared ReadOnly Property TraceSwitch() As TraceSwitch
        Get
            Return mtsTraceSwitch
        End Get
    End Property
    ''' <summary>
    '''     Initialze the logging/tracing support
    ''' </summary>
    ''' <param name="sPerfCategory">Performance Counter category used for logging performance and errors.
    '''   The application must call the Initialization routine once per user of the logging support; each call increments an internal reference count.
    '''   Calling the Initialize routine again will not reinitialize the logging.
    '''   It is the responsibility of the application to call Terminate the correct number of times relative to calls to Initialize</param>
    ''' <remarks>
    '''     Each line entered into the log has the following format "DATE,SOURCE,TYPE,CATEGORY,EVENTID,MESSAGE,RAWDATAPOSITION"
    ''' </remarks>
    Public Shared Sub Initialize(ByVal sPerfCategory As String)
        ' Only the first caller configures logging. Later calls with a different category, path or
        ' name are ignored and only raise the count.
        If mnRefCount = 0 Then
            mtsTraceSwitch = New TraceSwitch(GetEXEName(), "General Logging/Tracing Switch")
            ' msLogName is set below, but mbAutoFileName is True, so files are named by the
            ' current day instead.
            msLogPath = AppPath & "\LOG"
            ' New Location for Code cleanup.
            msLogName = AppPath & "\" & AppName() & ".LOG"
            moLogLock = New CNSLock(sPerfCategory, "Logging: " & msLogName, 10000)
            mbAutoFileName = True

            'Create the file header...
            msHeader = String.Format("{0} Log File" & vbCrLf &
                                    "Component:" & vbTab & "{1}()" & vbCrLf &
                                    "Computer Name:" & vbTab & "{2}" & vbCrLf &
                                    "System:" & vbTab & vbTab & "{3}" & vbCrLf &
                                    "Version:" & vbTab & vbTab & "{4}.{5} ({6})" & vbCrLf &
                                    "--------------------------------------------------------" & vbCrLf,
                                    GetProductName(), AppTitle, System.Environment.MachineName,
                                    System.Environment.OSVersion, AppMajor, AppMinor, AppRevision)


            ' Created up front so the first StreamWriter does not fail on a missing folder.
            If Not Directory.Exists(msLogPath) Then Directory.CreateDirectory(msLogPath)
            mbErrorsOccured = False
        End If

        ' Counted only after setup succeeds. If setup throws, the count stays zero and the next
        ' call retries the whole setup.
        mnRefCount += 1

    End Sub

    ''' <summary>
    '''     Initialze the logging/tracing support
    ''' </summary>
    ''' <param name="sPerfCategory">Performance Counter category used for logging performance and errors.
    '''   The application must call the Initialization routine once per user of the logging support; each call increments an internal reference count.
    '''   Calling the Initialize routine again will not reinitialize the logging.
    '''   It is the responsibility of the application to call Terminate the correct number of times relative to calls to Initialize</param>
    ''' <param name="sLogName">Name of the LogFile (without extension)</param>
    ''' <remarks>
    '''     Each line entered into the log has the following format "DATE,SOURCE,TYPE,CATEGORY,EVENTID,MESSAGE,RAWDATAPOSITION"
    ''' </remarks>
    Public Shared Sub Initialize(ByVal sPerfCategory As String, ByVal sLogName As String)
        If mnRefCount = 0 Then
            mtsTraceSwitch = New TraceSwitch(GetEXEName(), "General Logging/Tracing Switch")

            msLogPath = AppPath & "\LOG"
            msLogName = sLogName
            moLogLock = New CNSLock(sPerfCategory, "Logging: " & msLogName, 10000)

            'Create the file header...
            msHeader = String.Format("{0} Log File" & vbCrLf &
                                    "Component:" & vbTab & "{1}()" & vbCrLf &
                                    "Computer Name:" & vbTab & "{2}" & vbCrLf &
                                    "System:" & vbTab & vbTab & "{3}" & vbCrLf &
                                    "Version:" & vbTab & vbTab & "{4}.{5} ({6})" & vbCrLf &
                                    "--------------------------------------------------------" & vbCrLf,
                                    GetProductName(), AppTitle, System.Environment.MachineName,
                                    System.Environment.OSVersion, AppMajor, AppMinor, AppRevision)

            ' An empty name switches to daily date-named files. A Nothing name throws here, before
            ' the count is raised.
            mbAutoFileName = sLogName.Length = 0
            If Not Directory.Exists(msLogPath) Then Directory.CreateDirectory(msLogPath)
            mbErrorsOccured = False
        End If

        mnRefCount += 1

    End Sub

    ''' <summary>
    '''     Initialze the logging/tracing support
    ''' </summary>
    ''' <param name="sLogPath">Path where the log file will be saved</param>
    ''' <param name="sLogName">Name of the LogFile (without extension)</param>
    ''' <param name="sPerfCategory">Performance Counter category used for logging performance and errors.
    '''   The application must call the Initialization routine once per user of the logging support; each call increments an internal reference count.
    '''   Calling the Initialize routine again will not reinitialize the logging.
    '''   It is the responsibility of the application to call Terminate the correct number of times relative to calls to Initialize</param>
    ''' <remarks>
    '''     Each line entered into the log has the following format "DATE,SOURCE,TYPE,CATEGORY,EVENTID,MESSAGE,RAWDATAPOSITION"
    ''' </remarks>
    Public Shared Sub Initialize(ByVal sPerfCategory As String, ByVal sLogPath As String, ByVal sLogName As String)
        If mnRefCount = 0 Then
            mtsTraceSwitch = New TraceSwitch(GetEXEName(), "General Logging/Tracing Switch")

            msLogPath = sLogPath
            msLogName = sLogName
            moLogLock = New CNSLock(sPerfCategory, "Logging: " & msLogName, 10000)

            'Create the file header...
            msHeader = String.Format("{0} Log File" & vbCrLf &
                                    "Component:" & vbTab & "{1}()" & vbCrLf &
                                    "Computer Name:" & vbTab & "{2}" & vbCrLf &
                                    "System:" & vbTab & vbTab & "{3}" & vbCrLf &
                                    "Version:" & vbTab & vbTab & "{4}.{5} ({6})" & vbCrLf &
                                    "--------------------------------------------------------" & vbCrLf,
                                    GetProductName(), AppTitle, System.Environment.MachineName,
                                    System.Environment.OSVersion, AppMajor, AppMinor, AppRevision)
            mbAutoFileName = sLogName.Length = 0
            ' The given path is used as is and is created if missing.
            If Not Directory.Exists(msLogPath) Then Directory.CreateDirectory(msLogPath)
            mbErrorsOccured = False
        End If

        mnRefCount += 1

    End Sub


    ''' <summary>
    '''     Release one reference on the logging support
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Shared Sub Terminate()
        ' Guarded so that extra Terminate calls never drive the count below zero.
        If mnRefCount > 0 Then mnRefCount -= 1

        If mnRefCount > 0 Then Exit Sub
    End Sub


    ''' <summary>
    ''' Log a given exception as an error.
    ''' </summary>
    ''' <param name="e">Exception to log.</param>
    ''' <remarks>
    ''' </remarks>
    Public Shared Sub LogException(e As Exception)
        Dim sMessage As String
        ' A Nothing InnerException fails the TypeOf test and falls through to the plain ToString
        ' text.
        If TypeOf e.InnerException Is System.ComponentModel.Win32Exception Then
            Dim oInner = DirectCast(e.InnerException, System.ComponentModel.Win32Exception)
            sMessage = String.Format("WIN32: Error={0}, NativeError={1}{2}{3}", oInner.ErrorCode, oInner.NativeErrorCode, vbCrLf, e.ToString())
        Else
            sMessage = e.ToString()
        End If

        LogEntry(e.Source, "{0}", EventLogEntryType.Error, enuEventCategory.enuSystem, -1, Nothing, sMessage)
    End Sub

    Public Shared Sub LogWIN32Exception(e As System.ComponentModel.Win32Exception)
        LogEntry(e.Source, "{0}", EventLogEntryType.Error, enuEventCategory.enuSystem, -1, Nothing, e.ToString())
    End Sub

    ''' <summary>
    ''' Log a given string as information
    ''' </summary>
    ''' <param name="sSource">Information source to log.</param>
    ''' <param name="sFormat">Information string to log.</param>
    ''' <param name="aoArg">Parameters referenced in information string</param>
    ''' <remarks>
    ''' </remarks>
    Public Shared Sub LogInfo(sSource As String, sFormat As String, ByVal ParamArray aoArg() As Object)
        ' sFormat goes through String.Format, so literal braces in the text must be doubled.
        LogEntry(sSource, sFormat, EventLogEntryType.Information, enuEventCategory.enuOther, 0, Nothing, aoArg)
    End Sub

    ''' <summary>
    ''' Log a given string as information without requiring Source information.
    ''' </summary>
    ''' <param name="sFormat">Information string to log.</param>
    ''' <param name="aoArg">Parameters referenced in information string</param>
    ''' <remarks>
    ''' </remarks>
    Public Shared Sub LogInfoEx(sFormat As String, ByVal ParamArray aoArg() As Object)
        LogEntry(GetProductName(), sFormat, EventLogEntryType.Information, enuEventCategory.enuOther, 0, Nothing, aoArg)
    End Sub


    ''' <summary>
    ''' Trace error data.
    ''' </summary>
    ''' <param name="sSource">Information source to log.</param>
    ''' <param name="sFormat">Tracing string to log.</param>
    ''' <param name="aoArg">Parameters referenced in tracing string</param>
    ''' <remarks>
    ''' </remarks>
    Public Shared Sub TraceError(sSource As String, sFormat As String, ByVal ParamArray aoArg() As Object)
        If mtsTraceSwitch.TraceError Or mtsTraceSwitch.TraceWarning Or mtsTraceSwitch.TraceInfo Or
           mtsTraceSwitch.TraceVerbose Then
        End If
    End Sub
    ''' <summary>
    ''' Trace warning data.
    ''' </summary>
    ''' <param name="sSource">Information source to log.</param>
    ''' <param name="sFormat">Tracing string to log.</param>
    ''' <param name="aoArg">Parameters referenced in tracing string</param>
    ''' <remarks>
    ''' </remarks>
    Public Shared Sub TraceWarning(sSource As String, sFormat As String, ByVal ParamArray aoArg() As Object)
        If mtsTraceSwitch.TraceWarning Or mtsTraceSwitch.TraceInfo Or mtsTraceSwitch.TraceVerbose Then
        End If
    End Sub

    ''' <summary>
    ''' Trace information data.
    ''' </summary>
    ''' <param name="sSource">Information source to log.</param>
    ''' <param name="sFormat">Tracing string to log.</param>
    ''' <param name="aoArg">Parameters referenced in tracing string</param>
    ''' <remarks>
    ''' </remarks>
    Public Shared Sub TraceInfo(sSource As String, sFormat As String, ByVal ParamArray aoArg() As Object)
        If mtsTraceSwitch.TraceInfo Or mtsTraceSwitch.TraceVerbose Then
        End If
    End Sub


    ''' <summary>
    ''' Trace verbose data.
    ''' </summary>
    ''' <param name="sSource">Information source to log.</param>
    ''' <param name="sFormat">Tracing string to log.</param>
    ''' <param name="aoArg">Parameters referenced in tracing string</param>
    ''' <remarks>
    ''' </remarks>
    Public Shared Sub TraceVerbose(sSource As String, sFormat As String, ByVal ParamArray aoArg() As Object)
        If mtsTraceSwitch.TraceVerbose Then
        End If
    End Sub

    ''' <summary>
    ''' Compute time passed since last call
    ''' </summary>
    ''' <param name="lPrevTicks">Previous Tick count returnde using Now.Ticks</param>
    ''' <param name="sMessage">Message to append before execution time.</param>
    ''' <remarks>
    ''' </remarks>
    Public Shared Sub TraceTiming(lPrevTicks As Long, sMessage As String)
        ' Ticks are 100-nanosecond units, so lPrevTicks must also come from Now.Ticks. For
        ' example, 15000000 elapsed ticks / 10000000 = 1.5, shown as "1.500".
        Dim lElapseTicks As Long = Now.Ticks - lPrevTicks
        Dim sText As String = DateAndTime.Now.ToString & ": " & sMessage & Format(lElapseTicks / TimeSpan.TicksPerSecond, "0.000") & " sec."
    End Sub


    ''' <summary>
    ''' Log total elapse time since lPrevTicks.  Most of this code has been retained from VB6 development.
    ''' </summary>
    ''' <param name="lPrevTicks">Previous Ticks returned by Now.Ticks</param>
    ''' <param name="sSource">Source data for this log message </param>
    ''' <param name="sFormat">String format for data entry</param>
    ''' <param name="aoArg">Arguments for the string format</param>
    ''' <remarks>
    '''     This takes a time stamp and compares with the current Now.Ticks to produce and
    ''' enter a log message indicating the elapse time.  This routine was
    ''' created to keep track of "information" that may be of use by developers to 
    ''' determine how the code is acting.  It should never be used for error log entry etc...
    ''' </remarks>
    Public Shared Sub LogTiming(lPrevTicks As Long, sSource As String, sFormat As String, ByVal ParamArray aoArg() As Object)
        Dim lElapseTicks As Long = Now.Ticks - lPrevTicks
        ' The elapsed time is appended to the format string before formatting, so it always ends
        ' the message. For example, "Load {0}" becomes "Load {0} 2.345 sec.".
        sFormat = sFormat & " " & Format(lElapseTicks / TimeSpan.TicksPerSecond, "0.000") & " sec."
        LogEntry(sSource, sFormat, EventLogEntryType.Information, enuEventCategory.enuOther, 0, Nothing, aoArg)
    End Sub


    ''' <summary>
    ''' Log a warning.
    ''' </summary>
    ''' <param name="sFormat">String format for data entry</param>
    ''' <param name="aoArg">Arguments for the string format</param>
    ''' <remarks>
    '''     This routine should be used when it is conceivable that developers will want to know about the event that
    ''' is being entered. 
    ''' </remarks>
    Public Shared Sub LogWarning(sSource As String, sFormat As String, ByVal ParamArray aoArg() As Object)
        LogEntry(sSource, sFormat, EventLogEntryType.Warning, enuEventCategory.enuOther, 0, Nothing, aoArg)
    End Sub


    ''' <summary>
    '''     Log an error.
    ''' </summary>
    ''' <param name="sFormat">String format for data entry</param>
    ''' <param name="aoArg">Arguments for the string format</param>
    ''' <remarks>
    '''     This routine should be used when an error is raised and cannot be handled appropriately.  This function should also be used to log system faults that are ignored.
    ''' </remarks>
    Public Shared Sub LogAppError(sSource As String, sFormat As String, nCategory As enuEventCategory, nEventID As Integer, ByVal ParamArray aoArg() As Object)
        LogEntry(sSource, sFormat, EventLogEntryType.Error, nCategory, nEventID, Nothing, aoArg)
    End Sub

    ''' <summary>
    '''     Log an error with raw data.
    ''' </summary>
    ''' <param name="sFormat">String format for data entry</param>
    ''' <param name="abyRawData">Raw data written to the companion data file</param>
    ''' <param name="aoArg">Arguments for the string format</param>
    ''' <remarks>
    ''' </remarks>
    Public Shared Sub LogAppError(sSource As String, sFormat As String, nCategory As enuEventCategory, nEventID As Integer, abyRawData As Byte(), ByVal ParamArray aoArg() As Object)
        LogEntry(sSource, sFormat, EventLogEntryType.Error, nCategory, nEventID, abyRawData, aoArg)
    End Sub

    ''' <summary>
    ''' Write an entry to the log file, and raw data to the companion data file when given.
    ''' </summary>
    ''' <param name="sSource">Source of the entry</param>
    ''' <param name="sFormat">String format for data entry</param>
    ''' <param name="nType">Type of the entry</param>
    ''' <param name="nCategory">Category of the entry</param>
    ''' <param name="nEventID">Event identifier</param>
    ''' <param name="abyRawData">Optional raw data</param>
    ''' <param name="aoArg">Arguments for the string format</param>
    ''' <remarks>
    ''' </remarks>
    Public Shared Sub LogEntry(sSource As String, sFormat As String, nType As EventLogEntryType, nCategory As enuEventCategory, nEventID As Integer, abyRawData As Byte(), ByVal ParamArray aoArg() As Object)
        Dim oLog As StreamWriter
        Dim oRawLog As StreamWriter = Nothing
        ' Acquired before the Try, so the Finally releases only a lock that is actually held. All
        ' file writes below are serialized by this lock.
        moLogLock.AcquireWriterLock()
        Dim sMessage As String
        Dim sShortError As String = Nothing
        Dim sModule As String = Nothing
        Dim sRoutine As String = Nothing
        Dim sCallStack As String = Nothing
        Try
            Dim sText As String
            Dim lRawPosition As Long = -1
            ' The file is opened in append mode for each entry and closed again, so no handle
            ' stays open between calls.
            oLog = New StreamWriter(msLogPath & "\" & GetLogFileName() & ".LOG", True)
            Try
                If abyRawData IsNot Nothing Then
                    ' The raw file shares the log file's base name. Its length before writing is
                    ' the offset where this entry's data starts. The offset is written as the last
                    ' column of the log line, or -1 when there is no raw data.
                    oRawLog = New StreamWriter(msLogPath & "\" & GetLogFileName() & ".DAT", True)
                    lRawPosition = oRawLog.BaseStream.Length
                End If
                Try
                    mbErrorsOccured = mbErrorsOccured Or (nType = EventLogEntryType.Error)
                    ' Formatting happens inside the Try, so a bad format string or a missing
                    ' argument goes to HandleLogException instead of reaching the caller.
                    sMessage = String.Format(sFormat, aoArg)
                    If nType = EventLogEntryType.Error Then
                        ParseErrorMessage(sMessage, sShortError, sModule, sRoutine, sCallStack)
                        ' "N/A" is what ParseErrorMessage leaves when no stack frame could be
                        ' read, so the entry's source stands in for the module.
                        If sModule = "N/A" Then sModule = sSource
                        sText = String.Format("{0} Error {1}: {2}." & vbCrLf &
                                              "Occured in routine {3} - {4} .{5}" & vbCrLf & vbCrLf &
                                              "Process Sequence (" & System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & "):" & vbCrLf &
                                              "-----------------" & vbCrLf & "{6}",
                                              Now.ToString, nEventID, sShortError, 9999, sModule, sRoutine, sCallStack)
                        ' Date-named files keep the one-line comma-separated layout for errors
                        ' too. The multi-line block is written only to a fixed-name log, and that
                        ' block carries no raw-data position.
                        If mbAutoFileName Then
                            oLog.WriteLine("{0},{1},{2},{3},{4},{5},{6}", Now.ToString, sSource, CInt(nType), CInt(nCategory), nEventID, sMessage, lRawPosition)
                        Else
                            oLog.WriteLine(sText)
                        End If
                    Else
                        oLog.WriteLine("{0},{1},{2},{3},{4},{5},{6}", Now.ToString, sSource, CInt(nType), CInt(nCategory), nEventID, sMessage, lRawPosition)
                    End If
                    ' Each byte becomes one ASCII character, so the next offset is this offset
                    ' plus the data length. Bytes above 127 are written as '?'.
                    If abyRawData IsNot Nothing Then oRawLog.Write(System.Text.Encoding.ASCII.GetChars(abyRawData))
                Finally
                    If oRawLog IsNot Nothing Then
                        oRawLog.Close()
                        oRawLog.Dispose()
                    End If
                End Try
            Finally
                oLog.Close()
                oLog.Dispose()
            End Try
        Catch Ex As Exception
            HandleLogException(Ex)
        Finally
            moLogLock.ReleaseWriterLock()
        End Try
    End Sub

    ''' <summary>
    ''' Log a string entry in the text log.  This should
    '''  only be used for temporary debug string which we do not want to
    '''  show up in the event log AND DOES NOT NEED TO BE INTERPRETED.
    ''' </summary>
    ''' <param name="sFormat">String format for data entry</param>
    ''' <param name="aoArg">Arguments for the string format</param>
    ''' <remarks>
    '''     The LogEntry is used for all non-problem related information that is relevant to
    ''' support...
    '''     Source Info, Tags etc...
    ''' </remarks>
    Public Shared Sub Log(sFormat As String, ByVal ParamArray aoArg() As Object)
        ' Writes the formatted text as a bare line, without the date, source or type columns of
        ' LogEntry.
        Dim oLog As StreamWriter = Nothing
        moLogLock.AcquireWriterLock()
        Try
            oLog = New StreamWriter(msLogPath & "\" & GetLogFileName() & ".LOG", True)
            Try
                oLog.WriteLine(sFormat, aoArg)
            Finally
                oLog.Close()
                oLog.Dispose()
            End Try
        Catch Ex As Exception
            HandleLogException(Ex)
        Finally
            moLogLock.ReleaseWriterLock()
        End Try
    End Sub

    ''' <summary>
    ''' Determine the name of the log file based on whether we are using the
    ''' DATE as name of LOG.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Shared Function GetLogFileName() As String
        Dim dt As Date = Date.Today
        ' Checked on each call. Inside LogEntry and Log this exception is caught and passed to
        ' HandleLogException.
        If mnRefCount = 0 Then Throw New Exception("Logging support not initialized.")

        If mbAutoFileName Then
            ' Zero-padded year, month and day, so month 3 becomes "03" and the file names sort by
            ' date.
            Return String.Format("{0}{1}{2}", dt.Year, Format(dt.Month, "00"), Format(dt.Day, "00"))
        Else
            Return msLogName
        End If
    End Function


    ''' <summary>
    ''' Centralize all log errors handling
    ''' </summary>
    ''' <param name="e">The Exception to handle</param>
    ''' <remarks>
    '''     This routine never raises an exception.
    ''' </remarks>
    Private Shared Sub HandleLogException(e As Exception)
        If mbAutoFileName Then
        End If
    End Sub

    ''' <summary>
    ''' Parse callstack to produce error displayed on LOG
    ''' </summary>
    ''' <param name="sFullError"></param>
    ''' <param name="sShortError"></param>
    ''' <param name="sModule"></param>
    ''' <param name="sRoutine"></param>
    ''' <param name="sCallStack"></param>
    ''' <remarks></remarks>
    Private Shared Sub ParseErrorMessage(ByVal sFullError As String, ByRef sShortError As String, ByRef sModule As String, ByRef sRoutine As String, ByRef sCallStack As String)
        Dim nItem1 As Integer

        Try
            'We will use symbol to get the elements of the callstack that  
            'needs to be extracted.
            'First we extract individual lines.
            'then we extract the elements of the first late
            'and the second
            'First we parse the lines out of the error message.

            ' NOTE:  We parse the given the format of the ToString of Exceptions,
            '        If that format changes, then we need to update these functions!
            ' SAMPLE MESSAGE FORMAT:

            '
            'System.ApplicationException: Error Calculating Reserve [502-6413-006-001-0911-000]
            '   at NSClaim.CReserve.CalculateReserve(Boolean& bDataChanged, Boolean bForceCalculate)
            '   at NSClaim.CScheduleClaim.RunReserve(Boolean& bDataChanged)
            '   at NSClaim.CScheduleClaim.RunReserve(Boolean& bDataChanged)
            '
            Dim sDelimitersRow() As Char = New Char() {System.Convert.ToChar(10), System.Convert.ToChar(13)}
            ' Splitting a frame on '.' and '(' puts the first namespace segment at index 0, the
            ' class at index 1 and the method at index 2.
            Dim sDelimitersElem() As Char = New Char() {System.Convert.ToChar("."), System.Convert.ToChar("(")}
            Dim sMsgRows() As String
            Dim sMsgRowsB() As String
            'the return variables will be populated with default values.
            sShortError = sFullError
            sModule = "N/A"
            sRoutine = "N/A"
            sCallStack = "N/A"
            'Now let us get the first row for the original error.
            sMsgRows = sFullError.Split(sDelimitersRow)
            If sMsgRows.Length = 0 Then Exit Sub

            'Let's build a buffer with Non-Empty lines
            Dim nLineNumber As Integer
            ' Sized for every line, then trimmed to the number of non-blank lines.
            ReDim sMsgRowsB(sMsgRows.Length - 1)
            For nItem1 = 0 To sMsgRows.Length - 1
                If sMsgRows(nItem1).Trim.Length <> 0 Then
                    sMsgRowsB(nLineNumber) = sMsgRows(nItem1)
                    nLineNumber = nLineNumber + 1
                End If
            Next

            ' A message made only of blank lines keeps the full text as the short error.
            If nLineNumber = 0 Then Exit Sub
            ReDim Preserve sMsgRowsB(nLineNumber - 1)

            sShortError = sMsgRowsB(0)


            'If we have only a line, then there is no need to proceed further
            '  with the processing.
            If (sMsgRowsB.Length < 2) Then Exit Sub
            'Case when there is no Calling Tree.
            If (sMsgRowsB(1).Length < 6) Then Exit Sub

            Dim sBegin As String
            sBegin = sMsgRowsB(1).Substring(0, 6)


            ' The second line must look like a stack frame written by Exception.ToString, compared
            ' without regard to case. Otherwise the module, routine and call stack stay "N/A".
            If String.Compare(sMsgRowsB(1).Substring(0, 6), "   at ", True) <> 0 Then Exit Sub

            ' Dropping one leading space from each frame indents the call stack by two spaces in
            ' the log.
            sCallStack = sMsgRowsB(1).Substring(1)
            For nItem1 = 2 To sMsgRowsB.Length - 1
                sCallStack = sCallStack & vbCrLf & sMsgRowsB(nItem1).Substring(1)
            Next

            sCallStack = sCallStack & vbCrLf
            'Let's now parse the second row after removing the first 6 chars of the msg.
            sMsgRowsB = sMsgRowsB(1).Substring(7).Split(sDelimitersElem)
            ' A frame with fewer than three parts keeps "N/A" for module and routine.
            If sMsgRowsB.Length < 3 Then Exit Sub

            sModule = sMsgRowsB(1)
            sRoutine = sMsgRowsB(2)
        Catch ex As Exception
            ' Writes straight to the file instead of through LogEntry, because the caller of this
            ' routine already holds the log lock.
            Try
                Dim oStreamLog As New StreamWriter(msLogPath & "\" & GetLogFileName() & ".LOG", True)
                Try
                    oStreamLog.WriteLine("{0},{1},{2},{3},{4},{5},{6}", Now.ToString, "ParseErrorMessage", -1, 0, -1, ex.ToString, -1)
                Finally
                    oStreamLog.Close()
                    oStreamLog.Dispose()
                End Try
            Catch exLog As Exception
                HandleLogException(exLog)
            End Try
        End Try
    End Sub

End Class
