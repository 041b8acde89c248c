' Describes one alert as a record of settable properties: symbol identity, chart periodicity and
' compression, limit and direction, status, timing, sound, trendline endpoints, and signal,
' pattern and indicator settings. It also has members to clone, copy, compile and test the alert.
' Status and RTField use enums nested in IAlertManager, so the two contracts compile together.
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("E7FD5E3A-2911-439D-8718-419352F1B3D7")> _
Public Interface IAlert
    ''' <summary>
    ''' Clone yields an IAlert made from this one. CopyProperties works the other way round: it
    ''' writes into this instance from a source alert.
    ''' </summary>
    Function Clone() As IAlert
    Sub CopyProperties(ByVal oAlertSource As IAlert)
    Sub Compile()
    Function IndicatorTriggered(ByVal bLong As Boolean, ByVal oDP As IOTDP, ByVal oIndicatorLib As CIndicatorLibBase) As Boolean

    Property AlertID() As Integer
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property Limit() As Single
    Property DirectionBelow() As Boolean
    Property RTField() As IAlertManager.enuAlertType
    Property Status() As IAlertManager.enuAlertStatus
    Property GTC() As Boolean
    Property Timeout() As Integer
    Property ShowChart() As Boolean
    Property DateCreated() As Date
    Property AlertType() As Integer
    Property WAVPath() As String
    Property PlayTimes() As Integer
    Property DateHit() As Date
    Property RTValueHit() As Single
    Property Trendline() As Boolean
    Property TrendlineDate1() As Date
    Property TrendlineDate2() As Date
    Property TrendlinePrice1() As Single
    Property TrendlinePrice2() As Single
    Property AlertSignalType() As Integer
    Property AlertSignalDirection() As enuSignalAlertDirections
    Property AlertAlwaysActive() As Boolean
    Property AlertPatterns() As String()
    Property Strategy() As String
    Property LongIndicator() As String
    Property ShortIndicator() As String
End Interface
