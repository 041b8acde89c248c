' Declares a COM-visible testing contract: it runs tests and reports their outcome, builds
' numbered data sets into an IOTDP, dumps data, loads focus-list data, and creates standard
' profiles and plots.
Imports System.Runtime.InteropServices

<Guid("2356BD83-7484-4345-AA1D-F7A27DD1C808")> _
Public Interface IOTTesting
    ''' <summary>
    ''' Returns a Boolean and also writes the result text and the count of failed tests through
    ''' ByRef arguments.
    ''' </summary>
    Function RunTests(ByRef sResults As String, ByRef nFailedTests As Integer) As Boolean
    Sub CreateDataSet(ByVal nDataSet As Integer, ByVal oDP As IOTDP, ByVal nNumRec As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bZZ As Boolean)
    Sub DumpData(ByVal oDP As IOTDP, ByVal sSymbol As String)
    ''' <summary>
    ''' Fills a ByRef array of IOTDP objects for one timeframe and writes their count to
    ''' nNumSymbols.
    ''' </summary>
    Sub GetFocusListData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoDP() As IOTDP, ByRef nNumSymbols As Integer)
    Sub CreateStandardProfile(ByVal sProfileName As String, ByVal bFutures As Boolean, ByVal sImportList As String, ByVal nNumBarsToLoad As Integer)
    Function CheckMinBars(ByVal nNumBars As Integer, ByRef sError As String) As Boolean
    Function CreatePlot(ByVal sPlotName As String, ByVal oDP As IOTDP, ByVal oGraphMgr As IOTGraphManager) As IOTSystemPlotEx

    ReadOnly Property GetDP() As IOTDP
    ReadOnly Property GetGraphManager() As IOTGraphManager 'allows for building of graph manager replacements for complete system plotting
    Property Testing() As Boolean

    Function FLRandomSymbol(ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nType As enuSymbolType) As Boolean
End Interface
