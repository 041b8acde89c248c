Option Strict On
Option Explicit On

Imports System.CodeDom.Compiler
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Partial Public Class GaltaTo
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public Event EliteTraderSavePositionCompleted As EliteTraderSavePositionCompletedEventHandler
    
    '''<remarks/>
    Public Event EliteTraderSaveOrderCompleted As EliteTraderSaveOrderCompletedEventHandler
    
    '''<remarks/>
    Public Event EliteTraderSaveOrder2Completed As EliteTraderSaveOrder2CompletedEventHandler
    
    '''<remarks/>
    Public Event EliteTraderSaveOrder3Completed As EliteTraderSaveOrder3CompletedEventHandler
    
    '''<remarks/>
    Public Event EliteTraderVerifyOpenPositionsCompleted As EliteTraderVerifyOpenPositionsCompletedEventHandler
    
    '''<remarks/>
    Public Event EliteTraderStrategyHasNonSimulatedTradesCompleted As EliteTraderStrategyHasNonSimulatedTradesCompletedEventHandler
    
    '''<remarks/>
    Public Event EliteTraderStrategyTradeCountOfFundingStyleCompleted As EliteTraderStrategyTradeCountOfFundingStyleCompletedEventHandler
    
    '''<remarks/>
    Public Event EliteTraderStrategyTradeCountNotOfFundingStyleCompleted As EliteTraderStrategyTradeCountNotOfFundingStyleCompletedEventHandler
    
    '''<remarks/>
    Public Event EliteTraderStrategyTotalTradeCountCompleted As EliteTraderStrategyTotalTradeCountCompletedEventHandler
    
    '''<remarks/>
    Public Event EliteTraderDeleteSimulationRecordsCompleted As EliteTraderDeleteSimulationRecordsCompletedEventHandler
    
    '''<remarks/>
    Public Event LogStartAutoTradeSessionCompleted As LogStartAutoTradeSessionCompletedEventHandler
    
    '''<remarks/>
    Public Event LogStopAutoTradeSessionCompleted As LogStopAutoTradeSessionCompletedEventHandler
    
    '''<remarks/>
    Public Event LogPingAutoTradeSessionCompleted As LogPingAutoTradeSessionCompletedEventHandler
    
    '''<remarks/>
    Public Event ResetAllAutoTradeSessionsCompleted As ResetAllAutoTradeSessionsCompletedEventHandler
    
    '''<remarks/>
    Public Event LogAutoTradeErrorCompleted As LogAutoTradeErrorCompletedEventHandler
    
    '''<remarks/>
    Public Event DowJonesAgreementSignedCompleted As DowJonesAgreementSignedCompletedEventHandler
    
    '''<remarks/>
    Public Event GetDowJonesSymbolsCompleted As GetDowJonesSymbolsCompletedEventHandler
    
    '''<remarks/>
    Public Event GACreateRunIDCompleted As GACreateRunIDCompletedEventHandler
    
    '''<remarks/>
    Public Event GACreateRunIDExCompleted As GACreateRunIDExCompletedEventHandler
    
    '''<remarks/>
    Public Event GADeleteInputStatsCompleted As GADeleteInputStatsCompletedEventHandler
    
End Class
