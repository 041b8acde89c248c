Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Stand-in for the vendor's OmniData servers, written for this project from the client's calls
''' (082's CGatewayConn, CDistributionConn): one TCP port that answers as the gateway and as the
''' distribution server it names, in the client's own packets (082's CConnection, CBinaryData; the
''' types of modCommGlobal/modCommDataFeed). A login is taken (the user's name and password are
''' not checked: there is no account here) and its entitlement list names no subscription: the
''' stand-in grants none, so whatever the entitlements gate stays closed. History, quotes and
''' multi-quotes come from the bar files of the folder it is given (&lt;SYMBOL&gt;.csv:
''' Date,Open,High,Low,Close,Volume[,OpenInt], oldest first, an optional header line); a symbol
''' with no file, and an option chain, optionable history or batch update (which the entitlements
''' gate), is answered "no data".
'''   OmniDataServer.exe &lt;bar folder&gt; [port]      (port 8732 by default; Ctrl+C ends it)
''' </summary>
Public Module modOmniDataServer

    Private msFolder As String
    Private mnPort As Integer = 8732
    Private mnNextCookie As Integer = 1

    Public Function Main(ByVal asArgs() As String) As Integer
        If asArgs.Length < 1 OrElse Not Directory.Exists(asArgs(0)) Then
            Console.Error.WriteLine("usage: OmniDataServer <bar folder> [port]")
            Return 1
        End If
        Start(asArgs(0), If(asArgs.Length > 1, CInt(asArgs(1)), mnPort))
        Console.WriteLine("OmniData stand-in on 127.0.0.1:{0}, bars from {1}", mnPort, msFolder)
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

    ''' <summary>Serves the folder's bars on the port of this machine until the listener is stopped</summary>
    Public Function Start(ByVal sFolder As String, ByVal nPort As Integer) As TcpListener
        msFolder = Path.GetFullPath(sFolder)
        mnPort = nPort
        Dim oListener As New TcpListener(IPAddress.Loopback, mnPort)
        oListener.Start()
        Dim oAccept As New Thread(Sub() Accept(oListener)) With {.IsBackground = True}
        oAccept.Start()
        Return oListener
    End Function

    Private Sub Accept(ByVal oListener As TcpListener)
        Try
            Do
                Dim oSocket As Socket = oListener.AcceptSocket()
                Dim oThread As New Thread(Sub() Serve(oSocket)) With {.IsBackground = True}
                oThread.Start()
            Loop
        Catch ex As SocketException
            ' The listener was stopped
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ' One client's session: each packet answered in turn until the client logs out or goes
    Private Sub Serve(ByVal oSocket As Socket)
        Dim oConn As New CConnection("", oSocket)
        Try
            Do While oConn.Connected
                oConn.AcceptInput(1000)
                Dim oInput As CBinaryData = Nothing
                Do While oConn.Connected AndAlso oConn.GetInput(oInput, True)
                    If oInput.Type = modCommGlobal.enuCommData.enuLogout Then
                        oConn.Disconnect()
                        Exit Do
                    End If
                    Dim oOutput As CBinaryData = Answer(oInput)
                    If oOutput IsNot Nothing Then
                        oConn.QueueOutput(oOutput)
                        oConn.FlushOutput()
                    End If
                Loop
            Loop
        Catch ex As Exception
            Console.Error.WriteLine("client {0}: {1}", oSocket.RemoteEndPoint, ex.Message)
        End Try
    End Sub

    Private Function Answer(ByVal oIn As CBinaryData) As CBinaryData
        Dim oOut As New CBinaryData With {.Type = oIn.Type}
        Select Case oIn.Type
            Case modCommGlobal.enuCommData.enuLogin
                oOut.SetByte(20, CByte(enuGardaRix.enuOK))
                oOut.SetInt(8, Interlocked.Increment(mnNextCookie))
                If Not oIn.ContainsInteger(12) Then
                    ' The gateway: this machine is the distribution server; no message; no entitlements
                    oOut.SetStringArray(9, New String() {"127.0.0.1"})
                    oOut.SetIntArray(10, New Integer() {1})
                    oOut.SetIntArray(11, New Integer() {mnPort})
                    oOut.SetInt(16, 0)
                    oOut.SetString(15, "")
                    oOut.SetString(17, "")
                    oOut.SetByte(18, 0)
                    oOut.SetByte(19, CByte(modCommGlobal.enuMessageFrequency.enuOnce))
                    ' The entitlement list (Subscription:items, comma separated) holds one entry that names
                    ' no subscription of the client's, so it grants none
                    oOut.SetString(24, "None:")
                End If
            Case modCommDataFeed.enuDataCommand.enuGetServerTime
                oOut.Type = modCommGlobal.enuCommData.enuTimeUpdate
                oOut.SetDate(1, Date.UtcNow)
            Case modCommDataFeed.enuDataCommand.enuHistory
                Dim aoBars As List(Of Single()) = Nothing, adDates As List(Of Date) = Nothing
                If Not ReadBars(oIn.GetString(1), aoBars, adDates) Then Return NoData(oIn.GetString(1))
                Dim dStart As Date = oIn.GetDate(6), dEnd As Date = oIn.GetDate(7)
                Dim an As Integer() = Enumerable.Range(0, adDates.Count).Where(Function(n) adDates(n) >= dStart.Date AndAlso adDates(n) <= dEnd).ToArray()
                oOut.SetByte(5, 1)
                oOut.SetShort(8, CShort(an.Length))
                oOut.SetDateArray(9, an.Select(Function(n) adDates(n)).ToArray())
                For nField As Integer = 0 To 4
                    Dim f As Integer = nField
                    oOut.SetSingleArray(CByte(10 + f), an.Select(Function(n) aoBars(n)(f)).ToArray())
                Next
            Case modCommDataFeed.enuDataCommand.enuQuote
                Dim afBar() As Single = Quote(oIn.GetString(1), oIn.GetDate(5))
                If afBar Is Nothing Then Return NoData(oIn.GetString(1))
                For nField As Integer = 0 To 4
                    oOut.SetSingle(CByte(6 + nField), afBar(nField))
                Next
                oOut.SetSingle(12, afBar(5))
            Case modCommDataFeed.enuDataCommand.enuMultiQuote
                Dim asSymbol() As String = oIn.GetStringArray(2), adDate() As Date = oIn.GetDateArray(16)
                Dim aafBar(asSymbol.Length - 1)() As Single
                For n As Integer = 0 To asSymbol.Length - 1
                    aafBar(n) = Quote(asSymbol(n), adDate(n))
                Next
                oOut.SetByteArray(7, aafBar.Select(Function(a) CByte(If(a Is Nothing, 0, 1))).ToArray())
                For nField As Integer = 0 To 4
                    Dim f As Integer = nField
                    oOut.SetSingleArray(CByte(8 + f), aafBar.Select(Function(a) If(a Is Nothing, 0.0F, a(f))).ToArray())
                Next
            Case Else
                ' Option chains, optionable history and the batch updates are entitled data: none here
                Return NoData("")
        End Select
        Return oOut
    End Function

    Private Function NoData(ByVal sSymbol As String) As CBinaryData
        Dim oOut As New CBinaryData With {.Type = modCommGlobal.enuCommData.enuError}
        oOut.SetByte(1, CByte(enuGardaRix.enuNoDataAvailable))
        oOut.SetString(2, "No data available " & sSymbol)
        Return oOut
    End Function

    ' The bar of the symbol on the date, or the last one before it (open, high, low, close, volume, open interest)
    Private Function Quote(ByVal sSymbol As String, ByVal dDate As Date) As Single()
        Dim aoBars As List(Of Single()) = Nothing, adDates As List(Of Date) = Nothing
        If Not ReadBars(sSymbol, aoBars, adDates) Then Return Nothing
        For n As Integer = adDates.Count - 1 To 0 Step -1
            If adDates(n) <= dDate Then Return aoBars(n)
        Next
        Return Nothing
    End Function

    ' A symbol's bar file of the folder (the vendor's symbol is the file's name, without its suffix of a market)
    Private Function ReadBars(ByVal sSymbol As String, ByRef aoBars As List(Of Single()), ByRef adDates As List(Of Date)) As Boolean
        Dim sFile As String = Path.Combine(msFolder, sSymbol & ".csv")
        If Not File.Exists(sFile) AndAlso sSymbol.Contains(".") Then sFile = Path.Combine(msFolder, sSymbol.Substring(0, sSymbol.IndexOf(".")) & ".csv")
        If Not File.Exists(sFile) Then Return False
        aoBars = New List(Of Single()) : adDates = New List(Of Date)
        For Each sLine As String In File.ReadAllLines(sFile)
            Dim asField() As String = sLine.Split(","c)
            Dim dDate As Date
            If asField.Length < 6 OrElse Not Date.TryParse(asField(0), CultureInfo.InvariantCulture, DateTimeStyles.None, dDate) Then Continue For
            Dim afBar(5) As Single
            For n As Integer = 1 To Math.Min(6, asField.Length - 1)
                afBar(n - 1) = Single.Parse(asField(n), CultureInfo.InvariantCulture)
            Next
            adDates.Add(dDate) : aoBars.Add(afBar)
        Next
        Return True
    End Function

End Module
