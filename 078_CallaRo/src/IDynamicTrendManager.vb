' Declares the store of dynamic trends. It loads them from a path, edits, saves and compiles them,
' and looks trends up by name either through the default indexer or through TryGetTrend, which
' reports success as a Boolean.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("D61213EB-EFCC-4D27-92FE-690129A557A9")> _
Public Interface IDynamicTrendManager

  Property DefaultTrend() As String
  ReadOnly Property Trends() As IList(Of IDynamicTrend)
  Default ReadOnly Property Trend(ByVal sName As String) As IDynamicTrend
  Sub Load(ByVal sPath As String)
  Sub Save()
  Sub Compile()
  Sub Dispose()
  Function Edit() As Boolean
  Function TryGetTrend(ByVal sName As String, ByRef oTrend As IDynamicTrend) As Boolean
  ''' <summary>
  ''' CodeTimeframe turns a periodicity and compression into a string code, and DecodeTimeframe
  ''' turns a code back into the pair, reporting success as a Boolean.
  ''' </summary>
  Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, _
                         ByVal nCompression As Short) As String
  Function DecodeTimeframe(ByVal sCode As String, _
                           ByRef nPeriodicity As enuPeriodicity, _
                           ByRef nCompression As Short) As Boolean

  ''' <summary>
  ''' Decodes a trend data string for the active timeframe into color and value arrays plus a
  ''' display flag, and returns an Integer.
  ''' </summary>
  Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, _
                           ByVal nActiveCompression As Integer, _
                           ByVal sDynamicTrendData As String, _
                           ByRef bDisplayNumericValues As Boolean, _
                           ByRef anColors() As Integer, _
                           ByRef anValues() As Integer) As Integer
End Interface
