' Runs the client's login session with a gateway server and exposes what the login returned:
' distribution server lists, a session cookie and entitlement flags. Connect runs ConnectInternal
' on the caller's thread. BeginConnect stores its arguments in fields and starts ConnectThread,
' which calls ConnectInternal, stores any error in the CLoginResult, signals completion and
' invokes the callback; EndConnect then reaps the thread and rethrows that error. ConnectInternal
' picks servers at random from the INI list, opens a CConnection and calls Login, which fills the
' CLoginResult and the global entitlement flags. moSyncLock serialises access to moConnectThread
' across these calls.
Option Strict On

Imports System.Threading
Imports CallaRo
Imports PelviLix

Public Class CGatewayConn

	Private mnEODMode As enuDataMode
	Private msHost As String = ""
	Private msUser As String
	Private msPassword As String
	Private mnTimeout As TimeSpan

	Public mbConnected As Boolean		'Is the gateway connection connected ?
	Private mnSymbolType As enuSymbolType		'Symbol type (Indice, Equity, Fund, Special)
	Private mdLastCompleteDate As Date		'Last complete day for which we have history data.

	Private moConnection As CConnection
	''' <summary>
	''' Session cookie taken from field 8 of a successful login reply; Logout sends it back in field
	''' 1.
	''' </summary>
	Private mnCookie As Integer

	Private moConnectThread As CThread
	Private moSyncLock As New CNSLock("", "Gateway Connect Thread Lock", 30000)
	Private moFileThread As CThread

	Private mdLastUpdate As Date
	''' <summary>
	''' Replaced on each successful login; they are reset to empty arrays, never Nothing, so callers
	''' can read Length without a null check.
	''' </summary>
	Private masDistrServers() As String = New String() {}
	Private manDistrPorts() As Integer = New Integer() {}
	Private manDistrCookies() As Integer = New Integer() {}

	Public ReadOnly Property Host As String
		Get
			Return msHost
		End Get
	End Property

	''' <summary>
	''' Returns the stored array itself, so a caller that changes an element changes what later
	''' callers see.
	''' </summary>
	Friend ReadOnly Property DistributionServers As String()
		Get
			Return masDistrServers
		End Get
	End Property

	Friend ReadOnly Property DistributionServersPorts As Integer()
		Get
			Return manDistrPorts
		End Get
	End Property

	Friend ReadOnly Property DistributionServersCookies As Integer()
		Get
			Return manDistrCookies
		End Get
	End Property

	'Performs a blocking connect
	Public Sub Connect(nEODMode As enuDataMode, sUser As String, sPassword As String, nTimeout As TimeSpan, bReportErrors As Boolean,
		 ByRef oResult As CLoginResult)
		' No state or callback, because the caller gets the result through the ByRef argument and
		' errors propagate directly from ConnectInternal.
		oResult = New CLoginResult(Nothing, Nothing)
		ConnectInternal(nEODMode, sUser, sPassword, nTimeout, bReportErrors, oResult)
	End Sub

	'Performs a non-blocking connect (internally)
	Public Function BeginConnect(nEODMode As enuDataMode, sUser As String, sPassword As String, oCallback As AsyncCallback, oState As Object) As IAsyncResult
		' Kept in fields because ConnectThread reads them from the pool thread; the timeout is
		' fixed at 30 seconds for the asynchronous path.
		mnEODMode = nEODMode
		msUser = sUser
		msPassword = sPassword
		mnTimeout = TimeSpan.FromSeconds(30)

		'Abort any currently running internal connect
		AbortConnect()

		' The caller's state and callback travel in this result, which is also the state object
		' handed to ConnectThread.
		Dim oAPIConnectResult = New CLoginResult(oState, oCallback)
		moSyncLock.AcquireWriterLock()
		Try
			moConnectThread = New CThread("", "Login Gateway", AddressOf ConnectThread, True)
			CThreadPool.AddThread(moConnectThread, oAPIConnectResult)
		Finally
			moSyncLock.ReleaseWriterLock()
		End Try

		Return oAPIConnectResult
	End Function

	Public Sub EndConnect(oResult As IAsyncResult, ByRef oLoginRes As CLoginResult)
		moSyncLock.AcquireWriterLock()
		Try
			If moConnectThread IsNot Nothing Then
				' When EndConnect runs on the connect thread itself, as it does from the callback
				' that ConnectThread invokes, it neither waits nor stops that thread and only
				' removes it from the pool.
				If Not (moConnectThread.Thread Is Thread.CurrentThread) Then
					'Wait until BeginConnect has returned
					If Not oResult.IsCompleted Then
						oResult.AsyncWaitHandle.WaitOne()
					End If
					moConnectThread.StopThread()
				End If
				CThreadPool.RemoveThread(moConnectThread)
				moConnectThread = Nothing
			End If
			' Rethrows an exception that ConnectThread stored, so the failure surfaces in the
			' caller of EndConnect.
			CType(oResult, CNSAsyncResult).CheckForError()
			oLoginRes = CType(oResult, CLoginResult)
		Finally
			moSyncLock.ReleaseWriterLock()
		End Try
	End Sub

	Public Sub AbortConnect()
		moSyncLock.AcquireWriterLock()
		Try
			'Abort any currently running internal connect
			If moConnectThread IsNot Nothing Then
				moConnectThread.StopThread()
				moConnectThread = Nothing
			End If
			' Clears the flag even when no connect was running, so CheckConnection fails until a
			' new login succeeds.
			mbConnected = False
		Finally
			moSyncLock.ReleaseWriterLock()
		End Try
	End Sub

	Public Sub Disconnect()
		AbortConnect()
		Logout()
	End Sub

	Public Sub CheckConnection(nTimeout As Integer)
		' nTimeout is in seconds; for example 15 gives a 15-second wait for the reply.
		Dim nTmeOut As TimeSpan = TimeSpan.FromSeconds(nTimeout)

		If Not mbConnected Then
			Throw GetException(New CPriviNix(enuGardaRix.enuNotConnected, "Gateway server not connected."))
		End If
		' The flag can still be True after the socket has dropped, so the live connection state is
		' checked as well.
		If Not moConnection.Connected Then
			mbConnected = False
			Throw GetException(New CPriviNix(enuGardaRix.enuInternetError, "Connection to Gateway server lost."))
		End If
		Dim oInput As CBinaryData = Nothing
		Dim oOutput As New CBinaryData()
		oOutput.Type = enuObjectType.enuCheckDALRIZAConnection
		' Field 1 carries the current time; the reply must be a Notification, and anything else
		' counts as a failure.
		oOutput.SetDate(1, Now)

		Try
			moConnection.QueueOutput(oOutput)
			' The reply wait here uses the given timeout in seconds.
			moConnection.ReadInput(nTmeOut, oInput)
			If oInput.Type <> enuObjectType.enuNotification Then
				Throw New ApplicationException(String.Format("Unexpected notification ({0}).", oInput.Type))
			End If
			mdLastUpdate = Now
		Catch ex As Exception
			' Any failure in the exchange clears the flag, so the next check fails at once with
			' enuNotConnected.
			mbConnected = False
			Throw New CPriviNix("Failed to Communicate with the Gateway Server", ex)
		End Try
	End Sub

	Protected Sub ConnectThread(oState As Object)
		Dim oResult = DirectCast(oState, CLoginResult)
		Try
			ConnectInternal(mnEODMode, msUser, msPassword, mnTimeout, False, oResult)
		Catch ex As ThreadAbortException
			'Aborted
		Catch ex As Exception
			CallaRo.modOTError.LogException(ex, False)
			oResult.Exception = ex
		End Try

		' Completion is signalled before the callback runs, so an EndConnect inside the callback
		' finds IsCompleted already True.
		oResult.SignalCompletion()
		oResult.InvokeCallback()
	End Sub

	'Connects to the Gateway server (internally)
	Public Sub ConnectInternal(nEODMode As enuDataMode, sUser As String, sPassword As String, nTimeout As TimeSpan, bReportErrors As Boolean,
		ByRef oResult As CLoginResult)
		' asExceptList starts as Nothing and collects every host:port already tried across loop
		' passes; oException keeps the last failure to report once the list is exhausted.
		Dim asExceptList() As String, oException As Exception = Nothing, nRetry As Integer

		Do
			' Returns False only after every configured server has been tried once; the last
			' connection error is then rethrown with the host prefixed.
			If Not ReadServerInfoFromINI(nEODMode, asExceptList, msHost, nRetry) Then
				If (oException Is Nothing) Then
					Throw GetException(New CPriviNix(enuGardaRix.enuConfigError, "Gateway server not available in the configuration file."))
				Else
					Throw GetException(oException)
				End If
			End If
			Try
				Dim oIP As System.Net.IPAddress
				' A host that starts with a digit but fails to parse as an IP address falls back
				' to a DNS lookup; only the first resolved address is used.
				If Char.IsDigit(msHost(0)) Then
					'Parse in case of IP address
					Try
						oIP = System.Net.IPAddress.Parse(msHost)
					Catch ex As Exception
						oIP = Net.Dns.GetHostEntry(msHost).AddressList(0)
					End Try
				Else
					'Domain
					oIP = Net.Dns.GetHostEntry(msHost).AddressList(0)
				End If

				' nRetry holds the port parsed from the INI entry.
				Dim oEndPoint As New System.Net.IPEndPoint(oIP, nRetry)

				' Any previous connection is closed before a new one replaces it, so at most one
				' stays open.
				If moConnection IsNot Nothing Then
					moConnection.Disconnect()
				End If
				moConnection = New CConnection("", oEndPoint)
				moConnection.KeepAlive = True
				moConnection.ConnectTimeout = CInt(nTimeout.TotalSeconds)
				moConnection.Connect()
				Login(nEODMode, sUser, sPassword, nTimeout, oResult)
				Exit Do
			Catch ex As CPriviNix
				CallaRo.modOTError.LogException(ex, bReportErrors)
				' A configuration error stops the retries immediately; other failures move on to
				' the next server.
				If ex.ErrorCode = enuGardaRix.enuConfigError Then
					Throw
				End If
				oException = ex
				'Try with another server
			Catch ex As Exception
				CallaRo.modOTError.LogException(ex, bReportErrors)
				oException = ex
				'Try with another server
			End Try
		Loop
	End Sub

	Private Sub Login(nEODMode As enuDataMode, sUser As String, sPassword As String, nTimeout As TimeSpan, ByRef oResult As CLoginResult)
		Dim oOutput As New CBinaryData
		oOutput.Type = enuObjectType.enuLogin
		With oOutput
			' User and password are sent encrypted through EncryptTripleDES; the numbers are field
			' keys that the server reply must match.
			.SetByteArray(1, modCommGlobal.EncryptTripleDES(sUser))
			.SetByteArray(2, modCommGlobal.EncryptTripleDES(sPassword))
			.SetShort(7, 1)
			.SetString(3, modAppUtils.GetProductName())
			.SetString(4, modAppUtils.GetEXEVersion())
			.SetString(6, modAppUtils.GetAssemblyVersion())
			.SetByte(21, CByte(nEODMode))
			.SetString(5, OMNIDATA_PROTOCOL_VERSION.ToString())
			.SetString(22, Environment.OSVersion.ToString())
			.SetString(23, gsComputerId)
		End With

		moConnection.QueueOutput(oOutput)
		moConnection.FlushOutput()

		'Get the response back
		Dim oInput As CBinaryData = Nothing
		Try
			' moConnectThread is Nothing on the blocking path, so GetInput then skips its per-poll
			' sleep.
			GetInput(moConnection, nTimeout, moConnectThread, oInput)
			' Field 20 holds the result code; any value other than enuOK becomes a CPriviNix
			' carrying that code.
			Dim nResult = CType(oInput.GetByte(20), enuGardaRix)
			If nResult = enuGardaRix.enuOK Then
				mnCookie = oInput.GetInt(8)

				With oResult
					' In RTScans mode a reply without field 9 clears the distribution lists; every
					' other mode reads fields 9, 11 and 10 unconditionally.
					If nEODMode <> enuDataMode.enuRTScans OrElse oInput.ContainsStringArray(9) Then
						.asDistrServers = oInput.GetStringArray(9)
						.anDistrPorts = oInput.GetIntArray(11)
						.anDistrCookies = oInput.GetIntArray(10)
						masDistrServers = .asDistrServers
						manDistrPorts = .anDistrPorts
						manDistrCookies = .anDistrCookies
					Else
						.asDistrServers = Nothing
						.anDistrPorts = Nothing
						.anDistrCookies = Nothing
						masDistrServers = New String() {}
						manDistrPorts = New Integer() {}
						manDistrCookies = New Integer() {}
					End If

					'Server Addresses for the RTScan
					If oInput.ContainsStringArray(26) Then
						.asRTScanServers = oInput.GetStringArray(26)
						.anRTScanPorts = oInput.GetIntArray(28)
						.anRTScanCookies = oInput.GetIntArray(27)
					Else
						.asRTScanServers = Nothing
						.anRTScanPorts = Nothing
						.anRTScanCookies = Nothing
					End If

					.nMessageId = oInput.GetInt(16)
					.sAdminMsgTitle = oInput.GetString(15)
					.sAdminMsgText = oInput.GetString(17)
					.bDisplayAdminMsg = CBool(oInput.GetByte(18))
					.nMessageFrequency = CType(oInput.GetByte(19), enuMessageFrequency)

					Dim sEntitlements As String = oInput.GetString(24)
					' Field 24 is a comma-separated list; an empty string gives a one-element
					' array holding an empty string.
					.asEntitlements = Split(sEntitlements, ",")

					If oInput.ContainsInteger(29) Then
						.nCustomerNumber = oInput.GetInt(29)
					Else
						.nCustomerNumber = 0
					End If

					' These global flags are overwritten on every successful login from the
					' entitlement list just parsed.
					goGlobals.EntitledForOptions = .IsEntitledForOptions("US", enuSymbolType.enuSymOption)
					'The history access stays on as long as the client is also eligible to real time options.
					goGlobals.EntitledForOptionsHistory = .IsEntitledForOptionsHistory("US", enuSymbolType.enuSymOption)
					If goGlobals.OTXpress Then
						'OTExpress is never entitled for OmniData Delayed if Us stocks are not OmniData etitled.
						goGlobals.EntitledForOmniDataDelayed = False
					Else
						goGlobals.EntitledForOmniDataDelayed = .IsEntitledForOmniDataDelayed("US", enuSymbolType.enuEquity)
					End If
					goGlobals.TradeViewFeature = .IsEntitledForTradeView("US", enuSymbolType.enuEquity)
					goGlobals.EntitledForStrategyUpload = .IsEntitledForStrategyUpload("US", enuSymbolType.enuEquity)
					goGlobals.EntitledForOmniFundsPro = .IsEntitledForOmniFundsPro("US", enuSymbolType.enuEquity)

				End With

				Log("{0}: Successfully connected to the Gateway server ({1}). Entitled for Options={2}, OmniData Delayed={3}",
					nEODMode, moConnection.RemoteHost, goGlobals.EntitledForOptions, goGlobals.EntitledForOmniDataDelayed)

				mdLastUpdate = Now
				' The connected flag is set only after the reply has been fully processed, so a
				' failure while reading any field leaves it False.
				mbConnected = True
			Else
				Log("{0}: Logon into Gateway server ({1}) failed: {2}", nEODMode, moConnection.RemoteHost, CPriviNix.ErrorCodeToString(nResult))
				Throw GetException(New CPriviNix(nResult, CPriviNix.ErrorCodeToString(nResult)))
			End If
		Catch ex As Exception
			Log("{0}: Logon into Gateway server ({1}) failed: {2}", nEODMode, moConnection.RemoteHost, ex.ToString())
			' Any failure, including a rejected login, sends a logout and drops the connection
			' before the exception is rethrown.
			Logout()
			Throw ex
		End Try
	End Sub

	Private Sub Logout()
		Dim oOutput As New CBinaryData()
		If moConnection IsNot Nothing Then
			Try
				With oOutput
					.Reset()
					.Type = enuObjectType.enuLogout
					.SetInt(1, mnCookie)
				End With
				moConnection.QueueOutput(oOutput)
				moConnection.FlushOutput()
				' Pauses 250 ms after flushing the logout message before disconnecting.
				Thread.Sleep(250)
				If moConnection IsNot Nothing Then
					moConnection.Disconnect()
				End If
			Finally
				' Runs even when sending fails, so after Logout the connection is always Nothing
				' and the flag always False.
				moConnection = Nothing
				mbConnected = False
			End Try
		End If
	End Sub

	'Gets the name and port of a Gateway Server from the configuration file
	Private Function ReadServerInfoFromINI(nEODMode As enuDataMode, ByRef asExceptList() As String, ByRef sHost As String,
	 ByRef nPort As Integer) As Boolean
		Dim sHostPort As String = Nothing
		Dim asList() As String
		' Each mode reads its own key prefix; a non-zero Internal/Testing value in gsOmniDataINI
		' switches the source from OTWeb.INI under the user path to that file.
		If nEODMode = enuDataMode.enuEODSymbol Then
			If (LoadIntFromIni(gsOmniDataINI, "Internal", "Testing", 0) <> 0) Then
				asList = GetStringList(gsOmniDataINI, "OmniData", "EODSymbol")
			Else
				asList = GetStringList(modAppUtils.UserAppPath & "\Database\OTWeb.INI", "OmniData", "EODSymbol")
			End If
		ElseIf nEODMode = enuDataMode.enuEODBatch Then
			If (LoadIntFromIni(gsOmniDataINI, "Internal", "Testing", 0) <> 0) Then
				asList = GetStringList(gsOmniDataINI, "OmniData", "EODBatch")
			Else
				asList = GetStringList(modAppUtils.UserAppPath & "\Database\OTWeb.INI", "OmniData", "EODBatch")
			End If
		Else
			If (LoadIntFromIni(gsOmniDataINI, "Internal", "Testing", 0) <> 0) Then
				asList = GetStringList(gsOmniDataINI, "OmniData", "Gateway")
			Else
				asList = GetStringList(modAppUtils.UserAppPath & "\Database\OTWeb.INI", "OmniData", "Gateway")
			End If
		End If
		If asList.Length = 0 Then
			Throw New CPriviNix(enuGardaRix.enuConfigError, "Configuration error: No server's list found or corrupted configuration file.")
		End If

		' The first call creates the exclusion list; on later calls, once it is as long as the
		' server list, every server has been tried.
		If asExceptList Is Nothing Then
			asExceptList = New String() {}
		Else
			If asList.Length <= asExceptList.Length Then
				Return False
			End If
		End If

		Dim nIndex As Integer
		Do
			' Draws random indexes until one is not excluded. Example: list {A, B} with A already
			' tried redraws until it gets B; a third call returns False because 2 <= 2.
			nIndex = CInt(Int(asList.Length * Rnd()))
		Loop While Array.IndexOf(asExceptList, asList(nIndex)) >= 0
		sHostPort = asList(nIndex)

		' Grows the exclusion list by one slot and records the chosen entry, so it is skipped on
		' later passes.
		ReDim Preserve asExceptList(asExceptList.Length)
		asExceptList(asExceptList.Length - 1) = sHostPort

		' Splits at the first colon. Example: "srv:4000" gives host "srv" and port 4000; an entry
		' without a colon makes Substring throw.
		sHost = sHostPort.Substring(0, sHostPort.IndexOf(":"))
		nPort = Integer.Parse(sHostPort.Substring(sHostPort.IndexOf(":") + 1))

		Return True
	End Function

	Private Function GetStringList(sFile As String, sSection As String, sItemMask As String) As String()
		Dim asList() As String = New String() {}

		Dim nIndex As Integer = 0
		Dim sData As String
		Do
			' Reads keys Mask1, Mask2, and so on, stopping at the first missing or empty value;
			' Gateway1 and Gateway2 set with Gateway3 absent yield two entries, and a gap hides
			' all later keys.
			sData = LoadStringFromIni(sFile, sSection, sItemMask & (nIndex + 1).ToString(), "")
			If sData.Length > 0 Then
				ReDim Preserve asList(nIndex)
				asList(nIndex) = sData
				nIndex = nIndex + 1
			End If
		Loop While (sData.Length > 0)

		Return asList
	End Function

	Private Sub GetInput(oConn As CConnection, nTimeout As TimeSpan, oThread As CThread, ByRef oInput As CBinaryData)
		' The timeout is measured from the start of the call, not from each poll, so skipped
		' notifications count against it too.
		Dim dtTmeOut As Date = Now
		oInput = Nothing

		Do
			Do While Not oConn.HasPendingCommData
				oConn.AcceptInput(1000)
				If Not oConn.Connected Then
					Throw GetException(New CPriviNix(enuGardaRix.enuServerDisconnect, "Disconnected from Gateway server."))
				End If
				If nTimeout < (Now - dtTmeOut) Then
					Throw GetException(New CPriviNix(enuGardaRix.enuTimeout, String.Format("Timeout ({0}):  No data received from the Gateway server.", nTimeout)))
				End If

				' Pumps pending window messages while waiting, which lets a UI thread that calls
				' Connect stay responsive.
				System.Windows.Forms.Application.DoEvents()
				If oThread IsNot Nothing Then
					oThread.Sleep(1)
				End If
			Loop

			oConn.GetInput(oInput, True)
		Loop While oInput.Type = enuObjectType.enuNotification
	End Sub

	''' <summary>
	''' Prefixes the host unless the message already names it. It keeps the CPriviNix class and
	''' error code so ErrorCode checks still work, and it keeps the original as the inner exception.
	''' </summary>
	Private Function GetException(e As Exception) As Exception
		Dim ex As Exception
		Dim sErrMsg As String
		If e.Message.Contains(msHost) Then
			sErrMsg = e.Message
		Else
			sErrMsg = msHost & ": " & e.Message
		End If
		If TypeOf e Is CPriviNix Then
			Dim ue = DirectCast(e, CPriviNix)
			ex = New CPriviNix(ue.ExceptionClass, ue.Category, ue.Source, ue.ErrorCode, sErrMsg, e)
		Else
			ex = New Exception(sErrMsg, e)
		End If

		Return ex
	End Function

	Public Class CLoginResult : Inherits CNSAsyncResult

		Public asDistrServers() As String
		Public anDistrPorts() As Integer
		Public anDistrCookies() As Integer

		Public asRTScanServers() As String
		Public anRTScanPorts() As Integer
		Public anRTScanCookies() As Integer
		Public nMessageId As Integer
		Public sAdminMsgTitle As String
		Public sAdminMsgText As String
		Public nMessageFrequency As enuMessageFrequency
		Public asEntitlements() As String
		Public bDisplayAdminMsg As Boolean
		Public nCustomerNumber As Integer

		Public Sub New(oState As Object, oCallback As AsyncCallback)
			MyBase.New(oState, oCallback)
		End Sub

		''' <summary>
		''' Returns False when the OmniFeedAdminMsg INI switch is 0 (default 1) or when there is no
		''' displayable text; otherwise the frequency decides.
		''' </summary>
		Public Function MustDisplayMsg() As Boolean
			Dim dtLastDisplay As Date, nDays As Integer

			If LoadIntFromIni(gsDalrizaINI, "Internal", "OmniFeedAdminMsg", 1) = 0 Then
				Return False
			End If

			If Not bDisplayAdminMsg OrElse sAdminMsgText.Length = 0 Then
				Return False
			End If

			Select Case nMessageFrequency
				Case enuMessageFrequency.enuAlways
					Return gnAdminMessageId <> nMessageId
				Case enuMessageFrequency.enuOnce
					' Compares with the id that SetMessageDisplayed saved, so a given message is
					' shown only until it is marked displayed.
					nDays = CInt(LoadIntFromIni(gsDalrizaINI, "OmniData", "LastAdminMsgId", 0))
					Return (nDays <> nMessageId)
				Case enuMessageFrequency.enuDaily
					' The default date of 1970-01-01 makes the message due when nothing has been
					' saved yet. Example: a date saved three days ago returns True here but False
					' for Weekly.
					dtLastDisplay = DateStringToUS(LoadStringFromIni(gsDalrizaINI, "OmniData", "LastAdminMsgDate", DateFormatToUS(New Date(1970, 1, 1))))
					Return (DateDiff(DateInterval.Day, dtLastDisplay, Now.Date) >= 1)
				Case enuMessageFrequency.enuWeekly
					dtLastDisplay = DateStringToUS(LoadStringFromIni(gsDalrizaINI, "OmniData", "LastAdminMsgDate", DateFormatToUS(New Date(1970, 1, 1))))
					Return (DateDiff(DateInterval.Day, dtLastDisplay, Now.Date) >= 7)
				Case Else
					Return gnAdminMessageId <> nMessageId
			End Select
		End Function

		Public Sub SetMessageDisplayed()
			SaveStringToIni(gsDalrizaINI, "OmniData", "LastAdminMsgId", nMessageId.ToString())
			SaveStringToIni(gsDalrizaINI, "OmniData", "LastAdminMsgDate", DateFormatToUS(Now.Date))
		End Sub

		Public Function IsEntitledForOmniScans(sCountry As String, nSymbolType As enuSymbolType) As Boolean
			Return IsEntitledForSubscription(asEntitlements, "OmniScan", Nothing, sCountry, nSymbolType, False)
		End Function

		Public Function IsEntitledForTradeView(sCountry As String, nSymbolType As enuSymbolType) As Boolean
			Return IsEntitledForSubscription(asEntitlements, "TradeView", Nothing, sCountry, nSymbolType, False)
		End Function
		Public Function IsEntitledForDalrizaClub(sCountry As String, nSymbolType As enuSymbolType) As Boolean
			Return IsEntitledForSubscription(asEntitlements, "DalrizaClub", Nothing, sCountry, nSymbolType, False)
		End Function
		Public Function IsEntitledForStrategyUpload(sCountry As String, nSymbolType As enuSymbolType) As Boolean
			Return IsEntitledForSubscription(asEntitlements, "StrategyUpload", Nothing, sCountry, nSymbolType, False)
		End Function
		Public Function IsEntitledForOmniFundsPro(sCountry As String, nSymbolType As enuSymbolType) As Boolean
			Return IsEntitledForSubscription(asEntitlements, "OmniFundsPro", Nothing, sCountry, nSymbolType, False)
		End Function

		Public Function IsEntitledForOptions(sCountry As String, nSymbolType As enuSymbolType) As Boolean
			' True if any one of three checks passes: OptionsRT with the final flag False,
			' OptionsRT with it True, or OptionsEOD.
			Return IsEntitledForSubscription(asEntitlements, "OptionsRT", Nothing, sCountry, nSymbolType, False) OrElse IsEntitledForSubscription(asEntitlements, "OptionsRT", Nothing, sCountry, nSymbolType, True) OrElse IsEntitledForSubscription(asEntitlements, "OptionsEOD", Nothing, sCountry, nSymbolType, False)
		End Function

		Public Function IsEntitledForOptionsHistory(sCountry As String, nSymbolType As enuSymbolType) As Boolean
			Return IsEntitledForSubscription(asEntitlements, "OptionsHistory", Nothing, sCountry, nSymbolType, False)
		End Function

		Public Function IsEntitledForOmniDataDelayed(sCountry As String, nSymbolType As enuSymbolType) As Boolean
			'We always prevent user that are entitled for US stocks OmniData Real-Time from getting OmniData Delayed
			If IsEntitledForSubscription(asEntitlements, "US_Stocks", Nothing, sCountry, nSymbolType, True) Then
				Return False
			End If

			Return IsEntitledForSubscription(asEntitlements, "OmniData", Nothing, sCountry, nSymbolType, False)
		End Function

		Public Function IsEntitledForSymbolType(sCountry As String, nSymbolType As enuSymbolType, bRealTime As Boolean) As Boolean
			Dim asEntitlements() As TypeEntitlementItem, nCount As Integer, nIndex As Integer
			bRealTime = False

			' The regional equity types are folded into enuEquity before matching.
			If nSymbolType = enuSymbolType.enuEquity_US OrElse nSymbolType = enuSymbolType.enuEquity_Eu OrElse nSymbolType = enuSymbolType.enuEquity_Int Then
				nSymbolType = enuSymbolType.enuEquity
			End If

			Dim oSymbolEntitlement As New TypeEntitlementItem(sCountry, nSymbolType, bRealTime)
			' The local asEntitlements shadows the field, so Me. is needed to reach the raw
			' strings; each string is parsed in turn and the first match returns True.
			For nIndex = 0 To Me.asEntitlements.Length - 1
				ParseEntitlements(Me.asEntitlements(nIndex), Nothing, Nothing, False, False, Nothing, asEntitlements, nCount)
				If EntitlementExists(asEntitlements, nCount, oSymbolEntitlement) Then
					Return True
				End If
			Next

			Return False
		End Function
	End Class
End Class
