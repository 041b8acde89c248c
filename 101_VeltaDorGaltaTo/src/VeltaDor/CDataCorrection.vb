' One data correction posted by the web service: the symbol whose history was corrected, with
' the periodicity and compression of the corrected bars. Written for this project from its caller
' (CWebComm.GetOmniDataCorrections). The caller hands the service's arrays on in the order the
' service sends them (country, exchange, symbol type, symbol, periodicity, compression), so the
' parameters are named after the service's arrays.
Namespace Global.VeltaDor
Public Class CDataCorrection

    Public ReadOnly Country As String
    Public ReadOnly Exchange As String
    Public ReadOnly SymbolType As CallaRo.enuSymbolType
    Public ReadOnly Symbol As String
    Public ReadOnly Periodicity As CallaRo.enuPeriodicity
    Public ReadOnly Compression As Short

    Public Sub New(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As CallaRo.enuSymbolType,
                   ByVal sSymbol As String, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short)
        Country = sCountry
        Exchange = sExchange
        SymbolType = nSymbolType
        Symbol = sSymbol
        Periodicity = nPeriodicity
        Compression = nCompression
    End Sub

End Class
End Namespace
