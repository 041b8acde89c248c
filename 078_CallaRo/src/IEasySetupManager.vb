' Declares the store of easy setups. Like the dynamic trend manager, it loads, edits, saves,
' compiles and looks up by name. It also converts timeframe codes, addresses a color palette by
' index, looks up rule formulas, and decodes stored setup data for drawing and tooltips.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("A176AE8A-5164-4B0A-8BBB-DFD7DA9EAAEE")> _
Public Interface IEasySetupManager

  ''' <summary>
  ''' DefaultSetup and GlobalDefaultSetup are separate settings, and UseDefaultSetupWhenNoSignal is
  ''' a separate flag alongside them.
  ''' </summary>
  Property DefaultSetup() As String
  Property GlobalDefaultSetup() As String
  Property UseDefaultSetupWhenNoSignal() As Boolean
  ReadOnly Property NumSquaresDefined() As Integer
  ReadOnly Property Setups() As IList(Of IEasySetup)
  Default ReadOnly Property Setup(ByVal sName As String) As IEasySetup
  Sub Load(ByVal sPath As String)
  Sub Save()
  Sub Compile()
  Sub Dispose()
  Function Edit() As Boolean
  Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean
  Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, _
                         ByVal nCompression As Short) As String
  Function DecodeTimeframe(ByVal sCode As String, _
                           ByRef nPeriodicity As enuPeriodicity, _
                           ByRef nCompression As Short) As Boolean
  ''' <summary>
  ''' GetColorIndex and GetColor convert between an Integer color and its palette index. GetColorGDI
  ''' returns an Integer for the same index.
  ''' </summary>
  Function GetColorIndex(ByVal nColor As Integer) As Integer
  Function GetColor(ByVal nColorIndex As Integer) As Integer
  Function GetColorGDI(ByVal nColorIndex As Integer) As Integer
  ''' <summary>
  ''' Looks up a formula by setup name, column and rule priority, and passes it back through
  ''' sFormula.
  ''' </summary>
  Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean

  ''' <summary>
  ''' Decodes setup data for the active timeframe into a color array and a Boolean array marking
  ''' current-timeframe entries, and returns an Integer.
  ''' </summary>
  Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, _
                           ByVal nActiveCompression As Integer, _
                           ByVal sSetupData As String, _
                           ByRef anColors() As Integer, _
                           ByRef abCurrentTimeframe() As Boolean) As Integer
  ''' <summary>
  ''' Returns tooltip text for one sub-column index of the decoded data.
  ''' </summary>
  Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, _
                              ByVal nActiveCompression As Integer, _
                              ByVal sSetupData As String, _
                              ByVal nSubColIndex As Integer) As String
End Interface
