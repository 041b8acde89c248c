' Contract for a trading system. Given a data provider, a signal collection and an indicator
' library, it creates signals over a record range and draws onto an IOTSystemPlot.
Imports System.Runtime.InteropServices

<Guid("A905BA8C-9AD0-485C-84B6-9828466C18F7")> _
Public Interface IOTSystem
    ReadOnly Property [Class]() As enuSystemClass
    ReadOnly Property AdvisorText() As String
    ReadOnly Property NumMeasurements() As Integer
    Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib)
    Sub CreatePlot(ByVal oDP As INSDP, ByVal osignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot)
    ''' <summary>
    ''' nIndex selects one of NumMeasurements, and MeasurementName and GetMeasurementIndex map
    ''' between indexes and names. afMeasurement is ByRef, so the callee may size and fill it.
    ''' </summary>
    Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal nIndex As Integer, ByRef afMeasurement() As Single)
    ReadOnly Property MeasurementName(ByVal nIndex As Integer) As String
    Function GetMeasurementIndex(ByVal sMeasurementName As String) As Integer
End Interface
