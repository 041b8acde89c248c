Option Strict Off
Option Explicit On

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Partial Public Class GaltaTo
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public Event SetOrderExecutionByProductExCompleted As SetOrderExecutionByProductExCompletedEventHandler
    
    '''<remarks/>
    Public Event SavePositionCompleted As SavePositionCompletedEventHandler
    
    '''<remarks/>
    Public Event SavePositionTransactionCompleted As SavePositionTransactionCompletedEventHandler
    
    '''<remarks/>
    Public Event GetCustInfoCompleted As GetCustInfoCompletedEventHandler
    
    '''<remarks/>
    Public Event GetCustInfoExCompleted As GetCustInfoExCompletedEventHandler
    
    '''<remarks/>
    Public Event GetRegListCompleted As GetRegListCompletedEventHandler
    
    '''<remarks/>
    Public Event GetBrokerageKeyCompleted As GetBrokerageKeyCompletedEventHandler
    
    '''<remarks/>
    Public Event CurrentClubMemberCompleted As CurrentClubMemberCompletedEventHandler
    
    '''<remarks/>
    Public Event NClubServerEnabledCompleted As NClubServerEnabledCompletedEventHandler
    
    '''<remarks/>
    Public Event SendEmailCompleted As SendEmailCompletedEventHandler
    
    '''<remarks/>
    Public Event SetOmniDataStatusCompleted As SetOmniDataStatusCompletedEventHandler
    
    '''<remarks/>
    Public Event LoginUserCompleted As LoginUserCompletedEventHandler
    
    '''<remarks/>
    Public Event LogoutUserCompleted As LogoutUserCompletedEventHandler
    
    '''<remarks/>
    Public Event GetOmniDataSettingsCompleted As GetOmniDataSettingsCompletedEventHandler
    
    '''<remarks/>
    Public Event GetOmniDataSettingsV2Completed As GetOmniDataSettingsV2CompletedEventHandler
    
    '''<remarks/>
    Public Event GetOmniDataCorrectionsCompleted As GetOmniDataCorrectionsCompletedEventHandler
    
    '''<remarks/>
    Public Event GetEarningsCalendarCompleted As GetEarningsCalendarCompletedEventHandler
    
    '''<remarks/>
    Public Event EliteTraderNewStrategyCompleted As EliteTraderNewStrategyCompletedEventHandler
    
    '''<remarks/>
    Public Event EliteTraderGetStrategyNamesCompleted As EliteTraderGetStrategyNamesCompletedEventHandler
    
    '''<remarks/>
    Public Event EliteTraderGetStrategiesCompleted As EliteTraderGetStrategiesCompletedEventHandler
    
    '''<remarks/>
    Public Event EliteTraderRenameStrategyCompleted As EliteTraderRenameStrategyCompletedEventHandler
    
    '''<remarks/>
    Public Event EliteTraderSaveAccountCompleted As EliteTraderSaveAccountCompletedEventHandler
    
End Class
