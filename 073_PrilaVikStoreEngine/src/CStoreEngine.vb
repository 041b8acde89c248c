' A serviced COM component that can register a TCP remoting channel, stop and unregister that same
' channel, and show its process id from a pool thread. Teardown clears the field holding the
' channel, so a second teardown does nothing.
Imports System.Runtime.InteropServices
Imports CallaRo

<ComClass("74F60C27-172E-4C85-B7AA-6FC1469BE47C")> Public Class CStoreEngine
  Inherits System.EnterpriseServices.ServicedComponent

  Private moChannel As System.Runtime.Remoting.Channels.Tcp.TcpChannel
  Public Sub Initialize()
  End Sub
  Private Sub InitializeRemoteChannel()
    Dim loHash As New Hashtable
    Try
      'Set the name by storing it in the hashtable.
      loHash("name") = ""
      loHash("port") = 0  '0 = don't care
      ' Only connections from the local machine are accepted on this channel.
      loHash("rejectRemoteRequests") = True
      moChannel = New System.Runtime.Remoting.Channels.Tcp.TcpChannel _
        (loHash, Nothing, Nothing)
      System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel _
        (moChannel)
    Catch ex As Exception
      ' Failures are logged with a warning and not rethrown, so the caller carries on with no
      ' channel registered.
      modOTError.LogError(ex, Err.Number, Err.Description & vbCrLf & "WARNING! TorbeTo application will not function properly.", True)
    End Try
  End Sub

  Public Sub Dispose1()
    If Not (moChannel Is Nothing) Then
      moChannel.StopListening(Nothing)
      Call System.Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(moChannel)
    End If
    moChannel = Nothing
    GC.SuppressFinalize(Me)
  End Sub

  Protected Overloads Overrides Sub Construct(ByVal s As String)
    MsgBox(s)
  End Sub
  Public Sub Test()
    ' Test returns at once; the message box is shown from a thread-pool thread.
    System.Threading.ThreadPool.QueueUserWorkItem(New System.Threading.WaitCallback(AddressOf ThreadProc))
  End Sub
  Shared Sub ThreadProc(ByVal stateInfo As [Object])
    MsgBox("StoreEngine Process Id: " & System.Diagnostics.Process.GetCurrentProcess().Id)
  End Sub
End Class
