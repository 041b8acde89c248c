' Listener told when a graph is added, deleted or changed; it also exposes graph bytes and an
' Integer Tag.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("30BF534B-B47F-4D31-8053-5B1728451C3E")>
Public Interface IOTGraphNotify

    Sub NotifyGraphAdded(ByVal oGraph As IOTGraph)
    Sub NotifyGraphDeleted(ByVal oGraph As IOTGraph)
    Sub NotifyGraphChanged(ByVal oGraph As IOTGraph)

    Function GraphData() As Byte()

    Property Tag As Integer

End Interface
