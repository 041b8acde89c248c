' Abstract collection of stops that exposes per-stop settings through INSStopInfo, each indexed
' property taking a stop's position in the collection. Subclasses supply storage, counting and the
' values; the only concrete code adapts the interface's AddStop to the typed one.
Option Strict On
Option Explicit On


Public MustInherit Class CStopInfoBase
  Implements INSStopInfo

  Public MustOverride Sub Dispose()

  Public MustOverride Sub AddStop(ByVal oStop As CStopBase)


  Public MustOverride ReadOnly Property NumStops() As Integer Implements INSStopInfo.NumStops

  ''' <summary>The name of stop nStop</summary>
  Public MustOverride ReadOnly Property Name(ByVal nStop As Integer) As String


  Protected Sub New()
  End Sub

#Region " INSStopInfo "

  Private Function AddStop2(ByVal oStop As INSPlottable) As Integer Implements INSStopInfo.AddStop
    ' The argument must be a CStopBase or DirectCast throws; with no Return, the interface caller
    ' always receives 0.
    AddStop(DirectCast(oStop, CStopBase))
  End Function

  Public MustOverride ReadOnly Property Unit(ByVal nStop As Integer) As CallaRo.enuPriceUnit Implements INSStopInfo.Unit

  Public MustOverride ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean Implements INSStopInfo.UsesClose

  Public MustOverride ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As CallaRo.INorriVo.enuEntryCalcOptions Implements INSStopInfo.EntryCalcOption

  Public MustOverride ReadOnly Property NumParams(ByVal nStop As Integer) As Integer Implements INSStopInfo.NumParams

  Public MustOverride ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single Implements INSStopInfo.ParamValue

#End Region

End Class
