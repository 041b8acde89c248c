' Fetches web content over HTTP. ReadURL downloads a page as text, PostData sends a form POST and
' collects the reply, and the file helpers save to disk or read a remote size. PostData writes the
' body synchronously, then chains async callbacks through a CRequestState. GetResponseCallback
' opens the response stream, ReadResponseCallback reads it chunk by chunk, and a thread-pool wait
' aborts the request once the timeout passes. Both ReadURL and PostData poll the shared msResponse
' field while pumping UI messages; it stays Nothing until a callback or the timeout fills it.
' Cookies persist in one container across posts.
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Web
Imports CallaRo.modOTError
Imports CallaRo.modMain
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Public Class CInet
    Implements IDisposable

    ''' <summary>
    ''' One container shared by every PostData call, so cookies set by an earlier reply are sent
    ''' with later posts until ClearCookies replaces it.
    ''' </summary>
    Private moCookies As CookieContainer
    ''' <summary>
    ''' Nothing means a request is still pending; the wait loops in ReadURL and PostData spin until
    ''' a callback or the timeout stores a string here, which is "" on any failure.
    ''' </summary>
    Private msResponse As String

    Private mcolParamValues As System.Collections.Specialized.NameValueCollection
    Private moResetEvent As New Threading.ManualResetEvent(False) ' ManualResetEvent for signaling the end of transaction.
    ''' <summary>
    ''' Set on failures by several methods and reset only through the ConnectionError setter.
    ''' </summary>
    Private mbErrorsOccurred As Boolean
    ''' <summary>
    ''' Timeout in seconds; PostData multiplies it by 1000 for the thread-pool wait.
    ''' </summary>
    Private mnTimeout As Integer
    ''' <summary>
    ''' True posts URL-encoded key=value pairs; False posts the raw values joined together.
    ''' </summary>
    Private mbEncoding As Boolean
    Private mbDisableDSLCertificate As Boolean

    ''' <summary>
    ''' Accepts a server certificate only when no SSL policy errors were reported.
    ''' </summary>
    Private sslFailureCallback As New RemoteCertificateValidationCallback(Function(sender As Object, certificate As X509Certificate, chain As X509Chain, errors As SslPolicyErrors) errors = SslPolicyErrors.None)

    Public Event StatusUpdate(ByVal sMsg As String)

    Public Sub New(ByVal nTimeOut As Integer, ByVal bEncoding As Boolean)
        mnTimeout = nTimeOut
        moCookies = New CookieContainer
        mbEncoding = bEncoding
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moCookies = Nothing
        moResetEvent = Nothing
        mcolParamValues = Nothing
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Downloads sURL as a string, blocking the caller while keeping the message loop alive;
    ''' returns "" and sets bError when the download cannot start.
    ''' </summary>
    Public Function ReadURL(ByVal sURL As String, ByRef bError As Boolean) As String
        Dim oClient As WebClient = New WebClient
        Dim t0 As DateTime = Now
        ' Uses the larger of the instance and global timeouts, e.g. 10 and 30 give 30 seconds.
        Dim nTimeout As Integer = Math.Max(Me.mnTimeout, CallaRo.modMain.gnInternetTimeOut)

        msResponse = Nothing
        AddHandler oClient.DownloadStringCompleted, AddressOf DownloadStringAsyncCallback
        ' ServicePointManager's callback is process-wide, so it affects every request made while
        ' it is in place; the Finally block clears it again.
        If mbDisableDSLCertificate Then System.Net.ServicePointManager.ServerCertificateValidationCallback = sslFailureCallback
        Try
            oClient.DownloadStringAsync(New Uri(sURL))
            ' WebClient raises its completion event on the caller's synchronization context, so
            ' messages must be pumped here or the callback could not run on a UI thread.
            While msResponse Is Nothing
                If goProcess IsNot Nothing Then
                    goProcess.DoEvents(False)
                Else
                    Application.DoEvents()
                End If
                Thread.Sleep(10)
                If Now.Subtract(t0) > TimeSpan.FromSeconds(nTimeout) Then
                    ' Cancelling makes the callback fire with Cancelled set, which stores "" and
                    ' ends the loop.
                    oClient.CancelAsync()
                End If
            End While
            bError = False
        Catch e As Exception
            Log("ReadURL failed: " & e.Message & vbNewLine & "Error URL=" & sURL)
            bError = True
        Finally
            If mbDisableDSLCertificate Then System.Net.ServicePointManager.ServerCertificateValidationCallback = Nothing
        End Try
        oClient.Dispose()
        RemoveHandler oClient.DownloadStringCompleted, AddressOf DownloadStringAsyncCallback
        If msResponse Is Nothing Then msResponse = ""
        Return msResponse
    End Function

    ''' <summary>
    ''' Turns every outcome into a non-Nothing string, because ReadURL only leaves its loop once
    ''' msResponse is set.
    ''' </summary>
    Private Sub DownloadStringAsyncCallback(ByVal sender As Object, ByVal e As DownloadStringCompletedEventArgs)
        If (e.Cancelled) Then
            msResponse = ""
        ElseIf (e.Error IsNot Nothing) Then
            msResponse = ""
        Else
            If (e.Result Is Nothing) Then
                msResponse = ""
            Else
                msResponse = e.Result
            End If
        End If
    End Sub

    ''' <summary>
    ''' Posts colParamValues to sURL and returns the reply body. It returns "" on a WebException and
    ''' rethrows other exceptions after setting ConnectionError.
    ''' </summary>
    Public Function PostData(ByVal sURL As String, ByVal colParamValues As Specialized.NameValueCollection) As String
        Dim oUserState As CRequestState

        Try

            Dim oPostURI As New Uri(sURL)
            Dim oHTTPRequest As HttpWebRequest

            oUserState = New CRequestState
            msResponse = Nothing
            ' Cleared before the body is sent; each callback sets it in its Finally block.
            moResetEvent.Reset()
            RaiseEvent StatusUpdate("Setting up Request.")

            'Create the Request.
            mcolParamValues = colParamValues
            oHTTPRequest = CType(WebRequest.Create(oPostURI), HttpWebRequest)
            ' The shared container supplies cookies from earlier replies and receives new ones.
            oHTTPRequest.CookieContainer = moCookies
            oHTTPRequest.Method = "POST"
            oHTTPRequest.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)"
            oHTTPRequest.ContentType = "application/x-www-form-urlencoded"

            'Form the request stream for posting.
            RaiseEvent StatusUpdate("Sending Request.")
            oUserState.WebRequest = oHTTPRequest
            ' Runs synchronously despite its name; its Finally sets moResetEvent, so the later
            ' WaitOne returns at once and the msResponse loop does the real waiting.
            SubmitRequestCallback(oHTTPRequest.GetRequestStream())

            RaiseEvent StatusUpdate("Updating Cookies.")
            ' The cookies come from the same container as moCookies, assigned above.
            UpdateCookies(oPostURI, oHTTPRequest.CookieContainer.GetCookies(oPostURI))

            'Fetch the response from the Async Call.
            RaiseEvent StatusUpdate("Receiving Response.")
            Dim oResult As IAsyncResult = oHTTPRequest.BeginGetResponse(New AsyncCallback(AddressOf GetResponseCallback), oUserState)
            ' If the response has not arrived within mnTimeout seconds (e.g. 30 gives 30000 ms),
            ' ResponseTimeoutCallback aborts it; True makes the wait fire only once.
            ThreadPool.RegisterWaitForSingleObject(oResult.AsyncWaitHandle, New WaitOrTimerCallback(AddressOf ResponseTimeoutCallback), oHTTPRequest, mnTimeout * 1000, True)

            'Wait for the Response end post.
            moResetEvent.WaitOne()

            'Wait for the response to complete.
            While msResponse Is Nothing
                If goProcess IsNot Nothing Then
                    goProcess.DoEvents(False)
                Else
                    Application.DoEvents()
                End If
                Thread.Sleep(1)
            End While
            ' Closes the response here because ReadResponseCallback closes only the stream.
            If Not oUserState.WebResponse Is Nothing Then oUserState.WebResponse.Close()
            RaiseEvent StatusUpdate("Response Received.")

            Return msResponse
        Catch e As Exception
            msResponse = ""
            mbErrorsOccurred = True
            ' Network errors return "", while other exceptions still reach the caller.
            If Not TypeOf (e) Is WebException Then Throw e
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Builds the form body and writes it as ASCII. With encoding on, a="1 2" and b="x" give
    ''' "a=1+2&amp;b=x", because only the last pair omits the trailing ampersand.
    ''' </summary>
    Private Sub SubmitRequestCallback(ByVal oPostStream As Stream)

        Dim sPostData As String

        Try
            Dim asByte As Byte()
            sPostData = ""

            If (Not mcolParamValues Is Nothing) Then
                Dim nPos As Integer
                If mbEncoding Then
                    For nPos = 0 To mcolParamValues.Count - 1
                        If (nPos < mcolParamValues.Count - 1) Then
                            sPostData = sPostData & BuildParam(mcolParamValues.GetKey(nPos), mcolParamValues.Item(nPos), False)
                        Else
                            sPostData = sPostData & BuildParam(mcolParamValues.GetKey(nPos), mcolParamValues.Item(nPos), True)
                        End If
                    Next
                Else
                    ' Without encoding, values are appended as-is, with no keys or separators.
                    For nPos = 0 To mcolParamValues.Count - 1
                        sPostData = sPostData & mcolParamValues.Item(nPos)
                    Next
                End If
            End If

            asByte = Encoding.ASCII.GetBytes(sPostData)
            ' The byte count equals the string length because ASCII maps each char to one byte.
            oPostStream.Write(asByte, 0, sPostData.Length)
            oPostStream.Close()

        Catch e As Exception
            msResponse = ""
            mbErrorsOccurred = True
            If Not TypeOf (e) Is WebException Then Throw e
        Finally
            If moResetEvent IsNot Nothing Then moResetEvent.Set()
        End Try
    End Sub

    ''' <summary>
    ''' Ends the response and starts the first read into the shared buffer. A WebException's own
    ''' response is closed so its connection is released.
    ''' </summary>
    Private Sub GetResponseCallback(ByVal oResult As IAsyncResult)
        Try
            Dim oUserState As CRequestState = oResult.AsyncState
            Dim oHTTPRequest As HttpWebRequest = CType(oUserState.WebRequest, HttpWebRequest)

            oUserState.WebResponse = CType(oHTTPRequest.EndGetResponse(oResult), HttpWebResponse)
            Dim oResponseStream As Stream = oUserState.WebResponse.GetResponseStream()
            oUserState.ResponseStream = oResponseStream

            Dim oReturn As IAsyncResult = oResponseStream.BeginRead(oUserState.ReadBuffer, 0, 1024, New AsyncCallback(AddressOf ReadResponseCallback), oUserState)
        Catch e As Exception
            msResponse = ""
            mbErrorsOccurred = True
            If TypeOf (e) Is WebException AndAlso CType(e, WebException).Response IsNot Nothing Then CType(e, WebException).Response.Close()
            If Not TypeOf (e) Is WebException Then Throw e
        Finally
            If moResetEvent IsNot Nothing Then moResetEvent.Set()
        End Try
    End Sub

    ''' <summary>
    ''' Appends each chunk and issues the next read until EndRead returns 0. The response is then
    ''' complete, so the accumulated text is stored. WebException and IOException become "" with the
    ''' error flag set.
    ''' </summary>
    Private Sub ReadResponseCallback(ByVal oResult As IAsyncResult)
        Try
            Dim oUserState As CRequestState = oResult.AsyncState
            Dim oResponseStream As Stream = oUserState.ResponseStream
            Dim nRead As Integer = oResponseStream.EndRead(oResult)

            If nRead > 0 Then
                ' Each chunk is decoded on its own as ASCII, so non-ASCII bytes become "?".
                oUserState.RequestData.Append(Encoding.ASCII.GetString(oUserState.ReadBuffer, 0, nRead))
                Dim oAsyncResult As IAsyncResult = oResponseStream.BeginRead(oUserState.ReadBuffer, oUserState.Offset, oUserState.BufferSize, New AsyncCallback(AddressOf ReadResponseCallback), oUserState)
            Else
                ' The body is stored whatever its length, which ends the wait in PostData.
                msResponse = oUserState.RequestData.ToString()
                oResponseStream.Close()
            End If
        Catch e As Exception
            msResponse = ""
            mbErrorsOccurred = True
            If Not TypeOf (e) Is WebException AndAlso Not TypeOf (e) Is IOException Then Throw e
        Finally
            If moResetEvent IsNot Nothing Then moResetEvent.Set()
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. Only a real timeout aborts the request, and setting msResponse
    ''' first ends PostData's wait loop.
    ''' </summary>
    Private Sub ResponseTimeoutCallback(ByVal oState As Object, ByVal bTimedOut As Boolean)
        If bTimedOut Then
            Dim oRequest As HttpWebRequest = CType(oState, HttpWebRequest)
            If oRequest IsNot Nothing Then
                msResponse = ""
                oRequest.Abort()
            End If
        End If
    End Sub

    ''' <summary>
    ''' bLast drops the trailing "&amp;" so the final pair ends the body cleanly.
    ''' </summary>
    Private Function BuildParam(ByVal sParamName As String, ByVal sParamValue As String, ByVal bLast As Boolean) As String
        BuildParam = HttpUtility.UrlEncode(sParamName) & "=" & HttpUtility.UrlEncode(sParamValue) & CStr(IIf(Not bLast, "&", ""))
    End Function

    Public Shared Function UrlEncode(ByVal sUrl As String) As String
        Return HttpUtility.UrlEncode(sUrl)
    End Function

    Public Sub ClearCookies()
        moCookies = New CookieContainer
    End Sub

    ''' <summary>
    ''' Adds each cookie from colCookies into the collection read from moCookies for oURI.
    ''' </summary>
    Private Sub UpdateCookies(ByVal oURI As Uri, ByVal colCookies As CookieCollection)
        Dim moNewCookies As CookieCollection = moCookies.GetCookies(oURI)
        For Each oCookie As Cookie In colCookies
            moNewCookies.Add(oCookie)
        Next
    End Sub

    Public Property DisableDSLCertificate() As Boolean
        Get
            Return mbDisableDSLCertificate
        End Get
        Set(ByVal value As Boolean)
            mbDisableDSLCertificate = value
        End Set
    End Property
    ''' <summary>
    ''' Sticky flag: nothing in the class resets it, so callers clear it through this setter before
    ''' reusing the instance.
    ''' </summary>
    Public Property ConnectionError() As Boolean
        Get
            Return mbErrorsOccurred
        End Get
        Set(ByVal bState As Boolean)
            mbErrorsOccurred = bState
        End Set
    End Property

    Public Property ConnectionTimeout() As Integer
        Get
            Return mnTimeout
        End Get
        Set(ByVal nTimeout As Integer)
            mnTimeout = nTimeout
        End Set
    End Property

    ''' <summary>
    ''' Carries the request, response, stream, read buffer and accumulated text from one async
    ''' callback to the next.
    ''' </summary>
    Private Class CRequestState

        Private Const BUFFER_SIZE As Integer = 1024
        Private moRequestData As StringBuilder
        Private mabReadBuffer As Byte()
        Private moWebRequest As WebRequest
        Private moWebResponse As WebResponse
        Private moResponseStream As Stream

        Public Sub New()
            ' VB array bounds are inclusive, so this holds 1025 bytes; reads use the first 1024.
            mabReadBuffer = New Byte(BUFFER_SIZE) {}
            moRequestData = New StringBuilder("")
            moWebRequest = Nothing
            moResponseStream = Nothing
        End Sub

        Public Property WebRequest() As WebRequest
            Get
                Return moWebRequest
            End Get
            Set(ByVal oValue As WebRequest)
                moWebRequest = oValue
            End Set
        End Property

        Public Property WebResponse() As WebResponse
            Get
                Return moWebResponse
            End Get
            Set(ByVal oValue As WebResponse)
                moWebResponse = oValue
            End Set
        End Property

        Public Property ResponseStream() As Stream
            Get
                Return moResponseStream
            End Get
            Set(ByVal oValue As Stream)
                moResponseStream = oValue
            End Set
        End Property

        Public Property ReadBuffer() As Byte()
            Get
                Return mabReadBuffer
            End Get
            Set(ByVal abValue As Byte())
                mabReadBuffer = abValue
            End Set
        End Property

        Public Property RequestData() As StringBuilder
            Get
                Return moRequestData
            End Get
            Set(ByVal oValue As StringBuilder)
                moRequestData = oValue
            End Set
        End Property

        Public ReadOnly Property BufferSize() As Integer
            Get
                Return BUFFER_SIZE
            End Get
        End Property

        Public ReadOnly Property Offset() As Integer
            Get
                Return 0
            End Get
        End Property

    End Class


  ''' <summary>
  ''' Downloads synchronously to sLocalFile. Any WebException, not only a 404, sets bNotFound and
  ''' returns False; other exceptions are rethrown.
  ''' </summary>
  Public Function FileDownLoad(ByVal sFileURL As String, ByVal sLocalFile As String, ByRef bNotFound As Boolean) As Boolean

    Dim oWebClient As WebClient = New WebClient

    Try
      oWebClient.DownloadFile(sFileURL, sLocalFile)
      Return True
    Catch e As Exception
      mbErrorsOccurred = True
      FileDownLoad = False
      If Not TypeOf (e) Is WebException Then Throw e
      bNotFound = True
    Finally
      oWebClient.Dispose()
    End Try

  End Function

  ''' <summary>
  ''' Handlers are attached before the download starts so no event is missed. The WebClient is
  ''' returned undisposed, so the caller can cancel it and owns its disposal.
  ''' </summary>
  Public Function FileDownloadAsync(ByVal sFileURL As String, ByVal sLocalFile As String, ByVal oUserData As Object, ByVal oProgressDelegate As DownloadProgressChangedEventHandler, ByVal oCompletedDelegate As AsyncCompletedEventHandler) As WebClient

    Dim oWebClient As WebClient = New WebClient

    Try
      AddHandler oWebClient.DownloadFileCompleted, oCompletedDelegate
      AddHandler oWebClient.DownloadProgressChanged, oProgressDelegate
      oWebClient.DownloadFileAsync(New Uri(sFileURL), sLocalFile, oUserData)
      Return oWebClient
    Catch e As Exception
      mbErrorsOccurred = True
      Throw
    End Try

  End Function

  ''' <summary>
  ''' Sends a HEAD request and returns Content-Length. It returns -1 when the header is missing or
  ''' not numeric. Errors from GetResponse propagate to the caller.
  ''' </summary>
  Public Shared Function RemoteFileSize(ByVal sURL As String, ByVal nTimeout As Integer) As Long

    Dim nSize As Long = 0
    Dim l_req As WebRequest = WebRequest.Create(sURL)
    l_req.Method = "HEAD"
    ' Scales the timeout by 5000 ms per unit, e.g. 3 gives 15000 ms.
    l_req.Timeout = nTimeout * 5000
    Dim l_resp As WebResponse = l_req.GetResponse
    Try
      If Long.TryParse(l_resp.Headers.Get("Content-Length"), nSize) Then
        Return nSize
      Else
        Return -1
      End If
    Finally
      l_resp.Close()
    End Try

  End Function

End Class
