Imports Microsoft.Win32
Imports System.Net.Sockets
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Serialization.Formatters

Imports CallaRo.modOTError
Imports CallaRo.modMain
Imports CallaRo.modLocalize

Imports SWLiveControl

Public Class CSWLiveAppComm

	Private Const BASE_URL = "TCP://localhost:"
	Private Const APP_NAME = "/CSWLiveControl"
	Private Const SW_PRODUCT_NAME = "SignalWatch Live"
	Private Const TIME_OUT = 10

	Private moRemoteChannel As TcpChannel

	Public Sub New()

	End Sub

	Public Sub RegisterChannel()

		Dim oServerProvider As New BinaryServerFormatterSinkProvider()
		Dim oClientProvider As New BinaryClientFormatterSinkProvider()
		Dim props As IDictionary = New Hashtable()

		oServerProvider.TypeFilterLevel = TypeFilterLevel.Full
		' Make a random port
		props("port") = 0
		' Only accept connections from this machine
		props("rejectRemoteRequests") = True

		moRemoteChannel = New TcpChannel(props, oClientProvider, oServerProvider)

		ChannelServices.RegisterChannel(moRemoteChannel, False)

	End Sub

	Private Delegate Sub del_SendOrderAsynch(ByVal tOrderInfo As ISWLiveControl.TypeOrderInfo)
	Private Delegate Sub del_SendPositionAsych(ByVal tPositionInfo As ISWLiveControl.TypePositionInfo)
	Private Delegate Sub del_SendImageAsych(ByVal abData() As Byte)

	' Used from main EXE, is one way, requesting a data load
	' The image is sent asynchronously so the caller is not blocked while waiting.
	Public Sub SendImageAsynch(ByVal abData() As Byte)

        Dim oDelegate As New del_SendImageAsych(AddressOf SendImage)
        Dim oResult As IAsyncResult

        ' This executes SendImage asynchronously returning the oResult
        oResult = oDelegate.BeginInvoke(abData, AddressOf EndSendImageAsych, oDelegate)

        ' This waits for the SendImage oResult to complete (asyncwise)
        WaitForResult(oResult, TimeSpan.FromSeconds(TIME_OUT))

        ' This waits for the oResult from this function
        If Not oResult.IsCompleted Then
            MsgBox(TL("SignalWatch Live application communication is down, please restart SignalWatch Live."), MsgBoxStyle.Information, TL("Connection failed"))
        End If

	End Sub

	Private Sub EndSendImageAsych(ByVal oResult As IAsyncResult)
		Try
			CType(oResult.AsyncState, del_SendImageAsych).EndInvoke(oResult)
		Catch ex As Exception
			Log(String.Format("Error sending image to '{0}': {1}", SW_PRODUCT_NAME, ex.Message))
		End Try
	End Sub

	' Used from main EXE, is one way, requesting a data load
	Public Sub SendImage(ByVal abData() As Byte)

		Try
			Dim strPort As String = GetPort()

			If Not strPort Is Nothing AndAlso strPort.Length > 0 Then
				Dim remoteObject As ISWLiveControl
				remoteObject = CType(Activator.GetObject(GetType(ISWLiveControl), BASE_URL & strPort & APP_NAME), ISWLiveControl)
				remoteObject.SendImage(abData)
			Else
				MsgBox(TL("Connection failed, ensure SignalWatch Live is running."), MsgBoxStyle.Information, TL("Connection failed"))
			End If
		Catch ex As System.Runtime.Remoting.RemotingTimeoutException
			MsgBox(TL("SignalWatch Live application communication is down, please restart SignalWatch Live."), MsgBoxStyle.Information, TL("SignalWatch Live Communication Failure"))
		Catch ex As System.Runtime.Remoting.RemotingException
			MsgBox(TL("SignalWatch Live application communication is down, please restart SignalWatch Live."), MsgBoxStyle.Information, TL("SignalWatch Live Communication Failure"))
		Catch ex As System.Runtime.Remoting.ServerException
			MsgBox(TL("SignalWatch Live application communication is down, please restart SignalWatch Live."), MsgBoxStyle.Information, TL("SignalWatch Live Communication Failure"))
		Catch ex As System.Net.Sockets.SocketException
			MsgBox(TL("SignalWatch Live application communication is down, please restart SignalWatch Live."), MsgBoxStyle.Information, TL("SignalWatch Live Communication Failure"))
		End Try

	End Sub

	Private Function GetPort() As String
		Dim moRootKey As Microsoft.Win32.RegistryKey

		moRootKey = Registry.CurrentUser.OpenSubKey("SOFTWARE", True)

		Dim rsubKey As RegistryKey = Nothing
		Dim strPort As String = ""

		Try
			rsubKey = moRootKey.OpenSubKey(SW_PRODUCT_NAME, _
				True)
			If rsubKey.ValueCount > 0 Then
				strPort = CStr(rsubKey.GetValue("ControlPort"))
			End If
		Catch ex As Exception
			Log(String.Format("Could not get '{0}' channel's port!", SW_PRODUCT_NAME))
		Finally
			If Not rsubKey Is Nothing Then rsubKey.Close()
			If Not moRootKey Is Nothing Then moRootKey.Close()
		End Try

		Return strPort
	End Function

	''' <summary>
	''' Waits for async remoting result for alloted time or until result has completed.
	''' </summary>
	''' <param name="oResult">Pending IAsyncResult to wait for.</param>
	''' <param name="nTimeout">Max time to wait before logging error.</param>
	''' <returns>True when IsCompleted is true, False if timeout was exceeded.</returns>
	Private Function WaitForResult(ByVal oResult As IAsyncResult, ByVal nTimeout As TimeSpan) As Boolean
		Try
			Dim tStart As DateTime = DateTime.Now
			While (Not oResult.IsCompleted)
				If (nTimeout < DateTime.Now.Subtract(tStart)) Then
					Log(String.Format("Timed out waiting for remoting response."))
					Return False
				End If

				Threading.Thread.Sleep(TIME_OUT)
				If Not goProcess Is Nothing Then
					goProcess.DoEvents(True)
				Else
					System.Windows.Forms.Application.DoEvents()
				End If
			End While
			Return True

		Catch ex As Exception
			Throw
		End Try
	End Function

End Class
