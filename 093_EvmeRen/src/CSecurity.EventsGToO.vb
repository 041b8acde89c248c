Imports CallaRo
Imports PrilaVikStoreAPI
Imports C1.Win.C1TrueDBGrid
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Convert
Partial Public Class CSecurity

#Region "Events"
    ''' <summary>
    ''' Event raised when Trading form runs to dynamically decide if 
    ''' user is authorized to run one or more folders
    ''' </summary>
    Public Event AuthorizeGroupTrader As AuthorizeGroupTraderEventHandler


    ''' <summary>
    ''' Event raised when Trading3 form runs to dynamically decide if 
    ''' user is authorized to run one or more folders
    ''' </summary>
    Public Event AuthorizeGroupTrader3 As AuthorizeGroupTrader3EventHandler


    ''' <summary>
    ''' Event raised when Trading4 form runs to dynamically decide if 
    ''' user is authorized to run one or more folders
    ''' </summary>
    Public Event AuthorizeGroupTrader4 As AuthorizeGroupTrader4EventHandler


    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for GXTrader module
    ''' </summary>
    Public Event AuthorizeGXTrader As AuthorizeGXTraderEventHandler

    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for TradeKing module
    ''' </summary>
    Public Event AuthorizeTradeKing As AuthorizeTradeKingEventHandler

    ''' <summary>
    ''' Event raised when Hot Strategy Finder form runs to dynamically decide if
    ''' user is authorized for Hot Strategy Finder module
    ''' </summary>
    Public Event AuthorizeHotStrategyFinder As AuthorizeHotStrategyFinderEventHandler


    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for ITS module
    ''' </summary>
    Public Event AuthorizeITS As AuthorizeITSEventHandler

    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for MoneyZone module
    ''' </summary>
    Public Event AuthorizeMoneyZone As AuthorizeMoneyZoneEventHandler

    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for MoneyZone module
    ''' </summary>
    Public Event AuthorizeMoneyZone2 As AuthorizeMoneyZone2EventHandler


    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for DalrizaInternal module
    ''' </summary>
    Public Event AuthorizeDalrizaInternal As AuthorizeDalrizaInternalEventHandler

    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for NSP31 module
    ''' </summary>
    Public Event AuthorizeNSP31 As AuthorizeNSP31EventHandler

    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for NSP33 module
    ''' </summary>
    Public Event AuthorizeNSP33 As AuthorizeNSP33EventHandler

    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for NSP35 module
    ''' </summary>
    Public Event AuthorizeNSP35 As AuthorizeNSP35EventHandler

    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for NSP41 module
    ''' </summary>
    Public Event AuthorizeNSP41 As AuthorizeNSP41EventHandler

    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for OmniFunds module
    ''' </summary>
    Public Event AuthorizeOmniFunds As AuthorizeOmniFundsEventHandler

    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for TradeEqualizer module
    ''' </summary>
    Public Event AuthorizeTradeEqualizer As AuthorizeTradeEqualizerEventHandler

    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for Options module
    ''' </summary>
    Public Event AuthorizeOptionsModule As AuthorizeOptionsModuleEventHandler

    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for Options module
    ''' </summary>
    Public Event AuthorizeOptionsModule2 As AuthorizeOptionsModule2EventHandler

    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for Options module
    ''' </summary>
    Public Event AuthorizeOptionsModule3 As AuthorizeOptionsModule3EventHandler

    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for Options module
    ''' </summary>
    Public Event AuthorizeOptionsModule4 As AuthorizeOptionsModule4EventHandler

    ''' <summary>
    ''' Event raised when custom form runs to dynamically decide if
    ''' user is authorized for Options module
    ''' </summary>
    Public Event AuthorizeOptionsModule5 As AuthorizeOptionsModule5EventHandler

#End Region

End Class
