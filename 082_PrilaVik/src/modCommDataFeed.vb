Imports CallaRo.modEnums

Public Module modCommDataFeed
    'OmniData
    Public OMNIDATA_PROTOCOL_VERSION_1 As New Version("2005.1")       'OmniData version 1
    Public OMNIDATA_PROTOCOL_VERSION_2 As New Version("2005.2")       'OmniData version 2
    Public OMNIDATA_PROTOCOL_VERSION_3 As New Version("2005.3")       'OmniData version 3
    Public OMNIDATA_PROTOCOL_VERSION_4 As New Version("2005.4")       'OmniData version 4
    Public OMNIDATA_PROTOCOL_VERSION_5 As New Version("2006.1")       'OmniData version 5
    Public OMNIDATA_PROTOCOL_VERSION_6 As New Version("2006.2")       'OmniData version 6
    Public OMNIDATA_PROTOCOL_VERSION_7 As New Version("2008.1")       'OmniData version 7
    Public OMNIDATA_PROTOCOL_VERSION_8 As New Version("2009.1")
    Public OMNIDATA_PROTOCOL_VERSION_9 As New Version("2010.1")
    Public OMNIDATA_PROTOCOL_VERSION_10 As New Version("2010.2")
    Public OMNIDATA_PROTOCOL_VERSION_11 As New Version("2010.3")
    Public OMNIDATA_PROTOCOL_VERSION_12 As New Version("2011.1")
    Public OMNIDATA_PROTOCOL_VERSION_13 As New Version("2012.1")
    Public OMNIDATA_PROTOCOL_VERSION_14 As New Version("2012.2")
    Public OMNIDATA_PROTOCOL_VERSION_15 As New Version("2012.3")
    Public OMNIDATA_PROTOCOL_VERSION_16 As New Version("2015.1")
    Public OMNIDATA_PROTOCOL_VERSION As Version = OMNIDATA_PROTOCOL_VERSION_16 'Current version of OmniData protocol

    Public OMNISCAN_VERSION_1 As New Version("2006.1")
    Public OMNISCAN_VERSION_27 As New Version("2019.5")      'OmniScan Version 27

    Public Enum enuDataService
        enuEndOfDay = 1
        enuRealTime = 2
        enuOmniScanRT = 4
        enuAnalytics = 8
        enuOmniVest = 16
        enuSignals = 32
        enuOmniVestPublisher = 64
        enuTradingGame = 128
        enuAll = 255
    End Enum

    '
    ' Data Communication Commands
    '
    Public Enum enuDataCommand As Byte
        enuHistory = &HD               'End of Day History Data
        enuQuote                        'End of Day, delayed or Real-Time quote data
        enuGetServerTime                'synchronize server time
        enuDataUpdate                   'Contains Global, Company(Country/Exchange) and
        'Symbol table updates.
        enuSubscriptionsUpdate          'Updates information about the list of symbols 
        'the user is subscribed to.

        enuMultiQuote                   'End of Day, delayed or Real-Time Multi Quote data
        enuOptionChain                  'End of Day, delayed or Real-Time Option Chain data
        enuOptionableHistory             'End of Day Optionable History data
    End Enum
    '
    Public Enum enuDataMode As Byte
        enuInvalid = 0                  'Invalid Data Mode
        enuEODBatch                     'End of Day Batch Mode
        enuEODSymbol                    'End of Day Symbol Mode
        enuRTScans                      'Real-Time Scans Mode
        enuOmniVest                     'OmniVest Mode
        enuAnalytics                    'Analytics Mode
        enuSignals                      'Signals Mode
        enuOmniVestPublisher            'OmniVest Publisher Mode
        enuTradingGame                  'Trading Game Mode
    End Enum
    ' 
    Public Enum enuDataUpdate As Byte
        enuCountry              'Country String
        enuSymbolType           'Symbol Type
        enuLastCompleteDate     'Last complete date
        enuLastUpdatedDate      'Last Updated date
        enuNumFilesRequest      'Next set of file names' info is requested
        enuListDateRecorded     'List of file dates
        enuListFileName         'List of file names
        enuListFileData         'List of file data
        enuListFileType         'List of file types
        enuListReason           'List of reason ids
        enuNumFiles             'Number of Files
        enuNumBytes             'Number of Bytes
        enuStatus               'Operation Status
        enuFundamentalsDate     'Fundamentals Date
        enuFundamentalsLastUpdated      ' Fundamentals Last Updated Date
        enuDatabaseVersion
        enuOmniScanDbVersion
        enuDataCDDate
        enuSubscriptionsDate
        enuSubscriptionsLastUpdated
        enuNumSubscriptions
        enuSubscriptionsList
        enuSubscriptionsDateList
        enuSubscriptionsLastUpdatedList
        enuOmniDataCDInstalled
        enuOmniDataFeedSelected
        enuDownloadSplitsDate
        enuFundamentalsHistoryLastUpdated
        enuRequestPremiumSubscriptionsUpdate
        enuRequestFundamentalsCurrentUpdate
        enuRequestFundamentalsHistoryUpdate
        enuRequestOptionsModelingDataUpdate
        enuSubscriptionsToUpdate
    End Enum
    '
    Public Enum enuServerType As Integer
        enuInvalid = -1         'Invalid Server Type
        enuGateway = 1          'Gateway Server Type
        enuDistribution         'Distribution Server Type
        enuDataStream           'DataStream Server Type
        enuCalculation          'Calculation Server Type
        enuHistory              'History Server Type
        enuComposite            'Composite Server Type
        enuRTScans              'Real-Time Scans Server Type
        enuOmniVest             'Omni Vest Server Type
        enuMarketScansEOD       'Market Scans EOD Server Type
        enuAnalyticsRT          'Analytics RT Server Type
        enuAnalyticsEOD         'Analytics EOD Server Type
        enuSignals              'Signals Server Type
        enuTradeProcessorV2
        enuOmniVestPublisher    'OmniVest Publisher Server Type
        enuTradingGame          'Trading Game Server Type
    End Enum

    '
    Public Enum enuHistory As Byte
        enuSymbol = 1
        enuCountry
        enuExchange
        enuType
        enuReload
        enuStartDate
        enuEndDate
        enuNumRecs
        enuArrDate
        enuArrOpen
        enuArrHigh
        enuArrLow
        enuArrClose
        enuArrVolume
        enuStatus
    End Enum
    '
    Public Enum enuMultiQuote As Byte
        enuNumSymbols = 1
        enuArraySymbol
        enuArrayCountry
        enuArrayExchange
        enuArraySymbolType
        enuQuoteDate
        enuArrayResult
        enuArrayOpen
        enuArrayHigh
        enuArrayLow
        enuArrayClose
        enuArrayVolume
        enuStatus
        enuArrayBid
        enuArrayAsk
        enuArrayQuoteDate
    End Enum
    '
    Public Enum enuOptionChain As Byte
        enuSymbol = 1
        enuCountry
        enuExchange
        enuSymbolType
        enuChainDate
        enuLastUpdated
        enuNumOptions
        enuArraySymbols
        enuArrayOldSymbols
        enuArrayUnit
        enuArrayBid
        enuArrayAsk
        enuArrayOpen
        enuArrayHigh
        enuArrayLow
        enuArrayLast
        enuArrayPrevClose
        enuArrayVolume
        enuArrayOpenInt
        enuArrayIV
        enuArrayDelta
        enuArrayGamma
        enuArrayTheta
        enuArrayVega
        enuStatus
        enuArrayPriceDate
        enuArrayPrevVolume
        enuArrayCallParams
        enuArrayPutParams
        enuUnderlyingPrice
        enuInterestRate
    End Enum
    '
    Public Enum enuOptionableHistory As Byte
        enuSymbol = 1
        enuCountry
        enuExchange
        enuType
        enuReload
        enuStartDate
        enuEndDate
        enuNumRecs
        enuArrDate
        enuArrInterestRate
        enuArrIVACalls
        enuArrIVBCalls
        enuArrIVCCalls
        enuArrIVDCalls
        enuArrIVECalls
        enuArrIVAvgCalls
        enuArrIVAPuts
        enuArrIVBPuts
        enuArrIVCPuts
        enuArrIVDPuts
        enuArrIVEPuts
        enuArrIVAvgPuts
        enuStatus
        enuArrVolCalls
        enuArrVolPuts
        enuArrOICalls
        enuArrOIPuts
    End Enum
    '
    Public Enum enuQuote As Byte
        enuSymbol = 1          ' String   
        enuCountry             ' String
        enuExchange            ' String   
        enuType                ' Byte
        enuQuoteDate           ' Date       
        enuOpen              ' Single    
        enuHigh             ' Single 
        enuLow               ' Single 
        enuClose             ' Single
        enuVolume            ' Long  
        enuStatus            ' Error Code
        enuOpenInt
        enuBid
        enuAsk
    End Enum

End Module
