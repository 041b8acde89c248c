Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

''' <summary>
''' The operations between GetCustInfo and GetOmniDataSettingsV2 (GetCustInfoEx ... GetOmniDataSettings),
''' whose fields and events the other parts of the class declare, written for this project in the
''' generated pattern of the files beside it; their parameters are those of the same operations in
''' the service contract of 026's client.
''' </summary>
Partial Public Class GaltaTo
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetCustInfoEx", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetCustInfoEx(ByVal sDalrizaID As String, ByVal sPassword As String, ByRef nCustNum As Integer, ByRef bGXTrader As Boolean, ByRef sDalrizaPW As String, ByRef sName As String, ByRef asCDKeys() As String, ByVal sKey As String) As Boolean
        Dim results() As Object = Me.Invoke("GetCustInfoEx", New Object() {sDalrizaID, sPassword, nCustNum, bGXTrader, sDalrizaPW, sName, asCDKeys, sKey})
        nCustNum = CType(results(1),Integer)
        bGXTrader = CType(results(2),Boolean)
        sDalrizaPW = CType(results(3),String)
        sName = CType(results(4),String)
        asCDKeys = CType(results(5),String())
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginGetCustInfoEx(ByVal sDalrizaID As String, ByVal sPassword As String, ByVal nCustNum As Integer, ByVal bGXTrader As Boolean, ByVal sDalrizaPW As String, ByVal sName As String, ByVal asCDKeys() As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetCustInfoEx", New Object() {sDalrizaID, sPassword, nCustNum, bGXTrader, sDalrizaPW, sName, asCDKeys, sKey}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndGetCustInfoEx(ByVal asyncResult As System.IAsyncResult, ByRef nCustNum As Integer, ByRef bGXTrader As Boolean, ByRef sDalrizaPW As String, ByRef sName As String, ByRef asCDKeys() As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        nCustNum = CType(results(1),Integer)
        bGXTrader = CType(results(2),Boolean)
        sDalrizaPW = CType(results(3),String)
        sName = CType(results(4),String)
        asCDKeys = CType(results(5),String())
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GetCustInfoExAsync(ByVal sDalrizaID As String, ByVal sPassword As String, ByVal nCustNum As Integer, ByVal bGXTrader As Boolean, ByVal sDalrizaPW As String, ByVal sName As String, ByVal asCDKeys() As String, ByVal sKey As String)
        Me.GetCustInfoExAsync(sDalrizaID, sPassword, nCustNum, bGXTrader, sDalrizaPW, sName, asCDKeys, sKey, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetCustInfoExAsync(ByVal sDalrizaID As String, ByVal sPassword As String, ByVal nCustNum As Integer, ByVal bGXTrader As Boolean, ByVal sDalrizaPW As String, ByVal sName As String, ByVal asCDKeys() As String, ByVal sKey As String, ByVal userState As Object)
        If (Me.GetCustInfoExOperationCompleted Is Nothing) Then
            Me.GetCustInfoExOperationCompleted = AddressOf Me.OnGetCustInfoExOperationCompleted
        End If
        Me.InvokeAsync("GetCustInfoEx", New Object() {sDalrizaID, sPassword, nCustNum, bGXTrader, sDalrizaPW, sName, asCDKeys, sKey}, Me.GetCustInfoExOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetCustInfoExOperationCompleted(ByVal arg As Object)
        If (Not (Me.GetCustInfoExCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetCustInfoExCompleted(Me, New GetCustInfoExCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetRegList", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetRegList(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByRef anItemCodes() As Integer, ByVal sKey As String) As Integer
        Dim results() As Object = Me.Invoke("GetRegList", New Object() {sDalrizaID, sDalrizaPW, anItemCodes, sKey})
        anItemCodes = CType(results(1),Integer())
        Return CType(results(0),Integer)
    End Function
    
    '''<remarks/>
    Public Function BeginGetRegList(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal anItemCodes() As Integer, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetRegList", New Object() {sDalrizaID, sDalrizaPW, anItemCodes, sKey}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndGetRegList(ByVal asyncResult As System.IAsyncResult, ByRef anItemCodes() As Integer) As Integer
        Dim results() As Object = Me.EndInvoke(asyncResult)
        anItemCodes = CType(results(1),Integer())
        Return CType(results(0),Integer)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GetRegListAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal anItemCodes() As Integer, ByVal sKey As String)
        Me.GetRegListAsync(sDalrizaID, sDalrizaPW, anItemCodes, sKey, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetRegListAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal anItemCodes() As Integer, ByVal sKey As String, ByVal userState As Object)
        If (Me.GetRegListOperationCompleted Is Nothing) Then
            Me.GetRegListOperationCompleted = AddressOf Me.OnGetRegListOperationCompleted
        End If
        Me.InvokeAsync("GetRegList", New Object() {sDalrizaID, sDalrizaPW, anItemCodes, sKey}, Me.GetRegListOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetRegListOperationCompleted(ByVal arg As Object)
        If (Not (Me.GetRegListCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetRegListCompleted(Me, New GetRegListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetBrokerageKey", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetBrokerageKey(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByRef sBrokerageKey As String, ByVal sKey As String) As Boolean
        Dim results() As Object = Me.Invoke("GetBrokerageKey", New Object() {sDalrizaID, sDalrizaPW, sBrokerageKey, sKey})
        sBrokerageKey = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginGetBrokerageKey(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sBrokerageKey As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetBrokerageKey", New Object() {sDalrizaID, sDalrizaPW, sBrokerageKey, sKey}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndGetBrokerageKey(ByVal asyncResult As System.IAsyncResult, ByRef sBrokerageKey As String) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        sBrokerageKey = CType(results(1),String)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GetBrokerageKeyAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sBrokerageKey As String, ByVal sKey As String)
        Me.GetBrokerageKeyAsync(sDalrizaID, sDalrizaPW, sBrokerageKey, sKey, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetBrokerageKeyAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sBrokerageKey As String, ByVal sKey As String, ByVal userState As Object)
        If (Me.GetBrokerageKeyOperationCompleted Is Nothing) Then
            Me.GetBrokerageKeyOperationCompleted = AddressOf Me.OnGetBrokerageKeyOperationCompleted
        End If
        Me.InvokeAsync("GetBrokerageKey", New Object() {sDalrizaID, sDalrizaPW, sBrokerageKey, sKey}, Me.GetBrokerageKeyOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetBrokerageKeyOperationCompleted(ByVal arg As Object)
        If (Not (Me.GetBrokerageKeyCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetBrokerageKeyCompleted(Me, New GetBrokerageKeyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/CurrentClubMember", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function CurrentClubMember(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sKey As String) As Boolean
        Dim results() As Object = Me.Invoke("CurrentClubMember", New Object() {sDalrizaID, sDalrizaPW, sKey})
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginCurrentClubMember(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("CurrentClubMember", New Object() {sDalrizaID, sDalrizaPW, sKey}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndCurrentClubMember(ByVal asyncResult As System.IAsyncResult) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub CurrentClubMemberAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sKey As String)
        Me.CurrentClubMemberAsync(sDalrizaID, sDalrizaPW, sKey, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub CurrentClubMemberAsync(ByVal sDalrizaID As String, ByVal sDalrizaPW As String, ByVal sKey As String, ByVal userState As Object)
        If (Me.CurrentClubMemberOperationCompleted Is Nothing) Then
            Me.CurrentClubMemberOperationCompleted = AddressOf Me.OnCurrentClubMemberOperationCompleted
        End If
        Me.InvokeAsync("CurrentClubMember", New Object() {sDalrizaID, sDalrizaPW, sKey}, Me.CurrentClubMemberOperationCompleted, userState)
    End Sub
    
    Private Sub OnCurrentClubMemberOperationCompleted(ByVal arg As Object)
        If (Not (Me.CurrentClubMemberCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent CurrentClubMemberCompleted(Me, New CurrentClubMemberCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/NClubServerEnabled", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function NClubServerEnabled(ByVal nCustNum As Integer, ByVal sDalrizaID As String, ByVal sKey As String) As Boolean
        Dim results() As Object = Me.Invoke("NClubServerEnabled", New Object() {nCustNum, sDalrizaID, sKey})
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginNClubServerEnabled(ByVal nCustNum As Integer, ByVal sDalrizaID As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("NClubServerEnabled", New Object() {nCustNum, sDalrizaID, sKey}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndNClubServerEnabled(ByVal asyncResult As System.IAsyncResult) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub NClubServerEnabledAsync(ByVal nCustNum As Integer, ByVal sDalrizaID As String, ByVal sKey As String)
        Me.NClubServerEnabledAsync(nCustNum, sDalrizaID, sKey, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub NClubServerEnabledAsync(ByVal nCustNum As Integer, ByVal sDalrizaID As String, ByVal sKey As String, ByVal userState As Object)
        If (Me.NClubServerEnabledOperationCompleted Is Nothing) Then
            Me.NClubServerEnabledOperationCompleted = AddressOf Me.OnNClubServerEnabledOperationCompleted
        End If
        Me.InvokeAsync("NClubServerEnabled", New Object() {nCustNum, sDalrizaID, sKey}, Me.NClubServerEnabledOperationCompleted, userState)
    End Sub
    
    Private Sub OnNClubServerEnabledOperationCompleted(ByVal arg As Object)
        If (Not (Me.NClubServerEnabledCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent NClubServerEnabledCompleted(Me, New NClubServerEnabledCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SendEmail", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function SendEmail(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean, ByVal sKey As String) As Boolean
        Dim results() As Object = Me.Invoke("SendEmail", New Object() {nCustNum, sFrom, sFromName, sTo, sToName, sSubject, sBody, bHighPriority, sKey})
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginSendEmail(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("SendEmail", New Object() {nCustNum, sFrom, sFromName, sTo, sToName, sSubject, sBody, bHighPriority, sKey}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndSendEmail(ByVal asyncResult As System.IAsyncResult) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub SendEmailAsync(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean, ByVal sKey As String)
        Me.SendEmailAsync(nCustNum, sFrom, sFromName, sTo, sToName, sSubject, sBody, bHighPriority, sKey, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub SendEmailAsync(ByVal nCustNum As Integer, ByVal sFrom As String, ByVal sFromName As String, ByVal sTo As String, ByVal sToName As String, ByVal sSubject As String, ByVal sBody As String, ByVal bHighPriority As Boolean, ByVal sKey As String, ByVal userState As Object)
        If (Me.SendEmailOperationCompleted Is Nothing) Then
            Me.SendEmailOperationCompleted = AddressOf Me.OnSendEmailOperationCompleted
        End If
        Me.InvokeAsync("SendEmail", New Object() {nCustNum, sFrom, sFromName, sTo, sToName, sSubject, sBody, bHighPriority, sKey}, Me.SendEmailOperationCompleted, userState)
    End Sub
    
    Private Sub OnSendEmailOperationCompleted(ByVal arg As Object)
        If (Not (Me.SendEmailCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent SendEmailCompleted(Me, New SendEmailCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/SetOmniDataStatus", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Sub SetOmniDataStatus(ByVal sServiceType As String, ByVal nStatus As Short, ByVal sDescription As String, ByVal sKey As String)
        Me.Invoke("SetOmniDataStatus", New Object() {sServiceType, nStatus, sDescription, sKey})
    End Sub
    
    '''<remarks/>
    Public Function BeginSetOmniDataStatus(ByVal sServiceType As String, ByVal nStatus As Short, ByVal sDescription As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("SetOmniDataStatus", New Object() {sServiceType, nStatus, sDescription, sKey}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Sub EndSetOmniDataStatus(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub SetOmniDataStatusAsync(ByVal sServiceType As String, ByVal nStatus As Short, ByVal sDescription As String, ByVal sKey As String)
        Me.SetOmniDataStatusAsync(sServiceType, nStatus, sDescription, sKey, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub SetOmniDataStatusAsync(ByVal sServiceType As String, ByVal nStatus As Short, ByVal sDescription As String, ByVal sKey As String, ByVal userState As Object)
        If (Me.SetOmniDataStatusOperationCompleted Is Nothing) Then
            Me.SetOmniDataStatusOperationCompleted = AddressOf Me.OnSetOmniDataStatusOperationCompleted
        End If
        Me.InvokeAsync("SetOmniDataStatus", New Object() {sServiceType, nStatus, sDescription, sKey}, Me.SetOmniDataStatusOperationCompleted, userState)
    End Sub
    
    Private Sub OnSetOmniDataStatusOperationCompleted(ByVal arg As Object)
        If (Not (Me.SetOmniDataStatusCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent SetOmniDataStatusCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/LoginUser", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function LoginUser(ByVal sProvider As String, ByVal sUserId As String, ByVal sServiceType As String, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sAPIVersion As String, ByVal sOSVersion As String, ByVal sComputerId As String, ByVal sStreamServer As String, ByVal sHistoryServer As String, ByVal sCompositeServer As String, ByVal sMisc As String, ByVal sKey As String) As Date
        Dim results() As Object = Me.Invoke("LoginUser", New Object() {sProvider, sUserId, sServiceType, sProduct, sProductVersion, sAPIVersion, sOSVersion, sComputerId, sStreamServer, sHistoryServer, sCompositeServer, sMisc, sKey})
        Return CType(results(0),Date)
    End Function
    
    '''<remarks/>
    Public Function BeginLoginUser(ByVal sProvider As String, ByVal sUserId As String, ByVal sServiceType As String, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sAPIVersion As String, ByVal sOSVersion As String, ByVal sComputerId As String, ByVal sStreamServer As String, ByVal sHistoryServer As String, ByVal sCompositeServer As String, ByVal sMisc As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("LoginUser", New Object() {sProvider, sUserId, sServiceType, sProduct, sProductVersion, sAPIVersion, sOSVersion, sComputerId, sStreamServer, sHistoryServer, sCompositeServer, sMisc, sKey}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndLoginUser(ByVal asyncResult As System.IAsyncResult) As Date
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Date)
    End Function
    
    '''<remarks/>
    Public Overloads Sub LoginUserAsync(ByVal sProvider As String, ByVal sUserId As String, ByVal sServiceType As String, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sAPIVersion As String, ByVal sOSVersion As String, ByVal sComputerId As String, ByVal sStreamServer As String, ByVal sHistoryServer As String, ByVal sCompositeServer As String, ByVal sMisc As String, ByVal sKey As String)
        Me.LoginUserAsync(sProvider, sUserId, sServiceType, sProduct, sProductVersion, sAPIVersion, sOSVersion, sComputerId, sStreamServer, sHistoryServer, sCompositeServer, sMisc, sKey, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub LoginUserAsync(ByVal sProvider As String, ByVal sUserId As String, ByVal sServiceType As String, ByVal sProduct As String, ByVal sProductVersion As String, ByVal sAPIVersion As String, ByVal sOSVersion As String, ByVal sComputerId As String, ByVal sStreamServer As String, ByVal sHistoryServer As String, ByVal sCompositeServer As String, ByVal sMisc As String, ByVal sKey As String, ByVal userState As Object)
        If (Me.LoginUserOperationCompleted Is Nothing) Then
            Me.LoginUserOperationCompleted = AddressOf Me.OnLoginUserOperationCompleted
        End If
        Me.InvokeAsync("LoginUser", New Object() {sProvider, sUserId, sServiceType, sProduct, sProductVersion, sAPIVersion, sOSVersion, sComputerId, sStreamServer, sHistoryServer, sCompositeServer, sMisc, sKey}, Me.LoginUserOperationCompleted, userState)
    End Sub
    
    Private Sub OnLoginUserOperationCompleted(ByVal arg As Object)
        If (Not (Me.LoginUserCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent LoginUserCompleted(Me, New LoginUserCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/LogoutUser", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Sub LogoutUser(ByVal sProvider As String, ByVal sUserId As String, ByVal dLoginDate As Date, ByVal nNumSymbols As Integer, ByVal anSymbolTypes() As Short, ByVal anPeriodicities() As Short, ByVal anCompressions() As Short, ByVal sKey As String)
        Me.Invoke("LogoutUser", New Object() {sProvider, sUserId, dLoginDate, nNumSymbols, anSymbolTypes, anPeriodicities, anCompressions, sKey})
    End Sub
    
    '''<remarks/>
    Public Function BeginLogoutUser(ByVal sProvider As String, ByVal sUserId As String, ByVal dLoginDate As Date, ByVal nNumSymbols As Integer, ByVal anSymbolTypes() As Short, ByVal anPeriodicities() As Short, ByVal anCompressions() As Short, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("LogoutUser", New Object() {sProvider, sUserId, dLoginDate, nNumSymbols, anSymbolTypes, anPeriodicities, anCompressions, sKey}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Sub EndLogoutUser(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub LogoutUserAsync(ByVal sProvider As String, ByVal sUserId As String, ByVal dLoginDate As Date, ByVal nNumSymbols As Integer, ByVal anSymbolTypes() As Short, ByVal anPeriodicities() As Short, ByVal anCompressions() As Short, ByVal sKey As String)
        Me.LogoutUserAsync(sProvider, sUserId, dLoginDate, nNumSymbols, anSymbolTypes, anPeriodicities, anCompressions, sKey, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub LogoutUserAsync(ByVal sProvider As String, ByVal sUserId As String, ByVal dLoginDate As Date, ByVal nNumSymbols As Integer, ByVal anSymbolTypes() As Short, ByVal anPeriodicities() As Short, ByVal anCompressions() As Short, ByVal sKey As String, ByVal userState As Object)
        If (Me.LogoutUserOperationCompleted Is Nothing) Then
            Me.LogoutUserOperationCompleted = AddressOf Me.OnLogoutUserOperationCompleted
        End If
        Me.InvokeAsync("LogoutUser", New Object() {sProvider, sUserId, dLoginDate, nNumSymbols, anSymbolTypes, anPeriodicities, anCompressions, sKey}, Me.LogoutUserOperationCompleted, userState)
    End Sub
    
    Private Sub OnLogoutUserOperationCompleted(ByVal arg As Object)
        If (Not (Me.LogoutUserCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent LogoutUserCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GaltaTo/Service1/GetOmniDataSettings", RequestNamespace:="http://tempuri.org/GaltaTo/Service1", ResponseNamespace:="http://tempuri.org/GaltaTo/Service1", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetOmniDataSettings(ByRef asItems() As String, ByRef asValues() As String, ByVal sKey As String) As Integer
        Dim results() As Object = Me.Invoke("GetOmniDataSettings", New Object() {asItems, asValues, sKey})
        asItems = CType(results(1),String())
        asValues = CType(results(2),String())
        Return CType(results(0),Integer)
    End Function
    
    '''<remarks/>
    Public Function BeginGetOmniDataSettings(ByVal asItems() As String, ByVal asValues() As String, ByVal sKey As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("GetOmniDataSettings", New Object() {asItems, asValues, sKey}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndGetOmniDataSettings(ByVal asyncResult As System.IAsyncResult, ByRef asItems() As String, ByRef asValues() As String) As Integer
        Dim results() As Object = Me.EndInvoke(asyncResult)
        asItems = CType(results(1),String())
        asValues = CType(results(2),String())
        Return CType(results(0),Integer)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GetOmniDataSettingsAsync(ByVal asItems() As String, ByVal asValues() As String, ByVal sKey As String)
        Me.GetOmniDataSettingsAsync(asItems, asValues, sKey, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetOmniDataSettingsAsync(ByVal asItems() As String, ByVal asValues() As String, ByVal sKey As String, ByVal userState As Object)
        If (Me.GetOmniDataSettingsOperationCompleted Is Nothing) Then
            Me.GetOmniDataSettingsOperationCompleted = AddressOf Me.OnGetOmniDataSettingsOperationCompleted
        End If
        Me.InvokeAsync("GetOmniDataSettings", New Object() {asItems, asValues, sKey}, Me.GetOmniDataSettingsOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetOmniDataSettingsOperationCompleted(ByVal arg As Object)
        If (Not (Me.GetOmniDataSettingsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetOmniDataSettingsCompleted(Me, New GetOmniDataSettingsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
End Class
