' Callback contract through which a realtime data object tells a listener about new ticks, newly
' built bars and data changes. Each call passes the IOTRTData concerned, and the listener exposes
' Name and IsChart.
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' IOTDataNotify: Notify
''' </summary>
''' <remarks></remarks>
<Guid("02DD92F6-8444-434B-BAE1-3DA4892B4ABC")>
Public Interface IOTDataNotify

    Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean)
    Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer)
    Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ReadOnly Property Name() As String
    ReadOnly Property IsChart() As Boolean

End Interface
