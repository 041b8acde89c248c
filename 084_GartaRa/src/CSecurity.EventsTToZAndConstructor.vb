' Declares the authorization events CSecurity can raise, and a constructor that stores the
' instance in goSecurity, seeds Rnd and sets msPath under the common application data folder.
Option Strict Off
Option Explicit On

Imports PelviLix

Partial Public Class CSecurity

    Public Event AuthorizeTradeThrottle As AuthorizeTradeThrottleEventHandler
    Public Event AuthorizeMVX15 As AuthorizeMVX15EventHandler

    Public Event AuthorizeXPress As AuthorizeXPressEventHandler
    Public Event AuthorizeXPS As AuthorizeXPSEventHandler
    Public Event AuthorizeXLS19 As AuthorizeXLS19EventHandler
    Public Event AuthorizeConnorsRSI As AuthorizeConnorsRSIEventHandler
    Public Event AuthorizeMarketVision As AuthorizeMarketVisionEventHandler
    Public Event AuthorizeAllIndicators As AuthorizeAllIndicatorsEventHandler
    Public Event AuthorizeStrategyWizard5 As AuthorizeStrategyWizard5EventHandler

    Sub New()
        Dim oUtility As New CUtility

        ' Each new instance overwrites goSecurity, so it refers to the most recently constructed
        ' one.
        goSecurity = Me
        ' Seeds Rnd from the system timer so Rnd sequences differ between runs.
        Randomize()

        msPath = oUtility.GetDirectoryCommonApplicationData() & "\NS.lfi"
    End Sub
End Class
