' Defines what a data-format provider must offer: reading, writing and deleting bar data, mapping
' symbols, and browsing countries, lists and symbols. The same group of arguments (symbol,
' country, exchange, symbol type, path, periodicity and compression) recurs in FullPath, LoadData,
' SaveData and DeleteSymbol. Most results come back through ByRef parameters, which the
' implementation may reassign so that the caller sees the new arrays and counts.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' The Guid attribute fixes the identifier COM interop uses for this interface, so changing it
''' breaks any COM client bound to the old identifier.
''' </summary>
<Guid("38E3FF5E-6AFD-45DD-BB8A-A37BC27DB065")>
Public Interface ICyleZa

    Sub Initialize()

    Sub Terminate()

    ReadOnly Property VendorName() As String

    ''' <summary>
    ''' ReadOnly is bracketed because it is a Visual Basic keyword; callers still use it as an
    ''' ordinary property name.
    ''' </summary>
    ReadOnly Property [ReadOnly]() As Boolean

    ReadOnly Property DirectoryBased() As Boolean

    ''' <summary>
    ''' As the default property, it can be read as obj(nSymbolType, bFuzzyAnswer) without naming
    ''' IsInstalled; Visual Basic only allows a default property that takes parameters.
    ''' </summary>
    Default ReadOnly Property IsInstalled(nSymbolType As enuSymbolType, bFuzzyAnswer As Boolean) As Boolean

    Function VendorSymbol(sOTSymbol As String, sCountry As String, sOTExchange As String, _
        nSymbolType As enuSymbolType) As String

    Function ValidPath(sPath As String) As Boolean

    ReadOnly Property FullPath(sSymbol As String, sCountry As String, sExchange As String, _
        nSymbolType As enuSymbolType, sPath As String, nPeriodicity As enuPeriodicity, nCompression As Short) As String

    ''' <summary>
    ''' The seven arrays are ByRef so the implementation can allocate or resize them and the caller
    ''' receives the new arrays; dLastUpdated and dStartDateRequested can likewise be assigned back
    ''' into the caller's variables.
    ''' </summary>
    Function LoadData(sSymbol As String, _
                        sCountry As String, _
                        sExchange As String, _
                        nSymbolType As enuSymbolType, _
                        sPath As String, _
                        nProfileMode As enuProfileMode, _
                        lMaxNumRec As Integer, _
                        dMarketDate As Date, _
                        nPeriodicity As enuPeriodicity, _
                        nCompression As Short, _
                        ByRef adDate() As Date, _
                        ByRef afOpen() As Single, _
                        ByRef afHigh() As Single, _
                        ByRef afLow() As Single, _
                        ByRef afClose() As Single, _
                        ByRef afVolume() As Single, _
                        ByRef afOpenInt() As Single, _
                        ByRef dLastUpdated As Date, _
                        ByRef dStartDateRequested As Date _
                        ) As Integer

    ''' <summary>
    ''' Unlike LoadData, only the arrays are ByRef here; nBarsSaved and dStartDateRequested are
    ''' passed by value, so an implementation cannot hand new values of them back to the caller.
    ''' </summary>
    Function SaveData(sSymbol As String,
                        sCountry As String,
                        sExchange As String,
                        nSymbolType As enuSymbolType,
                        sName As String,
                        sPath As String,
                        nProfileMode As enuProfileMode,
                        nPeriodicity As enuPeriodicity,
                        nCompression As Short,
                        bAppend As Boolean,
                        lNumRec As Integer,
                        ByRef adDate() As Date,
                        ByRef afOpen() As Single,
                        ByRef afHigh() As Single,
                        ByRef afLow() As Single,
                        ByRef afClose() As Single,
                        ByRef afVolume() As Single,
                        ByRef afOpenInt() As Single,
                        nBarsSaved As Integer,
                        dStartDateRequested As Date
                        ) As Integer

    Sub DeleteSymbol(sSymbol As String, _
                        sCountry As String, _
                        sExchange As String, _
                        nSymbolType As enuSymbolType, _
                        sPath As String, _
                        nProfileMode As enuProfileMode, _
                        nPeriodicity As enuPeriodicity, _
                        nCompression As Short, _
                        bRefresh As Boolean)

    Sub DeleteAllData(nProfileMode As enuProfileMode)

    ''' <summary>
    ''' The country count is a Short, so it cannot exceed 32,767, whereas GetLists and GetSymbols
    ''' report their counts as Integer.
    ''' </summary>
    Sub GetCountries(ByRef lNumCountries As Short, ByRef asCountries() As String)

    Sub GetLists(nSymbolType As enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String)

    ''' <summary>
    ''' avInfo is a two-dimensional Object array, so each cell can hold a value of any type.
    ''' </summary>
    Sub GetSymbols(sList As String, ByRef lNumSymbols As Integer, ByRef nNumFields As Short, _
                        ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object)

    Function GetSymbolInfo(sPath As String, sSymbol As String, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean

    Sub Refresh(nSymbolType As enuSymbolType)

    ''' <summary>
    ''' The result is typed as the full ICyleZa contract, so the caller drives the other format
    ''' through the same members.
    ''' </summary>
    Function GetOtherFormat(sFormatName As String) As ICyleZa

    Function FindPathForSymbol(sDataPath As String, sSymbol As String, sCountry As String, nSymbolType As enuSymbolType) As String

End Interface
