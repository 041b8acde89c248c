' Declares the state shared across this partial form class: three CGrid controls and a
' plottable-settings control held WithEvents, data tables with matching data views plus a
' statistics DataSet, pattern settings arrays, statistic results kept by string key, and
' data-provider, indicator and signal-watch references.
Option Strict Off
Option Explicit On

Imports C1.Win.C1TrueDBGrid
Imports CallaRo.STD_PATTERN_NAMES
Imports SeldaTia.CoreComputations

Partial Class frmPatternsCPRM3
	Inherits CallaRo.frmBase
	
#Region " Windows Form Designer generated code "
	
	Private components As System.ComponentModel.IContainer
#End Region

       Private msSettingsPath As String

       ''' <summary>
       ''' WithEvents lets Handles clauses bind to these grids, and assigning a new grid moves those
       ''' handlers to it.
       ''' </summary>
       Friend WithEvents moGridPatterns As PelviLix.CGrid
       Friend WithEvents moGridCustomPatterns As PelviLix.CGrid

       Friend WithEvents moGridSubPatterns As PelviLix.CGrid
       Private mdtPatterns As DataTable
       Private mdtCustomPatterns As DataTable
       Private mdtSubPatterns As DataTable
       Private mdtStatistics As DataTable
       Private mdvStatistics As DataView
       Private mdsStatistics As DataSet
       Private mdvSubPatterns As DataView
       Private mdvPatterns As DataView
       Private mdvCustomPatterns As DataView
       Private matPatterns() As CPatternSettings
       Private matPatternsCopy() As CPatternSettings
       ''' <summary>
       ''' SortedList keeps keys ordered by the default string comparer and rejects duplicate or
       ''' Nothing keys.
       ''' </summary>
       Private mcolPatternStatResults As SortedList(Of String, CPatternResults.TypePatternStatResults())
       Friend WithEvents ctlPlottableSettings1 As PelviLix.ctlPlottableSettings

       Private maoDP() As CallaRo.IOTDP
       Private moIndicators As CallaRo.INSIndicatorLib
       Private mnLastCustomPattern As Integer
       Private moSignalWatch As CallaRo.IOTSignalWatch
   End Class
