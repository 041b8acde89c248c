Option Strict Off
Option Explicit On

Imports PelviLix

''' <summary>
''' The brokerage engine's licence check, built as 082's, 084's, 089's and 093's CSecurity: each
''' product (brokerage, GXTrader, TradeKing, PRO) is asked through its own Authorize event with a fresh
''' random key, and the answer that the host's handler leaves in the descriptor is kept. The class was
''' in no folder (076 creates PridaTia.CSecurity before the broker manager) and is written for this
''' project from its callers. The licence service is not rebuilt: nothing answers these events, so
''' every Authorized* answers No. The Authorize*EventHandler delegates are 084's.
''' </summary>
Public Class CSecurity

    Public Event AuthorizeBrokerage As AuthorizeBrokerageEventHandler
    Public Event AuthorizeGXTrader As AuthorizeGXTraderEventHandler
    Public Event AuthorizeTradeKing As AuthorizeTradeKingEventHandler
    Public Event AuthorizePRO As AuthorizePROEventHandler

    Private mbAuthorizedBrokerage As Boolean
    Private mbAuthorizedGXTrader As Boolean
    Private mbAuthorizedTradeKing As Boolean
    Private mbAuthorizedPRO As Boolean

    ''' <summary>
    ''' The newest instance is the one the engine asks (modMain.goSecurity).
    ''' </summary>
    Public Sub New()
        goSecurity = Me
        Randomize()
    End Sub

    ''' <summary>
    ''' Asks for each product again.
    ''' </summary>
    Friend Sub Initialize()
        mbAuthorizedBrokerage = Ask(Sub(abKey, oSD) RaiseEvent AuthorizeBrokerage(abKey, oSD))
        mbAuthorizedGXTrader = Ask(Sub(abKey, oSD) RaiseEvent AuthorizeGXTrader(abKey, oSD))
        mbAuthorizedTradeKing = Ask(Sub(abKey, oSD) RaiseEvent AuthorizeTradeKing(abKey, oSD))
        mbAuthorizedPRO = Ask(Sub(abKey, oSD) RaiseEvent AuthorizePRO(abKey, oSD))
    End Sub

    ''' <summary>
    ''' One question with a key of 128 random bytes: the answer the handler leaves in the descriptor.
    ''' </summary>
    Private Shared Function Ask(ByVal delRaise As Action(Of Byte(), CSecurityDescriptor)) As Boolean
        Dim abKey(127) As Byte, i As Integer
        For i = 0 To abKey.Length - 1
            abKey(i) = CByte(Rnd() * 255)
        Next i
        Dim oSD As New CSecurityDescriptor(abKey)
        delRaise(abKey, oSD)
        Return oSD.Authorized
    End Function

    Friend Function AuthorizedBrokerage() As Boolean
        AuthorizedBrokerage = mbAuthorizedBrokerage
    End Function

    Friend Function AuthorizedGXTrader() As Boolean
        AuthorizedGXTrader = mbAuthorizedGXTrader
    End Function

    Friend Function AuthorizedTradeKing() As Boolean
        AuthorizedTradeKing = mbAuthorizedTradeKing
    End Function

    Friend Function AuthorizedPRO() As Boolean
        AuthorizedPRO = mbAuthorizedPRO
    End Function

    ''' <summary>
    ''' The customer number the licence service keys by; the service is not rebuilt, so there is none.
    ''' </summary>
    Friend ReadOnly Property CustomerNumber() As Integer
        Get
            Return 0
        End Get
    End Property

End Class
