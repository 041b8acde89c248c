Imports System.Runtime.InteropServices

''' <summary>
''' The base interface for all pair trading modules.
''' </summary>
<Guid("480DAFF0-43AD-47F7-B951-560C1D26AB3E")> _
Public Interface IPairTraderModuleBase

#Region "Initialization/Deinitialization"

    'Initialize the module.
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)

    'Display the UI for this module, only when it is used as an analysis form.  If model
    'will be controlled via the strategy manager, then set ShowUI to false when constructing.
    Sub ShowUI()

    'Terminate this module.
    Sub Dispose()

#End Region

#Region "Module Analysis Specific"

    'Sets the data and initiates the analysis.
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

    'Sets the number of prices displayed on the chart
    Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)

#End Region

End Interface
