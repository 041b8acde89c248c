Option Strict Off
Option Explicit On

Imports CallaRo

''' <summary>
''' Connects to a gateway server, then to the distribution server that the gateway names, and serves
''' end-of-day history, quotes, optionable history and option chains through three download
''' interfaces. The ComClass attribute exposes the class to COM with the given class, interface and
''' event identifiers. Each public download method follows the same path: it checks initialization,
''' probes the link, reconnects when needed, resets the status, and then calls an internal request
''' in a retry loop. The status message and process result fields are shared by every operation, so
''' they describe only the most recent call.
''' </summary>
<ComClass("31A0B63B-8125-4D7F-A306-0A562CE103F5", "5EB8E7D4-5B47-482F-90EF-31CF6BA04F31", "85963385-AF1B-42BC-8285-5AEBA90E0B53")> _
Public Class CEODNSData
	Implements IOTDownload, IOTProcessV2, IOmniDataDownload
	
	''' <summary>
	''' Gateway session: it checks the user's login and returns the distribution server list,
	''' cookies and any admin message held in moLoginResult.
	''' </summary>
	Private moGateConn As CGatewayConn
	''' <summary>
	''' Distribution session that carries every data request. It is only usable after
	''' ConnectInternal has completed both login phases.
	''' </summary>
	Private moDistrConn As CDistributionConn
	
	'User and password
	Private msUser As String
	Private msPassword As String
	
	'Distribution servers
	Private masDistrServers() As String = New String() {}
	''' <summary>
	''' These arrays start empty, so NumDistributionServers reads 0 for them and
	''' GetDistributionServer has no valid index.
	''' </summary>
	Private manDistrPorts() As Integer = New Integer() {}
	Private manDistrCookies() As Integer = New Integer() {}
	
	'Login Results structure
	Private moLoginResult As CGatewayConn.CLoginResult
	'Process variables
	Private mnTimeout As System.TimeSpan
	''' <summary>
	''' Both retry counts are clamped to at least 1 by InitializeInternal, so every retry loop makes
	''' at least one attempt.
	''' </summary>
	Private mnNumRetries As Integer
	Private mnNumLoginRetries As Integer
	''' <summary>
	''' Exposed through StatusMessage. It holds exception text, login progress, or "RELOAD:"
	''' followed by the symbol after a history download that asks for a reload.
	''' </summary>
	Private msStatusMessage As String
	''' <summary>
	''' Boxed Boolean exposed as ProcessResult. It is reset to False when an operation starts and
	''' set to True only when that operation succeeds.
	''' </summary>
	Private moProcessResult As Object
	'Valid if the class has been initialized
	Private mbInitialized As Boolean
	'Valid if connected
	Private mbConnected As Boolean
	'Valid if connection in progress
	Private mbProcessPending As Boolean
	'Valid if canceled
	Private mbCanceled As Boolean
	'Valid if run-time errors must be generated
	Private mbGenerateRunTimeErrors As Boolean
	
	''' <summary>
	''' Builds fresh gateway and distribution connection objects. No data call works until
	''' Initialize has set mbInitialized, because every download method throws enuNotInitialized
	''' first.
	''' </summary>
	Public Sub New()
		mbConnected = False
		mbGenerateRunTimeErrors = False
		msStatusMessage = ""
		moGateConn = New CGatewayConn
		moDistrConn = New CDistributionConn
	End Sub
	
	Public ReadOnly Property Busy() As Boolean Implements CallaRo.IOmniDataDownload.Busy
		Get
			' True from ResetProcessStatus until the Finally block of the running operation clears
			' it.
			Busy = mbProcessPending
		End Get
	End Property
	
	Public ReadOnly Property Connected() As Boolean Implements CallaRo.IOTDownload.Connected, CallaRo.IOmniDataDownload.Connected
		Get
			Connected = mbConnected
		End Get
	End Property
	
	Public ReadOnly Property VendorName() As String Implements CallaRo.IOTDownload.VendorName, CallaRo.IOmniDataDownload.VendorName
		Get
			VendorName = "OmniData"
		End Get
	End Property
	
	Friend ReadOnly Property NumDistributionServers() As Integer
		Get
			NumDistributionServers = masDistrServers.Length
		End Get
	End Property
	
	''' <summary>
	''' nIndex must lie from 0 to NumDistributionServers - 1. Outside that range the array reads
	''' throw IndexOutOfRangeException. The three arrays are read at the same index, so they must
	''' stay the same length.
	''' </summary>
	Friend Sub GetDistributionServer(ByVal nIndex As Integer, ByRef sServerAddress As String, ByRef nPort As Integer, ByRef nCookie As Integer)
		sServerAddress = masDistrServers(nIndex)
		nPort = manDistrPorts(nIndex)
		nCookie = manDistrCookies(nIndex)
	End Sub
	
	Public ReadOnly Property QuotesSeperate() As Boolean Implements CallaRo.IOTDownload.QuotesSeperate, CallaRo.IOmniDataDownload.QuotesSeperate
		Get
			Return True
		End Get
	End Property
	
	Public Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeout As Short, ByVal nRetries As Short, ByVal nLoginRetries As Short) Implements CallaRo.IOTDownload.Initialize, CallaRo.IOmniDataDownload.Initialize
		' The public entry point always passes True for the entitlement flag.
		Call InitializeInternal(sUser, sPassword, nTimeout, nRetries, nLoginRetries, True)
	End Sub
	
	Friend Sub InitializeInternal(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeout As Short, ByVal nRetries As Short, ByVal nLoginRetries As Short, ByVal bCheckEntitlements As Boolean)
		'Store User/Password
		msUser = sUser
		msPassword = sPassword
		'Store timeout, num retries, etc..
		mnTimeout = TimeSpan.FromSeconds(nTimeout)
		mnNumRetries = nRetries
		' A zero or negative count becomes 1. For example, nRetries = 0 yields one attempt, and
		' nRetries = 3 yields three attempts.
		If mnNumRetries <= 0 Then
			mnNumRetries = 1
		End If
		mnNumLoginRetries = nLoginRetries
		If mnNumLoginRetries <= 0 Then
			mnNumLoginRetries = 1
		End If
		'Reset process
		moProcessResult = False
		mbCanceled = False
		msStatusMessage = ""
		'Initialized
		mbInitialized = True
	End Sub
	
	Public Function Connect() As Boolean Implements CallaRo.IOTDownload.Connect, CallaRo.IOmniDataDownload.Connect
		Connect = ConnectEx(False)
	End Function
	
	Public Sub Disconnect() Implements CallaRo.IOTDownload.Disconnect, CallaRo.IOmniDataDownload.Disconnect
		' Nothing happens when not connected. When an error occurs, the flag is still cleared, so
		' the next download call reconnects through ConnectEx instead of reusing a broken session.
		If mbConnected Then
			Try
				'Disconnect from the distribution server
				moDistrConn.Disconnect(True)
				'Disconnect from gateway server
				moGateConn.Disconnect()
				mbConnected = False
				mbCanceled = False
				msStatusMessage = ""
			Catch e As Exception
				SetStatusMsg(e.Message)
				mbConnected = False
				' Passes False for the display argument, so a disconnect failure is reported with
				' less prominence than a download failure.
				CheckException(e, False, mbGenerateRunTimeErrors, TL("OmniData Disconnect Error"))
			End Try
		End If
	End Sub
	
	Public Function GetHistory(ByVal sSymbol As String, ByVal sExchange As String, ByVal nType As CallaRo.enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single) As Boolean Implements CallaRo.IOTDownload.GetHistory
		' Wrapper that fixes the country to "US" and forwards everything else to the retrying
		' history download.
		Return GetHistoryEx(sSymbol, "US", sExchange, nType, dStartDate, dEndDate, nNumRecs, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt)
	End Function
	
	Public Function GetHistoryEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As CallaRo.enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single) As Boolean Implements CallaRo.IOmniDataDownload.DownloaHistory
		' The timeout is copied once, so each retry in the loop below gets the full mnTimeout for
		' its own wait.
		Dim nTimeout As TimeSpan = mnTimeout
		If Not mbInitialized Then Throw New CPriviNix(enuGardaRix.enuNotInitialized)
		mbProcessPending = True
		Try
			'Check for the connection
			CheckConnection(10)
			'Check for a valid connection
			If Not mbConnected Then
				If Not ConnectEx(True) Then
					Return False
				End If
			End If
			
			'Reset the status message
			ResetProcessStatus()
			
			Dim i As Integer
			Dim sVendorSymbol As String = VendorSymbol(sSymbol, sExchange, nType)
			' Each failed GetHistoryInternal call returns False unless CheckAbortException
			' rethrows. When all attempts fail without an exception, control falls out of the loop
			' and the function returns False by default. For example, with mnNumRetries = 3,
			' failures on attempts one and two followed by a success on attempt three return True.
			For i = 0 To mnNumRetries - 1
				If GetHistoryInternal(sVendorSymbol, "US", sExchange, nType, dStartDate, dEndDate, nNumRecs, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, nTimeout) Then
					moProcessResult = True
					Return True
				End If
			Next
			
		Catch e As Exception
			modOTError.LogException(e, True)
			SetStatusMsg(e.Message)
			moProcessResult = False
			' After an exception the session is torn down, so the next call starts with a fresh
			' login.
			Disconnect()
			CheckException(e, True, mbGenerateRunTimeErrors, TL("OmniData History Error"))
		Finally
			mbProcessPending = False
		End Try
	End Function
	
	Public Function GetQuotesV1(ByVal nNumSymbols As Short, ByRef asSymbols() As String, ByRef asExchange() As String, ByRef anSymbolType() As CallaRo.enuSymbolType, ByVal dQuoteDate As Date, ByRef abSuccess() As Boolean, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single) As Boolean Implements CallaRo.IOTDownload.GetQuote
		Dim sCountry() As String
		' When nNumSymbols is 0, ReDim to -1 produces empty arrays, which GetQuotesEx then loops
		' over zero times.
		ReDim sCountry(nNumSymbols - 1)
		Dim adQuoteDate() As Date
		ReDim adQuoteDate(nNumSymbols - 1)
		Dim i As Integer
		For i = 0 To nNumSymbols - 1
			sCountry(i) = "US"
			adQuoteDate(i) = dQuoteDate
		Next
		
		' Bid and ask are passed as Nothing, so those values are not returned to callers of this
		' older interface.
		Return GetQuotesEx(nNumSymbols, asSymbols, sCountry, asExchange, anSymbolType, adQuoteDate, abSuccess, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, Nothing, Nothing)
	End Function
	
	Public Function GetQuotesEx(ByVal nNumSymbols As Short, ByRef asSymbols() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As CallaRo.enuSymbolType, ByVal adQuoteDate() As Date, ByRef abSuccess() As Boolean, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef afBid() As Single, ByRef afAsk() As Single) As Boolean Implements CallaRo.IOmniDataDownload.DownloadQuotes
		' Quote batches use a fixed three-minute wait instead of the configured mnTimeout.
		Dim nTimeout As TimeSpan = TimeSpan.FromMinutes(3)
		If Not mbInitialized Then Throw New CPriviNix(enuGardaRix.enuNotInitialized)
		'Check for the connection
		CheckConnection(10)
		'Check for a valid connection
		If Not mbConnected Then
			If Not ConnectEx(True) Then
				Return False
			End If
		End If
		Try
			'Reset the status message
			ResetProcessStatus()
			
			'Get the vendor symbols
			Dim i As Integer
			' asVendorSymbols is sized from asSymbols.Length, but only the first nNumSymbols
			' entries are filled. nNumSymbols must therefore not exceed the length of the symbol,
			' exchange and type arrays.
			Dim asVendorSymbols(asSymbols.Length - 1) As String
			' asCountry is reallocated and overwritten with "US" for each requested symbol, so any
			' countries passed in by the caller are replaced. The caller receives this new array
			' back through ByRef.
			ReDim asCountry(asSymbols.Length - 1)
			For i = 0 To nNumSymbols - 1
				'Hard code the country to US
				asCountry(i) = "US"
				asVendorSymbols(i) = VendorSymbol(CStr(asSymbols.GetValue(i)), CStr(asExchange.GetValue(i)), CType(anSymbolType.GetValue(i), CallaRo.enuSymbolType))
			Next
			
			' The vendor-mapped symbols go to the server, while the caller's original arrays are
			' left unchanged. Attempts that fail without an exception fall through to a False
			' return after the loop.
			For i = 0 To mnNumRetries - 1
				If GetQuotes(nNumSymbols, asVendorSymbols, asCountry, asExchange, anSymbolType, adQuoteDate, abSuccess, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, afBid, afAsk, nTimeout) Then
					moProcessResult = True
					Return True
				End If
			Next 
			
		Catch e As Exception
			modOTError.LogException(e, True)
			SetStatusMsg(e.Message)
			moProcessResult = False
			Disconnect()
			CheckException(e, True, mbGenerateRunTimeErrors, TL("OmniData Quote Error"))
		Finally
			mbProcessPending = False
		End Try
	End Function
	
	Public Function GetQuote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dQuoteDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, ByRef fOpenInt As Single, ByRef fBid As Single, ByRef fAsk As Single) As Boolean Implements CallaRo.IOmniDataDownload.DownloadQuote
		If Not mbInitialized Then Throw New CPriviNix(enuGardaRix.enuNotInitialized)
		'Check for the connection
		CheckConnection(10)
		'Check for a valid connection
		If Not mbConnected Then
			If Not ConnectEx(True) Then
				Return False
			End If
		End If
		Try
			'Reset the status message
			ResetProcessStatus()
			
			Dim i As Integer
			Dim sVendorSymbol As String = VendorSymbol(sSymbol, sExchange, nSymbolType)
			For i = 0 To mnNumRetries - 1
				' The single-quote path is synchronous and takes no timeout. An attempt that
				' completes with bSuccess False counts as a failed attempt and moves on to the
				' next retry.
				If GetSingleQuoteDirect(sVendorSymbol, sCountry, sExchange, nSymbolType, dQuoteDate, fOpen, fHigh, fLow, fClose, fVolume, fOpenInt, fBid, fAsk) Then
					moProcessResult = True
					Return True
				End If
			Next 
			
		Catch e As Exception
			modOTError.LogException(e, True)
			SetStatusMsg(e.Message)
			moProcessResult = False
			Disconnect()
			CheckException(e, True, mbGenerateRunTimeErrors, TL("OmniData Quote Error"))
		Finally
			mbProcessPending = False
		End Try
	End Function
	
	Public Function VendorSymbol(ByVal sSymbol As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType) As String Implements CallaRo.IOTDownload.VendorSymbol, CallaRo.IOmniDataDownload.VendorSymbol
		'Update the symbol by adding the vendor suffix
		Return modGeneral.VendorSymbol(sSymbol, "US", sExchange, nSymbolType)
	End Function
	
	''' <summary>
	''' Synchronous overload that takes an explicit trial count instead of mnNumRetries. The symbol
	''' is sent as given, without vendor mapping. It also returns bReload so the caller can tell
	''' that the server asked for the symbol to be reloaded.
	''' </summary>
	Public Function GetHistoryEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As CallaRo.enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nNumTrials As Integer, ByRef nNumRecs As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef bReload As Boolean) As Boolean
		If Not mbInitialized Then Throw New CPriviNix(enuGardaRix.enuNotInitialized, "OmniData Download Component Not Initialized")
		'Check for the connection
		CheckConnection(10)
		'Execute the history request for a specified number of times
		Dim i As Integer
		' The loop runs from 0 to nNumTrials inclusive, so nNumTrials = 2 makes three attempts.
		' Each attempt reconnects first when the previous one disconnected.
		For i = 0 To nNumTrials
			'Check for a valid connection
			If Not mbConnected Then
				If Not ConnectEx(True) Then
					Return False
				End If
			End If
			Try
				'Reset the status message
				ResetProcessStatus()
				
				Dim oResult As CDistributionConn.CHistoryResult
				
				' When the server returns False, the method sets nNumRecs to 0 and returns at
				' once, with no further trial. Only exceptions lead to another trial.
				If Not moDistrConn.GetHistory(sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate, oResult) Then
					nNumRecs = 0
					Return False
				End If
				
				With oResult
					nNumRecs = .nNumRecs
					adDate = .adDate
					afOpen = .afOpen
					afHigh = .afHigh
					afLow = .afLow
					afClose = .afClose
					afVolume = .afVolume
					bReload = .bReload
					'Set the status message: if a reload has been received, report the symbol to reload.
					If .bReload Then
						SetStatusMsg("RELOAD:" & sSymbol)
					Else
						SetStatusMsg("")
					End If
				End With
				
				'Set the number of OI record
				ReDim afOpenInt(nNumRecs - 1)
				
				Return True
				
			Catch e As Exception
				modOTError.LogException(e, False)
				' The session is dropped after every failed trial, so the next trial goes through
				' ConnectEx. Only the last trial records the message and reports the error.
				Disconnect()
				If (i = nNumTrials) Then
					SetStatusMsg(e.Message)
					CheckException(e, True, mbGenerateRunTimeErrors, TL("OmniData History Error"))
					Return False
				End If
			Finally
				' This runs on every pass, including passes that end with Return, so the pending
				' flag set by ResetProcessStatus is cleared after each trial.
				mbProcessPending = False
			End Try
		Next
	End Function
	
	Public Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As CallaRo.enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, ByRef atHistory() As CallaRo.TypeOptionableHistoryRecord) As Boolean Implements CallaRo.IOmniDataDownload.DownloadOptionableHistory
		Dim nTimeout As TimeSpan = mnTimeout
		If Not mbInitialized Then Throw New CPriviNix(enuGardaRix.enuNotInitialized)
		mbProcessPending = True
		Try
			'Check for the connection
			CheckConnection(10)
			'Check for a valid connection
			If Not mbConnected Then
				If Not ConnectEx(True) Then
					Return False
				End If
			End If
			
			'Reset the status message
			ResetProcessStatus()
			
			Dim i As Integer
			Dim sVendorSymbol As String = VendorSymbol(sSymbol, sExchange, nType)
			For i = 0 To mnNumRetries - 1
				' Unlike the plain history path, sCountry is forwarded unchanged here. Each
				' attempt waits up to the configured timeout.
				If DownloadOptionableHistoryInternal(sVendorSymbol, sCountry, sExchange, nType, dStartDate, dEndDate, nNumRecs, atHistory, nTimeout) Then
					moProcessResult = True
					Return True
				End If
			Next 
			
		Catch e As Exception
			modOTError.LogException(e, True)
			SetStatusMsg(e.Message)
			moProcessResult = False
			Disconnect()
			CheckException(e, True, mbGenerateRunTimeErrors, TL("OmniData Optionable History Error"))
		Finally
			mbProcessPending = False
		End Try
	End Function
	
	
#Region "Old process functions"
	Public ReadOnly Property ProcessResult() As Object Implements CallaRo.IOTProcessV2.ProcessResult
		Get
			ProcessResult = moProcessResult
		End Get
	End Property
	
	Public ReadOnly Property StatusMessage() As String Implements CallaRo.IOTProcessV2.StatusMessage
		Get
			StatusMessage = msStatusMessage
		End Get
	End Property
	
	Public ReadOnly Property PercentDone() As Short Implements CallaRo.IOTProcessV2.PercentDone
		Get
			'Since OmniData is asynchronous, we will simulate the download by returning 100%
			PercentDone = 100
		End Get
	End Property
	Public Sub Cancel() Implements CallaRo.IOTProcessV2.Cancel
		' WaitResult checks this flag while polling and throws enuUserAbort. ResetProcessStatus
		' clears the flag when each operation starts, so a Cancel issued before an operation
		' begins has no effect on it.
		mbCanceled = True
	End Sub
	Public Function ProcessIsPending() As Boolean Implements CallaRo.IOTProcessV2.ProcessIsPending
		ProcessIsPending = mbProcessPending
	End Function
#End Region
	
#Region "GetSet functions"
	Friend ReadOnly Property User() As String
		Get
			User = msUser
		End Get
	End Property
	
	Friend ReadOnly Property Password() As String
		Get
			Password = msPassword
		End Get
	End Property
	
	Friend ReadOnly Property Timeout() As Short
		Get
			' Converts the stored span back to whole seconds, which round-trips the Short value
			' given to Initialize.
			Timeout = CShort(mnTimeout.TotalSeconds)
		End Get
	End Property
	
	Friend ReadOnly Property Retries() As Integer
		Get
			Retries = mnNumRetries
		End Get
	End Property
	
	Friend ReadOnly Property LoginRetries() As Integer
		Get
			LoginRetries = mnNumLoginRetries
		End Get
	End Property
	
	Public ReadOnly Property GatewayAddress() As String
		Get
			Return moGateConn.Host
		End Get
	End Property
	
	Public ReadOnly Property DistributionAddress() As String
		Get
			Return moDistrConn.Host
		End Get
	End Property
	
	Friend ReadOnly Property LoginResult() As CGatewayConn.CLoginResult
		Get
			LoginResult = moLoginResult
		End Get
	End Property
	Public Property GenerateRunTimeErrors() As Boolean
		Get
			Return mbGenerateRunTimeErrors
		End Get
		Set(ByVal Value As Boolean)
			mbGenerateRunTimeErrors = Value
		End Set
	End Property
#End Region
	
#Region "Connect-Disconnect"
	''' <summary>
	''' bDisplayError controls whether connect failures are shown to the user. Calls from download
	''' methods pass True.
	''' </summary>
	Public Function ConnectEx(ByVal bDisplayError As Boolean) As Boolean
		Dim nTimeout As TimeSpan = mnTimeout
		If Not mbInitialized Then Throw New CPriviNix(enuGardaRix.enuNotInitialized)
		'Disconnect if necessary
		Disconnect()
		
		'Check that OmniData User Id is set to a not null value.
		If msUser.Trim().Length = 0 Then
			Dim sMsg As String = TL("User Id not set. Please set the User Id properly and try again.")
			If mbGenerateRunTimeErrors Then
				Throw New PelviLix.CException(sMsg)
			Else
				MsgBox(sMsg, MsgBoxStyle.ApplicationModal Or MsgBoxStyle.OKOnly Or _
						MsgBoxStyle.Exclamation, "OmniData Settings Error")
			End If
			Return False
		End If
		Call InitializeGlobals(False, False, False)
		'Reset the status message
		ResetProcessStatus()
		
		Try
			'Execute the connection code for a specified number of times
			Dim i As Integer
			' Each login attempt gets the full timeout, because nTimeout is passed by value to
			' ConnectInternal. When every attempt returns False without an exception, the function
			' ends and returns False by default.
			For i = 0 To mnNumLoginRetries - 1
				Dim bDisplayMsg As Boolean
				Dim nMessageFrequency As modCommGlobal.enuMessageFrequency
				If ConnectInternal(nTimeout, bDisplayError, bDisplayMsg, nMessageFrequency) Then
					' The admin message is shown only after a fully successful login. The title
					' and text come from the globals that ConnectInternal filled.
					If bDisplayMsg Then
						Dim oFrmMessage As New frmAdminMessage
						oFrmMessage.DisplayMessage(gsAdminMessageTitle, gsAdminMessageText)
						oFrmMessage.Dispose()
					End If
					mbConnected = True
					moProcessResult = True
					Return True
				End If
			Next 
		Catch e As Exception
			modOTError.LogException(e, True)
			SetStatusMsg(e.Message)
			mbConnected = False
			moProcessResult = False
			CheckException(e, bDisplayError, mbGenerateRunTimeErrors, TL("OmniData Connect Error"))
		Finally
			' This also runs when ConnectEx is called from inside a download method, so the
			' pending flag is cleared before that download has finished.
			mbProcessPending = False
		End Try
		
	End Function
	
	''' <summary>
	''' Logs in over two phases: first the gateway, then the distribution server. Each phase waits
	''' up to nTimeout, and any failure aborts the pending call and returns False. bDisplayMsg and
	''' nFrequency report whether the gateway asked for an admin message and how often.
	''' </summary>
	Private Function ConnectInternal(ByVal nTimeout As System.TimeSpan, ByVal bDisplayError As Boolean, ByRef bDisplayMsg As Boolean, ByRef nFrequency As modCommGlobal.enuMessageFrequency) As Boolean
		Try
			' A negative timeout is rejected before the request is sent. A zero timeout is still
			' allowed.
			If nTimeout.CompareTo(TimeSpan.FromSeconds(0)) < 0 Then Throw New CPriviNix(enuGardaRix.enuTimeout)
			Dim oResult As IAsyncResult = moGateConn.BeginConnect(enuDataMode.enuEODSymbol, msUser, msPassword, Nothing, Me)
			WaitResult(oResult, nTimeout)
			moGateConn.EndConnect(oResult, moLoginResult)
			bDisplayMsg = moLoginResult.MustDisplayMsg()
			nFrequency = moLoginResult.nMessageFrequency
			If bDisplayMsg Then
				gsAdminMessageTitle = moLoginResult.sAdminMsgTitle
				gsAdminMessageText = moLoginResult.sAdminMsgText
				gnAdminMessageId = moLoginResult.nMessageId
				' Marks the message as shown in the login result, and copies it into globals that
				' ConnectEx reads to display the form.
				moLoginResult.SetMessageDisplayed()
			End If
			SetStatusMsg("Login to the gateway server succeeded.")
		Catch e As Exception
			modOTError.LogException(e, True)
			' Aborting the pending gateway connect leaves the connection object ready for the next
			' retry in ConnectEx.
			moGateConn.AbortConnect()
			SetStatusMsg(e.Message)
			CheckException(e, bDisplayError, mbGenerateRunTimeErrors, TL("OmniData Connect Error"))
			Return False
		End Try
		
		'Connect to the distribution server returned by the gateway server
		Try
			If nTimeout.CompareTo(TimeSpan.FromSeconds(0)) < 0 Then Throw New CPriviNix(enuGardaRix.enuTimeout)
			' Only the first server, port and cookie from the gateway's lists are used. The lists
			' must therefore have at least one entry, or indexing 0 throws and this phase fails.
			Dim oResult As IAsyncResult = moDistrConn.BeginConnect(moLoginResult.asDistrServers(0), moLoginResult.anDistrPorts(0), enuDataMode.enuEODSymbol, msUser, moLoginResult.anDistrCookies(0), Nothing, Me)
			WaitResult(oResult, nTimeout)
			moDistrConn.EndConnect(oResult)
			SetStatusMsg("Login to the distribution server succeeded.")
		Catch e As Exception
			modOTError.LogException(e, True)
			' Cancels the pending distribution operation so the connection object can be reused on
			' the next login attempt. The gateway session opened in the first phase is closed too.
			moDistrConn.AbortConnect()
			moGateConn.Disconnect()
			SetStatusMsg(e.Message)
			CheckException(e, bDisplayError, mbGenerateRunTimeErrors, TL("OmniData Connect Error"))
			Return False
		End Try
		
		Return True
	End Function
	
#End Region
	
#Region "Internal sync functions"
	
	''' <summary>
	''' Asynchronous history request that waits through WaitResult. The country sent is always "US",
	''' and sCountry is not forwarded.
	''' </summary>
	Public Function GetHistoryInternal(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As CallaRo.enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nTimeout As TimeSpan) As Boolean
		Try
			Dim oResult As IAsyncResult = moDistrConn.BeginGetHistory(sSymbol, "US", sExchange, nType, dStartDate, dEndDate, Nothing, Me)
			WaitResult(oResult, nTimeout)
			Dim oHistoryResult As CDistributionConn.CHistoryResult
			moDistrConn.EndGetHistory(oResult, oHistoryResult)
			With oHistoryResult
				nNumRecs = .nNumRecs
				adDate = .adDate
				afOpen = .afOpen
				afHigh = .afHigh
				afLow = .afLow
				afClose = .afClose
				afVolume = .afVolume
				'Set the status message: if a reload has been received, report the symbol to reload.
				If .bReload Then
					SetStatusMsg("RELOAD:" & sSymbol)
				Else
					SetStatusMsg("")
				End If
			End With
			'Set the number of OI records
			ReDim afOpenInt(nNumRecs - 1)
			GetHistoryInternal = True
		Catch e As Exception
			' The pending history request is cancelled before the outcome is decided.
			' CheckAbortException then rethrows for user aborts or when run-time errors are on;
			' otherwise the retry loop of the caller continues.
			moDistrConn.AbortGetHistory()
			SetStatusMsg(e.Message)
			CheckAbortException(e)
			GetHistoryInternal = False
		End Try
	End Function
	
	Friend Function DownloadOptionableHistoryInternal(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As CallaRo.enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, ByRef atHistory() As CallaRo.TypeOptionableHistoryRecord, ByRef nTimeout As TimeSpan) As Boolean
		Try
			Dim oResult As IAsyncResult = moDistrConn.BeginGetOptionableHistory(sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate, Nothing, Me)
			WaitResult(oResult, nTimeout)
			Dim oHistoryResult As CDistributionConn.COptionableHistoryResult
			moDistrConn.EndGetOptionableHistory(oResult, oHistoryResult)
			With oHistoryResult
				nNumRecs = .nNumRecs
				atHistory = .atHistory
				'Set the status message: if a reload has been received, report the symbol to reload.
				If .bReload Then
					SetStatusMsg("RELOAD:" & sSymbol)
				Else
					SetStatusMsg("")
				End If
			End With
			Return True
		Catch e As Exception
			' The optionable request is cancelled through the same history abort call used by the
			' plain history path.
			moDistrConn.AbortGetHistory()
			SetStatusMsg(e.Message)
			CheckAbortException(e)
			Return False
		End Try
	End Function
	
	''' <summary>
	''' Sends one batch request for all symbols and copies the per-symbol arrays from the result.
	''' abSuccess tells the caller which entries the server filled.
	''' </summary>
	Public Function GetQuotes(ByVal nNumSymbols As Short, ByVal asSymbols() As String, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anSymbolType() As CallaRo.enuSymbolType, ByVal adQuoteDate() As Date, ByRef abSuccess() As Boolean, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef afBid() As Single, ByRef afAsk() As Single, ByRef nTimeout As TimeSpan) As Boolean
		
		Try
			Dim oResult As IAsyncResult = moDistrConn.BeginGetQuote(asSymbols, asCountry, asExchange, anSymbolType, nNumSymbols, adQuoteDate, Nothing, Me)
			WaitResult(oResult, nTimeout)
			Dim oMultiQuotesResult As CDistributionConn.CMultiQuoteResult
			moDistrConn.EndGetQuote(oResult, oMultiQuotesResult)
			With oMultiQuotesResult
				abSuccess = .abSuccess
				afOpen = .afOpen
				afHigh = .afHigh
				afLow = .afLow
				afClose = .afClose
				afVolume = .afVolume
				afBid = .afBid
				afAsk = .afAsk
			End With
			'Create the open interest array with 0 value
			ReDim afOpenInt(nNumSymbols - 1)
			GetQuotes = True
		Catch e As Exception
			SetStatusMsg(e.Message)
			CheckAbortException(e)
			GetQuotes = False
		End Try
	End Function
	
	Private Function GetSingleQuoteDirect(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType, ByVal dQuoteDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, ByRef fOpenInt As Single, ByRef fBid As Single, ByRef fAsk As Single) As Boolean
		Dim oResult As New CDistributionConn.CSingleQuoteResult(Me, Nothing)
		Try
			moDistrConn.GetQuoteDirect(sSymbol, sCountry, sExchange, nSymbolType, dQuoteDate, oResult)
			If Not oResult.bSuccess Then
				Return False
			End If
			With oResult
				fOpen = .fOpen
				fHigh = .fHigh
				fLow = .fLow
				fClose = .fClose
				fVolume = .fVolume
				fOpenInt = .fOpenInt
				fBid = .fBid
				fAsk = .fAsk
			End With
			Return True
		Catch e As Exception
			SetStatusMsg(e.Message)
			CheckAbortException(e)
			Return False
		End Try
	End Function
	
	''' <summary>
	''' Synchronous variant that builds the request object from the inputs and lets the distribution
	''' connection fill it in place. It returns False when that call reports failure.
	''' </summary>
	Public Function GetMultiQuotesDirect(ByVal nNumSymbols As Short, ByRef asSymbols() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As CallaRo.enuSymbolType, ByVal adQuoteDate() As Date, ByRef abSuccess() As Boolean, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef afBid() As Single, ByRef afAsk() As Single, ByRef nTimeout As TimeSpan) As Boolean
		Try
			Dim oResult As New CDistributionConn.CMultiQuoteResult(Nothing, Nothing, adQuoteDate, nNumSymbols, asSymbols, asCountry, asExchange, anSymbolType)
			If Not moDistrConn.GetMultiQuotesInternal(oResult) Then
				Return False
			End If
			With oResult
				abSuccess = .abSuccess
				afOpen = .afOpen
				afHigh = .afHigh
				afLow = .afLow
				afClose = .afClose
				afVolume = .afVolume
				afBid = .afBid
				afAsk = .afAsk
			End With
			'Create the open interest array with 0 value
			ReDim afOpenInt(nNumSymbols - 1)
			Return True
		Catch e As Exception
			SetStatusMsg(e.Message)
			CheckAbortException(e)
			Return False
		End Try
	End Function

	''' <summary>
	''' Returns Nothing when the connection cannot be made or an exception occurs, and an empty list
	''' when the chain has no options. The market date and last-updated date go in as request values
	''' and come back as the server's values.
	''' </summary>
	Public Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef dMarketDate As Date, ByRef dLastUpdated As Date, ByRef tCallParams As TypeIVParamsDouble, ByRef tPutParams As TypeIVParamsDouble, ByRef fUnderlyingPrice As Single, ByRef fInterestRate As Single) As System.Collections.Generic.IList(Of CallaRo.IOptionContract) Implements CallaRo.IOmniDataDownload.DownloadOptionChain
		Dim nTimeout As System.TimeSpan = mnTimeout
		If Not mbInitialized Then Throw New CPriviNix(enuGardaRix.enuNotInitialized)
		mbProcessPending = True
		Try
			'Check for the connection
			CheckConnection(10)
			'Check for a valid connection
			If Not mbConnected Then
				If Not ConnectEx(True) Then
					Return Nothing
				End If
			End If
			
			'Reset the status message
			ResetProcessStatus()

			Dim sVendorSymbol As String = VendorSymbol(sSymbol, sExchange, nSymbolType)
			Dim oResult As System.IAsyncResult = moDistrConn.BeginGetOptionChain(sVendorSymbol, sCountry, sExchange, nSymbolType, dMarketDate, dLastUpdated, Nothing, Me)
			WaitResult(oResult, nTimeout)
			Dim oChainResult As CDistributionConn.COptionChainResult
			moDistrConn.EndGetOptionChain(oResult, oChainResult)

			' With zero options, the date, parameter, price and rate outputs are left as the
			' caller passed them.
			If oChainResult.nNumOptions = 0 Then
				Return New System.Collections.Generic.List(Of CallaRo.IOptionContract)
			End If

			Dim optionContracts As System.Collections.Generic.List(Of CallaRo.IOptionContract)
			' The list is created with its capacity set to the option count, and then filled in
			' server order.
			optionContracts = New System.Collections.Generic.List(Of CallaRo.IOptionContract)(oChainResult.nNumOptions)

			With oChainResult
				tCallParams = oChainResult.CallParams
				tPutParams = oChainResult.PutParams
				dLastUpdated = .dLastUpdated
				dMarketDate = .dMarketDate
				fInterestRate = .fInterestRate
				fUnderlyingPrice = .fUnderlyingPrice
				For i As Integer = 0 To oChainResult.nNumOptions - 1
					Dim option_contract As COptionContract
					' Each contract takes its own option symbol together with the caller's
					' underlying symbol, not the vendor-mapped one.
					option_contract = New COptionContract(.asSymbols(i), sSymbol)
					option_contract.SetData(.anUnits(i), _
												.afBid(i), .afAsk(i), .afOpen(i), .afHigh(i), .afLow(i), _
												.afLast(i), .afPrevClose(i), .afVolume(i), .afPrevVolume(i), .afOpenInt(i), .afIV(i), _
												.afDelta(i), .afGamma(i), .afTheta(i), .afVega(i), .adPriceDate(i))
					optionContracts.Add(option_contract)
				Next
			End With

			Return optionContracts

		Catch e As Exception
			SetStatusMsg(e.Message)
			modGeneral.CheckException(e, True, mbGenerateRunTimeErrors, TL("Update Option Chain Error"))
			Return Nothing
		Finally
			mbProcessPending = False
		End Try
	End Function
	
#End Region
	
#Region "Misc functions"
	''' <summary>
	''' When arguments are given, sFormat is a composite format string, so braces in it are read as
	''' placeholders. Without arguments, sFormat is stored as it is.
	''' </summary>
	Private Sub SetStatusMsg(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)
		' Every call in this class passes no arguments, so messages such as exception text are
		' stored exactly as given, including any braces.
		If aoArg Is Nothing OrElse aoArg.Length = 0 Then
			msStatusMessage = sFormat
		Else
			msStatusMessage = String.Format(sFormat, aoArg)
		End If
	End Sub
	
	''' <summary>
	''' Polls until the operation completes, the user cancels, the timeout passes, or the global
	''' exit flag is set. On exit, the loop ends with no exception even if the operation is
	''' unfinished. The sleep and DoEvents keep the message loop running while the call waits.
	''' </summary>
	Private Sub WaitResult(ByVal oResult As IAsyncResult, ByVal nTimeout As TimeSpan)
		Dim nStartTime As Date = Date.Now
		Do Until PelviLix.modUtilityMain.goGlobals.gbExit
			If oResult.IsCompleted Then Exit Do
			'Check for an error
			CType(oResult, CNSAsyncResult).CheckForError()
			'Check for a cancel
			If mbCanceled Then
				Throw New CPriviNix(enuGardaRix.enuUserAbort)
			End If
			'Check for a timeout
			If TimeSpan.Compare(nTimeout, Date.Now.Subtract(nStartTime)) < 0 Then
				Throw New CPriviNix(enuGardaRix.enuTimeout)
			End If
			System.Threading.Thread.Sleep(1)
			System.Windows.Forms.Application.DoEvents()
		Loop 
	End Sub
	''' <summary>
	''' Called at the start of each operation to clear the previous result, cancel request and
	''' message, and to mark the operation pending.
	''' </summary>
	Private Sub ResetProcessStatus()
		moProcessResult = False
		mbProcessPending = True
		mbCanceled = False
		msStatusMessage = ""
	End Sub
	''' <summary>
	''' Decides whether a failed attempt ends the retry loop. The exception is rethrown when
	''' run-time errors are on or when the user aborted. Otherwise it is ignored so the next attempt
	''' runs.
	''' </summary>
	Private Sub CheckAbortException(ByVal e As Exception)
		If mbGenerateRunTimeErrors Then
			Throw e
		End If
		If TypeOf e Is CPriviNix Then
			If CType(e, CPriviNix).ErrorCode = enuGardaRix.enuUserAbort Then
				Throw e
			End If
		End If
	End Sub
	
	''' <summary>
	''' Probes the distribution link only when the class believes it is connected. Every caller in
	''' this class passes 10.
	''' </summary>
	Public Sub CheckConnection(ByVal nTimeout As Integer)
		'Check for a valid connection
		If mbConnected Then
			Try
				moDistrConn.CheckConnection(nTimeout)
			Catch e As Exception
				modOTError.Log("OmniData connection lost: " & e.ToString)
				' A lost link is logged and turned into a clean disconnect, so the mbConnected
				' test that callers make next triggers a reconnect.
				Disconnect()
			End Try
		End If
	End Sub
	
#End Region
	
End Class
