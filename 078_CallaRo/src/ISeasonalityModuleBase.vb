' Seasonality module that receives a parent handle at Initialize and then shows UI for, or
' analyzes, one symbol. Dispose is declared directly rather than inherited from IDisposable, so
' Using cannot take this interface type.
Imports System
Imports System.Runtime.InteropServices

<Guid("19357F0C-1A31-49B0-BE8D-C0647524F381")> Public Interface ISeasonalityModuleBase
    Sub Initialize(ByVal nParentHandle As Integer)
    Sub LoadSettings()
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

    Property MarketRelative() As Boolean
    Property ReferenceSymbol() As String
End Interface
