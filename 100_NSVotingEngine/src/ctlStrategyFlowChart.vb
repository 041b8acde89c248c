' Holds the layout, zoom, block and symbol state of a flowchart user control derived from ctlBase,
' together with its designer-created child controls. Each chart block is a ctlBlockLabel field
' declared WithEvents, and most blocks have a Label field of matching name further down. Geometry
' is kept twice: ORIG_ constants give sizes at 100% zoom, and the mn-prefixed fields hold the
' current values, which start equal to those constants. The constructor runs InitializeComponent,
' and Dispose releases the components container before the base class is disposed.
#Region " Imports "

Imports System.ComponentModel
Imports System.Windows.Forms
Imports CallaRo.CStrategyBlockBase
Imports CallaRo.CScoringBlockBase

#End Region

#Region " NSVotingEngine.ctlStrategyFlowChart "

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ctlStrategyFlowChart
  Inherits CallaRo.ctlBase

  ' Event for when we change the setup or the timeframes.
  Public Event NumBlockChanged As NumBlockChangedEventHandler
  ''' <summary>The number of blocks on the flowchart changed (the delegate was in no file)</summary>
  Public Delegate Sub NumBlockChangedEventHandler(ByVal nNumBlocks As Integer)

#Region " Private Constants "

  ' CONSTANTS.
  Private Const ORIG_BLOCK_WIDTH As Int32 = 100               ' Originals are with the 100% zoom.
  ''' <summary>
  ''' Block height in pixels at 100% zoom; with the 100-pixel width this gives a 5:3 block.
  ''' </summary>
  Private Const ORIG_BLOCK_HEIGHT As Int32 = 60
  ''' <summary>
  ''' Horizontal and vertical gaps between neighbouring blocks at 100% zoom, each a quarter of the
  ''' original block width.
  ''' </summary>
  Private Const ORIG_SPACING_X As Int32 = 25
  Private Const ORIG_SPACING_Y As Int32 = 25
  ''' <summary>
  ''' Connector-line spacings at 100% zoom, smaller than the block spacings above.
  ''' </summary>
  Private Const ORIG_LINE_SPACING_X As Int32 = 15
  Private Const ORIG_LINE_SPACING_Y As Int32 = 10
  Private Const ORIG_ARROW_SIZE As Int32 = 4
  Private Const MIN_VERT_LEVELS As Int32 = 2
  Private Const ORIG_VERT_OFFSET As Int32 = 34

  ''' <summary>
  ''' Caps on zoom steps in each direction. Five steps of ZInFactor give 1.1^5 ≈ 1.61, so a
  ''' 100-pixel width would grow to about 161.
  ''' </summary>
  Private Const MAX_ZOOM_INs As Int32 = 5
  Private Const MAX_ZOOM_OUTS As Int32 = 5
  ''' <summary>
  ''' Rounded reciprocal of ZInFactor, so one step out undoes one step in: 100 × 1.1 × 0.9090909 ≈
  ''' 100. Five steps out give 0.909^5 ≈ 0.62, so a 100-pixel block shrinks to about 62.
  ''' </summary>
  Private Const ZOutFactor As Single = 0.9090909
  Private Const ZInFactor As Single = 1.1
  Private Const REGWIDTH As Int32 = 104
  Private Const SHORTWIDTH As Int32 = 92

  ' Paths for the embedded files to use.
  Private Const DRAG_CURSOR_PATH As String = "NSVotingEngineResource.drag.cur"
  ''' <summary>
  ''' Embedded resource names for the long and short signal images; these strings must match the
  ''' names the resources carry in the assembly.
  ''' </summary>
  Private Const LONG_SIGNAL_PATH As String = "NSVotingEngineResource.long.gif"
  Private Const SHORT_SIGNAL_PATH As String = "NSVotingEngineResource.short.gif"

#End Region

  ' Block Vars.
  Private WithEvents ctlBlockSystemTesting As New ctlBlockLabel
  ''' <summary>
  ''' Every block field is created at construction, so each one is non-Nothing even before it is
  ''' placed on the chart.
  ''' </summary>
  Private WithEvents ctlBlockARM2R2 As New ctlBlockLabel
  Private WithEvents ctlBlockARM2R3 As New ctlBlockLabel
  Private WithEvents ctlBlockConfirmation As New ctlBlockLabel
  Private WithEvents ctlBlockVoting As New ctlBlockLabel
  Private WithEvents ctlBlockFilters As New ctlBlockLabel
  Private WithEvents ctlBlockSeasonality As New ctlBlockLabel
  Private WithEvents ctlBlockGASignals As New ctlBlockLabel
  Private WithEvents ctlBlockPerformance As New ctlBlockLabel
  Private WithEvents ctlBlockOrders As New ctlBlockLabel
  Private WithEvents ctlBlockScoring As New ctlBlockLabel
  Private WithEvents ctlBlockTradePlans As New ctlBlockLabel
  Private WithEvents ctlBlockFulcrum As New ctlBlockLabel
  Private WithEvents ctlBlockNSP31 As New ctlBlockLabel
  Private WithEvents ctlBlockNSP33 As New ctlBlockLabel
  Private WithEvents ctlBlockNSP35 As New ctlBlockLabel
  Private WithEvents ctlBlockNSP41 As New ctlBlockLabel
  Private WithEvents ctlBlockConsensus As New ctlBlockLabel
  Private WithEvents ctlBlockRTTrading As New ctlBlockLabel
  Private WithEvents ctlBlockTradeScope As New ctlBlockLabel
  Private WithEvents ctlBlockExpectancy As New ctlBlockLabel
  Private WithEvents ctlBlockBrivaNo As New ctlBlockLabel
  Private moTree As CVotingTree
  Private moTreeOriginal As CVotingTree
  Private maoTrees() As CVotingTree
  ''' <summary>
  ''' SortedList keeps its entries ordered by key, so enumerating strategies or timeframes yields
  ''' them in key order rather than insertion order.
  ''' </summary>
  Private mcolStrategies As SortedList
  Private mcolAllTimeFrames As SortedList
  Private mcolEnabledTimeFrames As SortedList
  Private mbAllTimeFrames As Boolean
  Private mdtTimeFrames As DataTable
  Private mdSettingsDate As Date
  Private mbEditMode As Boolean

  ' Symbol Vars.
  Private moDP As CallaRo.CNSDPBase
  Private moSymbol As CallaRo.LandeBex
  Private mnRec As Integer
  Private moSignals As CallaRo.CVotingSignalsBase
  Private moResult As CallaRo.CVotingResultBase
  Private mtAnalyzeSettings As CallaRo.TypeAnalyzeSettings

  ' Paint and Drag Vars

  Private moDragCursor As Cursor
  Private moBlockOrigLocation As Point
  Private mbDrawRect As Boolean
  Private mbDragging As Boolean
  Private mbIgnoreMouseUp As Boolean
  ''' <summary>
  ''' Starts True, so the chart is painted unless something turns this off.
  ''' </summary>
  Private mbPaintFlowChart As Boolean = True
  ''' <summary>
  ''' Current geometry starts at the 100% values, which agrees with both zoom counters starting at
  ''' their Int32 default of zero.
  ''' </summary>
  Private mnCurrentBlockWidth As Int32 = ORIG_BLOCK_WIDTH
  Private mnCurrentBlockHeight As Int32 = ORIG_BLOCK_HEIGHT
  Private mnArrowSize As Int32 = ORIG_ARROW_SIZE
  Private mnSpacingX As Int32 = ORIG_SPACING_X
  Private mnSpacingY As Int32 = ORIG_SPACING_Y
  Private mnLineSpacingX As Int32 = ORIG_LINE_SPACING_X
  Private mnLineSpacingY As Int32 = ORIG_LINE_SPACING_Y
  Private mnVerticalLineOffSet As Int32 = ORIG_VERT_OFFSET
  Private mnZoomInCount As Int32
  Private mnZoomOutCount As Int32
  Private mnX As Int32
  Private mnY As Int32
  Private mnOffsetX As Int32
  Private mnOffsetY As Int32
  Private mfFontSize As Single = 7.5
  Private mdelAddParam As DelegateAddStrategyFinderParameter
  Private mdelAddBlock As DelegateAddStrategyMakerBlock
  ''' <summary>
  ''' These strings start as empty rather than Nothing, so comparisons and concatenation work on
  ''' them before the first assignment.
  ''' </summary>
  Private msProfileName As String = ""
  Private msStrategyName As String = ""
  Private msStrategyPath As String = ""
  Private msProfilePath As String = ""
  Private msResultsPath As String = ""
  Private msAddProgID As String = ""
  Private msBlockID As String = ""
  Private msLastParentBlockID As String = ""
  Private msLastChildBlockID As String = ""
  Private msStartParentBlockID As String = ""
  Private msStartChildBlockID As String = ""
  ''' <summary>
  ''' Declared without bounds, so the array is Nothing until it is dimensioned or assigned.
  ''' </summary>
  Private maoLbl() As Label
  Private mbInitialized As Boolean
  ''' <summary>
  ''' Both lists stay Nothing until an instance is created and assigned.
  ''' </summary>
  Private moDisabledBlockTypes As List(Of String)
  Private mbAutoSelectChcked As Boolean
  Private mbStrategyEnabled As Boolean
  Private moTemplateCheckedBlockTypes As List(Of String)
  Private mbDynamicOptimization As Boolean

#Region " Windows Form Designer generated code "

  Public Sub New()
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' DebuggerNonUserCode makes the debugger treat this method as non-user code and step over it by
  ''' default.
  ''' </summary>
  <System.Diagnostics.DebuggerNonUserCode()>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' Try/Finally lets the base Dispose run even if disposing the components container throws.
    Try
      ' Managed children are released only when disposing is True; components may be Nothing,
      ' hence the check.
      If disposing AndAlso components IsNot Nothing Then components.Dispose()
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  ''' <summary>
  ''' Friend WithEvents lets this class handle the labels' events with Handles clauses and lets
  ''' other code in the same assembly reach them.
  ''' </summary>
  Friend WithEvents lblctlBlockNSP33 As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockNSP31 As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockTradePlans As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockARM2R3 As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockFilters As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockARM2R2 As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockScoring As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockVoting As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockOrders As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockConfirmation As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockGASignals As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockPerformance As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockSystemTesting As System.Windows.Forms.Label
  Friend WithEvents lblAdvisorVoting As System.Windows.Forms.Label
  Friend WithEvents fraSetup As System.Windows.Forms.GroupBox
  Friend WithEvents cmbSetup As System.Windows.Forms.ComboBox
  Friend WithEvents fraTimeFrames As System.Windows.Forms.GroupBox
  ''' <summary>
  ''' Timeframe grid from the ComponentOne TrueDBGrid library rather than the standard DataGridView.
  ''' </summary>
  Friend WithEvents tdbTimeframes As C1.Win.C1TrueDBGrid.C1TrueDBGrid
  Friend WithEvents optTimeFrameCustom As System.Windows.Forms.RadioButton
  Friend WithEvents optTimeframeAll As System.Windows.Forms.RadioButton
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
  ''' <summary>
  ''' Uses the older Windows Forms ContextMenu class, not ContextMenuStrip.
  ''' </summary>
  Friend WithEvents ContextMenuSDK As System.Windows.Forms.ContextMenu
  Friend WithEvents pnlBlocks As System.Windows.Forms.Panel
  Friend WithEvents chkDynamicOptimization As System.Windows.Forms.CheckBox
  Friend WithEvents fraChartTemplate As System.Windows.Forms.GroupBox
  Friend WithEvents cmbChartTemplate As System.Windows.Forms.ComboBox
  Friend WithEvents lblctlBlockSeasonality As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockRTTrading As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockTradeScope As System.Windows.Forms.Label
  Friend WithEvents lblctlBlockExpectancy As System.Windows.Forms.Label
  Friend WithEvents fraNotes As System.Windows.Forms.GroupBox
  Friend WithEvents txtNotes As System.Windows.Forms.TextBox
  Friend WithEvents lblctlBlockBrivaNo As System.Windows.Forms.Label
#End Region

End Class
#End Region
