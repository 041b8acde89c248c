Imports System.Reflection
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports CallaRo.modOTError

Public Class CRemoting

    <CLSCompliant(False)> _
    Public Shared Function InitializeRemoteChannel(ByVal nPort As Integer, ByVal bAllowRemoteRequests As Boolean, ByVal nServerLevel As TypeFilterLevel) As Tcp.TcpChannel
        Dim ohtblProperties As New Hashtable
        Dim oTcpServerSinkProvider As BinaryServerFormatterSinkProvider
        Dim oTcpClientSinkProvider As BinaryClientFormatterSinkProvider
        Dim oTcpChannel As Tcp.TcpChannel

        Try
            'Define the channel properties
            ohtblProperties("name") = ""
            ohtblProperties("port") = nPort
            ohtblProperties("rejectRemoteRequests") = Not bAllowRemoteRequests

            'Get the formatters used to serialize/deserialize clients and server calls
            oTcpClientSinkProvider = New BinaryClientFormatterSinkProvider
            oTcpServerSinkProvider = New BinaryServerFormatterSinkProvider
            oTcpServerSinkProvider.TypeFilterLevel = nServerLevel

            'Create an instance of the new channel
            oTcpChannel = New Tcp.TcpChannel(ohtblProperties, oTcpClientSinkProvider, oTcpServerSinkProvider)

            'Register the channel for use
            ChannelServices.RegisterChannel(oTcpChannel)

            'Return the new channel
            InitializeRemoteChannel = oTcpChannel
        Catch exc As Exception
            LogError(exc, Err.Number, Err.Description & ControlChars.NewLine & "WARNING! Remoting applications (like TorbeTo) will not function properly.", True)
            InitializeRemoteChannel = Nothing

        End Try
    End Function

    <CLSCompliant(False)> _
    Public Shared Sub TerminateRemoteChannel(ByVal oChannel As Tcp.TcpChannel)

        If Not (oChannel Is Nothing) Then
            'Stop listening becomes active
            oChannel.StopListening(Nothing)
            'Unregister the channel as we're shutting down now anyway
            ChannelServices.UnregisterChannel(oChannel)
        End If

    End Sub

    Public Shared Sub EnableCustomErrors()
        ' Hack - re-enable .Net Remoting Custom Error Requirement 
        ' Must call this everytime any remoting client is due to connect !

        Dim asm As Assembly
        Dim RemotingConfigHandlerType As System.Type
        Dim CustomErrorsModesType As System.Type
        Dim ErrorModeField As FieldInfo
        Dim OffField As FieldInfo

        asm = System.Reflection.Assembly.GetAssembly(GetType(RemotingConfiguration))
        RemotingConfigHandlerType = asm.GetType("System.Runtime.Remoting.RemotingConfigHandler")
        CustomErrorsModesType = asm.GetType("System.Runtime.Remoting.CustomErrorsModes")
        OffField = CustomErrorsModesType.GetField("Off")
        ErrorModeField = RemotingConfigHandlerType.GetField("_errorMode", BindingFlags.NonPublic Or BindingFlags.Static)
        ErrorModeField.SetValue(Nothing, OffField.GetValue(Nothing))

    End Sub

End Class
