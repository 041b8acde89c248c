Imports System.IO
Imports CallaRo

' Written for this project: the half of CLSCSV that is in no folder, from its callers in clsCSV.vb:
' the order of a file's dates and the ids of its header fields, and the folder of a symbol's file.
Partial Public Class CLSCSV

    Private Enum enuSortOrder
        enuInvalid
        enuAsc
        enuDesc
    End Enum

    Private Enum enuFieldId
        enuInvalid
        enuDate
        enuTime
        enuDateTime
        enuOpen
        enuHigh
        enuLow
        enuClose
        enuVolume
        enuOpenInterest
    End Enum

    ''' <summary>
    ''' The folder under sDataPath that holds the most recently written &lt;Symbol&gt;.csv, or an
    ''' empty string if none does.
    ''' </summary>
    Public Function FindPathForSymbol(ByVal sDataPath As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As CallaRo.enuSymbolType) As String Implements CallaRo.ICyleZa.FindPathForSymbol
        If Not Directory.Exists(sDataPath) Then Return String.Empty
        Dim sFile As String = Directory.GetFiles(sDataPath, sSymbol & ".csv", SearchOption.AllDirectories).OrderBy(Function(s) File.GetLastWriteTime(s)).LastOrDefault()
        Return If(sFile Is Nothing, String.Empty, Path.GetDirectoryName(sFile))
    End Function

End Class
