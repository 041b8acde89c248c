' Declares the callbacks a listener implements to hear trading and quote connection changes for a
' named broker. Each callback receives the broker name, and the logon callbacks also report
' success.
Imports System.Runtime.InteropServices

<Guid("6AC389EC-E160-4934-8780-9BA068C3D9C9")> _
Public Interface IBrokerEventsNotify
  Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
  Sub OnConnect(ByVal sBroker As String)
  Sub OnDisconnect(ByVal sBroker As String, ByVal bAutoReconnect As Boolean)
  Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
  Sub QuotesOnConnect(ByVal sBroker As String)
  Sub QuotesOnDisconnect(ByVal sBroker As String)

  ReadOnly Property Name() As String

End Interface
