' Two COM-visible contracts for a signal collection. Callers add signals at record numbers,
' optionally with a plot value, chart zone and pattern info, then step through trades with
' GetNextTradeEx. IOTSignalsEx repeats those members except the three-argument AddSignalToPlot,
' and adds properties that expose the stored signals as arrays.
Imports System.Runtime.InteropServices

<Guid("76F81FB7-E944-42D8-A266-26FE2CF1ADDE")> _
Public Interface IOTSignals
    Sub AddSignal(ByVal nSignal As enuSignals, ByVal lRec As Integer)
    ''' <summary>
    ''' Three AddSignalToPlot overloads exist here: one with a zone, one with pattern info and a
    ''' zone, and one further down with a plot value only.
    ''' </summary>
    Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal lRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
    Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal lRec As Integer, ByVal tPatternInfo As TypePatternSystemInfo, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
   
    Sub Reset()
    ''' <summary>
    ''' Starts at lStartRec and returns a Boolean. The entry and exit records, next entry and last
    ''' exit records, entry value and direction all come back ByRef.
    ''' </summary>
    Function GetNextTradeEx(ByVal lStartRec As Integer, ByRef lEntryRec As Integer, ByRef lExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean
    Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal lRec As Integer, ByVal fPlotAtValue As Single)
    ReadOnly Property LastSignal As enuSignals
End Interface

<Guid("DDD98C36-F6EB-4D75-A93B-7901FD5FD18D")> _
Public interface IOTSignalsEx
    Sub AddSignal(ByVal nSignal As enuSignals, ByVal lRec As Integer)
    Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal lRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
    Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal lRec As Integer, ByVal tPatternInfo As TypePatternSystemInfo, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
    
    Sub Reset()
    Function GetNextTradeEx(ByVal lStartRec As Integer, ByRef lEntryRec As Integer, ByRef lExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean

    ReadOnly Property LastSignal As enuSignals
    ReadOnly Property NumberOfSignals As Integer
    ''' <summary>
    ''' Each Arr property returns a whole array of one attribute that AddSignalToPlot accepts
    ''' (signal, record, pattern info, plot value, zone), read alongside NumberOfSignals.
    ''' </summary>
    ReadOnly Property ArrSignals() As enuSignals()
    ReadOnly Property ArrRecordNumbers() As Integer()
    ReadOnly Property ArrPatternInfo() As TypePatternSystemInfo()
    ReadOnly Property ArrPlotAtValues() As Single()
    ReadOnly Property ArrZone() As enuPCDChartZone()
End Interface
