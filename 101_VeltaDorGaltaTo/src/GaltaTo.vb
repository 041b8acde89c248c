' Acts as a SOAP-over-HTTP client for a remote web service, inheriting request building, sending
' and response parsing from SoapHttpClientProtocol. The binding attribute gives the binding name
' and XML namespace that the service's operations are matched against. Each remote operation has
' its own SendOrPostCallback slot, and the completion events report the results of asynchronous
' calls back to subscribers. The constructor points the client at a default endpoint. The shadowed
' Url and UseDefaultCredentials properties share a flag that records whether the caller chose the
' credential setting, so that changing the endpoint turns default credentials off only when the
' client turned them on itself.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="GaltaToSoap", [Namespace]:="http://tempuri.org/GaltaTo/Service1")>  _
Partial Public Class GaltaTo
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Holds one callback per remote operation, named after it. SendOrPostCallback is the delegate
    ''' shape a synchronization context uses to run a completion on the caller's thread.
    ''' </summary>
    Private CheckRegCodesOperationCompleted As System.Threading.SendOrPostCallback
    
    Private CheckCDKeysOperationCompleted As System.Threading.SendOrPostCallback
    
    Private DoSubscriptionCheckOperationCompleted As System.Threading.SendOrPostCallback
    
    Private HasBrokerageAgreementOperationCompleted As System.Threading.SendOrPostCallback
    
    Private HasTorbeToAgreementOperationCompleted As System.Threading.SendOrPostCallback
    
    Private NewMessageCountOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SetDataFeedOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SetTradeTypeOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SetOrderExecutionOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SetOrderExecutionByProductOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SetOrderExecutionByProductExOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SavePositionOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SavePositionTransactionOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetCustInfoOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetCustInfoExOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetRegListOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetBrokerageKeyOperationCompleted As System.Threading.SendOrPostCallback
    
    Private CurrentClubMemberOperationCompleted As System.Threading.SendOrPostCallback
    
    Private NClubServerEnabledOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SendEmailOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SetOmniDataStatusOperationCompleted As System.Threading.SendOrPostCallback
    
    Private LoginUserOperationCompleted As System.Threading.SendOrPostCallback
    
    Private LogoutUserOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetOmniDataSettingsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetOmniDataSettingsV2OperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetOmniDataCorrectionsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetEarningsCalendarOperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderNewStrategyOperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderGetStrategyNamesOperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderGetStrategiesOperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderRenameStrategyOperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderSaveAccountOperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderSavePositionOperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderSaveOrderOperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderSaveOrder2OperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderSaveOrder3OperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderVerifyOpenPositionsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderStrategyHasNonSimulatedTradesOperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderStrategyTradeCountOfFundingStyleOperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderStrategyTradeCountNotOfFundingStyleOperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderStrategyTotalTradeCountOperationCompleted As System.Threading.SendOrPostCallback
    
    Private EliteTraderDeleteSimulationRecordsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private LogStartAutoTradeSessionOperationCompleted As System.Threading.SendOrPostCallback
    
    Private LogStopAutoTradeSessionOperationCompleted As System.Threading.SendOrPostCallback
    
    Private LogPingAutoTradeSessionOperationCompleted As System.Threading.SendOrPostCallback
    
    Private ResetAllAutoTradeSessionsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private LogAutoTradeErrorOperationCompleted As System.Threading.SendOrPostCallback
    
    Private DowJonesAgreementSignedOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetDowJonesSymbolsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GACreateRunIDOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GACreateRunIDExOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GADeleteInputStatsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GADeleteInputStatsExOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GASaveInputStatsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GASaveInputStatsExOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GAGetInputsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GAGetInputsExOperationCompleted As System.Threading.SendOrPostCallback
    
    Private CreateNewCustomerRecordOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetProductVersionOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetAppSettingOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetNorverixStrategyVersionsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private LogStartAppOperationCompleted As System.Threading.SendOrPostCallback
    
    Private LogStopAppOperationCompleted As System.Threading.SendOrPostCallback
    
    Private LogAppActivityOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SetLicenseKeyOwnerOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetLicenseKeyOwnerOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' Is true once the credential setting counts as the caller's choice. The Url setter reads it
    ''' and changes UseDefaultCredentials only while it is false.
    ''' </summary>
    Private useDefaultCredentialsSetExplicitly As Boolean
    
    '''<remarks/>
    Public Sub New()
        MyBase.New
        ' Assigns through the shadowed Url setter rather than MyBase.Url, so the endpoint goes
        ' through the same credential check as any later change.
        Me.Url = "http://services.example/galtato/galtato.asmx"
        ' A local file-system endpoint gets the current user's default credentials automatically.
        ' Any other endpoint leaves the inherited default and treats the setting as already
        ' chosen.
        If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
            ' This goes through the shadowed setter, which marks the flag true. The next line must
            ' come after it, or the automatic choice would look like the caller's and later Url
            ' changes could never undo it.
            Me.UseDefaultCredentials = true
            Me.useDefaultCredentialsSetExplicitly = false
        Else
            ' Marking the setting as chosen here means a later switch of Url never alters
            ' UseDefaultCredentials for a client built against a non-local endpoint.
            Me.useDefaultCredentialsSetExplicitly = true
        End If
    End Sub
    
    ''' <summary>
    ''' Shadows hides the base property rather than overriding it. Only code holding a GaltaTo-typed
    ''' reference runs this setter, while code typed as SoapHttpClientProtocol sets the base Url
    ''' with no credential check.
    ''' </summary>
    Public Shadows Property Url() As String
        Get
            Return MyBase.Url
        End Get
        Set
            ' Turns default credentials off only when three things all hold: the current endpoint
            ' is local, the credentials were switched on automatically, and the new endpoint is
            ' not local. For example, a client built against a local endpoint and then pointed at
            ' a remote one stops sending default credentials. If the caller had set
            ' UseDefaultCredentials itself first, the switch leaves it on.
            If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                        AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                        AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                ' Writes the base property directly so the flag stays false. The automatic state
                ' is kept, although it is now off.
                MyBase.UseDefaultCredentials = false
            End If
            ' The endpoint is stored only after the check, because the condition above has to test
            ' the old value of MyBase.Url.
            MyBase.Url = value
        End Set
    End Property
    
    ''' <summary>
    ''' Shadowed for the same reason as Url, so that direct assignments can be recorded as the
    ''' caller's choice.
    ''' </summary>
    Public Shadows Property UseDefaultCredentials() As Boolean
        Get
            Return MyBase.UseDefaultCredentials
        End Get
        Set
            MyBase.UseDefaultCredentials = value
            ' Any assignment, even one repeating the current value, marks the setting as chosen.
            ' From then on the Url setter never changes it.
            Me.useDefaultCredentialsSetExplicitly = true
        End Set
    End Property
    
    '''<remarks/>
    Public Event CheckRegCodesCompleted As CheckRegCodesCompletedEventHandler
    
    '''<remarks/>
    Public Event CheckCDKeysCompleted As CheckCDKeysCompletedEventHandler
    
    '''<remarks/>
    Public Event DoSubscriptionCheckCompleted As DoSubscriptionCheckCompletedEventHandler
    
    '''<remarks/>
    Public Event HasBrokerageAgreementCompleted As HasBrokerageAgreementCompletedEventHandler
    
    '''<remarks/>
    Public Event HasTorbeToAgreementCompleted As HasTorbeToAgreementCompletedEventHandler
    
    '''<remarks/>
    Public Event NewMessageCountCompleted As NewMessageCountCompletedEventHandler
    
    '''<remarks/>
    Public Event SetDataFeedCompleted As SetDataFeedCompletedEventHandler
    
    '''<remarks/>
    Public Event SetTradeTypeCompleted As SetTradeTypeCompletedEventHandler
    
    '''<remarks/>
    Public Event SetOrderExecutionCompleted As SetOrderExecutionCompletedEventHandler
    
    '''<remarks/>
    Public Event SetOrderExecutionByProductCompleted As SetOrderExecutionByProductCompletedEventHandler
End Class
