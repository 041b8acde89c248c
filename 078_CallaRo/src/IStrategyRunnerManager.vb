' Client side of a strategy runner. Initialize takes credentials, and Connect and Disconnect
' bracket the session. Objects registered with SubscribeToStrategyNotifications receive
' IStrategyRunnerSubscriber callbacks until their cookie is handed to
' UnsubscribeFromStrategyNotifications. Strategies are named either by text or by integer ID, and
' StrategyId and StrategyName convert between the two. Option Strict On forbids implicit narrowing
' conversions and late binding here.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("FDB048F2-A035-4950-9433-4C0DB79B669A")> _
Public Interface IStrategyRunnerManager
    Sub Initialize(ByVal user As String, ByVal password As String)
    Sub Connect()
    Sub Disconnect()

    ''' <summary>
    ''' The returned Integer is the only handle for later removal; keep it so it can be passed to
    ''' UnsubscribeFromStrategyNotifications.
    ''' </summary>
    Function SubscribeToStrategyNotifications(ByVal oSubscriber As IStrategyRunnerSubscriber) As Integer
    Sub UnsubscribeFromStrategyNotifications(ByVal nCookie As Integer)

    Function IsServerStrategy(ByVal sStrategy As String) As Boolean
    Function StrategyId(ByVal sStrategyName As String) As Integer
    Function MyStrategyExists(ByVal sStrategyName As String) As Boolean
    Function StrategyName(ByVal nStrategyId As Integer) As String
    ''' <summary>
    ''' Fourteen positional parameters, most of them String, so a swapped argument still compiles;
    ''' named arguments at call sites keep them straight.
    ''' </summary>
    Function UploadStrategy(ByVal applicationName As String,
                            ByVal strategyPath As String,
                            ByVal strategyName As String,
                            ByVal listStrategies As Generic.List(Of String),
                            ByVal methodName As String,
                            ByVal sOmniVestStrategyName As String,
                            ByVal sOmniVestPortfolioName As String,
                            ByVal profilePath As String,
                            ByVal vbaPath As String,
                            ByVal uploadAllVBAFiles As Boolean,
                            ByVal asUserSelectedFiles() As String,
                            ByVal xmlStrategyInfo As String,
                            ByVal bRunOnServer As Boolean,
                            ByVal bUserShared As Boolean) As Integer
    Function DeleteUserSharedStrategy(ByVal nStrategyId As Integer) As Boolean
    Sub DownloadStrategy()
    Function GetStrategiesInfo(ByRef atStrategies() As TypeStrategyRecord) As Integer
    Function GetStrategyInfo(ByVal nStrategyId As Integer, ByRef tStrategyInfo As TypeStrategyRecord) As Boolean
    ''' <summary>
    ''' Symbols and signals come back as two parallel ByRef arrays read by the same index, plus the
    ''' signals date; the Integer is the function's result.
    ''' </summary>
    Function GetSignals(ByVal sStrategy As String, ByRef atSymbols() As tSymbol, ByRef anSignals() As Integer, ByRef dSignalsDate As Date) As Integer
    ''' <summary>
    ''' Takes the caller's last-updated date and hands back the new signals date, both arrays and
    ''' nNumSignals through ByRef parameters; the Boolean is the overall result.
    ''' </summary>
    Function UpdateSignals(ByVal sStrategy As String, ByVal dLastUpdated As Date, ByRef dNewSignalsDate As Date, ByRef atSymbols() As tSymbol, ByRef anSignals() As Integer, ByRef nNumSignals As Integer) As Boolean

    Sub ServerSubscribeToStrategies(ByVal strategies As List(Of Integer))
    Sub ServerUnsubscribeFromAllStrategies()

    Function GetVoteLineData(ByVal strategyName As String, ByVal symbol As String, ByVal country As String, ByVal symbolType As enuSymbolType, ByVal periodicity As enuPeriodicity, ByVal compression As Short) As Byte()
End Interface
