' Adds a set of public authorization events to CSecurity, one per module or feature name; other
' code subscribes with AddHandler or WithEvents, while only CSecurity itself can raise them.
Imports CallaRo.CConstants
Imports PelviLix
Imports ICSharpCode
Imports PelviLix.Tools
Imports PelviLix.[Module]
Imports PelviLix.AuditingEnums
Imports PelviLix.CustomerKeyInfoEnums
Imports PelviLix.HostLicenseTypeEnum
Imports PelviLix.CustomerTest

Partial Public Class CSecurity


    ''' <summary>
    ''' Each event is typed by its own delegate, so a subscriber's handler must match that
    ''' delegate's signature; RaiseEvent with no subscribers attached simply does nothing.
    ''' </summary>
    Public Event AuthorizeITS As AuthorizeITSEventHandler
    Public Event AuthorizeMoneyZone As AuthorizeMoneyZoneEventHandler
    Public Event AuthorizeMoneyZone2 As AuthorizeMoneyZone2EventHandler
    Public Event AuthorizeDalrizaInternal As AuthorizeDalrizaInternalEventHandler
    Public Event AuthorizeNSP31 As AuthorizeNSP31EventHandler
    Public Event AuthorizeNSP33 As AuthorizeNSP33EventHandler
    Public Event AuthorizeNSP35 As AuthorizeNSP35EventHandler
    Public Event AuthorizeNSP41 As AuthorizeNSP41EventHandler
    Public Event AuthorizeOmniFunds As AuthorizeOmniFundsEventHandler
    Public Event AuthorizeTradeEqualizer As AuthorizeTradeEqualizerEventHandler
    Public Event AuthorizeOptionsModule As AuthorizeOptionsModuleEventHandler
    ''' <summary>
    ''' The numbered variants are separate events with separate delegate types, so subscribing to
    ''' one never receives raises made on another.
    ''' </summary>
    Public Event AuthorizeOptionsModule2 As AuthorizeOptionsModule2EventHandler
    Public Event AuthorizeOptionsModule3 As AuthorizeOptionsModule3EventHandler
    Public Event AuthorizeOptionsModule4 As AuthorizeOptionsModule4EventHandler
    Public Event AuthorizeOptionsModule5 As AuthorizeOptionsModule5EventHandler
    Public Event AuthorizePairTrader As AuthorizePairTraderEventHandler
    Public Event AuthorizePatternRecognition As AuthorizePatternRecognitionEventHandler
    Public Event AuthorizePRO As AuthorizePROEventHandler
    Public Event AuthorizeProfitView As AuthorizeProfitViewEventHandler
    Public Event AuthorizeRecurring As AuthorizeRecurringEventHandler
    Public Event AuthorizeRT As AuthorizeRTEventHandler

End Class
