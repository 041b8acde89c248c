Option Strict Off
Option Explicit On

' Written for this project: the half of CLSDalriza that is in no folder, from its callers in
' CLSDalriza.vb: the vendor name, the files of the symbol database, its schema versions and the
' state of the open database.
Partial Public Class CLSDalriza

    Private Const NATIVEDATASOURCE As String = "Dalriza"

    ' The symbol database of each profile mode, under the data folder, and the empty database of
    ' the current version that CheckVersion copies in place of a missing or outdated one
    Private Const SYMDATAMDB As String = "\Database\SymData.otd"
    Private Const SYMDATAMDB_EOD As String = "\Database\SymDataEOD.otd"
    Private Const SYMDATAMDB_TEST As String = "\Database\SymDataTest.otd"
    Private Const SYMDATAMDBREPLACEMENT As String = "\Database\SymDataNew.otd"

    ' The schema versions before the current one, 2014.9.12 (the Number of the Version table)
    Private Const VERSION_1 As String = "1"
    Private Const VERSION_2 As String = "2"
    Private Const VERSION_3 As String = "3"
    Private Const VERSION_4 As String = "4"
    Private Const VERSION_5 As String = "5"

    Private mbInitialized As Boolean
    Private msSymDataDBPath As String
    Private mdbSymData As dao.Database
    Private mrsSymData As dao.Recordset
    Private mbSymDataLock As Boolean

    ' The database keeps every symbol in one file: no folder holds a symbol's data
    Public Function FindPathForSymbol(ByVal sDataPath As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As String Implements ICyleZa.FindPathForSymbol
        Return String.Empty
    End Function

End Class
