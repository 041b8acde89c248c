' An application exception that carries an event class, an event category and an error code
' alongside its message. When only a code or message is given, the constructors fill in the normal
' class and the other category. Shared helpers walk an exception's InnerException chain to find a
' given code, a socket exception or the deepest cause. They also sort codes into protocol,
' internet and runtime groups and build wrapped exceptions whose CPriviNix classification survives
' wrapping. ErrorCodeToString supplies the default message text used by the code-only constructor.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports CallaRo.modLocalize

''' <summary>
''' ComVisible(False) hides this exception type from COM clients, unlike the COM classes that use
''' it.
''' </summary>
<ComVisible(False)> Public Class CPriviNix : Inherits ApplicationException
    Private mnClass As enuEventClass
    Private mnCategory As enuEventCategory
    Private mnErrorCode As enuGardaRix

    Public Sub New(ByVal nClass As enuEventClass, ByVal nCategory As enuEventCategory, _
                    ByVal sSource As String, ByVal nErrorCode As enuGardaRix, ByVal sMessage As String)
        MyBase.New(sMessage)
        Me.Source = sSource
        mnClass = nClass
        mnCategory = nCategory
        mnErrorCode = nErrorCode
    End Sub

    Public Sub New(ByVal nClass As enuEventClass, ByVal nCategory As enuEventCategory, _
                    ByVal sSource As String, ByVal nErrorCode As enuGardaRix, ByVal sMessage As String, ByVal oInnerException As Exception)
        MyBase.New(sMessage, oInnerException)
        Me.Source = sSource
        mnClass = nClass
        mnCategory = nCategory
        mnErrorCode = nErrorCode
    End Sub

    Public Sub New(ByVal sSource As String, ByVal nErrorCode As enuGardaRix, ByVal sMessage As String)
        MyBase.New(sMessage)
        Me.Source = sSource
        mnClass = enuEventClass.enuNormal
        mnCategory = enuEventCategory.enuOther
        mnErrorCode = nErrorCode
    End Sub

    ''' <summary>
    ''' Source is not assigned here, so it keeps whatever the base Exception reports.
    ''' </summary>
    Public Sub New(ByVal nErrorCode As enuGardaRix, ByVal sMessage As String)
        MyBase.New(sMessage)
        mnClass = enuEventClass.enuNormal
        mnCategory = enuEventCategory.enuOther
        mnErrorCode = nErrorCode
    End Sub

    ''' <summary>
    ''' Copies the classification only from a direct inner CPriviNix. Deeper ones are not
    ''' searched, and any other inner exception gives enuUnknown.
    ''' </summary>
    Public Sub New(ByVal sMessage As String, ByVal oInnerException As Exception)
        MyBase.New(sMessage, oInnerException)
        If TypeOf oInnerException Is CPriviNix Then
            mnClass = DirectCast(oInnerException, CPriviNix).ExceptionClass
            mnCategory = DirectCast(oInnerException, CPriviNix).Category
            mnErrorCode = DirectCast(oInnerException, CPriviNix).ErrorCode
        Else
            mnClass = enuEventClass.enuNormal
            mnCategory = enuEventCategory.enuOther
            mnErrorCode = enuGardaRix.enuUnknown
        End If
    End Sub

    ''' <summary>
    ''' The message is derived from the code, for example enuTimeout gives the TL("Timeout") text.
    ''' </summary>
    Public Sub New(ByVal nErrorCode As enuGardaRix)
        MyBase.New(ErrorCodeToString(nErrorCode))
        mnClass = enuEventClass.enuNormal
        mnCategory = enuEventCategory.enuOther
        mnErrorCode = nErrorCode
    End Sub

    Public ReadOnly Property ExceptionClass() As enuEventClass
        Get
            Return mnClass
        End Get
    End Property
    Public ReadOnly Property Category() As enuEventCategory
        Get
            Return mnCategory
        End Get
    End Property
    Public ReadOnly Property ErrorCode() As enuGardaRix
        Get
            Return mnErrorCode
        End Get
    End Property

    ''' <summary>
    ''' Walks from e through each InnerException and returns True at the first CPriviNix whose code
    ''' matches; a Nothing e gives False at once. Unlike IsGardaRix, it passes over a CPriviNix with
    ''' a different code, so a matching one deeper in the chain is still found.
    ''' </summary>
    Public Shared Function IsPriviNix(ByVal e As Exception, ByVal nErrorCode As enuGardaRix) As Boolean
        While Not e Is Nothing
            If TypeOf e Is CPriviNix AndAlso DirectCast(e, CPriviNix).ErrorCode = nErrorCode Then
                Return True
            End If
            e = e.InnerException
        End While

        Return False
    End Function

    Public Shared Function ErrorCodeToString(ByVal nError As enuGardaRix) As String
        ' Codes with no case of their own, such as enuInternetError, enuConfigError, enuBadData
        ' and enuInvalidArgument, fall to Case Else, which puts the enum name into the text.
        Select Case nError
            Case enuGardaRix.enuNoError
                Return TL("No error")
            Case enuGardaRix.enuNotInitialized
                Return TL("Not initialized")
            Case enuGardaRix.enuUserAbort
                Return TL("User abort")
            Case enuGardaRix.enuServerNotAvailable
                Return TL("Server not available")
            Case enuGardaRix.enuDistrServerNotAvailable
                Return TL("Distribution server not available")
            Case enuGardaRix.enuMarketScansServerNotAvailable
                Return TL("MarketScans server not available")
            Case enuGardaRix.enuOmniVestServerNotAvailable
                Return TL("OmniVest server not available")
            Case enuGardaRix.enuHistServerNotAvailable
                Return TL("Historical server not available")
            Case enuGardaRix.enuServerBusy
                Return TL("Server busy")
            Case enuGardaRix.enuInvalidUserPassword
                Return TL("Invalid user name or password")
            Case enuGardaRix.enuInvalidCookie
                Return TL("Invalid cookie")
            Case enuGardaRix.enuAccountViolation
                Return TL("Another user connected using the same account")
            Case enuGardaRix.enuAccessDenied
                Return TL("Access Denied")
            Case enuGardaRix.enuNotEntitled
                Return TL("Not entitled")
            Case enuGardaRix.enuInvalidSymbol
                Return TL("Invalid symbol")
            Case enuGardaRix.enuTooManySymbols
                Return TL("Too many symbols")
            Case enuGardaRix.enuTimeout
                Return TL("Timeout")
            Case enuGardaRix.enuWinSock
                Return TL("Winsock error")
            Case enuGardaRix.enuOutOfMemory
                Return TL("Out of memory")
            Case enuGardaRix.enuSystemException
                Return TL("System error")
            Case enuGardaRix.enuParsingError
                Return TL("Parsing error")
            Case enuGardaRix.enuInvalidPC
                Return TL("Invaliad periodicity/compression")
            Case enuGardaRix.enuNoDataAvailable
                Return TL("No data available")
            Case enuGardaRix.enuNotConnected
                Return TL("Not connected")
            Case enuGardaRix.enuServerDisconnect
                Return TL("Disconnected from server")
            Case enuGardaRix.enuUnknown
                Return TL("Unknown error")
            Case Else
                Return TL("Unknown error ({0})", nError.ToString)
        End Select

    End Function

    Public Overrides Function ToString() As String
        ' The fields are joined with commas, and then every comma, including any inside the
        ' source, message or stack text, becomes a semicolon. This gives a record such as
        ' "Src;enuNormal;enuOther;enuTimeout;" followed by a new line and the base ToString output
        ' after a leading semicolon.
        Return String.Format("{0},{1},{2},{3},{4},{5}", Source, mnClass, mnCategory, mnErrorCode, vbNewLine, MyBase.ToString()).Replace(",", ";")
    End Function

    Public Shared Function IsProtocolError(ByVal nError As enuGardaRix) As Boolean
        ' Or evaluates every comparison, which gives the same Boolean result as OrElse here. In
        ' the shown lists the three groups do not overlap. A code in none of them, such as
        ' enuUserAbort, enuOutOfMemory or enuParsingError, gives False from all three classifiers.
        Return (nError = enuGardaRix.enuDistrServerNotAvailable Or _
                nError = enuGardaRix.enuHistServerNotAvailable Or _
                nError = enuGardaRix.enuServerBusy Or _
                nError = enuGardaRix.enuInvalidUserPassword Or _
                nError = enuGardaRix.enuInvalidCookie Or _
                nError = enuGardaRix.enuAccountViolation Or _
                nError = enuGardaRix.enuAccessDenied Or _
                nError = enuGardaRix.enuNotEntitled Or _
                nError = enuGardaRix.enuNoDataAvailable Or _
                nError = enuGardaRix.enuInvalidSymbol Or _
                nError = enuGardaRix.enuTooManySymbols Or _
                nError = enuGardaRix.enuServerDisconnect)

    End Function

    Public Shared Function IsInternetError(ByVal nError As enuGardaRix) As Boolean
        Return (nError = enuGardaRix.enuServerNotAvailable Or _
                nError = enuGardaRix.enuTimeout Or _
                nError = enuGardaRix.enuWinSock Or _
                nError = enuGardaRix.enuNotConnected Or _
                nError = enuGardaRix.enuInternetError)

    End Function

    ''' <summary>
    ''' IsGardaRix returns False for any code listed here, even when it finds the CPriviNix carrying
    ''' it.
    ''' </summary>
    Public Shared Function IsRuntimeError(ByVal nError As enuGardaRix) As Boolean
        Return (nError = enuGardaRix.enuNotInitialized Or _
                nError = enuGardaRix.enuSystemException Or _
                nError = enuGardaRix.enuInvalidPC Or _
                nError = enuGardaRix.enuConfigError Or _
                nError = enuGardaRix.enuBadData Or _
                nError = enuGardaRix.enuInvalidArgument Or _
                nError = enuGardaRix.enuUnknown)

    End Function

    ''' <summary>
    ''' Matches a socket exception at any depth of the chain. e must not be Nothing, because the
    ''' first pass reads e.InnerException before any Nothing test.
    ''' </summary>
    Public Shared Function IsSocketException(ByVal e As Exception) As Boolean
        Do
            If TypeOf e Is Net.Sockets.SocketException Then
                Return True
            End If

            e = e.InnerException
        Loop Until e Is Nothing

        Return False
    End Function

    ''' <summary>
    ''' Stops at the first CPriviNix in the chain. nError is set even when a runtime code makes
    ''' the result False, and it is unchanged when no CPriviNix is found. e must not be Nothing.
    ''' </summary>
    Public Shared Function IsGardaRix(ByVal e As Exception, ByRef nError As enuGardaRix) As Boolean
        ' Example: an Exception wrapping CPriviNix(enuTimeout) sets nError to enuTimeout and
        ' returns True. An Exception wrapping CPriviNix(enuBadData) sets nError to enuBadData and
        ' returns False.
        Do
            If TypeOf e Is CPriviNix Then
                nError = DirectCast(e, CPriviNix).ErrorCode
                Return Not IsRuntimeError(nError)
            End If

            e = e.InnerException
        Loop Until e Is Nothing

        Return False
    End Function

    ''' <summary>
    ''' Neither argument may be Nothing. Example: "Load failed" with inner message "Timeout" gives
    ''' "Load failed - Timeout". A CPriviNix is wrapped in a CPriviNix so its code survives.
    ''' </summary>
    Public Shared Function GetException(ByVal sMessage As String, ByVal e As Exception) As Exception
        Dim sFullMessage As String

        ' An empty sMessage yields just the inner message, so there is no leading " - ".
        If sMessage.Length > 0 Then
            sFullMessage = sMessage & " - " & e.Message
        Else
            sFullMessage = e.Message
        End If

        If TypeOf e Is CPriviNix Then
            ' The two-argument constructor copies class, category and code from e. Only e itself
            ' is tested, so an ordinary exception that wraps a CPriviNix becomes a plain
            ' Exception, and its code is then found only by walking the chain.
            Return New CPriviNix(sFullMessage, e)
        Else
            Return New Exception(sFullMessage, e)
        End If

    End Function

    ''' <summary>
    ''' Recursion follows InnerException to the last exception in the chain and returns it; an e
    ''' with no inner exception is returned itself. Example: A wrapping B wrapping C returns C. e
    ''' must not be Nothing.
    ''' </summary>
    Public Shared Function GetInnerException(ByVal e As Exception) As Exception
        If e.InnerException Is Nothing Then
            Return e
        Else
            Return GetInnerException(e.InnerException)
        End If
    End Function

End Class
