' Declares one setup column with an ordinal and a timeframe. GetColor evaluates a record, passing
' back the triggered rule and a color index.
Imports System.Runtime.InteropServices

<Guid("430D8340-06D5-42CC-8351-A452CCBB1C78")> _
Public Interface IEasySetupColumn
  Property Ordinal() As Integer
  Property Timeframe() As Integer
  Function GetColor(ByVal oDP As COTDPBase, _
                    ByVal nRec As Integer, _
                    ByRef nRuleTriggered As Integer, _
                    ByRef nColorIndex As Integer) As Boolean
End Interface
