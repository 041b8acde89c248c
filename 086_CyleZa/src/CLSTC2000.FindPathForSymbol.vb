' Written for this project: the half of CLSTC2000 that is in no folder. The TC2000 objects keep
' their data in no folder of their own (DirectoryBased is False), so no folder holds a symbol.
Partial Public Class CLSTC2000

    Public Function FindPathForSymbol(ByVal sDataPath As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As CallaRo.enuSymbolType) As String Implements CallaRo.ICyleZa.FindPathForSymbol
        Return String.Empty
    End Function

End Class
