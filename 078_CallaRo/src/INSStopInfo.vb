' Registers stops through AddStop and answers per-stop queries by integer stop number, with
' parameter values addressed by stop and parameter number.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
<System.Runtime.InteropServices.Guid("0186DA7C-979E-4AF6-B114-0590B7945777")> _
Public Interface INSStopInfo
  Function AddStop(ByVal oStop As INSPlottable) As Integer
  ReadOnly Property NumStops() As Integer
  ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
  ''' <summary>
  ''' The enum has many alias names but only four distinct values; ActualFill and AveragePrice both
  ''' equal enuEntry, so callers cannot tell them apart.
  ''' </summary>
  ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INorriVo.enuEntryCalcOptions
  ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit
  ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
  ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single
End Interface
