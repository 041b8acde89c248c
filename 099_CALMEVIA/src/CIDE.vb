' Holds the constants shared by the compiler's partial class: error text separators, ProgID
' prefixes, the \VBA folder layout, the script extensions and the prefix of temp DLL names.
Partial Public Class CIDE

#Region "Constants"
  Public Const sERRORFILENAME = "FileName"
  Public Const sERRORLINE = "Line"
  ''' <summary>
  ''' GetFailedFileVBAErrorMsg splits an error line into items on this separator and each item into
  ''' key and value on the next one.
  ''' </summary>
  Public Const sERRORITEMSEP = ";"
  Public Const sERRORVALUESEP = ":"

  Public Const VBAINDICATORID = "VBAIndicator."
  Public Const VBASYSTEMID = "VBASystem."
  Public Const VBASTOPID = "VBAStop."
  Public Const VBAFILTERID = "VBAFilter."
  Public Const VBAMEASUREMENTID = "VBAMeasurement."
  Public Const VBAQUICKINDICATORID = "VBAQuickIndicator."
  Public Const VBAINTERNALINDICATORID = "VBAInternalIndicator."

  Public Const MODULEPREFIX = "_mod"

  Public Const VBA_DIRECTORY = "\VBA"
  Friend Const VBA_TEMPDIRECTORY = "\Temp"
  Friend Const VBA_STRATEGIES = "\Strategies"
  Friend Const VBA_LISTS = "\Lists"
  Friend Const VBA_COLORCHARTS = "\ColorCharts"
  Friend Const VBA_TRADEPLANS = "\TradePlans"
  Friend Const VBA_SETUPS = "\Setups"
  Friend Const VBA_DYNAMICTRENDS = "\DynamicTrends"
  Friend Const VBA_OPTIONTARGETS = "\OptionTargets"
  Friend Const VBA_TRADESCOPES = "\TradeScopes"
  Friend Const VBA_DSSSIGNALRANKS = "\DSSSignalRanks"
  Friend Const VBA_DSSMARKETFILTERS = "\DSSMarketFilters"
  Friend Const VBA_ALERTS = "\Alerts"
  Friend Const VBA_QUICKINDICATORS = "\QuickIndicators"
  Friend Const VBA_INTERNALINDICATORS = "\InternalIndicators"
  Friend Const VBA_ITS = "\ITS"
  Friend Const VBA_STRATEGYWIZARD = "\StrategyWizard"

  Private Const msGLOBAL = "Global"
  Public Const VBA_EXTENSION = ".txt"
  Public Const VBNET_EXTENSION = ".vb"
  ''' <summary>
  ''' Temp DLL names start with this prefix followed by the app name; IsOutdatedDLL reports any
  ''' saved DLL named otherwise as outdated.
  ''' </summary>
  Friend Const PREFIX = "tmpVBA"

#End Region

End Class
