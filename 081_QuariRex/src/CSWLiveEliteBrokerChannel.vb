' Wraps a WCF duplex client for the ISWLiveEliteBroker contract, so the broker can call back into
' the InstanceContext's object while this side calls it through Server.
Imports System.ServiceModel
Imports SWLiveBase

Friend Class CSWLiveEliteBrokerChannel
    Inherits DuplexClientBase(Of ISWLiveEliteBroker)

    Friend Sub New(ByVal callbackInstance As InstanceContext)
        MyBase.New(callbackInstance)
    End Sub

    ''' <summary>
    ''' The name picks a client endpoint from application configuration; later overloads override
    ''' its address or give the binding directly.
    ''' </summary>
    Friend Sub New(ByVal callbackInstance As InstanceContext, ByVal endpointConfigurationName As String)
        MyBase.New(callbackInstance, endpointConfigurationName)
    End Sub

    Friend Sub New(ByVal callbackInstance As InstanceContext, ByVal endpointConfigurationName As String, ByVal address As String)
        MyBase.New(callbackInstance, endpointConfigurationName, address)
    End Sub

    Friend Sub New(ByVal callbackInstance As InstanceContext, ByVal endpointConfigurationName As String, ByVal remoteAddress As EndpointAddress)
        MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
    End Sub

    Friend Sub New(ByVal callbackInstance As InstanceContext, ByVal binding As Channels.Binding, ByVal remoteAddress As EndpointAddress)
        MyBase.New(callbackInstance, binding, remoteAddress)
    End Sub

    ''' <summary>
    ''' Exposes the base class's typed channel for broker calls.
    ''' </summary>
    Friend ReadOnly Property Server() As ISWLiveEliteBroker
        Get
            Return Channel
        End Get
    End Property

End Class
