Imports System
Imports System.Threading
Imports System.IO
Imports System.Text
Imports CallaRo.modOTError
Imports Microsoft.VisualBasic
''' <summary>
''' Producer and consumer logging: LogIt only queues a message, and a single background thread
''' writes batches to Brokerage.txt, which rolls over at MAX_LOG_SIZE. Trade-throttle logs are
''' written directly.
''' </summary>
Public Class CLogUtils

    '=============================================================================================
    ' Member Variables
    '=============================================================================================
    Private Const THREAD_NAME_LOGGING As String = "Dalriza Systems : Brokerage Logging Thread"
    Private Const BROKERAGELOG As String = "Brokerage.txt"
    Private Const ARCHIVE_FOLDER As String = "\Brokerage\Logs\"
    Private Const INI_SECTION_SETTINGS As String = "LogSettings"
    Private Const INI_ITEM_FREQUENCY As String = "Frequency"
    Private Const LOCK_TIME_OUT As Integer = 10000
    ''' <summary>
    ''' 20,000,000 bytes. The size is checked before each batch is written, so the file can go past
    ''' it by one batch.
    ''' </summary>
    Private Const MAX_LOG_SIZE As Integer = 20000000

    Public Enum enuLogFrequency
        enuNormal = 1
        enuMedium = 2
        enuHigh = 3
        ' Other names (096's trading screens: Always logs at every setting, Normal and Daily are the routine entries)
        Always = enuHigh
        Normal = enuNormal
        enuDaily = enuNormal
    End Enum

    Public Enum enuLogFile
        enuThrottle = 1
        enuBasket = 2
        enuChoke = 3
        enuThrottleAutoTrade = 4
    End Enum

    Private Shared moLogFile As StreamWriter

    Private Shared mnFrequency As CLogUtils.enuLogFrequency

    Private Shared moLogLock As New ReaderWriterLock
    Private Shared moLogQueueLock As New ReaderWriterLockSlim
    Private Shared moExitThreadEvent As ManualResetEvent
    Private Shared moLoggingThread As Thread

    Private Shared moThreadLock As New CNSLock("", "Brokerage Log Thread Lock", LOCK_TIME_OUT)

    Private Shared mqLogUpdates As New Queue(Of String)
    Private Shared mqLogUpdates2 As New Queue(Of String)

    '=============================================================================================
    ' Code
    '=============================================================================================
    Public Shared Sub Initialize(ByVal oINI As CIni)
        Dim oDir As New IO.DirectoryInfo(modAppUtils.UserAppPath & ARCHIVE_FOLDER)
        Dim oFile As FileInfo
        ' At startup every file in the archive folder last written more than 15 days ago is
        ' deleted. That includes the daily throttle logs, which share the folder.
        Dim dDeletionDate As DateTime = Now.AddDays(-15)

        '---------------------------------------------------------------------
        ' Remove 15 days old logs
        '---------------------------------------------------------------------
        If oDir.Exists Then
            For Each oFile In oDir.GetFiles
                If oFile.LastWriteTime < dDeletionDate Then oFile.Delete()
            Next
        End If

        If oINI IsNot Nothing Then
            mnFrequency = oINI.LoadData(INI_SECTION_SETTINGS, INI_ITEM_FREQUENCY, enuLogFrequency.enuNormal)
        Else
            mnFrequency = enuLogFrequency.enuNormal
        End If

        ' Created before the thread starts, because the loop waits on this event on its first
        ' pass.
        moExitThreadEvent = New ManualResetEvent(False)

        '-------------------------------------------------------
        ' initialize the worker thread that will manage logging
        '-------------------------------------------------------
        moLoggingThread = New Thread(AddressOf LoggingThread)
        moLoggingThread.Name = THREAD_NAME_LOGGING
        moLoggingThread.Start()
    End Sub

    Public Shared Sub Terminate()

        ' Only a thread that is running or waiting is signalled. In any other state the fields are
        ' left as they are.
        If moLoggingThread IsNot Nothing AndAlso _
                (moLoggingThread.ThreadState = ThreadState.Running OrElse moLoggingThread.ThreadState = ThreadState.WaitSleepJoin) Then

            '-----------------------------------------
            ' tell the thread to exit the listen loop
            '-----------------------------------------
            moExitThreadEvent.Set()

            ' The thread gets 5 seconds to leave its loop before it is aborted.
            If Not moLoggingThread.Join(5000) Then
                Log("CLogUtils_LoggingThread couldn't be terminated gracefully. Aborting it...")
                moLoggingThread.Abort()
                Log("CLogUtils_LoggingThread aborted.")
            End If
            moLoggingThread = Nothing
            moExitThreadEvent = Nothing
        End If
    End Sub

    Public Shared Property Frequency() As CLogUtils.enuLogFrequency
        Get
            Frequency = mnFrequency
        End Get
        Set(ByVal nValue As CLogUtils.enuLogFrequency)
            mnFrequency = nValue
        End Set
    End Property

    ''' <summary>
    ''' A message is kept only when its frequency is at least the configured one. With Medium (2)
    ''' set, Normal (1) is dropped and Medium and High are kept. The timestamp is taken when the
    ''' message is queued, not when it is written.
    ''' </summary>
    Public Shared Sub LogIt(ByVal sLog As String, Optional ByVal nFrequency As CLogUtils.enuLogFrequency = enuLogFrequency.enuNormal)
        If nFrequency < mnFrequency Then Exit Sub

        '------------------------------
        ' enqueue the message to queue
        '------------------------------
        sLog = Format(Now, "MMM dd, HH:mm:ss").PadRight(10) & " " & sLog
        Try
            ' The write lock is held only for the enqueue, so callers contend only with the brief
            ' queue swap.
            moLogQueueLock.EnterWriteLock()
            mqLogUpdates.Enqueue(sLog)
        Finally
            moLogQueueLock.ExitWriteLock()
        End Try
    End Sub

    Public Shared Sub LogTradeThrottle(ByVal sMsg As String, ByVal bEmptyLineFirst As Boolean, ByVal nLogFile As enuLogFile)
        Dim sFile As String
        Dim sPrefixFile As String = Nothing
        Select Case nLogFile
            Case enuLogFile.enuThrottle
                sPrefixFile = "TradeThrottle"
            Case enuLogFile.enuBasket
                sPrefixFile = "TradeBasket"
            Case enuLogFile.enuChoke
                sPrefixFile = "ThrottleChoke"
            Case enuLogFile.enuThrottleAutoTrade
                sPrefixFile = "ThrottleAutoTrade"
        End Select
        ' One file per day and kind, named MMddyy_TradeThrottle.txt and so on. An unknown kind
        ' gives MMddyy_.txt. Written on the caller's thread, bypassing the queue and the locks.
        sFile = modAppUtils.UserAppPath & ARCHIVE_FOLDER & Format(Now, "MMddyy") & "_" & sPrefixFile & ".txt"
        IO.Directory.CreateDirectory(modAppUtils.UserAppPath & ARCHIVE_FOLDER)
        IO.File.AppendAllText(sFile, modUtility.TIIf(bEmptyLineFirst, vbNewLine, "") & Format(Now, "MMddyy HH:mm:ss") & ": " & sMsg & vbNewLine)
    End Sub

    Public Shared Function QueueCountLogUpdates() As Integer
        Try
            moLogQueueLock.EnterReadLock()
            Return mqLogUpdates.Count
        Finally
            moLogQueueLock.ExitReadLock()
        End Try
    End Function

    ''' <summary>
    ''' Moves Brokerage.txt into the archive folder under a name stamped to the second.
    ''' </summary>
    Public Shared Sub ArchiveLog()
        Dim oDir As New IO.DirectoryInfo(modAppUtils.UserAppPath & ARCHIVE_FOLDER)
        Dim oSourceFile As New IO.FileInfo(modAppUtils.UserAppPath & "\" & BROKERAGELOG)
        Dim oArchiveFile As FileInfo
        Dim sDateTime As String = String.Format("{0:MMddyy_HHmmss}", Now)

        '-----------------------------------------------------------
        ' Create the new folder under the user AppPath
        ' where user's trade confirmation are going to be stored
        '-----------------------------------------------------------
        If Not oDir.Exists Then
            oDir.Create()
        End If

        '----------------------------------------
        ' Move the log to the corresponding user
        ' directory
        '----------------------------------------
        If Not oSourceFile.Exists Then Exit Sub

        oArchiveFile = New IO.FileInfo(modAppUtils.UserAppPath & ARCHIVE_FOLDER & sDateTime & "_" & BROKERAGELOG)
        ' CopyTo without overwrite throws if the target exists, so a same-second archive is
        ' removed first.
        If oArchiveFile.Exists Then
            oArchiveFile.Delete()
        End If

        '-------------------------------------------------------------------------------------------
        ' (Backup log) Files are closed once a week, when the new log is created,dated with today
        '-------------------------------------------------------------------------------------------
        oSourceFile.CopyTo(modAppUtils.UserAppPath & ARCHIVE_FOLDER & sDateTime & "_" & BROKERAGELOG)
        oSourceFile.Delete()
        ' Queued, so it is written with a later batch into the new file.
        LogIt("Log Created", enuLogFrequency.enuNormal)
    End Sub

    '=============================================================================================
    ' Code
    '=============================================================================================
    '-----------------------------------------------
    ' This function is in charge of serializing all
    ' logs coming from different clients and order
    ' entry handlers
    ' The operation of this function is protected by
    ' a lock. Then, at any given time, only one
    ' thread has access to it.
    '-----------------------------------------------
    Private Shared Sub LogItInternal(ByVal sLog As String)
        If sLog Is Nothing Then Exit Sub

        Try

            If goTraceSwitch.TraceVerbose Then
            End If

            ' InitLogWriter acquires both locks and the Finally below releases them. The two must
            ' stay paired.
            InitLogWriter()

            If moLogFile IsNot Nothing Then
                moLogFile.WriteLine(sLog)
            End If

        Catch exp As Exception
            Throw exp
        Finally
            ' The file is closed after every batch, so between writes it is not held open.
            If moLogFile IsNot Nothing Then moLogFile.Close()

            If moThreadLock IsNot Nothing Then moThreadLock.ReleaseWriterLock()

            If moLogLock IsNot Nothing Then
                If moLogLock.IsWriterLockHeld Then moLogLock.ReleaseWriterLock()
            End If
        End Try
    End Sub

    '-----------------------------------------------------------------------------------------------------------------------
    ' This is an atomic operation for a log line entry.
    ' Between the time of acquisition of the writerlock and the releaseWriterLock no other thread will have access to the
    ' functions calls between those 2 places. Therefore we can safely do the checking on file Length and switch if needed.
    ' There is multi thread (in mult instances) access to this log file and hence the locks
    '-----------------------------------------------------------------------------------------------------------------------
    Private Shared Sub InitLogWriter()
        '---------------------------------------------------------------
        ' This is to enforce that only one thread gets rights to log at
        ' any given time
        '---------------------------------------------------------------
        moThreadLock.AcquireWriterLock()
        moLogLock.AcquireWriterLock(-1)

        ' Close the already open file
        If moLogFile IsNot Nothing Then
            moLogFile.Close()
            moLogFile = Nothing
        End If

        Dim osourcefile As New System.IO.FileInfo(modAppUtils.UserAppPath & "\" & BROKERAGELOG)
        ' The size is checked before opening. When the limit is reached the current file is
        ' archived and the batch starts a new file.
        If osourcefile.Exists AndAlso osourcefile.Length >= MAX_LOG_SIZE Then
            ' Log file should be under Brokerage\Logs\ directory
            ArchiveLog()
        End If

        If (Not osourcefile.Exists) Then
            moLogFile = osourcefile.CreateText
        Else
            Dim fileWrite As System.IO.FileStream
            ' FileShare.ReadWrite lets other readers and writers open the log while it is being
            ' appended.
            fileWrite = New System.IO.FileStream(modAppUtils.UserAppPath & "\" & BROKERAGELOG, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
            moLogFile = New StreamWriter(fileWrite)
        End If

        ' Each WriteLine reaches the file without waiting for an explicit flush.
        moLogFile.AutoFlush = True
    End Sub

    Private Shared Sub LoggingThread()
        Dim qTemp As Queue(Of String)
        Dim oSB As StringBuilder

        While True
            Try
                ' Polls every 10 ms. Once the exit event is set the loop ends without draining
                ' what is still queued.
                If moExitThreadEvent.WaitOne(10, True) Then Exit While

                '-------------------------------------------------------------
                ' there will be no access to the queue until we finish this.
                '-------------------------------------------------------------
                moLogQueueLock.EnterWriteLock()
                Try
                    ' Continue While still runs the Finally, so the lock is released.
                    If mqLogUpdates.Count = 0 Then Continue While

                    '-------------------------------------------------------------
                    ' swap the queues, so the receiving thread can immediately queue
                    ' more orders while we process the current ones
                    '-------------------------------------------------------------
                    qTemp = mqLogUpdates2
                    ' After the swap, mqLogUpdates2 holds the batch and only this thread touches
                    ' it. Producers get the queue emptied by the previous drain.
                    mqLogUpdates2 = mqLogUpdates
                    mqLogUpdates = qTemp
                Finally
                    moLogQueueLock.ExitWriteLock()
                End Try

                '-------------------------------------------------------------
                ' go through the items and log those ones
                '-------------------------------------------------------------
                oSB = New StringBuilder(mqLogUpdates2.Count * 100)
                While mqLogUpdates2.Count > 0
                    oSB.AppendLine(mqLogUpdates2.Dequeue)
                End While

                ' Trim drops the final line break added by AppendLine, and WriteLine adds one
                ' back.
                LogItInternal(oSB.ToString.Trim)

            Catch ex As Exception
                ' The batch was already dequeued, so on failure its lines are lost. The loop
                ' carries on.
                LogException(ex, True)
            End Try
        End While
    End Sub

End Class
