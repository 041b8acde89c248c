''' <summary>
''' Named value sets for check-box state, connection timeout and role, criteria rule editing and
''' kinds, event severity, tree icon positions, result codes, range sides and timeframe filters.
''' Members without an explicit value count up from 0, and several sets add an alias that shares an
''' earlier member's value.
''' </summary>
Public Enum enuCheckBoxState
   enuNone = 0
   enuUnchecked = 1
   enuChecked = 2
   enuMixed = 3
   enuForceChecked = 4
   enuLocked = 5
End Enum

Public Enum enuConnectionTimeout
   ''' <summary>
   ''' The only member, set to the largest Integer, 2147483647.
   ''' </summary>
   enuInfinite = Integer.MaxValue
End Enum

Public Enum enuConnectionType
   enuClient
   enuServer
End Enum

Public Enum enuCriteriaRuleEditOptions
   enuEditLocalCopy
   enuEditGlobalFormula
   enuReplaceFromLibrary
End Enum

Public Enum enuCriteriaRuleType
   enuBlank
   enuFundamentalFormula
   enuTechnicalFormula
   enuFundamentalRangeUpperOnly
   enuFundamentalRangeLowerOnly
   enuFundamentalRangeBoth
   enuFundamentalField
   ''' <summary>
   ''' Alias of enuBlank, so both equal 0.
   ''' </summary>
   enuNone = enuBlank
End Enum

Public Enum enuEventClass
   enuNormal
   enuWarning
   enuFatal
End Enum

Public Enum enuIconIndex 'these need to match the order the icons are added in the file TreeIcons.bmp
   enuFOLDER
   enuLIST
   enuLISTFOLDER
   enuAddList
End Enum

Public Enum enuGardaRix As Integer
   enuNoError
   ''' <summary>
   ''' enuOK shares 0 with enuNoError and counting resumes from it, so enuNotInitialized is 1.
   ''' </summary>
   enuOK = enuNoError
   enuNotInitialized
   enuUserAbort
   enuServerNotAvailable
   enuDistrServerNotAvailable
   enuHistServerNotAvailable
   enuServerBusy
   enuInvalidUserPassword
   enuInvalidCookie
   enuAccountViolation
   enuAccessDenied
   enuNotEntitled
   enuInvalidSymbol
   enuTooManySymbols
   enuTimeout
   enuWinSock
   enuOutOfMemory
   enuSystemException
   enuParsingError
   enuInvalidPC
   enuNoDataAvailable
   enuConfigError
   enuNotConnected
   enuBadData
   enuInvalidArgument
   enuServerDisconnect
   enuUnknown
   enuInternetError
   enuMarketScansServerNotAvailable
   enuOmniVestServerNotAvailable
   enuAnalyticsServerNotAvailable
End Enum

Public Enum enuRangeType
   enuBothUpperandLower
   enuUpperRangeOnly
   enuLowerRangeOnly
End Enum

Public Enum enuTimeframeFilter
   enuAll
   enuAllIntraday
   enuAllEndOfDay
   enuSpecific
   ''' <summary>
   ''' Alias of enuAll, so both equal 0.
   ''' </summary>
   NONE = enuAll
End Enum
