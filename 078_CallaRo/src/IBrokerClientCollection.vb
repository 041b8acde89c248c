' Declares a registry of broker clients keyed by broker name. The default Client property allows
' indexer syntax such as oClients(sBrokerName), and Clients returns them as an array.
Imports System.Runtime.InteropServices

<Guid("09E1A3EB-0638-4B88-B7D8-CF5BA0488C3F")> _
Public Interface IBrokerClientCollection
  Sub ClearClients()
  Sub RemoveClient(ByVal sBrokerName As String)
  Function ContainsClient(ByVal sBrokerName As String) As Boolean
  Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)
  Default Property Client(ByVal sBrokerName As String) As IBrokerClient
  ReadOnly Property Clients() As IBrokerClient()
  ReadOnly Property NumClients() As Integer

End Interface
