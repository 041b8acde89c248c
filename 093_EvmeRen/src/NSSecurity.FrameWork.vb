' Holds the shared state and event declarations of a partial class exposed to COM through the
' ComClass attribute, whose three GUIDs give the class, interface and event identities. The state
' is a long set of private Boolean flags, one per named product or feature, plus a master Boolean
' array and an initialization flag. The four public events let COM and .NET clients be notified of
' changes. No methods or constructors are declared here, so nothing in this file assigns any
' field.
Imports Microsoft.VisualBasic
Imports System.IO

'---------------------------------------------------------------------------
' CLASS: CSecurity / Class interface
'---------------------------------------------------------------------------
<ComClass("33B7EB9D-DCBF-4D51-BA94-577F87E67350", "55A5B91A-361F-46D0-9C77-BAFFB5CA99A5", "0A526B2A-570E-48D3-8422-B76D2EEC4E3E")>
Partial Public Class CSecurity

#Region " Component Factory Code "

#Region "Class Factor Initialization"

#End Region

#End Region

#Region "Dispose method"

#End Region

#Region "Component Version Information - Don't change these numbers"

#End Region

#Region " Private Class Member "

    ' this is where data files are located
    ' this is the path to the system folder

    Private mbOTXpress As Boolean
    ''' <summary>
    ''' Like every field in this block, this flag is False when an instance is created, because .NET
    ''' zero-initializes fields. Any flag that is never assigned therefore reads False for the life
    ''' of the object.
    ''' </summary>
    Private mbXPS As Boolean
    Private mbAuthorizedFutures As Boolean
    Private mbAuthorizedRT As Boolean
    Private mbAuthorizedPRO As Boolean
    Private mbAuthorizedGXTrader As Boolean
    Private mbAuthorizedTradeKing As Boolean
    Private mbAuthorizedStrategyBuilder As Boolean
    Private mbAuthorizedPatterns As Boolean
    Private mbAuthorizedCPRM3 As Boolean
    Private mbAuthorizedCPRM4 As Boolean
    Private mbAuthorizedCPRM5 As Boolean
    Private mbAuthorizedAdvancedCycleTrader As Boolean
    Private mbAuthorizedARM2Stocks As Boolean
    Private mbAuthorizedARM2Futures As Boolean
    Private mbAuthorizedARM2Funds As Boolean
    Private mbAuthorizedARM3Stocks As Boolean
    Private mbAuthorizedARM3Futures As Boolean
    Private mbAuthorizedARM3Funds As Boolean
    Private mbAuthorizedARM4Stocks As Boolean
    Private mbAuthorizedARM4Futures As Boolean
    Private mbAuthorizedARM4Funds As Boolean
    ''' <summary>
    ''' The numbered series, such as the ARM, NSP, option-module and strategy-wizard flags, each
    ''' give every number its own field. Setting one level leaves the others unchanged, so code must
    ''' set each one it needs.
    ''' </summary>
    Private mbAuthorizedATM3 As Boolean
    Private mbAuthorizedDynamicTarget As Boolean
    Private mbAuthorizedGroupTrader As Boolean
    Private mbAuthorizedGroupTrader3 As Boolean
    Private mbAuthorizedGroupTrader4 As Boolean
    Private mbAuthorizedBrokerage As Boolean
    Private mbAuthorizedEliteTrader As Boolean
    Private mbAuthorizedETFrader As Boolean
    Private mbAuthorizedFuturesTradeCalculator As Boolean
    Private mbAuthorizedFOLIOfn As Boolean
    Private mbAuthorizedFulcrum As Boolean
    Private mbAuthorizedFulcrumBlock As Boolean
    Private mbAuthorizedHotStrategyFinder As Boolean
    Private mbAuthorizedITS As Boolean
    Private mbAuthorizedMoneyZone As Boolean
    Private mbAuthorizedMoneyZone2 As Boolean
    Private mbAuthorizedDalrizaInternal As Boolean
    Private mbAuthorizedNSP31 As Boolean
    Private mbAuthorizedNSP33 As Boolean
    Private mbAuthorizedNSP35 As Boolean
    Private mbAuthorizedNSP41 As Boolean
    Private mbAuthorizedOmniFunds As Boolean
    Private mbAuthorizedTradeEqualizer As Boolean
    Private mbAuthorizedOptionsModule As Boolean
    Private mbAuthorizedOptionsModule2 As Boolean
    Private mbAuthorizedOptionsModule3 As Boolean
    Private mbAuthorizedOptionsModule4 As Boolean
    Private mbAuthorizedOptionsModule5 As Boolean
    Private mbAuthorizedPairTrader As Boolean
    Private mbAuthorizedProfitView As Boolean
    Private mbAuthorizedRecurring As Boolean
    Private mbAuthorizedRTM7 As Boolean
    Private mbAuthorizedRTX3 As Boolean
    Private mbAuthorizedSeasonality As Boolean
    Private mbAuthorizedSeasonality2 As Boolean
    Private mbAuthorizedStrategyWizard3 As Boolean
    Private mbAuthorizedStrategyWizard4 As Boolean
    Private mbAuthorizedStrategyWizard5 As Boolean
    Private mbAuthorizedTradeOnAdvancedChartTypes As Boolean
    Private mbAuthorizedTradeScope As Boolean
    Private mbAuthorizedTradeScope2 As Boolean
    Private mbAuthorizedTradeProcessorClient As Boolean
    Private mbAuthorizedTradeProcessorServer As Boolean
    Private mbAuthorizedTradeThrottle As Boolean
    Private mbAuthorizedMVX15 As Boolean
    Private mbAuthorizedXLS19 As Boolean
    Private mbAuthorizedConnorsRSI As Boolean
    Private mbAuthorizedMarketVision As Boolean
    Private mbAuthorizedAllIndicators As Boolean


    ' Master Boolean array of this class
    Private mabSystemAuthorized() As Boolean

    ' Private Member indicating object initialization
    Private mbInitialized As Boolean


#End Region

#Region " Events "

    ''' <summary>
    ''' The class carries ComClass with an event GUID, so these public events reach COM clients
    ''' through a source interface as well as .NET handlers. Raising one with no subscribers does
    ''' nothing.
    ''' </summary>
    Public Event UpdateSystemsAuthorization As UpdateSystemsAuthorizationEventHandler
    Public Event AuthorizeSystem As AuthorizeSystemEventHandler
    Public Event AuthorizeAdvancedCycleTrader As AuthorizeAdvancedCycleTraderEventHandler
    Public Event AuthorizeARM2Stocks As AuthorizeARM2StocksEventHandler

#End Region

#Region "ISampleInterface Implementation"

#End Region

End Class
