' Written for this project (the service reference's generated files lack them): the message
' contracts of the GaltaToSoap operations that GaltaToSoap.vb and GaltaToSoapClient.vb call with a
' request and a reply, in the pattern of the generated code: each wraps its ...RequestBody or
' ...ResponseBody under the operation's element name in the service's namespace.
Option Strict On
Option Explicit On

Namespace GaltaTo
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class CheckRegCodesRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CheckRegCodes", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As CheckRegCodesRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class CheckRegCodesResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CheckRegCodesResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As CheckRegCodesResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class CheckCDKeysRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CheckCDKeys", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As CheckCDKeysRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class CheckCDKeysResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CheckCDKeysResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As CheckCDKeysResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class DoSubscriptionCheckRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DoSubscriptionCheck", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As DoSubscriptionCheckRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class DoSubscriptionCheckResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DoSubscriptionCheckResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As DoSubscriptionCheckResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class HasBrokerageAgreementRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="HasBrokerageAgreement", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As HasBrokerageAgreementRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class HasBrokerageAgreementResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="HasBrokerageAgreementResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As HasBrokerageAgreementResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class HasTorbeToAgreementRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="HasTorbeToAgreement", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As HasTorbeToAgreementRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class HasTorbeToAgreementResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="HasTorbeToAgreementResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As HasTorbeToAgreementResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class NewMessageCountRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="NewMessageCount", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As NewMessageCountRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class NewMessageCountResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="NewMessageCountResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As NewMessageCountResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SetDataFeedRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetDataFeed", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SetDataFeedRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SetDataFeedResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetDataFeedResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SetDataFeedResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SetTradeTypeRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetTradeType", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SetTradeTypeRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SetTradeTypeResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetTradeTypeResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SetTradeTypeResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SetOrderExecutionRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetOrderExecution", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SetOrderExecutionRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SetOrderExecutionResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetOrderExecutionResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SetOrderExecutionResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SetOrderExecutionByProductRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetOrderExecutionByProduct", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SetOrderExecutionByProductRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SetOrderExecutionByProductResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetOrderExecutionByProductResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SetOrderExecutionByProductResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SetOrderExecutionByProductExRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetOrderExecutionByProductEx", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SetOrderExecutionByProductExRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SetOrderExecutionByProductExResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetOrderExecutionByProductExResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SetOrderExecutionByProductExResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SavePositionRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SavePosition", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SavePositionRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SavePositionResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SavePositionResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SavePositionResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SavePositionTransactionRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SavePositionTransaction", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SavePositionTransactionRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SavePositionTransactionResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SavePositionTransactionResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SavePositionTransactionResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetCustInfoRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustInfo", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetCustInfoRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetCustInfoResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustInfoResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetCustInfoResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetCustInfoExRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustInfoEx", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetCustInfoExRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetCustInfoExResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustInfoExResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetCustInfoExResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetRegListRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetRegList", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetRegListRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetRegListResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetRegListResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetRegListResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetBrokerageKeyRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetBrokerageKey", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetBrokerageKeyRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetBrokerageKeyResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetBrokerageKeyResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetBrokerageKeyResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class CurrentClubMemberRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CurrentClubMember", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As CurrentClubMemberRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class CurrentClubMemberResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CurrentClubMemberResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As CurrentClubMemberResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class NClubServerEnabledRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="NClubServerEnabled", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As NClubServerEnabledRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class NClubServerEnabledResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="NClubServerEnabledResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As NClubServerEnabledResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SendEmailRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SendEmail", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SendEmailRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SendEmailResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SendEmailResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SendEmailResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SetOmniDataStatusRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetOmniDataStatus", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SetOmniDataStatusRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SetOmniDataStatusResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetOmniDataStatusResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SetOmniDataStatusResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LoginUserRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LoginUser", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LoginUserRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LoginUserResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LoginUserResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LoginUserResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogoutUserRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogoutUser", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogoutUserRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogoutUserResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogoutUserResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogoutUserResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetOmniDataSettingsRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOmniDataSettings", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetOmniDataSettingsRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetOmniDataSettingsResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOmniDataSettingsResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetOmniDataSettingsResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetOmniDataSettingsV2Request
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOmniDataSettingsV2", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetOmniDataSettingsV2RequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetOmniDataSettingsV2Response
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOmniDataSettingsV2Response", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetOmniDataSettingsV2ResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetOmniDataCorrectionsRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOmniDataCorrections", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetOmniDataCorrectionsRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetOmniDataCorrectionsResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOmniDataCorrectionsResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetOmniDataCorrectionsResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetEarningsCalendarRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEarningsCalendar", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetEarningsCalendarRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetEarningsCalendarResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEarningsCalendarResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetEarningsCalendarResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderNewStrategyRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderNewStrategy", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderNewStrategyRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderNewStrategyResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderNewStrategyResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderNewStrategyResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderGetStrategyNamesRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderGetStrategyNames", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderGetStrategyNamesRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderGetStrategyNamesResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderGetStrategyNamesResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderGetStrategyNamesResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderGetStrategiesRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderGetStrategies", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderGetStrategiesRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderGetStrategiesResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderGetStrategiesResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderGetStrategiesResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderRenameStrategyRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderRenameStrategy", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderRenameStrategyRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderRenameStrategyResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderRenameStrategyResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderRenameStrategyResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderSaveAccountRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderSaveAccount", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderSaveAccountRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderSaveAccountResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderSaveAccountResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderSaveAccountResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderSavePositionRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderSavePosition", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderSavePositionRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderSavePositionResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderSavePositionResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderSavePositionResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderSaveOrderRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderSaveOrder", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderSaveOrderRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderSaveOrderResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderSaveOrderResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderSaveOrderResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderSaveOrder2Request
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderSaveOrder2", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderSaveOrder2RequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderSaveOrder2Response
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderSaveOrder2Response", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderSaveOrder2ResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderSaveOrder3Request
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderSaveOrder3", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderSaveOrder3RequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderSaveOrder3Response
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderSaveOrder3Response", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderSaveOrder3ResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderVerifyOpenPositionsRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderVerifyOpenPositions", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderVerifyOpenPositionsRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderVerifyOpenPositionsResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderVerifyOpenPositionsResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderVerifyOpenPositionsResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderStrategyTradeCountOfFundingStyleRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderStrategyTradeCountOfFundingStyle", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderStrategyTradeCountOfFundingStyleRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderStrategyTradeCountOfFundingStyleResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderStrategyTradeCountOfFundingStyleResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderStrategyTradeCountOfFundingStyleResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderStrategyTradeCountNotOfFundingStyleRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderStrategyTradeCountNotOfFundingStyle", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderStrategyTradeCountNotOfFundingStyleRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderStrategyTradeCountNotOfFundingStyleResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderStrategyTradeCountNotOfFundingStyleResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderStrategyTradeCountNotOfFundingStyleResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderStrategyTotalTradeCountRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderStrategyTotalTradeCount", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderStrategyTotalTradeCountRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderStrategyTotalTradeCountResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderStrategyTotalTradeCountResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderStrategyTotalTradeCountResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderDeleteSimulationRecordsRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderDeleteSimulationRecords", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderDeleteSimulationRecordsRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class EliteTraderDeleteSimulationRecordsResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="EliteTraderDeleteSimulationRecordsResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As EliteTraderDeleteSimulationRecordsResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogStartAutoTradeSessionRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogStartAutoTradeSession", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogStartAutoTradeSessionRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogStartAutoTradeSessionResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogStartAutoTradeSessionResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogStartAutoTradeSessionResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogStopAutoTradeSessionRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogStopAutoTradeSession", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogStopAutoTradeSessionRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogStopAutoTradeSessionResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogStopAutoTradeSessionResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogStopAutoTradeSessionResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogPingAutoTradeSessionRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogPingAutoTradeSession", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogPingAutoTradeSessionRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogPingAutoTradeSessionResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogPingAutoTradeSessionResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogPingAutoTradeSessionResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class ResetAllAutoTradeSessionsRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ResetAllAutoTradeSessions", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As ResetAllAutoTradeSessionsRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class ResetAllAutoTradeSessionsResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ResetAllAutoTradeSessionsResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As ResetAllAutoTradeSessionsResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogAutoTradeErrorRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogAutoTradeError", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogAutoTradeErrorRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogAutoTradeErrorResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogAutoTradeErrorResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogAutoTradeErrorResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class DowJonesAgreementSignedRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DowJonesAgreementSigned", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As DowJonesAgreementSignedRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class DowJonesAgreementSignedResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="DowJonesAgreementSignedResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As DowJonesAgreementSignedResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetDowJonesSymbolsRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDowJonesSymbols", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetDowJonesSymbolsRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetDowJonesSymbolsResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDowJonesSymbolsResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetDowJonesSymbolsResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GACreateRunIDRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GACreateRunID", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GACreateRunIDRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GACreateRunIDResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GACreateRunIDResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GACreateRunIDResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GACreateRunIDExRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GACreateRunIDEx", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GACreateRunIDExRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GACreateRunIDExResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GACreateRunIDExResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GACreateRunIDExResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GASaveInputStatsRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GASaveInputStats", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GASaveInputStatsRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GASaveInputStatsResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GASaveInputStatsResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GASaveInputStatsResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GASaveInputStatsExRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GASaveInputStatsEx", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GASaveInputStatsExRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GASaveInputStatsExResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GASaveInputStatsExResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GASaveInputStatsExResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GAGetInputsRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GAGetInputs", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GAGetInputsRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GAGetInputsResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GAGetInputsResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GAGetInputsResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GAGetInputsExRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GAGetInputsEx", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GAGetInputsExRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GAGetInputsExResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GAGetInputsExResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GAGetInputsExResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GASaveHighQualityRuleExRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GASaveHighQualityRuleEx", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GASaveHighQualityRuleExRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GASaveHighQualityRuleExResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GASaveHighQualityRuleExResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GASaveHighQualityRuleExResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class CreateNewCustomerRecordRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CreateNewCustomerRecord", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As CreateNewCustomerRecordRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class CreateNewCustomerRecordResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="CreateNewCustomerRecordResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As CreateNewCustomerRecordResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetProductVersionRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetProductVersion", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetProductVersionRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetProductVersionResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetProductVersionResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetProductVersionResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetAppSettingRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetAppSetting", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetAppSettingRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetAppSettingResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetAppSettingResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetAppSettingResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetNorverixStrategyVersionsRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetNorverixStrategyVersions", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetNorverixStrategyVersionsRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetNorverixStrategyVersionsResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetNorverixStrategyVersionsResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetNorverixStrategyVersionsResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogStartAppRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogStartApp", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogStartAppRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogStartAppResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogStartAppResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogStartAppResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogStopAppRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogStopApp", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogStopAppRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogStopAppResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogStopAppResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogStopAppResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogAppActivityRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogAppActivity", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogAppActivityRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class LogAppActivityResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogAppActivityResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As LogAppActivityResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SetLicenseKeyOwnerRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetLicenseKeyOwner", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SetLicenseKeyOwnerRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class SetLicenseKeyOwnerResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetLicenseKeyOwnerResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As SetLicenseKeyOwnerResponseBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetLicenseKeyOwnerRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetLicenseKeyOwner", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetLicenseKeyOwnerRequestBody
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Friend Class GetLicenseKeyOwnerResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetLicenseKeyOwnerResponse", [Namespace]:="http://tempuri.org/GaltaTo/Service1", Order:=0)>  _
        Public Body As GetLicenseKeyOwnerResponseBody
    End Class
    
End Namespace
