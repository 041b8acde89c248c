''' <summary>
''' Declares chart templates, which fill a caller's Integer color array for a record range of a
''' chart zone and area. It also declares a manager that gives the default template name, fetches a
''' template by name with optional creation, and writes template names into a ByRef array while
''' returning an Integer.
''' </summary>
Public Interface IChartTemplate
  Function GetColorArray(ByVal oDP As COTDPBase, _
                         ByVal nChartZone As enuPCDChartZone, _
                         ByVal sArea As String, _
                         ByVal nStartRec As Integer, _
                         ByVal nEndRec As Integer, _
                         ByRef anColor() As Integer) As Boolean
End Interface

Public Interface IChartTemplateManager

  Function GetDefaultTemplate() As String

  Function GetTemplate(ByVal sName As String, _
                       ByVal bCreateIfMissing As Boolean) As IChartTemplate

  Function GetTemplateNames(ByRef asNames() As String) As Integer
End Interface
