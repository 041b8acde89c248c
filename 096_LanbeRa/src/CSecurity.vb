''' <summary>
''' The trading screens' licence check, built as 082's, 084's and 089's CSecurity: each product that
''' the screens ask about (the options modules 1 to 4, the internal tools, the pair trader) is asked
''' through its own Authorize event with a fresh random key, and the answer that the host's handler
''' leaves in the descriptor is kept. The class was in no folder (modTradePlanEngine.goSecurity was
''' never assigned) and is written for this project from its callers. The licence service is not
''' rebuilt: nothing answers these events, so every Authorized* answers No. The
''' Authorize*EventHandler delegates are 084's.
''' </summary>
Public Class CSecurity

    Public Event AuthorizeOptionsModule As GartaRa.AuthorizeOptionsModuleEventHandler
    Public Event AuthorizeOptionsModule2 As GartaRa.AuthorizeOptionsModule2EventHandler
    Public Event AuthorizeOptionsModule3 As GartaRa.AuthorizeOptionsModule3EventHandler
    Public Event AuthorizeOptionsModule4 As GartaRa.AuthorizeOptionsModule4EventHandler
    Public Event AuthorizeDalrizaInternal As GartaRa.AuthorizeDalrizaInternalEventHandler
    Public Event AuthorizePairTrader As GartaRa.AuthorizePairTraderEventHandler

    Private mbAuthorizedOptionsModule As Boolean
    Private mbAuthorizedOptionsModule2 As Boolean
    Private mbAuthorizedOptionsModule3 As Boolean
    Private mbAuthorizedOptionsModule4 As Boolean
    Private mbAuthorizedDalrizaInternal As Boolean
    Private mbAuthorizedPairTrader As Boolean

    Public Sub New()
        Randomize()
    End Sub

    ''' <summary>Asks for each product again.</summary>
    Friend Sub Initialize()
        Dim abKey() As Byte
        Dim oSD As CSecurityDescriptor

        abKey = NewKey() : oSD = New CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeOptionsModule(abKey, oSD)
        mbAuthorizedOptionsModule = oSD.Authorized
        abKey = NewKey() : oSD = New CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeOptionsModule2(abKey, oSD)
        mbAuthorizedOptionsModule2 = oSD.Authorized
        abKey = NewKey() : oSD = New CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeOptionsModule3(abKey, oSD)
        mbAuthorizedOptionsModule3 = oSD.Authorized
        abKey = NewKey() : oSD = New CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeOptionsModule4(abKey, oSD)
        mbAuthorizedOptionsModule4 = oSD.Authorized
        abKey = NewKey() : oSD = New CSecurityDescriptor(abKey)
        RaiseEvent AuthorizeDalrizaInternal(abKey, oSD)
        mbAuthorizedDalrizaInternal = oSD.Authorized
        abKey = NewKey() : oSD = New CSecurityDescriptor(abKey)
        RaiseEvent AuthorizePairTrader(abKey, oSD)
        mbAuthorizedPairTrader = oSD.Authorized
    End Sub

    ''' <summary>128 random bytes, so each question carries a key of its own.</summary>
    Private Shared Function NewKey() As Byte()
        Dim abKey(127) As Byte
        For i As Integer = 0 To abKey.Length - 1
            abKey(i) = CByte(Rnd() * 255)
        Next i
        Return abKey
    End Function

    Friend Function AuthorizedOptionsModule() As Boolean
        Return mbAuthorizedOptionsModule
    End Function

    Friend Function AuthorizedOptionsModule2() As Boolean
        Return mbAuthorizedOptionsModule2
    End Function

    Friend Function AuthorizedOptionsModule3() As Boolean
        Return mbAuthorizedOptionsModule3
    End Function

    Friend Function AuthorizedOptionsModule4() As Boolean
        Return mbAuthorizedOptionsModule4
    End Function

    Friend Function AuthorizedDalrizaInternal() As Boolean
        Return mbAuthorizedDalrizaInternal
    End Function

    Friend Function AuthorizedPairTrader() As Boolean
        Return mbAuthorizedPairTrader
    End Function

End Class
