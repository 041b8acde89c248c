' Wraps a WCF duplex client around the ISWLiveTradeServer contract, so the server can call back
' into this client while the client calls the server. Every constructor passes its callback
' InstanceContext and any endpoint details straight to DuplexClientBase. Callers reach the service
' operations through Server.
Imports System.ServiceModel

''' <summary>
''' Channel class to instantiate ISWLiveTradeServer methods
''' </summary>
Friend Class CSWLiveTradeServerChannel
    Inherits DuplexClientBase(Of SWLiveBase.ISWLiveTradeServer)

#Region "Construction"
    ''' <summary>
    ''' DuplexClientBase constructor
    ''' </summary>
    Friend Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext)
        MyBase.New(callbackInstance)
    End Sub

    ''' <summary>
    ''' DuplexClientBase constructor
    ''' </summary>
    Friend Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext, ByVal endpointConfigurationName As String)
        ' The endpoint name selects a named client endpoint from the application configuration.
        MyBase.New(callbackInstance, endpointConfigurationName)
    End Sub

    ''' <summary>
    ''' DuplexClientBase constructor
    ''' </summary>
    Friend Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext, ByVal endpointConfigurationName As String, ByVal address As String)
        ' The address string replaces the address of the configured endpoint.
        MyBase.New(callbackInstance, endpointConfigurationName, address)
    End Sub

    ''' <summary>
    ''' DuplexClientBase constructor
    ''' </summary>
    Friend Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext, ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
    End Sub

    ''' <summary>
    ''' DuplexClientBase constructor
    ''' </summary>
    Friend Sub New(ByVal callbackInstance As System.ServiceModel.InstanceContext, ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        ' The binding and address are given in code, so no configured endpoint is needed.
        MyBase.New(callbackInstance, binding, remoteAddress)
    End Sub
#End Region

#Region "Properties"
    Friend ReadOnly Property Server() As SWLiveBase.ISWLiveTradeServer
        Get
            ' This returns the typed proxy built by DuplexClientBase for this client's endpoint
            ' and callback.
            Return MyBase.Channel
        End Get
    End Property


#End Region

End Class
