' Holds the state of a WinForms control derived from CallaRo.ctlBase that edits a trade plan. It
' keeps references to plan and order interfaces, a text editor and three PelviLix grids, each grid
' paired with a DataTable and a DataView. The stop parameter and option data are held twice, as
' base tables and as working tables with views. A parameterless refresh event lets a host react to
' changes.
Imports CallaRo.BaseConst

Imports CallaRo
Imports PelviLix
Imports C1.Win.C1TrueDBGrid

Partial Public Class ctlTradePlanEditor
    Inherits CallaRo.ctlBase
    ''' <summary>
    ''' Handlers receive no arguments, so a listener must read any state it needs from the control
    ''' itself.
    ''' </summary>
    Friend Event OnRefreshChart As OnRefreshChartEventHandler
    Friend Delegate Sub OnRefreshChartEventHandler()
    Private Const INI_SECTION_EDITOR As String = "Trade Plan Editor"
    Private Const INI_ITEM_PANEL_HEIGHT As String = "Panel_Height"

    Private moTradePlan As CallaRo.ITradePlan
    Private moOrderSupport As CallaRo.IOrderSupport
    Private moOTUtility As CallaRo.IOTUtility
    ''' <summary>
    ''' WithEvents fields attach any Handles-bound methods to whatever object is assigned and detach
    ''' them from the previous one, so reassigning a field moves its handlers.
    ''' </summary>
    Private WithEvents moTextEditorControl As Editor.TextEditorControl
    Private WithEvents moGridTradePlan As PelviLix.CGrid
    Private WithEvents moGridVirtuals As PelviLix.CGrid
    Private WithEvents moGridStopParams As PelviLix.CGrid
    ''' <summary>
    ''' Each DataView sits over its DataTable, and edits made through the view change that table's
    ''' rows.
    ''' </summary>
    Private mdtTradePlan As DataTable
    Private mdtVirtuals As DataTable
    Private mdvVirtuals As DataView

    ''' <summary>
    ''' These base tables are declared separately from the working tables below, so the two sets can
    ''' hold different rows.
    ''' </summary>
    Private mdtStopParamsBase As DataTable
    Private mdtStopOptionsBase As DataTable
    Private mdtStopParams As DataTable
    Private mdvStopParams As DataView
    Private mdtStopOptions As DataTable
    Private mdvStopOptions As DataView

    ''' <summary>
    ''' A SortedList keeps its entries ordered by key and refuses a duplicate key on Add, so each
    ''' key appears at most once.
    ''' </summary>
    Private mcolStops As System.Collections.SortedList

    Private msStrategy As String
    Private mdCurrentClose As Double

    ''' <summary>
    ''' Boolean fields start as False until code sets them.
    ''' </summary>
    Private mbInit As Boolean
    Private mbSizeInfoSet As Boolean
    ''' <summary>
    ''' Until assigned, this holds the enum's zero value.
    ''' </summary>
    Private mnAllowedClass As CallaRo.IOrder.enuOrderClass
    Private mbLockEditing As Boolean

    Friend WithEvents chkTestStopInSession As CheckBox

    Friend WithEvents fraMultiLegOrders As System.Windows.Forms.GroupBox
    Friend WithEvents chkMultiLegOrder As System.Windows.Forms.CheckBox
    Friend WithEvents cmbLimitUnits As System.Windows.Forms.ComboBox
    Friend WithEvents lblLimitUnits As System.Windows.Forms.Label
    Friend WithEvents txtLimitLevel As System.Windows.Forms.TextBox
    Friend WithEvents lblLimitLevel As System.Windows.Forms.Label
    Friend WithEvents cmbOrderTIFs As System.Windows.Forms.ComboBox
    Friend WithEvents lblOrderTIF As System.Windows.Forms.Label
    Friend WithEvents cmbOrderTypes As System.Windows.Forms.ComboBox
    Friend WithEvents lblOrderType As System.Windows.Forms.Label
    Friend WithEvents lblLimitOffset As System.Windows.Forms.Label
    Friend WithEvents cmbLimitOffsets As System.Windows.Forms.ComboBox
    Friend WithEvents txtStopTimeLimit As System.Windows.Forms.TextBox
    Friend WithEvents lblStopTimeLimit As System.Windows.Forms.Label
    ''' <summary>
    ''' Stays Nothing until assigned, and invoking it while Nothing throws a NullReferenceException.
    ''' </summary>
    Private mdelAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tdbVirtuals As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents fraVirtuals As System.Windows.Forms.GroupBox
    Friend WithEvents fraAdjustStop As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Radio buttons that share a parent container are mutually exclusive, so checking one clears
    ''' the others in that group.
    ''' </summary>
    Friend WithEvents optHighLowPrice As System.Windows.Forms.RadioButton
    Friend WithEvents optClosePrice As System.Windows.Forms.RadioButton
    Friend WithEvents fraVBAEditor As System.Windows.Forms.GroupBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents lblVBAEditor As System.Windows.Forms.Label
    Friend WithEvents cmdFormulaBuilder As System.Windows.Forms.Button
    Friend WithEvents cmbVirtualUnits As System.Windows.Forms.ComboBox
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents fraTradePlanView As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Context menu whose items are the step and condition commands declared below.
    ''' </summary>
    Friend WithEvents mnuTradePlan As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuInsertStep As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteStep As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStartStep As System.Windows.Forms.MenuItem
    Friend WithEvents tdbTPView As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents tdbStopParams As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents fraStopParams As System.Windows.Forms.GroupBox
    Friend WithEvents cmdVirtualDefaults As System.Windows.Forms.Button
    Friend WithEvents mnuAddCondition As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRemoveCondition As System.Windows.Forms.MenuItem
    Friend WithEvents lblVirtualMsg As System.Windows.Forms.Label
    Friend WithEvents lblLinkVirtualsInfo As System.Windows.Forms.LinkLabel
    Friend WithEvents fraThresholdStop As System.Windows.Forms.GroupBox
    Friend WithEvents optUseThreshold As System.Windows.Forms.RadioButton
    Friend WithEvents optIgnoreThreshold As System.Windows.Forms.RadioButton
    Friend WithEvents optEntryClose As System.Windows.Forms.RadioButton
    Friend WithEvents optEntryHighLow As System.Windows.Forms.RadioButton
    Friend WithEvents fraAdjustEntryStop As System.Windows.Forms.GroupBox
    Friend WithEvents optEntryOpen As System.Windows.Forms.RadioButton
    Friend WithEvents optEntryEntry As System.Windows.Forms.RadioButton
    Friend WithEvents lblPriorBar As System.Windows.Forms.Label
    Friend WithEvents lblCurrentBar As System.Windows.Forms.Label

End Class
