Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions
Imports CallaRo

''' <summary>
''' Helpers shared by the parts: prices and dates, scale conversion, web links, e-mail, processes
''' and memory, and the cache of loaded GA signal blocks (goGlobals.Utility).
''' </summary>
Public Class CUtility

    Private mcolGASignals As New Dictionary(Of String, KeyValuePair(Of Date, CStrategyBlockBase))

#Region "Prices, dates and scales"
    ''' <summary>
    ''' Two to four decimals with thousands separators: 1234.5 gives "1,234.50" and 0.12345 gives
    ''' "0.1235".
    ''' </summary>
    Public Shared Function FormatPrice(ByVal dPrice As Double) As String
        Return dPrice.ToString("#,##0.00##")
    End Function

    Public Shared Sub ScaleCoordinates(ByRef tFromScale As tScale, ByVal bFromScaleIsLog As Boolean, ByRef tToScale As tScale, ByVal bToScaleIsLog As Boolean, ByVal fFromX As Single, ByVal fFromY As Single, ByRef fToX As Single, Optional ByRef fToY As Single = 0)
        CScaling.ScaleCoordinates(tFromScale, bFromScaleIsLog, tToScale, bToScaleIsLog, fFromX, fFromY, fToX, fToY)
    End Sub

    ''' <summary>
    ''' A Saturday or Sunday moves to the next (bNext) or previous weekday; holidays are not known.
    ''' </summary>
    Public Shared Function MakeBusinessDate(ByVal dDate As Date, ByVal bNext As Boolean) As Date
        Return modUtility.MakeWeekdayDate(dDate, bNext)
    End Function

    ''' <summary>
    ''' Steps nNumDays weekdays forward, or backward for a negative count.
    ''' </summary>
    Public Shared Function NextBusinessDate(ByVal dDate As Date, ByVal nNumDays As Integer) As Date
        Return modUtility.NextWeekdayDate(dDate, nNumDays)
    End Function

    Public Shared Function RoundDateToSecond(ByVal dDate As Date) As Date
        Return New Date((dDate.Ticks + TimeSpan.TicksPerSecond \ 2) \ TimeSpan.TicksPerSecond * TimeSpan.TicksPerSecond, dDate.Kind)
    End Function

    ''' <summary>
    ''' A number of bars to load is valid from 1 to nMaxBars, the number of bars of the period from
    ''' 1 January 1900 to dNow. Periods not measured in time have no ceiling.
    ''' </summary>
    Public Shared Function ValidateNumBars(ByVal nNumBars As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dNow As Date, ByRef nMaxBars As Integer) As Boolean
        Dim nInterval As DateInterval
        Select Case nPeriodicity
            Case enuPeriodicity.enuPeriodMinutes : nInterval = DateInterval.Minute
            Case enuPeriodicity.enuPeriodDaily : nInterval = DateInterval.Day
            Case enuPeriodicity.enuPeriodWeekly : nInterval = DateInterval.WeekOfYear
            Case enuPeriodicity.enuPeriodMonthly : nInterval = DateInterval.Month
            Case enuPeriodicity.enuPeriodQuarterly : nInterval = DateInterval.Quarter
            Case enuPeriodicity.enuPeriodYearly : nInterval = DateInterval.Year
            Case Else
                nMaxBars = Integer.MaxValue
                Return nNumBars >= 1
        End Select
        nMaxBars = CInt(Math.Min(Integer.MaxValue, DateDiff(nInterval, #1/1/1900#, dNow) \ Math.Max(CInt(nCompression), 1)))
        Return nNumBars >= 1 AndAlso nNumBars <= nMaxBars
    End Function

    ''' <summary>
    ''' The closes of the bars dated from dStart to dEnd.
    ''' </summary>
    Public Shared Sub GetDataSetByDateRange(ByVal oDP As CNSDPBase, ByVal dStart As Date, ByVal dEnd As Date, ByRef afData() As Single)
        Dim colData As New List(Of Single)
        For nRec As Integer = 0 To oDP.NumRec - 1
            If oDP.Date(nRec) >= dStart AndAlso oDP.Date(nRec) <= dEnd Then colData.Add(oDP.Close(nRec))
        Next
        afData = colData.ToArray()
    End Sub
#End Region

#Region "SQL"
    ''' <summary>
    ''' Jet's LIKE wildcards (* and ?) become ANSI-92's (% and _), which OLE DB expects. Only the
    ''' quoted pattern after each LIKE changes.
    ''' </summary>
    Public Shared Sub ConvertSQLToANSI92Shared(ByRef sSQL As String)
        sSQL = Regex.Replace(sSQL, "(\bLIKE\s+')((?:[^']|'')*)'", Function(m As Match) m.Groups(1).Value & m.Groups(2).Value.Replace("*", "%").Replace("?", "_") & "'", RegexOptions.IgnoreCase)
    End Sub
#End Region

#Region "Web, e-mail and sound"
    ''' <summary>
    ''' Opens in the browser the URL kept under sSection/sItem of the INI file sIniPath (sDefaultURL
    ''' where the file has none), with sParameters appended.
    ''' </summary>
    Public Shared Sub JumpToWebEx(ByVal sParameters As String, ByVal sIniPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefaultURL As String)
        Dim sURL As String = CIni.LoadStringFromIni(sIniPath, sSection, sItem, sDefaultURL)
        If sURL <> "" Then Process.Start(sURL & sParameters)
    End Sub

    Public Shared Sub JumpToWeb(ByVal sParameters As String, ByVal sIniPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefaultURL As String)
        JumpToWebEx(sParameters, sIniPath, sSection, sItem, sDefaultURL)
    End Sub

    ''' <summary>
    ''' Sends through the SMTP server and sender set in the application's config
    ''' (system.net/mailSettings), to that sender. Returns False with the reason in sLastError
    ''' instead of throwing.
    ''' </summary>
    Public Shared Function SafeSendEmail(ByVal sSubject As String, ByVal sBody As String, ByRef sLastError As String) As Boolean
        Try
            Using oMessage As New Net.Mail.MailMessage(), oClient As New Net.Mail.SmtpClient()
                oMessage.To.Add(oMessage.From)
                oMessage.Subject = sSubject
                oMessage.Body = sBody
                oClient.Send(oMessage)
            End Using
            Return True
        Catch ex As Exception
            sLastError = ex.Message
            Return False
        End Try
    End Function

    Public Shared Sub PlaySound(ByVal sPath As String)
        Using oPlayer As New Media.SoundPlayer(sPath)
            oPlayer.Play()
        End Using
    End Sub
#End Region

#Region "Machine, processes and memory"
    Public Shared Function GetDirectoryCommonApplicationData() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    End Function

    Public Shared Function ProcessIsRunningNET(ByVal sProcessName As String) As Boolean
        Return Process.GetProcessesByName(sProcessName).Length > 0
    End Function

    ''' <summary>
    ''' The address of the first network interface that has one, as 12 hex digits.
    ''' </summary>
    Public Shared Function GetMACAddress() As String
        For Each oInterface As Net.NetworkInformation.NetworkInterface In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            Dim sAddress As String = oInterface.GetPhysicalAddress().ToString()
            If sAddress <> "" Then Return sAddress
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Free physical memory, in MB.
    ''' </summary>
    Public Shared Function AvailableMemory() As Long
        Return CLng(New Devices.ComputerInfo().AvailablePhysicalMemory \ 1048576UL)
    End Function

    ''' <summary>
    ''' Memory held by this process, in MB.
    ''' </summary>
    Public Shared Function ConsumedMemory() As Long
        Return Process.GetCurrentProcess().PrivateMemorySize64 \ 1048576L
    End Function

    ''' <summary>
    ''' Low means under 200 MB free, or this process holding more than 1.5 GB, the most a 32-bit
    ''' process can use safely.
    ''' </summary>
    Public Shared Function RunningLowOnMemory(ByVal bLog As Boolean, ByRef nAvailableMB As Long, ByRef nConsumedMB As Long) As Boolean
        nAvailableMB = AvailableMemory()
        nConsumedMB = ConsumedMemory()
        RunningLowOnMemory = nAvailableMB < 200 OrElse (IntPtr.Size = 4 AndAlso nConsumedMB > 1536)
        If RunningLowOnMemory AndAlso bLog Then modOTError.Log("Running low on memory (Available={0} Mb, Consumed={1} Mb)", nAvailableMB, nConsumedMB)
    End Function

    ''' <summary>
    ''' The form 075's engine calls: low means under 200 MB free, or this process holding more than
    ''' nMaxConsumedMB.
    ''' </summary>
    Public Function RunningLowOnMemory(ByVal bLog As Boolean, ByVal nMaxConsumedMB As Integer, ByRef nAvailableMB As Integer, ByRef nConsumedMB As Integer) As Boolean
        nAvailableMB = CInt(AvailableMemory())
        nConsumedMB = CInt(ConsumedMemory())
        RunningLowOnMemory = nAvailableMB < 200 OrElse nConsumedMB > nMaxConsumedMB
        If RunningLowOnMemory AndAlso bLog Then modOTError.Log("Running low on memory (Available={0} Mb, Consumed={1} Mb)", nAvailableMB, nConsumedMB)
    End Function
#End Region

#Region "GA signals cache"
    ''' <summary>
    ''' The block cached for the GA and strategy, with the write time of the file it was loaded
    ''' from in dtLastWritten; Nothing when none is cached.
    ''' </summary>
    Public Function GASignals(ByVal sGAName As String, ByVal sStrategy As String, ByRef dtLastWritten As Date) As CStrategyBlockBase
        Dim tEntry As KeyValuePair(Of Date, CStrategyBlockBase)
        SyncLock mcolGASignals
            If Not mcolGASignals.TryGetValue(sGAName & vbTab & sStrategy, tEntry) Then Return Nothing
        End SyncLock
        dtLastWritten = tEntry.Key
        Return tEntry.Value
    End Function

    Public Sub AddGASignalsToCache(ByVal sGAName As String, ByVal sStrategy As String, ByVal dtLastWritten As Date, ByVal oBlock As CStrategyBlockBase)
        SyncLock mcolGASignals
            mcolGASignals(sGAName & vbTab & sStrategy) = New KeyValuePair(Of Date, CStrategyBlockBase)(dtLastWritten, oBlock)
        End SyncLock
    End Sub

    Public Sub RemoveGASignalsFromCache(ByVal sGAName As String, ByVal sStrategy As String)
        SyncLock mcolGASignals
            mcolGASignals.Remove(sGAName & vbTab & sStrategy)
        End SyncLock
    End Sub
#End Region

#Region "Replaced files"
    ''' <summary>
    ''' Brings in the improved files that an update leaves in the folder sFolder under sPath: each of
    ''' them with sExtension replaces the file of the same name in sPath, once for each set (the time
    ''' of its newest file, kept in the settings database sDBFile, table sTable, section sFolder, item
    ''' sKey). The names replaced are shown under sMessage in a box titled sTitle, or only logged
    ''' where bSilent. Used by 099's scripts and 100's signal ranks and market filters.
    ''' </summary>
    Public Sub ReplaceFiles(ByVal sPath As String, ByVal sFolder As String, ByVal sExtension As String, ByVal sDBFile As String, ByVal sTable As String, ByVal sKey As String, ByVal sMessage As String, ByVal sTitle As String, ByVal bSilent As Boolean)
        Dim sSource As String = IO.Path.Combine(sPath, sFolder)
        If Not IO.Directory.Exists(sSource) Then Exit Sub
        Dim asFiles() As String = IO.Directory.GetFiles(sSource, "*" & sExtension)
        If asFiles.Length = 0 Then Exit Sub
        Dim sSet As String = asFiles.Max(Function(sFile) IO.File.GetLastWriteTime(sFile)).Ticks.ToString()
        Dim oIni As New CIni(sDBFile, sTable)
        If oIni.LoadData(sFolder, sKey, "") = sSet Then Exit Sub
        Dim sNames As String = ""
        For Each sFile As String In asFiles
            IO.File.Copy(sFile, IO.Path.Combine(sPath, IO.Path.GetFileName(sFile)), True)
            sNames &= vbCrLf & IO.Path.GetFileNameWithoutExtension(sFile)
        Next
        oIni.SaveData(sFolder, sKey, sSet)
        modOTError.Log("{0}{1}", sMessage, sNames)
        If Not bSilent Then MsgBox(sMessage & vbCrLf & sNames, MsgBoxStyle.Information, sTitle)
    End Sub
#End Region

    ''' <summary>
    ''' The results database that the strategies' results managers write to (goDBResults), which
    ''' 075's training rebuilds per profile: UserAppPath\Results\<profile>.otd, made where missing.
    ''' </summary>
    Public Sub SetDBResults(ByVal oDB As DAO.Database)
        modUtility.moDBResults = oDB
    End Sub

    Public Sub DeleteResults(ByVal sProfileName As String)
        If IO.File.Exists(ResultsPath(sProfileName)) Then IO.File.Delete(ResultsPath(sProfileName))
    End Sub

    Public Sub InitializeResults(ByVal sProfileName As String)
        Dim sPath As String = ResultsPath(sProfileName)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sPath))
        Dim oEngine As New DAO.DBEngine
        SetDBResults(If(IO.File.Exists(sPath), oEngine.OpenDatabase(sPath), oEngine.CreateDatabase(sPath, "")))
    End Sub

    Private Shared Function ResultsPath(ByVal sProfileName As String) As String
        Return modAppUtils.UserAppPath & "\Results\" & sProfileName & ".otd"
    End Function

    ''' <summary>
    ''' Sends a log file (its path under the user's data folder) to the vendor's support (076's
    ''' CPelriTec, at most hourly after an error). The vendor's service is not rebuilt: nothing is
    ''' sent, and the answer says so.
    ''' </summary>
    Public Shared Sub SubmitLogFile(ByVal sLogFile As String, ByRef sError As String, ByRef bSuccess As Boolean, ByRef bSent As Boolean, ByRef sReply As String)
        bSuccess = False
        bSent = False
        sError = "No log service to submit " & sLogFile & " to."
        sReply = sError
        modOTError.Log(sError)
    End Sub

End Class
