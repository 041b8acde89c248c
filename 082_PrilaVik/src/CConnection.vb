' Wraps one TCP socket, either accepted by a server or opened by a client, and buffers its traffic
' in two growable byte arrays guarded by one reader/writer lock. The owner polls AcceptInput to
' pull socket bytes into the input buffer, then GetInput, ReadInput or PeekInput take out whole
' messages whose first four bytes hold a frame length. Outgoing bytes go through QueueOutput,
' which sends what the socket accepts at once and buffers the rest for SendOutput or FlushOutput
' to finish. SendFile and ReceiveFile move a file as a header, numbered packets and an end marker.
' Methods release the writer lock before calling Disconnect or Consume, which take it again.
Option Strict Off
Option Explicit On
Imports System.Net.Sockets
Imports System.Threading
Imports System.Net
Imports System.Text
Imports System.IO
Imports PelviLix.modPelviLix
Imports CallaRo.modTime
Imports CallaRo.modConvert
Imports CallaRo.modOTError

''' <summary>
''' Instances compare by Handle through the privately implemented IComparer.Compare, so a sorted
''' list of connections is ordered by handle.
''' </summary>
Public Class CConnection
    Implements IComparer

    ''' <summary>
    ''' Raised by ReceiveFile after each packet is written, with the file size announced in the
    ''' header and the offset just past the packet's bytes.
    ''' </summary>
    Public Event FileReceiveProgress(oSender As Object, lTotalBytes As Long, lNumBytesTransfered As Long)
    Public Event FileSentProgress(oSender As Object, lTotalBytes As Long, lNumBytesTransfered As Long)

    Private Const LOCK_TIMEOUT As Integer = 15000
    ''' <summary>
    ''' A VB array declared with bound 16384 holds 16385 bytes, so each buffer starts at that
    ''' length. AcceptInput and QueueOutput grow them on demand up to the current MaxInputBufferSize
    ''' or MaxOutputBufferSize, which default to the 1048576 byte constants.
    ''' </summary>
    Private Const DEF_IN_BUF_SIZE As Integer = 16384
    Private Const DEF_OUT_BUF_SIZE As Integer = 16384
    Private Const DEF_MAX_IN_BUF_SIZE As Integer = 1048576
    Private Const DEF_MAX_OUT_BUF_SIZE As Integer = 1048576

    Private moSocket As Socket
    ''' <summary>
    ''' Guards the buffers, their offsets and the connection flags. Read-only properties take the
    ''' reader lock and mutating methods take the writer lock.
    ''' </summary>
    Private moSockLock As PelviLix.CNSLock
    Private moEndPoint As IPEndPoint
    Private msRemoteHost As String
    Private mbDisconnectWhenFlushed As Boolean
    Private mbUseBinaryData As Boolean
    Private mbConnected As Boolean
    Private mbConnecting As Boolean
    Private mbCanceled As Boolean
    Private mdLastReadTime As Date
    Private mdLastWriteTime As Date
    Private mdLastTimeUpdate As Date
    Private mdRequestConnectTime As Date
    Private mdLastConnectTime As Date
    Private mdDisconnectTime As Date
    ''' <summary>
    ''' Start of the current run of connect attempts. Date.MinValue means no run is under way, and
    ''' CheckConnectStatus measures its timeout from this value.
    ''' </summary>
    Private mdBeginConnectTime As Date
    Private mdEndConnectTime As Date
    ''' <summary>
    ''' Seconds, compared against DateDiff in seconds by CheckConnectStatus. Both constructors set
    ''' Integer.MaxValue, which never times out.
    ''' </summary>
    Private mnConnectTimeout As Integer

    ' ReconnectInterval is the time in seconds that the server waits between connection attempts
    Private mnReconnectInterval As Integer
    ' Delay the initial connect in seconds
    Private mnDelayConnect As Integer

    ''' <summary>
    ''' Unread input occupies mnInBufLen bytes starting at mnInBufStart. Consume moves the start
    ''' forward, and AcceptInput shifts the unread part back to index 0 before it appends more.
    ''' </summary>
    Private mabyInBuf(DEF_IN_BUF_SIZE) As Byte
    Private mnInBufLen As Integer
    Private mnInBufStart As Integer
    Private mnMaxInputBufferSize As Integer

    ''' <summary>
    ''' Bytes queued but not yet accepted by the socket, from mnOutBufStart for mnOutBufLen bytes.
    ''' Partial sends move the start forward until the length drops to zero.
    ''' </summary>
    Private mabyOutBuf(DEF_OUT_BUF_SIZE) As Byte
    Private mnOutBufLen As Integer
    Private mnOutBufStart As Integer
    Private mnMaxOutputBufferSize As Integer

    Private mlTag As Long
    Private mbMustSendTimeUpdate As Boolean

    'keep attempting to connect after the client disconnects if true
    Private mbKeepAlive As Boolean
    Private mnConnectionType As enuConnectionType
    ''' <summary>
    ''' Sort key used by Compare. It can be replaced through the Handle property.
    ''' </summary>
    Private mnHandle As Integer

#Region " Public properties / methods "

    ''' <summary>
    ''' Wraps a socket that is already connected. It switches the socket to non-blocking, so Send
    ''' and Receive return however many bytes the socket takes at that moment, and the buffers keep
    ''' the remainder.
    ''' </summary>
    Public Sub New(sPerfCategory As String, oSocket As Socket) 'RUNS ON SERVER
        mbConnected = oSocket.Connected
        moSocket = oSocket
        moEndPoint = CType(oSocket.RemoteEndPoint, IPEndPoint)
        mnHandle = GetConnectionHandle()
        moSocket.Blocking = False
        mnConnectionType = enuConnectionType.enuServer
        mnConnectTimeout = Integer.MaxValue
        mnReconnectInterval = 3
        mnDelayConnect = 0
        mnMaxOutputBufferSize = DEF_MAX_OUT_BUF_SIZE
        mnMaxInputBufferSize = DEF_MAX_IN_BUF_SIZE
        ' Must follow the max buffer size assignments, because SetSocketOptions sizes the kernel
        ' buffers at half of those values.
        SetSocketOptions()

        mdBeginConnectTime = Date.MinValue
        mdLastTimeUpdate = Date.MinValue
        moSockLock = New PelviLix.CNSLock(sPerfCategory, "Connection", LOCK_TIMEOUT)

        SetRemoteHost()
    End Sub

    ''' <summary>
    ''' Only records the endpoint and creates an unconnected socket. A connection is made later by
    ''' Connect, which blocks, or by BeginConnect, which does not.
    ''' </summary>
    Public Sub New(sPerfCategory As String, oEndPoint As IPEndPoint) 'RUNS ON CLIENT
        mbConnected = False
        moEndPoint = oEndPoint
        mnHandle = GetConnectionHandle()
        mnConnectTimeout = Integer.MaxValue
        mnReconnectInterval = 3
        mnDelayConnect = 0
        mnMaxOutputBufferSize = DEF_MAX_OUT_BUF_SIZE
        mnMaxInputBufferSize = DEF_MAX_IN_BUF_SIZE
        mnConnectionType = enuConnectionType.enuClient
        mdLastTimeUpdate = Date.MinValue
        moSockLock = New PelviLix.CNSLock(sPerfCategory, "Connection", LOCK_TIMEOUT)

        ' Runs after the max sizes are set, for the same reason as in the server constructor.
        CreateSocket()
    End Sub

    Public ReadOnly Property Socket As Socket
        Get
            Socket = moSocket
        End Get
    End Property

    Public Property Handle As Integer
        Get
            Handle = mnHandle
        End Get
        Set(value As Integer)
            mnHandle = value
        End Set
    End Property

    Public Property UseBinaryData As Boolean
        Get
            UseBinaryData = mbUseBinaryData
        End Get
        Set(value As Boolean)
            mbUseBinaryData = value
        End Set
    End Property

    Public ReadOnly Property RemoteHost As String
        Get
            RemoteHost = msRemoteHost
        End Get
    End Property

    ''' <summary>
    ''' Reflects the flag last written by Connect, EndConnect or Disconnect. It does not query the
    ''' socket.
    ''' </summary>
    Public ReadOnly Property Connected As Boolean
        Get
            moSockLock.AcquireReaderLock()
            Try
                Return mbConnected
            Finally
                moSockLock.ReleaseReaderLock()
            End Try
        End Get
    End Property

    Public ReadOnly Property Connecting As Boolean
        Get
            moSockLock.AcquireReaderLock()
            Try
                Return mbConnecting
            Finally
                moSockLock.ReleaseReaderLock()
            End Try
        End Get
    End Property

    Public ReadOnly Property Canceled As Boolean
        Get
            moSockLock.AcquireReaderLock()
            Try
                Return mbCanceled
            Finally
                moSockLock.ReleaseReaderLock()
            End Try
        End Get
    End Property

    Public Property ConnectionType As enuConnectionType
        Get
            ConnectionType = mnConnectionType
        End Get
        Set(value As enuConnectionType)
            mnConnectionType = value
        End Set
    End Property

    Public ReadOnly Property HasPendingInput As Boolean
        Get
            moSockLock.AcquireReaderLock()
            Try
                Return mnInBufLen > 0
            Finally
                moSockLock.ReleaseReaderLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' True when the Int32 at the start of unread input is positive and no larger than the unread
    ''' byte count. GetInput uses the same test. For example, with a length of 24 and 10 bytes
    ''' buffered this is False; once 30 bytes are buffered it is True.
    ''' </summary>
    Public ReadOnly Property HasPendingCommData As Boolean
        Get
            Dim nLength As Integer

            moSockLock.AcquireReaderLock()
            Try
                If mnInBufLen < 4 Then Return False
                ' BitConverter reads the four bytes in the machine's byte order.
                nLength = BitConverter.ToInt32(mabyInBuf, mnInBufStart)
                Return (nLength > 0) And (mnInBufLen >= nLength)
            Finally
                moSockLock.ReleaseReaderLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Counts bytes already pulled into the local input buffer, not bytes still waiting in the
    ''' socket.
    ''' </summary>
    Public ReadOnly Property Available As Integer
        Get
            moSockLock.AcquireReaderLock()
            Try
                Return mnInBufLen
            Finally
                moSockLock.ReleaseReaderLock()
            End Try
        End Get
    End Property


    Public ReadOnly Property OutputBufferLength As Integer
        Get
            moSockLock.AcquireReaderLock()
            Try
                Return mnOutBufLen
            Finally
                moSockLock.ReleaseReaderLock()
            End Try
        End Get
    End Property

    Public Property MaxOutputBufferSize As Integer
        Get
            Return mnMaxOutputBufferSize
        End Get
        Set(value As Integer)
            mnMaxOutputBufferSize = value
        End Set
    End Property

    Public Property MaxInputBufferSize As Integer
        Get
            MaxInputBufferSize = mnMaxInputBufferSize
        End Get
        Set(value As Integer)
            mnMaxInputBufferSize = value
        End Set
    End Property

    ''' <summary>
    ''' Polls the error state with a zero wait, so it never blocks. An unconnected socket reports
    ''' False.
    ''' </summary>
    Public ReadOnly Property HasErrors As Boolean
        Get
            moSockLock.AcquireReaderLock()
            Try
                If moSocket.Connected Then
                    Return moSocket.Poll(0, SelectMode.SelectError)
                End If
                Return False
            Finally
                moSockLock.ReleaseReaderLock()
            End Try
        End Get
    End Property

    ''' <summary>
    ''' When set, the next SendOutput that finds the output buffer empty disconnects.
    ''' </summary>
    Public Property DisconnectWhenFlushed As Boolean
        Get
            DisconnectWhenFlushed = mbDisconnectWhenFlushed
        End Get
        Set(value As Boolean)
            mbDisconnectWhenFlushed = value
        End Set
    End Property

    Public Property Tag As Long
        Get
            Tag = mlTag
        End Get
        Set(value As Long)
            mlTag = value
        End Set
    End Property

    Public Property KeepAlive As Boolean
        Get
            KeepAlive = mbKeepAlive
        End Get
        Set(value As Boolean)
            mbKeepAlive = value
        End Set
    End Property

    ''' <summary>
    ''' Enables SendTimeUpdate. When it is False, that method does nothing.
    ''' </summary>
    Public Property MustSendTimeUpdate As Boolean
        Get
            MustSendTimeUpdate = mbMustSendTimeUpdate
        End Get
        Set(value As Boolean)
            mbMustSendTimeUpdate = value
        End Set
    End Property

    Public ReadOnly Property BeginConnectTime As Date
        Get
            BeginConnectTime = mdBeginConnectTime
        End Get
    End Property

    Public ReadOnly Property EndConnectTime As Date
        Get
            EndConnectTime = mdEndConnectTime
        End Get
    End Property

    Public Property ConnectTimeout As Integer
        Get
            ConnectTimeout = mnConnectTimeout
        End Get
        Set(value As Integer)
            mnConnectTimeout = value
        End Set
    End Property

    Public Property ReconnectInterval As Integer
        Get
            ReconnectInterval = mnReconnectInterval
        End Get
        Set(value As Integer)
            mnReconnectInterval = value
        End Set
    End Property

    Public Property DelayConnect As Integer
        Get
            DelayConnect = mnDelayConnect
        End Get
        Set(value As Integer)
            mnDelayConnect = value
        End Set
    End Property

    Public Property RequestConnectTime As Date
        Get
            RequestConnectTime = mdRequestConnectTime
        End Get
        Set(value As Date)
            mdRequestConnectTime = value
        End Set
    End Property

    ' Time when last time update was sent
    Public ReadOnly Property LastTimeUpdate As Date
        Get
            LastTimeUpdate = mdLastTimeUpdate
        End Get
    End Property

    ' Time when the client connected
    Public ReadOnly Property LastConnectTime As Date
        Get
            LastConnectTime = mdLastConnectTime
        End Get
    End Property

    ' Time when the client disconnected
    Public ReadOnly Property DisconnectTime As Date
        Get
            DisconnectTime = mdDisconnectTime
        End Get
    End Property

    ''' <summary>
    ''' Each attempt closes any previous socket and creates a fresh one. The begin time is stamped
    ''' only on the first attempt of a run, so CheckConnectStatus measures the timeout across all
    ''' retries until it fires.
    ''' </summary>
    Public Sub BeginConnect()
        moSockLock.AcquireWriterLock()
        Try
            mbConnecting = True
            CreateSocket()
            If mdBeginConnectTime = Date.MinValue Then
                mdBeginConnectTime = Now()
            End If
            ' The connection itself is the async state, so the shared ConnectCallback can route
            ' the completion back to this instance.
            moSocket.BeginConnect(moEndPoint, AddressOf ConnectCallback, Me)
            mdLastConnectTime = Now
        Finally
            moSockLock.ReleaseWriterLock()
        End Try
    End Sub

    'Called by Connection CheckStatus
    Public Sub EndConnect()
        ' Called from OnConnectCallback after the socket finishes connecting. The buffers are
        ' reallocated at default size only when the connect succeeded.
        moSockLock.AcquireWriterLock()
        Try
            mbConnecting = False
            mbConnected = moSocket.Connected
            If mbConnected Then
                ReDim mabyInBuf(DEF_IN_BUF_SIZE)
                ReDim mabyOutBuf(DEF_OUT_BUF_SIZE)
            End If
            mdEndConnectTime = Now()
        Finally
            moSockLock.ReleaseWriterLock()
        End Try
    End Sub

    ''' <summary>
    ''' Returns quietly while connected or while KeepAlive is set. Otherwise it throws a timeout
    ''' once the connect run has gone on too long.
    ''' </summary>
    Public Sub CheckConnectStatus()
        moSockLock.AcquireReaderLock()
        Try
            If mbConnected Then
                Exit Sub
            End If

            If mbKeepAlive Then
                Exit Sub
            End If

            ' For example, a run that began 31 seconds ago with ConnectTimeout 30 gives 31 > 30,
            ' so this throws. Clearing the begin time makes the next BeginConnect start a new run.
            If DateAndTime.DateDiff(DateInterval.Second, mdBeginConnectTime, Now()) > mnConnectTimeout Then
                mdBeginConnectTime = Date.MinValue
                Throw GetException(New CPriviNix("CheckConnectStatus", enuGardaRix.enuTimeout, "Connect timeout"))
            End If
        Finally
            moSockLock.ReleaseReaderLock()
        End Try
    End Sub

    ''' <summary>
    ''' Synchronous connect on a new socket, with the remote host prefixed to any exception message.
    ''' </summary>
    Public Sub Connect()
        moSockLock.AcquireWriterLock()
        Try
            CreateSocket()
            moSocket.Connect(moEndPoint)
            ReDim mabyInBuf(DEF_IN_BUF_SIZE)
            ReDim mabyOutBuf(DEF_OUT_BUF_SIZE)
        Catch e As Exception
            Throw GetException(e)
        Finally
            ' Runs on failure as well, so the attempt time is always recorded and the Connected
            ' flag matches the socket.
            mdLastConnectTime = Now
            mbConnected = moSocket.Connected
            moSockLock.ReleaseWriterLock()
        End Try
    End Sub

    ''' <summary>
    ''' Closes the socket and clears both buffers. Errors while closing are logged rather than
    ''' thrown, so callers on error paths can always call this.
    ''' </summary>
    Public Sub Disconnect()
        moSockLock.AcquireWriterLock()
        Try
            mbConnecting = False
            If mbConnected Then
                ' Close is skipped when the handle does not have a positive value.
                If moSocket.Handle.ToInt32 > 0 Then moSocket.Close()
                mbConnected = False
            ElseIf moSocket IsNot Nothing Then
                moSocket.Close()
            End If
        Catch e As Exception
            LogException(e)
        Finally
            ' Reset takes the writer lock itself, so it runs only after this method has released
            ' its own hold.
            mdDisconnectTime = Now
            moSockLock.ReleaseWriterLock()
            ' Make sure we're totally disconnected
            Reset(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' AcceptInput and SendOutput do nothing once this flag is set. Nothing in this class clears
    ''' it, and any buffered data is discarded.
    ''' </summary>
    Public Sub Cancel()
        moSockLock.AcquireWriterLock()
        Try
            mbCanceled = True
        Finally
            moSockLock.ReleaseWriterLock()
        End Try
        Reset(Nothing)
    End Sub

    ''' <summary>
    ''' Waits up to nTimeToWait microseconds for the socket to become readable, then appends
    ''' everything the socket reports as available to the input buffer. The writer lock is held for
    ''' the whole receive.
    ''' </summary>
    Public Sub AcceptInput(nTimeToWait As Integer)
        Dim nLenR As Integer
        Dim nLenA As Integer
        Dim bLocked As Boolean

        moSockLock.AcquireWriterLock()
        Try
            bLocked = True
            If (Not mbConnected) Or mbCanceled Then
                Exit Sub
            End If

            ' Poll takes microseconds. ReadInput passes 10000, which is 10 ms.
            If Not moSocket.Poll(nTimeToWait, SelectMode.SelectRead) Then
                Exit Sub
            End If

            ' Before we receive more data, we need to move existing data in the buffer
            ' to the beginning of the buffer and let it start at 0, otherwise we end
            ' getting into an endless loop.
            If mnInBufStart > 0 Then
                ' For example, with start 100 and length 20, the 20 unread bytes move to index 0,
                ' so the append below begins at index 20.
                Array.Copy(mabyInBuf, mnInBufStart, mabyInBuf, 0, mnInBufLen)
                mnInBufStart = 0
            End If

            nLenA = moSocket.Available

            '
            ' If moSocket.Available returns 0 it strongly suggests the socket has failed. If 
            ' the socket data was shutdown gracefully then a socket exception of a disconnect will be thrown
            ' by the next call to moSocket.Receive().
            ' If it is a non-graceful shut down then it is an error condition.
            ' The specific behaviors we've noted thus far are as follows.
            '   - On Network disconnect (remove network cable).  After a short period it will throw 
            '     an exception in the next call to moSocket.Receive().  Internet error.
            '   - On value of 0 at client or Server process forced exit (terminate in task manager).  Wait a short time, and you get
            '      an exception of an "Existing Connection forcibly closed by remote host" and then conn.Connected = False
            '   - At shutdown of SD at client, OT we get available() = 0, and readinput returns 645 bytes which equals the remaining
            '     data sent to the client.  A ton of error messages.
            '
            If nLenA = 0 Then
                ' Disconnect takes the writer lock itself, so the lock is released first. Clearing
                ' bLocked keeps the Finally block from releasing it twice.
                moSockLock.ReleaseWriterLock()
                bLocked = False
                Log("CConnection.AcceptInput", "{0}: No data on the socket (nLenA = 0, mnInBufStart = {1}, mnInBufLen = {2}). Socket was shutdown gracefully.", mnHandle, mnInBufStart, mnInBufLen)
                Disconnect()
                Exit Sub
            End If

            ' After compaction the start is 0. For example, 16000 unread bytes plus 1000 available
            ' gives 17000, which exceeds the 16385-byte array, so the array grows to 17000 bytes,
            ' as long as that stays within MaxInputBufferSize.
            If mnInBufStart + mnInBufLen + nLenA > mabyInBuf.Length Then
                If mnInBufStart + mnInBufLen + nLenA > mnMaxInputBufferSize Then
                    Throw New Exception(String.Format("CConnection.AcceptInput: Input buffer too large ({0} bytes).", mnInBufStart + mnInBufLen + nLenA))
                End If
                ' ReDim takes an upper bound, so subtracting one gives an array of exactly the
                ' needed length.
                ReDim Preserve mabyInBuf(mnInBufStart + mnInBufLen + nLenA - 1)
            End If

            nLenR = Receive(mabyInBuf, mnInBufStart + mnInBufLen, nLenA)

            ' The buffer length is left unchanged, so nothing partial is recorded.
            If nLenR <= 0 Then
                Log("CConnection.AcceptInput", "{0}: Receive didn't return any data (nLenR={1}), even data should be available on the socket.", mnHandle, nLenR)
                Exit Sub
            End If

            mnInBufLen += nLenR
            mdLastReadTime = Now
        Catch ex As ThreadAbortException
            moSockLock.ReleaseWriterLock()
            bLocked = False
            Disconnect()
        Catch e As Exception
            moSockLock.ReleaseWriterLock()
            bLocked = False
            LogException(e)
            Disconnect()
            Throw GetException(e)
        Finally
            If bLocked Then
                moSockLock.ReleaseWriterLock()
            End If
        End Try
    End Sub

    ' The caller must free oData
    Public Function GetInput(ByRef oCommData As CBinaryData, bConsume As Boolean) As Boolean
        Dim nCommLen As Integer
        Dim bLocked As Boolean

        ' Returns False and leaves oCommData untouched until a full frame is buffered. Otherwise
        ' it parses the frame from the unread start and, when bConsume is set, removes
        ' oCommData.Length bytes. For example, with 30 bytes buffered and a 24-byte frame, 6 bytes
        ' remain for the next call.
        moSockLock.AcquireReaderLock()

        Try
            bLocked = True
            If mnInBufLen < 4 Then
                Return False
            End If

            nCommLen = BitConverter.ToInt32(mabyInBuf, mnInBufStart)
            If (nCommLen <= 0) Or (mnInBufLen < nCommLen) Then Return False
            oCommData = New CBinaryData(mabyInBuf, mnInBufStart)
            ' A parsed message of zero length counts as no message, and nothing is consumed.
            If oCommData.Length = 0 Then Return False

            moSockLock.ReleaseReaderLock()
            bLocked = False

            ' Unlock so that later when we consume the data
            ' we avoid a dead lock
            If bConsume Then
                Consume(oCommData.Length)
            End If

            ' The reader lock was released above, so Finally sees bLocked False and does not
            ' release it again.
            Return True
        Catch ex As ThreadAbortException
            Throw ex
        Catch e As Exception
            If bLocked Then moSockLock.ReleaseReaderLock()
            bLocked = False
            LogException(e)
            Disconnect()
            Throw GetException(e)
        Finally
            If bLocked Then
                moSockLock.ReleaseReaderLock()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Hands back all unread input as raw bytes. When the unread data starts at 0, abyData is the
    ''' internal array itself and may be longer than nNumBytes. Otherwise it is a copy trimmed to
    ''' exactly the unread bytes.
    ''' </summary>
    Public Sub GetInput(ByRef abyData() As Byte, ByRef nNumBytes As Integer, bConsume As Boolean)
        moSockLock.AcquireReaderLock()
        Try
            If mnInBufStart = 0 Then
                abyData = mabyInBuf
            Else
                ReDim abyData(mnInBufLen - 1)
                Array.Copy(mabyInBuf, mnInBufStart, abyData, 0, mnInBufLen)
            End If
            nNumBytes = mnInBufLen
            moSockLock.ReleaseReaderLock()
        Catch e As Exception
            moSockLock.ReleaseReaderLock()
            LogException(e)
            Disconnect()
            Throw GetException(e)
        End Try

        ' Do this outside of the lock since it uses GetWriteLock
        If bConsume Then
            Consume(nNumBytes)
        End If
    End Sub

    ''' <summary>
    ''' Decodes all unread input as UTF-8. It returns Nothing and consumes nothing when the buffer
    ''' is empty.
    ''' </summary>
    Public Function GetInput(bConsume As Boolean) As String
        Dim nNumBytes As Integer
        ' Stays Nothing when the buffer is empty.
        GetInput = Nothing
        moSockLock.AcquireReaderLock()
        Try
            nNumBytes = mnInBufLen
            If mnInBufLen > 0 Then
                GetInput = Encoding.UTF8.GetString(mabyInBuf, mnInBufStart, mnInBufLen)
                moSockLock.ReleaseReaderLock()
                If bConsume Then
                    Consume(nNumBytes)
                End If
            Else
                moSockLock.ReleaseReaderLock()
            End If
        Catch e As Exception
            moSockLock.ReleaseReaderLock()
            LogException(e)
            Disconnect()
            Throw GetException(e)
        End Try
    End Function

    ''' <summary>
    ''' Like the UTF-8 overload but decodes as ASCII, and it leaves sData unchanged when the buffer
    ''' is empty.
    ''' </summary>
    Public Sub GetInput(ByRef sData As String, ByRef nNumBytes As Integer, bConsume As Boolean)
        moSockLock.AcquireReaderLock()
        Try
            nNumBytes = mnInBufLen
            If mnInBufLen > 0 Then
                sData = Encoding.ASCII.GetString(mabyInBuf, mnInBufStart, mnInBufLen)
                moSockLock.ReleaseReaderLock()
                If bConsume Then
                    Consume(nNumBytes)
                End If
            Else
                moSockLock.ReleaseReaderLock()
            End If
        Catch e As Exception
            moSockLock.ReleaseReaderLock()
            LogException(e)
            Disconnect()
            Throw GetException(e)
        End Try
    End Sub

    ''' <summary>
    ''' Removes bytes from the front of unread input, clamping the count to what is there. For
    ''' example, with 10 bytes unread, Consume(15) removes 10, and the start returns to 0 because
    ''' the buffer is now empty.
    ''' </summary>
    Public Sub Consume(nNumBytes As Integer)
        moSockLock.AcquireWriterLock()
        Try
            If nNumBytes > mnInBufLen Then nNumBytes = mnInBufLen
            mnInBufStart += nNumBytes
            mnInBufLen -= nNumBytes

            If mnInBufLen = 0 Then mnInBufStart = 0
        Finally
            moSockLock.ReleaseWriterLock()
        End Try
    End Sub

    ''' <summary>
    ''' Serializes the message and queues its bytes.
    ''' </summary>
    Public Sub QueueOutput(oData As CBinaryData)
        Dim abyTemp() As Byte

        abyTemp = oData.ToBinary
        QueueOutput(abyTemp, abyTemp.Length)
    End Sub

    ''' <summary>
    ''' Queues the string as UTF-8 bytes with no length prefix.
    ''' </summary>
    Public Sub QueueOutput(sData As String)
        Dim abyTemp As Byte()

        abyTemp = Encoding.UTF8.GetBytes(sData)
        QueueOutput(abyTemp, abyTemp.Length)
    End Sub

    ''' <summary>
    ''' Sends as much as the socket takes now and appends the unsent tail to the output buffer. When
    ''' not connected, nothing is sent and all of nNumBytes is buffered. Fails with an exception,
    ''' and then disconnects, if the buffer would exceed MaxOutputBufferSize.
    ''' </summary>
    Public Sub QueueOutput(ByRef abyData() As Byte, nNumBytes As Integer)
        Dim nSentBytes As Integer
        Dim nStart As Integer
        Dim bLocked As Boolean

        moSockLock.AcquireWriterLock()
        Try
            bLocked = True
            If mbConnected Then
                ' First send any pending output
                If (mnOutBufLen <> 0) And CanSend Then
                    nSentBytes = Send(mabyOutBuf, mnOutBufStart, mnOutBufLen)
                    If nSentBytes < 0 Then
                        Log("CConnection.QueueOutput", "{0}: First Send() returned negative value ({1}).", mnHandle, nSentBytes)
                        Exit Sub
                    End If
                    ' Remove the data we already sent
                    mnOutBufStart += nSentBytes
                    mnOutBufLen -= nSentBytes
                    If mnOutBufLen <= 0 Then
                        mnOutBufStart = 0
                        mnOutBufLen = 0
                    End If
                    mdLastWriteTime = Now
                End If

                ' Then send current data
                If (mnOutBufLen = 0) And CanSend Then
                    nSentBytes = Send(abyData, 0, nNumBytes)
                    If nSentBytes < 0 Then
                        Log("CConnection.QueueOutput", "{0}: Second Send() returned negative value ({1}).", mnHandle, nSentBytes)
                        Exit Sub
                    End If
                    ' For example, 1000 bytes with 600 accepted by the socket leaves nStart 600
                    ' and nNumBytes 400, and those 400 bytes are copied into the buffer.
                    nStart = nSentBytes
                    nNumBytes -= nSentBytes
                    mdLastWriteTime = Now
                End If
            End If

            ' Everything was sent directly, so nothing needs buffering.
            If nNumBytes = 0 Then Exit Sub

            ' Shifts the remaining bytes back to index 0, so the growth check and the append both
            ' work from offset 0.
            If mnOutBufStart > 0 Then
                Array.Copy(mabyOutBuf, mnOutBufStart, mabyOutBuf, 0, mnOutBufLen)
                mnOutBufStart = 0
            End If

            ' Growth works as in AcceptInput. For example, 16000 pending bytes plus 1000 new gives
            ' 17000, so the array grows to exactly 17000 bytes.
            If mnOutBufLen + nNumBytes > mabyOutBuf.Length Then
                If mnOutBufLen + nNumBytes > mnMaxOutputBufferSize Then
                    Throw New Exception(String.Format("CConnection.QueueOutput: Output buffer too large ({0} bytes).", mnOutBufLen + nNumBytes))
                End If
                ReDim Preserve mabyOutBuf(mnOutBufLen + nNumBytes - 1)
            End If
            ' Copies from nStart, so bytes already sent directly are not queued a second time.
            Array.Copy(abyData, nStart, mabyOutBuf, mnOutBufLen, nNumBytes)
            mnOutBufLen += nNumBytes
        Catch ex As ThreadAbortException
            moSockLock.ReleaseWriterLock()
            bLocked = False
            Disconnect()
        Catch e As Exception
            moSockLock.ReleaseWriterLock()
            bLocked = False
            LogException(e)
            Disconnect()
            Throw GetException(e)
        Finally
            If bLocked Then
                moSockLock.ReleaseWriterLock()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Makes one non-blocking attempt to drain the output buffer, and is meant to be called
    ''' repeatedly. An empty buffer triggers the DisconnectWhenFlushed shutdown. A buffer that is
    ''' not empty is sent only when CanSend reports the socket writable within 1 ms.
    ''' </summary>
    Public Sub SendOutput()
        Dim nLenS As Integer
        Dim bLocked As Boolean

        moSockLock.AcquireWriterLock()
        Try
            bLocked = True
            If (Not mbConnected) Or mbCanceled Then
                Exit Sub
            End If

            If mnOutBufLen = 0 Then
                If mbDisconnectWhenFlushed Then
                    Log("CConnection.SendOutput", "{0}:  Disconnecting because DisconnectWhenFlushed is set.", mnHandle)
                    moSockLock.ReleaseWriterLock()
                    bLocked = False
                    Disconnect()
                End If
                mnOutBufStart = 0
            ElseIf CanSend Then
                ' A partial send moves the start forward, and the rest waits for the next call.
                nLenS = Send(mabyOutBuf, mnOutBufStart, mnOutBufLen)
                If nLenS < 0 Then
                    Log("CConnection.SendOutput", "{0}:  Send returned negative result ({1}).", mnHandle, nLenS)
                    Exit Sub
                End If
                ' Remove the data we already sent
                mnOutBufStart += nLenS
                mnOutBufLen -= nLenS
                If mnOutBufLen <= 0 Then
                    mnOutBufStart = 0
                    mnOutBufLen = 0
                End If
                mdLastWriteTime = Now
            End If
        Catch ex As ThreadAbortException
            moSockLock.ReleaseWriterLock()
            bLocked = False
            Disconnect()
        Catch e As Exception
            moSockLock.ReleaseWriterLock()
            bLocked = False
            LogException(e)
            Disconnect()
            Throw GetException(e)
        Finally
            If bLocked Then
                moSockLock.ReleaseWriterLock()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Blocks until the output buffer is empty. Each round waits up to one second, 1000000
    ''' microseconds, for writability and throws if the socket stays unwritable. That exception then
    ''' closes the connection through the catch below.
    ''' </summary>
    Public Sub FlushOutput()
        Dim nLenS As Integer
        Dim bLocked As Boolean

        moSockLock.AcquireWriterLock()
        Try
            bLocked = True
            If Not mbConnected Then
                Exit Sub
            End If
            While mnOutBufLen <> 0
                If Not moSocket.Poll(1000000, SelectMode.SelectWrite) Then
                    Throw New Exception("SelectWrite for socket timeout.")
                End If
                nLenS = Send(mabyOutBuf, mnOutBufStart, mnOutBufLen)
                If nLenS < 0 Then
                    Exit While
                End If
                mnOutBufStart += nLenS
                mnOutBufLen -= nLenS
                If mnOutBufLen = 0 Then
                    mnOutBufStart = 0
                End If
                ' A 1 ms pause between sends, so the loop does not spin while the socket drains.
                Thread.Sleep(1)
            End While
        Catch ex As ThreadAbortException
            moSockLock.ReleaseWriterLock()
            bLocked = False
            Disconnect()
        Catch e As Exception
            moSockLock.ReleaseWriterLock()
            bLocked = False
            LogException(e)
            Disconnect()
            Throw GetException(e)
        Finally
            If bLocked Then
                moSockLock.ReleaseWriterLock()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Queues a system message carrying the current UTC time, at most once every 10 seconds.
    ''' Because the last update time starts at Date.MinValue, the first call always sends.
    ''' </summary>
    Public Sub SendTimeUpdate()
        If mbMustSendTimeUpdate Then
            ' For example, a last update 7 seconds ago exits here, while one 12 seconds ago sends
            ' again.
            If DateAndTime.DateDiff(DateInterval.Second, mdLastTimeUpdate, Now()) < 10 Then Exit Sub

            Dim oData As New CBinaryData
            mdLastTimeUpdate = Now
            oData.Type = enmCommType.enuSystem
            oData.SetDate(1, mdLastTimeUpdate.ToUniversalTime())
            QueueOutput(oData)
        End If
    End Sub

    ''' <summary>
    ''' Field 1 carries the error code as a byte and field 2 the text. ReceiveFile turns such a
    ''' message back into an exception.
    ''' </summary>
    Public Sub SendError(nError As enuGardaRix, sDescription As String)
        Dim oData As New CBinaryData

        oData.Type = enmCommType.enuError
        oData.SetByte(1, CByte(nError))
        oData.SetString(2, sDescription)
        QueueOutput(oData)
    End Sub

    ''' <summary>
    ''' Sends the file as a header with its name, length and zipped flag, then numbered packets,
    ''' then an end marker with the packet count. With bBlock set, each message goes straight out on
    ''' a socket made blocking for the duration. Otherwise it passes through the output buffer with
    ''' back-pressure. On failure the error is sent to the peer and then rethrown.
    ''' </summary>
    Public Sub SendFile(sFileName As String, bZipped As Boolean, bBlock As Boolean, oThread As CThread)
        Dim oFile As FileStream = Nothing
        Dim oData As New CBinaryData
        Dim nPacketNo As Integer
        ' Bound 4096 gives 4097 bytes of file data per packet. The serialized messages are written
        ' into abyBuf.
        Dim abyData(4096) As Byte
        Dim abyBuf(8192) As Byte
        Dim bBlocking As Boolean
        Dim nNumBytesRead As Integer
        Dim nStartByte As Integer
        Dim nSize As Integer

        Try
            oFile = New FileStream(sFileName, FileMode.Open, FileAccess.Read)
            ' The socket's previous blocking mode is saved, and the Finally block restores it.
            If bBlock Then
                bBlocking = moSocket.Blocking
                moSocket.Blocking = True
            End If

            ' Setup header info
            oData.Type = enmCommType.enuFileHeader
            oData.SetString(1, Path.GetFileName(sFileName))
            oData.SetInt(2, CInt(oFile.Length))
            oData.SetByte(3, CByte(bZipped))

            If bBlock Then
                nSize = oData.ToBinary(abyBuf, 0)
                moSockLock.AcquireWriterLock()
                Try
                    ' A blocking send that accepts fewer bytes than asked is treated as fatal,
                    ' because the peer would otherwise receive a truncated frame.
                    If moSocket.Send(abyBuf, 0, nSize, SocketFlags.None) <> nSize Then
                        Throw GetException(New CPriviNix(enuEventClass.enuFatal, enuEventCategory.enuData, "CConnection.SendFile", enuGardaRix.enuWinSock, "Failed to send the entire buffer to the client."))
                    End If
                Finally
                    moSockLock.ReleaseWriterLock()
                End Try
            Else
                ' bFlush False only waits while the output buffer is more than half full.
                SendFileOutput(False, oData, oThread)
            End If

            Do
                ' The packet records its starting offset, and the receiver checks it against its
                ' own file position.
                nStartByte = CInt(oFile.Position)
                nNumBytesRead = oFile.Read(abyData, 0, abyData.Length)
                If nNumBytesRead = 0 Then Exit Do

                ' A short final read shrinks the array, so field 4 carries only the bytes actually
                ' read.
                If nNumBytesRead <> abyData.Length Then
                    ReDim Preserve abyData(nNumBytesRead - 1)
                End If

                ' Setup data
                oData.Reset()
                oData.Type = CByte(enmCommType.enuFilePacket)
                ' Packets are numbered from 1. For example, a 10000-byte file yields packets 1, 2
                ' and 3 with 4097, 4097 and 1806 bytes.
                oData.SetInt(1, nPacketNo + 1)
                oData.SetInt(2, nNumBytesRead)
                oData.SetInt(3, nStartByte)
                oData.SetByteArray(4, abyData)

                If bBlock Then
                    nSize = oData.ToBinary(abyBuf, 0)
                    moSockLock.AcquireWriterLock()
                    Try
                        If moSocket.Send(abyBuf, 0, nSize, SocketFlags.None) <> nSize Then
                            Throw GetException(New CPriviNix(enuEventClass.enuFatal, enuEventCategory.enuData, "CConnection.SendFile", enuGardaRix.enuWinSock, "Failed to send the entire buffer to the client."))
                        End If
                    Finally
                        moSockLock.ReleaseWriterLock()
                    End Try
                Else
                    SendFileOutput(False, oData, oThread)
                End If
                nPacketNo += 1
                ' Pauses through the caller's thread object between packets.
                oThread.Sleep(1)
            Loop

            ' Send last packet marker
            oData.Reset()
            ' nPacketNo now equals the number of packets sent, which ReceiveFile compares with its
            ' own count.
            oData.Type = CByte(enmCommType.enuEndFile)
            oData.SetString(1, Path.GetFileName(sFileName))
            oData.SetInt(2, nPacketNo)

            If bBlock Then
                nSize = oData.ToBinary(abyBuf, 0)
                moSockLock.AcquireWriterLock()
                Try
                    If moSocket.Send(abyBuf, 0, nSize, SocketFlags.None) <> nSize Then
                        Throw GetException(New CPriviNix(enuEventClass.enuFatal, enuEventCategory.enuData, "CConnection.SendFile", enuGardaRix.enuWinSock, "Failed to send the entire buffer to the client."))
                    End If
                Finally
                    moSockLock.ReleaseWriterLock()
                End Try
            Else
                SendFileOutput(False, oData, oThread)
            End If
        Catch e As CPriviNix
            SendError(e.ErrorCode, e.Message)
            Throw GetException(e)
        Catch e As Exception
            If TypeOf e Is SocketException Then
                SendError(enuGardaRix.enuInternetError, e.Message)
            Else
                SendError(enuGardaRix.enuSystemException, e.Message)
            End If
            Throw GetException(e)
        Finally
            ' File and blocking mode are restored on every exit path.
            If bBlock Then moSocket.Blocking = bBlocking
            If oFile IsNot Nothing Then oFile.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Queues one message and, if the output buffer is too full, keeps calling SendOutput until it
    ''' drains. With bFlush False it waits while the buffer is above half of MaxOutputBufferSize.
    ''' With True it waits until the buffer is empty. It throws if the connection drops, or if the
    ''' buffer length does not change within a check window.
    ''' </summary>
    Private Sub SendFileOutput(bFlush As Boolean, oData As CBinaryData, oThread As CThread)
        Dim nOutBufLen As Integer
        Dim nBufferLen As Integer
        Dim nLastTicks As Long
        Dim bLoop As Boolean
        Dim nFiveMin As Long

        ' 300,000,000 ticks; at 100 ns per tick this window is 30 seconds.
        nFiveMin = 5 * 60 * 1000 * 1000
        QueueOutput(oData)

        nBufferLen = OutputBufferLength
        nOutBufLen = nBufferLen
        nLastTicks = Now.Ticks
        If bFlush Then
            bLoop = nBufferLen > 0
        Else
            ' With the default maximum of 1048576, this loops while more than 524288 bytes are
            ' pending.
            bLoop = nBufferLen > (mnMaxOutputBufferSize \ 2)
        End If

        Do While bLoop
            SendOutput()
            If Not Connected Then
                Throw GetException(New CPriviNix(enuGardaRix.enuWinSock, "Client connection no longer connected."))
            End If

            nBufferLen = OutputBufferLength

            ' Check to see if the buffer is decreasing or not
            If Now.Ticks - nLastTicks > nFiveMin Then
                If nBufferLen = nOutBufLen Then
                    Throw GetException(New CPriviNix("SendFileOutput", enuGardaRix.enuTimeout, "Sending data to client very slow. Disconnected from the server."))
                Else
                    nOutBufLen = nBufferLen
                    nLastTicks = Now.Ticks
                End If
            End If

            oThread.Sleep(1)

            If bFlush Then
                bLoop = nBufferLen > 0
            Else
                bLoop = nBufferLen > (mnMaxOutputBufferSize \ 2)
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Reads messages until the end marker and writes the packets to a file named by the header
    ''' inside sPath. System messages are ignored, and an error message becomes an exception. Any
    ''' failure logs the error, disconnects and rethrows. The Finally block then closes the partly
    ''' written file.
    ''' </summary>
    Public Sub ReceiveFile(sPath As String, nTimeout As TimeSpan, ByRef sFileName As String, ByRef bZipped As Boolean)
        Dim nNumBytes As Integer
        Dim oFile As FileStream = Nothing
        Dim oData As New CBinaryData
        Dim abyData() As Byte
        Dim nNumBytesRead As Integer
        Dim nPacketNumber As Integer
        Dim nReceivedPacketNumber As Integer
        Dim nReceivedOffset As Integer
        Dim nFileOffset As Integer
        Dim nTotalPacketsSent As Integer

        Try
            Do
                ' Wait for the Header
                ReadInput(nTimeout, oData)
                ' ReadInput blocks for each full message. nTimeout applies per message, not to the
                ' whole transfer.
                Select Case oData.Type
                    Case enmCommType.enuSystem
                        ' Do nothing yet, an update to show that we received the file
                    Case enmCommType.enuFileHeader
                        sFileName = oData.GetString(1)
                        nNumBytes = oData.GetInt(2)
                        nFileOffset = oData.GetInt(4)
                        bZipped = oData.GetByte(3)
                        ' The received name must be a bare file name with no directory part, and
                        ' not "." or "..", so the file is created directly inside sPath.
                        If String.IsNullOrEmpty(sFileName) OrElse sFileName <> Path.GetFileName(sFileName) OrElse sFileName = "." OrElse sFileName = ".." Then
                            Throw GetException(New CPriviNix(enuEventClass.enuFatal, enuEventCategory.enuData, "CCommData.ReceiveFile", enuGardaRix.enuInternetError, "Invalid file name received"))
                        End If
                        ' FileMode.Create overwrites an existing file of the same name.
                        oFile = New FileStream(sPath & "\" & sFileName, FileMode.Create)
                    Case enmCommType.enuFilePacket
                        nReceivedPacketNumber = oData.GetInt(1)
                        ' Numbers must rise by exactly one from 0. For example, after packet 1,
                        ' receiving packet 3 throws.
                        If nReceivedPacketNumber - nPacketNumber <> 1 Then
                            Throw GetException(New CPriviNix(enuEventClass.enuFatal, enuEventCategory.enuData, "CCommData.ReceiveFile", enuGardaRix.enuInternetError, "Packets received in wrong order"))
                        End If
                        nReceivedOffset = oData.GetInt(3)
                        ' The sender's starting offset must equal the bytes written so far, so a
                        ' lost or repeated packet is caught.
                        If oFile.Position <> nReceivedOffset Then
                            Throw GetException(New CPriviNix(enuEventClass.enuFatal, enuEventCategory.enuData, "CCommData.ReceiveFile", enuGardaRix.enuInternetError, "Server/client file offset doesn't match"))
                        End If
                        nNumBytesRead = oData.GetInt(2)
                        abyData = oData.GetByteArray(4)
                        If abyData.Length <> nNumBytesRead Then
                            Throw GetException(New CPriviNix(enuEventClass.enuFatal, enuEventCategory.enuData, "CCommData.ReceiveFile", enuGardaRix.enuInternetError, "Bad data/packet length received"))
                        End If
                        oFile.Write(abyData, 0, abyData.Length)
                        nTotalPacketsSent += 1

                        nPacketNumber = nReceivedPacketNumber
                        ' For example, the second 4097-byte packet starts at offset 4097, so it
                        ' reports 8194 bytes transferred.
                        RaiseEvent FileReceiveProgress(Me, nNumBytes, nReceivedOffset + nNumBytesRead)
                    Case enmCommType.enuEndFile
                        ' Checks the written length against the size announced in the header
                        ' before checking the packet count.
                        If nNumBytes <> oFile.Length Then
                            Throw GetException(New CPriviNix(enuEventClass.enuFatal, enuEventCategory.enuData, "CCommData.ReceiveFile", enuGardaRix.enuInternetError, "Bad data/packet length received"))
                        End If
                        If oData.GetInt(2) <> nTotalPacketsSent Then
                            Throw GetException(New CPriviNix(enuEventClass.enuFatal, enuEventCategory.enuData, "CCommData.ReceiveFile", enuGardaRix.enuInternetError, "Not all packets received"))
                        End If
                        oFile.Close()
                        oFile = Nothing
                        Exit Do
                    Case enmCommType.enuError
                        ' The peer's SendError message becomes a local exception carrying its code
                        ' and text.
                        Throw GetException(New CPriviNix(oData.GetByte(1), oData.GetString(2)))
                End Select
            Loop
        Catch e As Exception
            LogException(GetException(e))
            Disconnect()
            Throw GetException(e)
        Finally
            If oFile IsNot Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Clears both buffers back to default size under the writer lock. When bProcessData is True
    ''' and the connection is up, it first flushes pending output and discards whatever input the
    ''' socket has ready. Disconnect and Cancel pass Nothing, which is False, so they only clear.
    ''' </summary>
    Public Sub Reset(bProcessData As Boolean)
        Dim abyBuf() As Byte
        Dim bLocked As Boolean

        Try
            If bProcessData And Connected() Then
                FlushOutput()
                moSockLock.AcquireWriterLock()
                bLocked = True
                ' Waits at most 1 ms, 1000 microseconds, for unread socket data. That data is read
                ' and thrown away, not added to the buffer.
                If moSocket.Poll(1000, SelectMode.SelectRead) Then
                    If moSocket.Available > 0 Then
                        abyBuf = New Byte(moSocket.Available - 1) {}
                        moSocket.Receive(abyBuf, abyBuf.Length, SocketFlags.None)
                    End If
                End If
            End If

            ' The flush path already holds the writer lock. Otherwise it is taken here, so the
            ' buffer reset is always done under the lock.
            If Not bLocked Then
                moSockLock.AcquireWriterLock()
                bLocked = True
            End If
            ResetInput()
            ResetOutput()
        Finally
            If bLocked Then moSockLock.ReleaseWriterLock()
        End Try
    End Sub

    ''' <summary>
    ''' Builds an endpoint from an address or a host name, taking the first address DNS returns. An
    ''' empty sHost makes Chars(0) throw.
    ''' </summary>
    Public Shared Function EndPoint(sHost As String, nPort As Integer) As IPEndPoint
        Dim oAddress As IPAddress

#If DEBUG Then
        Log("TCPConnection.EndPoint", "Enter")
#End If

        ' A leading digit suggests a literal address. A host name that also starts with a digit
        ' fails to parse and falls back to DNS.
        If Char.IsDigit(sHost.Chars(0)) Then
            ' Try interpreting the IP Address directly, then try GetHostByName
            Try
                oAddress = IPAddress.Parse(sHost)
            Catch e As Exception
                oAddress = Dns.GetHostEntry(sHost).AddressList(0)
            End Try
        Else
            oAddress = Dns.GetHostEntry(sHost).AddressList(0)
        End If

#If DEBUG Then
        Log("TCPConnection.EndPoint", "Exit")
#End If

        Return New IPEndPoint(oAddress, nPort)
    End Function

#End Region

#Region " Protected properties/methods "

    ''' <summary>
    ''' True when the socket is connected and becomes writable within 1000 microseconds, 1 ms. Every
    ''' send path checks it first.
    ''' </summary>
    Private ReadOnly Property CanSend() As Boolean
        Get
            If moSocket.Connected Then
                CanSend = moSocket.Poll(1000, SelectMode.SelectWrite)
            Else
                CanSend = False
            End If
        End Get
    End Property

    ' This should not be locked
    Private Function Send(ByRef abyData() As Byte, nOffset As Integer, nCount As Integer) As Integer
        ' Returns the number of bytes the socket accepted. On the non-blocking server socket this
        ' can be fewer than nCount.
        Send = moSocket.Send(abyData, nOffset, nCount, SocketFlags.None)
    End Function

    ' This should not be locked
    Private Function Receive(ByRef abyBuffer() As Byte, nOffset As Integer, nCount As Integer) As Integer
        Receive = moSocket.Receive(abyBuffer, nOffset, nCount, SocketFlags.None)
    End Function

    ''' <summary>
    ''' Replaces the input buffer with a fresh default-size array, so any growth from earlier
    ''' traffic is dropped.
    ''' </summary>
    Private Sub ResetInput()
        ReDim mabyInBuf(DEF_IN_BUF_SIZE)
        mnInBufLen = 0
        mnInBufStart = 0
    End Sub

    Private Sub ResetOutput()
        ReDim mabyOutBuf(DEF_OUT_BUF_SIZE)
        mnOutBufLen = 0
        mnOutBufStart = 0
    End Sub

    ''' <summary>
    ''' Called whenever a socket is created. The kernel send and receive buffers are sized at half
    ''' the current maximum sizes of the matching local buffers.
    ''' </summary>
    Private Sub SetSocketOptions()
        Dim nBufSize As Integer
        With moSocket
            'In Visual Basic use: SO_DONTLINGER.
            'DontLinger socket option 
            'to permit a socket to remain open for a specified 
            'amount of time after the Close method is invoked.
            'As this socket option requires a timeout to be specified, 
            'the LingerOption class is used.
            '
            'A socket specified to be a dont-linger socket after 
            'Close is called will block for a system-default amount 
            'of time and try to send any unsent data. If no data 
            'is successfully sent in the default time, the connection 
            'is closed, the socket is deallocated and the function 
            'returns to the caller. This is the default system behavior, 
            'if LingerOption has not been specified in your code.
            .SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.DontLinger, 1)
            ' With the default maximum of 1048576, each kernel buffer is set to 524288 bytes.
            nBufSize = CInt(mnMaxOutputBufferSize / 2)
            .SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendBuffer, nBufSize)
            nBufSize = CInt(mnMaxInputBufferSize / 2)
            .SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveBuffer, nBufSize)
        End With
    End Sub

    ''' <summary>
    ''' Finishes the async connect. A failure is logged and closes the socket, which leaves
    ''' Connected False.
    ''' </summary>
    Private Sub OnConnectCallback(ar As IAsyncResult)
        Try
            ' Don't overwrite mdEndConnectTime and mdBeginConnectTime
            ' set in EndConnect and BeginConnect respectively
            moSocket.EndConnect(ar)
            EndConnect()
        Catch e As Exception
            LogException(e)
            Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' Shared entry point for BeginConnect. It recovers the instance from AsyncState and forwards
    ''' the result.
    ''' </summary>
    Private Shared Sub ConnectCallback(ar As IAsyncResult)
        Dim poSelf As CConnection

        poSelf = DirectCast(ar.AsyncState, CConnection)
        poSelf.OnConnectCallback(ar)
    End Sub

    ''' <summary>
    ''' Any previous socket is closed first, so a reconnect never leaves the old handle open. The
    ''' new socket uses the endpoint's address family.
    ''' </summary>
    Private Sub CreateSocket()
        ' Create new socket
        ' If connecting to server - use this one
        If moSocket IsNot Nothing Then moSocket.Close()
        moSocket = New Socket(moEndPoint.Address.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
        SetRemoteHost()
        SetSocketOptions()
    End Sub

    ''' <summary>
    ''' Blocks until a full framed message is buffered, then returns it and consumes it. It throws
    ''' if the connection drops or nTimeout passes before a message arrives.
    ''' </summary>
    Public Sub ReadInput(nTimeout As TimeSpan, ByRef oInput As CBinaryData)
        Dim dTimeout As Date = Now

        oInput = Nothing
        While Not HasPendingCommData
            'buffer to see if theres commData to be consumed
            If Not Connected Then
                'if not connected to the server/socket then..
                Throw GetException(New CPriviNix(enuGardaRix.enuServerDisconnect, "Disconnected from server."))
            End If
            ' The timeout counts from entry. Because each AcceptInput waits up to 10 ms, it can be
            ' overrun by about that much.
            If nTimeout < Date.Now.Subtract(dTimeout) Then
                Throw GetException(New CPriviNix("ReadInput", enuGardaRix.enuTimeout, "Socket read timeout."))
            End If
            AcceptInput(10000)
            'waiting for the connection to have input
        End While
        ' HasPendingCommData was True above, so GetInput finds a full frame here, unless another
        ' thread consumed it in between.
        GetInput(oInput, True)
    End Sub

    ''' <summary>
    ''' Same as ReadInput but leaves the message in the buffer, so the next ReadInput or PeekInput
    ''' returns it again.
    ''' </summary>
    Friend Sub PeekInput(nTimeout As TimeSpan, ByRef oInput As CBinaryData)
        Dim dTimeout As Date = Now

        oInput = Nothing
        While Not HasPendingCommData
            If Not Connected Then
                Throw GetException(New CPriviNix(enuGardaRix.enuServerDisconnect, "Disconnected from server."))
            End If
            If nTimeout < Date.Now.Subtract(dTimeout) Then
                Throw GetException(New CPriviNix("ReadInput", enuGardaRix.enuTimeout, "Socket read timeout."))
            End If
            AcceptInput(10000)
        End While
        GetInput(oInput, False)
    End Sub

    ''' <summary>
    ''' Stores the endpoint's address as text for messages. "N/A" is used when there is no endpoint.
    ''' </summary>
    Private Sub SetRemoteHost()
        If moEndPoint Is Nothing Then
            msRemoteHost = "N/A"
        Else
            Dim oIPAddress As IPAddress = IPAddress.Parse(moEndPoint.Address.ToString)
            msRemoteHost = oIPAddress.ToString
        End If
    End Sub

    ''' <summary>
    ''' Prefixes the format string with the source and a colon, then hands it to the shared logger
    ''' with the arguments.
    ''' </summary>
    Private Shared Sub Log(sSource As String, sFormat As String, ParamArray aoArg() As Object)
        CallaRo.modOTError.Log(sSource & ": " & sFormat, aoArg)
    End Sub

    ''' <summary>
    ''' Logs the error with the remote host prefixed by GetException.
    ''' </summary>
    Private Sub LogException(e As Exception)
        CallaRo.modOTError.LogException(GetException(e), True)
    End Sub

    Private Function GetException(e As Exception) As Exception
        If TypeOf e Is CPriviNix Then
            ' The remote host is prefixed to the message and the original is kept as the inner
            ' exception. A CPriviNix stays a CPriviNix, so callers catching that type still
            ' match.
            GetException = New CPriviNix(msRemoteHost & " - " & e.Message, e)
        Else
            ' Other exception types become a plain Exception with the original as inner exception.
            ' For example, a SocketException raised here can no longer be caught by that type,
            ' only through InnerException.
            GetException = New Exception(msRemoteHost & " - " & e.Message, e)
        End If
    End Function
#End Region

#Region " Interface members "

    ''' <summary>
    ''' Orders two connections by ascending Handle. Equal handles compare as 0. Both arguments must
    ''' be CConnection, or DirectCast throws.
    ''' </summary>
    Private Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim oConnX As CConnection
        Dim oConnY As CConnection

        oConnX = DirectCast(x, CConnection)
        oConnY = DirectCast(y, CConnection)

        If oConnX.Handle < oConnY.Handle Then
            Compare = -1
        ElseIf oConnX.Handle = oConnY.Handle Then
            Compare = 0
        Else
            Compare = 1
        End If
    End Function
#End Region


End Class
