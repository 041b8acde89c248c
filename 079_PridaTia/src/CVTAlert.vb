Option Strict Off
Option Explicit On

Imports CallaRo

''' <summary>
''' One alert as the alert manager keeps, stores and checks it (078's IAlert). An indicator alert's
''' long and short conditions name technical formulas of the script language (099), which Compile
''' binds and IndicatorTriggered evaluates on the last bar. The class was in no folder and is
''' written for this project from the callers of IAlert in 079 and 080.
''' </summary>
Public Class CVTAlert
    Implements IAlert

    Private moLongFormula As CALMEVIA.CVBATechnicalFormula
    Private moShortFormula As CALMEVIA.CVBATechnicalFormula

    Public Property AlertID As Integer Implements IAlert.AlertID
    Public Property Symbol As String = "" Implements IAlert.Symbol
    Public Property Country As String = "" Implements IAlert.Country
    Public Property Exchange As String = "" Implements IAlert.Exchange
    Public Property SymbolType As enuSymbolType Implements IAlert.SymbolType
    Public Property Periodicity As enuPeriodicity Implements IAlert.Periodicity
    Public Property Compression As Short Implements IAlert.Compression
    Public Property Limit As Single Implements IAlert.Limit
    Public Property DirectionBelow As Boolean Implements IAlert.DirectionBelow
    Public Property RTField As IAlertManager.enuAlertType Implements IAlert.RTField
    Public Property Status As IAlertManager.enuAlertStatus Implements IAlert.Status
    Public Property GTC As Boolean Implements IAlert.GTC
    Public Property Timeout As Integer Implements IAlert.Timeout
    Public Property ShowChart As Boolean Implements IAlert.ShowChart
    Public Property DateCreated As Date = Now Implements IAlert.DateCreated
    Public Property AlertType As Integer Implements IAlert.AlertType
    Public Property WAVPath As String = "" Implements IAlert.WAVPath
    Public Property PlayTimes As Integer Implements IAlert.PlayTimes
    Public Property DateHit As Date = #1/1/1970# Implements IAlert.DateHit
    Public Property RTValueHit As Single Implements IAlert.RTValueHit
    Public Property Trendline As Boolean Implements IAlert.Trendline
    Public Property TrendlineDate1 As Date = #1/1/1970# Implements IAlert.TrendlineDate1
    Public Property TrendlineDate2 As Date = #1/1/1970# Implements IAlert.TrendlineDate2
    Public Property TrendlinePrice1 As Single Implements IAlert.TrendlinePrice1
    Public Property TrendlinePrice2 As Single Implements IAlert.TrendlinePrice2
    Public Property AlertSignalType As Integer Implements IAlert.AlertSignalType
    Public Property AlertSignalDirection As enuSignalAlertDirections Implements IAlert.AlertSignalDirection
    Public Property AlertAlwaysActive As Boolean Implements IAlert.AlertAlwaysActive
    Public Property AlertPatterns As String() Implements IAlert.AlertPatterns
    Public Property Strategy As String = "" Implements IAlert.Strategy
    Public Property LongIndicator As String = "" Implements IAlert.LongIndicator
    Public Property ShortIndicator As String = "" Implements IAlert.ShortIndicator

    Public Function Clone() As IAlert Implements IAlert.Clone
        Dim oAlert As New CVTAlert
        oAlert.CopyProperties(Me)
        Return oAlert
    End Function

    ''' <summary>
    ''' Every property but the ID.
    ''' </summary>
    Public Sub CopyProperties(ByVal oAlertSource As IAlert) Implements IAlert.CopyProperties
        With oAlertSource
            Symbol = .Symbol : Country = .Country : Exchange = .Exchange : SymbolType = .SymbolType
            Periodicity = .Periodicity : Compression = .Compression : Limit = .Limit : DirectionBelow = .DirectionBelow
            RTField = .RTField : Status = .Status : GTC = .GTC : Timeout = .Timeout : ShowChart = .ShowChart
            DateCreated = .DateCreated : AlertType = .AlertType : WAVPath = .WAVPath : PlayTimes = .PlayTimes
            DateHit = .DateHit : RTValueHit = .RTValueHit : Trendline = .Trendline
            TrendlineDate1 = .TrendlineDate1 : TrendlineDate2 = .TrendlineDate2
            TrendlinePrice1 = .TrendlinePrice1 : TrendlinePrice2 = .TrendlinePrice2
            AlertSignalType = .AlertSignalType : AlertSignalDirection = .AlertSignalDirection
            AlertAlwaysActive = .AlertAlwaysActive : AlertPatterns = If(.AlertPatterns Is Nothing, Nothing, CType(.AlertPatterns.Clone(), String()))
            Strategy = .Strategy : LongIndicator = .LongIndicator : ShortIndicator = .ShortIndicator
        End With
    End Sub

    ''' <summary>
    ''' Binds an indicator alert's conditions to their compiled technical formulas; the alert
    ''' manager then updates the script delegates once for all alerts.
    ''' </summary>
    Public Sub Compile() Implements IAlert.Compile
        If moLongFormula IsNot Nothing Then moLongFormula.Dispose()
        If moShortFormula IsNot Nothing Then moShortFormula.Dispose()
        moLongFormula = Nothing
        moShortFormula = Nothing
        If RTField <> IAlertManager.enuAlertType.Indicators Then Exit Sub
        If LongIndicator <> "" Then moLongFormula = New CALMEVIA.CVBATechnicalFormula(LongIndicator)
        If ShortIndicator <> "" Then moShortFormula = New CALMEVIA.CVBATechnicalFormula(ShortIndicator)
    End Sub

    ''' <summary>
    ''' Whether the long (or short) condition holds on the last bar of the data.
    ''' </summary>
    Public Function IndicatorTriggered(ByVal bLong As Boolean, ByVal oDP As IOTDP, ByVal oIndicatorLib As CIndicatorLibBase) As Boolean Implements IAlert.IndicatorTriggered
        Dim oFormula As CALMEVIA.CVBATechnicalFormula = If(bLong, moLongFormula, moShortFormula)
        Dim oNSDP As CNSDPBase = TryCast(oDP, CNSDPBase)
        Dim bErrors As Boolean
        If oFormula Is Nothing OrElse oNSDP Is Nothing OrElse oNSDP.NumRec = 0 Then Return False
        Return oFormula.Evaluate(oNSDP, oNSDP.NumRec - 1, oNSDP.NumRec - 1, oIndicatorLib, bErrors)
    End Function

End Class
