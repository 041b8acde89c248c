Option Strict On
Option Explicit On

Imports System

Namespace GaltaTo
    
    ''' <summary>
    ''' Client-side contract for the GaltaTo SOAP service. It is Friend, so only this assembly can
    ''' open channels on it. The GeneratedCode attribute marks it as produced by the
    ''' service-reference tool, so hand edits are lost when the reference is updated.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://tempuri.org/GaltaTo/Service1", ConfigurationName:="GaltaTo.GaltaToSoap")>  _
    Friend Interface GaltaToSoap
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/CheckRegCodes", ReplyAction:="*")>  _
        Function CheckRegCodes(ByVal request As CheckRegCodesRequest) As CheckRegCodesResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/CheckCDKeys", ReplyAction:="*")>  _
        Function CheckCDKeys(ByVal request As CheckCDKeysRequest) As CheckCDKeysResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/DoSubscriptionCheck", ReplyAction:="*")>  _
        Function DoSubscriptionCheck(ByVal request As DoSubscriptionCheckRequest) As DoSubscriptionCheckResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/HasBrokerageAgreement", ReplyAction:="*")>  _
        Function HasBrokerageAgreement(ByVal request As HasBrokerageAgreementRequest) As HasBrokerageAgreementResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/HasTorbeToAgreement", ReplyAction:="*")>  _
        Function HasTorbeToAgreement(ByVal request As HasTorbeToAgreementRequest) As HasTorbeToAgreementResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/NewMessageCount", ReplyAction:="*")>  _
        Function NewMessageCount(ByVal request As NewMessageCountRequest) As NewMessageCountResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/SetDataFeed", ReplyAction:="*")>  _
        Function SetDataFeed(ByVal request As SetDataFeedRequest) As SetDataFeedResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/SetTradeType", ReplyAction:="*")>  _
        Function SetTradeType(ByVal request As SetTradeTypeRequest) As SetTradeTypeResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/SetOrderExecution", ReplyAction:="*")>  _
        Function SetOrderExecution(ByVal request As SetOrderExecutionRequest) As SetOrderExecutionResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/SetOrderExecutionByProduct", ReplyAction:="*")>  _
        Function SetOrderExecutionByProduct(ByVal request As SetOrderExecutionByProductRequest) As SetOrderExecutionByProductResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/SetOrderExecutionByProductEx", ReplyAction:="*")>  _
        Function SetOrderExecutionByProductEx(ByVal request As SetOrderExecutionByProductExRequest) As SetOrderExecutionByProductExResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/SavePosition", ReplyAction:="*")>  _
        Function SavePosition(ByVal request As SavePositionRequest) As SavePositionResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/SavePositionTransaction", ReplyAction:="*")>  _
        Function SavePositionTransaction(ByVal request As SavePositionTransactionRequest) As SavePositionTransactionResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GetCustInfo", ReplyAction:="*")>  _
        Function GetCustInfo(ByVal request As GetCustInfoRequest) As GetCustInfoResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GetCustInfoEx", ReplyAction:="*")>  _
        Function GetCustInfoEx(ByVal request As GetCustInfoExRequest) As GetCustInfoExResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GetRegList", ReplyAction:="*")>  _
        Function GetRegList(ByVal request As GetRegListRequest) As GetRegListResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GetBrokerageKey", ReplyAction:="*")>  _
        Function GetBrokerageKey(ByVal request As GetBrokerageKeyRequest) As GetBrokerageKeyResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/CurrentClubMember", ReplyAction:="*")>  _
        Function CurrentClubMember(ByVal request As CurrentClubMemberRequest) As CurrentClubMemberResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/NClubServerEnabled", ReplyAction:="*")>  _
        Function NClubServerEnabled(ByVal request As NClubServerEnabledRequest) As NClubServerEnabledResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/SendEmail", ReplyAction:="*")>  _
        Function SendEmail(ByVal request As SendEmailRequest) As SendEmailResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/SetOmniDataStatus", ReplyAction:="*")>  _
        Function SetOmniDataStatus(ByVal request As SetOmniDataStatusRequest) As SetOmniDataStatusResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/LoginUser", ReplyAction:="*")>  _
        Function LoginUser(ByVal request As LoginUserRequest) As LoginUserResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/LogoutUser", ReplyAction:="*")>  _
        Function LogoutUser(ByVal request As LogoutUserRequest) As LogoutUserResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GetOmniDataSettings", ReplyAction:="*")>  _
        Function GetOmniDataSettings(ByVal request As GetOmniDataSettingsRequest) As GetOmniDataSettingsResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GetOmniDataSettingsV2", ReplyAction:="*")>  _
        Function GetOmniDataSettingsV2(ByVal request As GetOmniDataSettingsV2Request) As GetOmniDataSettingsV2Response
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GetOmniDataCorrections", ReplyAction:="*")>  _
        Function GetOmniDataCorrections(ByVal request As GetOmniDataCorrectionsRequest) As GetOmniDataCorrectionsResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GetEarningsCalendar", ReplyAction:="*")>  _
        Function GetEarningsCalendar(ByVal request As GetEarningsCalendarRequest) As GetEarningsCalendarResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderNewStrategy", ReplyAction:="*")>  _
        Function EliteTraderNewStrategy(ByVal request As EliteTraderNewStrategyRequest) As EliteTraderNewStrategyResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderGetStrategyNames", ReplyAction:="*")>  _
        Function EliteTraderGetStrategyNames(ByVal request As EliteTraderGetStrategyNamesRequest) As EliteTraderGetStrategyNamesResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderGetStrategies", ReplyAction:="*")>  _
        Function EliteTraderGetStrategies(ByVal request As EliteTraderGetStrategiesRequest) As EliteTraderGetStrategiesResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderRenameStrategy", ReplyAction:="*")>  _
        Function EliteTraderRenameStrategy(ByVal request As EliteTraderRenameStrategyRequest) As EliteTraderRenameStrategyResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderSaveAccount", ReplyAction:="*")>  _
        Function EliteTraderSaveAccount(ByVal request As EliteTraderSaveAccountRequest) As EliteTraderSaveAccountResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderSavePosition", ReplyAction:="*")>  _
        Function EliteTraderSavePosition(ByVal request As EliteTraderSavePositionRequest) As EliteTraderSavePositionResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderSaveOrder", ReplyAction:="*")>  _
        Function EliteTraderSaveOrder(ByVal request As EliteTraderSaveOrderRequest) As EliteTraderSaveOrderResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderSaveOrder2", ReplyAction:="*")>  _
        Function EliteTraderSaveOrder2(ByVal request As EliteTraderSaveOrder2Request) As EliteTraderSaveOrder2Response
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderSaveOrder3", ReplyAction:="*")>  _
        Function EliteTraderSaveOrder3(ByVal request As EliteTraderSaveOrder3Request) As EliteTraderSaveOrder3Response
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderVerifyOpenPositions", ReplyAction:="*")>  _
        Function EliteTraderVerifyOpenPositions(ByVal request As EliteTraderVerifyOpenPositionsRequest) As EliteTraderVerifyOpenPositionsResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderStrategyHasNonSimulatedTrades", ReplyAction:="*")>  _
        Function EliteTraderStrategyHasNonSimulatedTrades(ByVal nStrategyID As Integer) As Boolean
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderStrategyTradeCountOfFundingStyle", ReplyAction:="*")>  _
        Function EliteTraderStrategyTradeCountOfFundingStyle(ByVal request As EliteTraderStrategyTradeCountOfFundingStyleRequest) As EliteTraderStrategyTradeCountOfFundingStyleResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderStrategyTradeCountNotOfFundingStyle", ReplyAction:="*")>  _
        Function EliteTraderStrategyTradeCountNotOfFundingStyle(ByVal request As EliteTraderStrategyTradeCountNotOfFundingStyleRequest) As EliteTraderStrategyTradeCountNotOfFundingStyleResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderStrategyTotalTradeCount", ReplyAction:="*")>  _
        Function EliteTraderStrategyTotalTradeCount(ByVal request As EliteTraderStrategyTotalTradeCountRequest) As EliteTraderStrategyTotalTradeCountResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/EliteTraderDeleteSimulationRecords", ReplyAction:="*")>  _
        Function EliteTraderDeleteSimulationRecords(ByVal request As EliteTraderDeleteSimulationRecordsRequest) As EliteTraderDeleteSimulationRecordsResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/LogStartAutoTradeSession", ReplyAction:="*")>  _
        Function LogStartAutoTradeSession(ByVal request As LogStartAutoTradeSessionRequest) As LogStartAutoTradeSessionResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/LogStopAutoTradeSession", ReplyAction:="*")>  _
        Function LogStopAutoTradeSession(ByVal request As LogStopAutoTradeSessionRequest) As LogStopAutoTradeSessionResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/LogPingAutoTradeSession", ReplyAction:="*")>  _
        Function LogPingAutoTradeSession(ByVal request As LogPingAutoTradeSessionRequest) As LogPingAutoTradeSessionResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/ResetAllAutoTradeSessions", ReplyAction:="*")>  _
        Function ResetAllAutoTradeSessions(ByVal request As ResetAllAutoTradeSessionsRequest) As ResetAllAutoTradeSessionsResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/LogAutoTradeError", ReplyAction:="*")>  _
        Function LogAutoTradeError(ByVal request As LogAutoTradeErrorRequest) As LogAutoTradeErrorResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/DowJonesAgreementSigned", ReplyAction:="*")>  _
        Function DowJonesAgreementSigned(ByVal request As DowJonesAgreementSignedRequest) As DowJonesAgreementSignedResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GetDowJonesSymbols", ReplyAction:="*")>  _
        Function GetDowJonesSymbols(ByVal request As GetDowJonesSymbolsRequest) As GetDowJonesSymbolsResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GACreateRunID", ReplyAction:="*")>  _
        Function GACreateRunID(ByVal request As GACreateRunIDRequest) As GACreateRunIDResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GACreateRunIDEx", ReplyAction:="*")>  _
        Function GACreateRunIDEx(ByVal request As GACreateRunIDExRequest) As GACreateRunIDExResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GADeleteInputStats", ReplyAction:="*")>  _
        Sub GADeleteInputStats(ByVal nRunID As Integer, ByVal nCustNum As Integer)
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GADeleteInputStatsEx", ReplyAction:="*")>  _
        Sub GADeleteInputStatsEx(ByVal nTableID As Integer, ByVal nRunID As Integer, ByVal nCustNum As Integer)
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GASaveInputStats", ReplyAction:="*")>  _
        Function GASaveInputStats(ByVal request As GASaveInputStatsRequest) As GASaveInputStatsResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GASaveInputStatsEx", ReplyAction:="*")>  _
        Function GASaveInputStatsEx(ByVal request As GASaveInputStatsExRequest) As GASaveInputStatsExResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GAGetInputs", ReplyAction:="*")>  _
        Function GAGetInputs(ByVal request As GAGetInputsRequest) As GAGetInputsResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GAGetInputsEx", ReplyAction:="*")>  _
        Function GAGetInputsEx(ByVal request As GAGetInputsExRequest) As GAGetInputsExResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GASaveHighQualityRuleEx", ReplyAction:="*")>  _
        Function GASaveHighQualityRuleEx(ByVal request As GASaveHighQualityRuleExRequest) As GASaveHighQualityRuleExResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/CreateNewCustomerRecord", ReplyAction:="*")>  _
        Function CreateNewCustomerRecord(ByVal request As CreateNewCustomerRecordRequest) As CreateNewCustomerRecordResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GetProductVersion", ReplyAction:="*")>  _
        Function GetProductVersion(ByVal request As GetProductVersionRequest) As GetProductVersionResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GetAppSetting", ReplyAction:="*")>  _
        Function GetAppSetting(ByVal request As GetAppSettingRequest) As GetAppSettingResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GetNorverixStrategyVersions", ReplyAction:="*")>  _
        Function GetNorverixStrategyVersions(ByVal request As GetNorverixStrategyVersionsRequest) As GetNorverixStrategyVersionsResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/LogStartApp", ReplyAction:="*")>  _
        Function LogStartApp(ByVal request As LogStartAppRequest) As LogStartAppResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/LogStopApp", ReplyAction:="*")>  _
        Function LogStopApp(ByVal request As LogStopAppRequest) As LogStopAppResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/LogAppActivity", ReplyAction:="*")>  _
        Function LogAppActivity(ByVal request As LogAppActivityRequest) As LogAppActivityResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/SetLicenseKeyOwner", ReplyAction:="*")>  _
        Function SetLicenseKeyOwner(ByVal request As SetLicenseKeyOwnerRequest) As SetLicenseKeyOwnerResponse
        
        '''<remarks/>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GaltaTo/Service1/GetLicenseKeyOwner", ReplyAction:="*")>  _
        Function GetLicenseKeyOwner(ByVal request As GetLicenseKeyOwnerRequest) As GetLicenseKeyOwnerResponse
    End Interface
    
End Namespace
