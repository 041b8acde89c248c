' Holds the alert-management contract: a disposable manager that adds regular, group and trendline
' alerts. It edits, updates and removes alerts by Integer ID, shows or hides them, and imports
' them given two paths. It also holds the status and alert-type enums that IAlert's Status and
' RTField use. Option Strict On means no implicit narrowing conversion compiles, and Compare
' Binary makes string comparison case-sensitive.
Option Strict On
Option Explicit On
Option Compare Binary
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing

#Region "Common"
#End Region
#Region "Alerts"
''' <summary>
''' IAlertManager inherits IDisposable, so its owner should call Dispose when done. Alerts are
''' identified by Integer IDs, which the add methods return either through ByRef nAlertID or, for
''' AddTrendlineAlertEx, as the function result. The edit, update and remove methods take those IDs
''' back.
''' </summary>
<Guid("CBC6D0F6-FA5F-4E05-BB0C-82593AADFCD8")> _
Public Interface IAlertManager
    Inherits IDisposable

    Function AddRegularAlert(ByVal oSymbol As LandeBex, ByVal fPrice As Single, ByVal bChart As Boolean, ByRef nAlertID As Integer) As Boolean
    Function AddGroupAlert(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef nAlertID As Integer) As Boolean
    ''' <summary>
    ''' nRTField is ByRef, so the implementation can write a field value back into the caller's
    ''' variable. The same holds for nRTField in EditAlert and for nAlertBand and bPriceAbove in the
    ''' trendline methods.
    ''' </summary>
    Sub AddTrendlineAlert(ByVal oSymbol As LandeBex, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreateDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByRef nAlertID As Integer, ByRef nRTField As enuAlertType)
    Function AddTrendlineAlertEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreationDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByRef bPriceAbove As Boolean) As Integer
    Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As enuAlertType, ByVal oSymbol As LandeBex)
    Sub EditTrendlineAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByVal bAutoPriceCalc As Boolean, ByRef bPriceAbove As Boolean)
    Sub UpdateAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single)
    Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
    Sub ViewAlerts()
    Sub HideAlerts()
    Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)

    ''' <summary>
    ''' There are three values, 0 to 2. Active, asEnabled and Pending all alias Alert_Active, so a
    ''' default-initialized status of 0 reads as active, and Pending can't be told from Active by
    ''' value.
    ''' </summary>
    <Guid("CE99FDF0-0601-486B-A7E1-66B257036F77")> _
    Enum enuAlertStatus
        Alert_Active = 0
        Alert_Triggered = 1
        Alert_Expired = 2
        Active = Alert_Active
        asEnabled = Alert_Active
        Hit = Alert_Triggered
        Pending = Alert_Active
    End Enum

    ''' <summary>
    ''' The negative values -9 to -1 carry the Indicator, NewPattern and NewSignal names. Values 1
    ''' to 12 and 16 to 19 carry the rt field names, with 13 to 15 unassigned, and 20 to 28 follow.
    ''' No member is 0. Every name after WIChange aliases an earlier value; for example,
    ''' GroupReference equals ALERT_NewSignal. Name lookup on a shared value may return any of its
    ''' names.
    ''' </summary>
    <Guid("EBC58207-941F-45B9-993D-5A7AEA6639BA")> _
    Enum enuAlertType
        ALERT_IndicatorByGroup = -9
        ALERT_IndicatorAnySymbol = -8
        ALERT_Indicator = -7
        ALERT_NewPatternByGroup = -6
        ALERT_NewSignalByGroup = -5
        ALERT_NewPatternAnySymbol = -4
        ALERT_NewPattern = -3
        ALERT_NewSignalAnySymbol = -2
        ALERT_NewSignal = -1
        ALERT_rt52WeekHigh = 16
        ALERT_rt52WeekLow = 17
        ALERT_rtAsk = 7
        ALERT_rtAskSize = 12
        ALERT_rtBid = 6
        ALERT_rtBidSize = 11
        ALERT_rtHigh = 2
        ALERT_rtLast = 4
        ALERT_rtLow = 3
        ALERT_rtNet = 18
        ALERT_rtNetPct = 19
        ALERT_rtOpen = 1
        ALERT_rtOpenInt = 9
        ALERT_rtPrevClose = 5
        ALERT_rtTradeSize = 10
        ALERT_rtVolume = 8
        LeadingVotes = 20
        OrderExecuted = 21
        OrderRejected = 22
        PositionActionCompleted = 23
        PositionEditCompleted = 24
        PositionExecuted = 25
        PositionHit = 26
        Votes = 27
        WIChange = 28
        allNewPattern = ALERT_NewPattern
        allNewPatternAnySymbol = ALERT_NewPatternAnySymbol
        Ask = ALERT_rtAsk
        AskSize = ALERT_rtAskSize
        Bid = ALERT_rtBid
        BidSize = ALERT_rtBidSize
        GroupIndividual = ALERT_NewSignalByGroup
        GroupReference = ALERT_NewSignal
        High = ALERT_rtHigh
        High52Week = ALERT_rt52WeekHigh
        IndicatorAnySymbol = ALERT_IndicatorAnySymbol
        IndicatorID = ALERT_Indicator
        Indicators = ALERT_Indicator
        Last = ALERT_rtLast
        Low = ALERT_rtLow
        Low52Week = ALERT_rt52WeekLow
        NetChange = ALERT_rtNet
        NewSignal = ALERT_NewSignal
        NewSignalAnySymbol = ALERT_NewSignalAnySymbol
        OpenInterest = ALERT_rtOpenInt
        OpenPrice = ALERT_rtOpen
        PatternsAll = ALERT_NewPatternAnySymbol
        PatternsGroup = ALERT_NewPatternByGroup
        PatternsIndividual = ALERT_NewPattern
        PercentChange = ALERT_rtNetPct
        PreviousClose = ALERT_rtPrevClose
        Signals = ALERT_NewSignalAnySymbol
        TradeSize = ALERT_rtTradeSize
        Volume = ALERT_rtVolume
    End Enum
End Interface
#End Region
