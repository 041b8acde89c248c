' Written for this project from ICyleZa: the OmniData source keeps its symbols in its own
' databases (DirectoryBased False), so no folder holds a symbol.
Partial Public Class CLSNSData

    Private Function FindPathForSymbol(ByVal sDataPath As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As String Implements ICyleZa.FindPathForSymbol
        Return ""
    End Function

End Class
