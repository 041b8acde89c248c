' Callback contract that hands one IOTRTData's trade ticks to a listener as parallel price and
' time arrays.
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' IOTDataNotifyTicks: Notify
''' </summary>
''' <remarks></remarks>
<Guid("F8EF31A5-CD6D-4B2E-8340-62700C730C53")>
Public Interface IOTDataNotifyTicks

    Sub NotifyTrades(ByVal oRTData As IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date)

    ReadOnly Property Name As String

End Interface
