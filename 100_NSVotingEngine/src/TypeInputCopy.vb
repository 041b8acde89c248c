Imports PelviLix.modAITypes

''' <summary>
''' One AI input as the inputs editor copies and pastes it (and adds it from a list of formulas):
''' the input's settings, with the system it measures named by ProgID and its parameter values in
''' place of the object. In no folder of this part: written for this project from its callers.
''' </summary>
<Serializable()>
Public Class TypeInputCopy
    Public sFormula As String = ""
    Public sCondition As String = ""
    Public sSymbol As String = ""
    Public nTimeframe As Integer
    Public bDynamic As Boolean
    Public nTolerance As Integer = -1
    Public nSignal As enuAISignalType
    Public nType As enuAIMeasurementType
    Public bRequired As Boolean
    Public sProgID As String = ""
    Public afParameters() As Single = New Single() {}
    Public nIndexSystemMeas As Integer = -1
    Public bFrequencyDomain As Boolean
    Public sFrequencyDomain As String = ""
    Public nFrequencyDomain As Integer
End Class
