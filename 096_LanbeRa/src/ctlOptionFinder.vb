Imports CallaRo
Imports PelviLix
Imports QuariRex
Imports C1.Win.C1Chart3D
Imports NSIndicators
Imports CALMEVIA6
Imports System.Math
Imports System.Threading
Imports System.Data

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ctlOptionFinder
    Inherits CallaRo.ctlBase

    Public Event OnCancel As OnCancelEventHandler
    Public Event OnTrade As OnTradeEventHandler
    Public Event OnTradePlan As OnTradePlanEventHandler

    'Preferences
    Const INI_SECTION_UI As String = "OptionFinderUI"
    Const INI_ITEM_TEST As String = "Test_"
    Const INI_ITEM_RANKBY As String = "RankBy"
    Const INI_ITEM_SHOW_TEST As String = "ShowToTestOnly"
    Const INI_ITEM_AUTO_RUN As String = "AutoRun"
    Const INI_ITEM_AUTO_SELECT As String = "AutoSelect"
    Const INI_ITEM_DIRECTION As String = "Direction"
    Const INI_ITEM_COLUMN As String = "Column_"
    ''' <summary>
    ''' This key also starts with INI_ITEM_COLUMN, so a match on that prefix alone would also match
    ''' price column keys.
    ''' </summary>
    Const INI_ITEM_PRICE_COLUMN As String = "Column_Price_"

    ''' <summary>
    ''' Being WithEvents, assigning a new grid to any of these fields moves their Handles-clause
    ''' handlers to the new instance, and setting one to Nothing detaches them.
    ''' </summary>
    Private WithEvents moGridPlans As CGrid
    Private WithEvents moGridPositions As CGrid
    Private WithEvents moGridPrices As CGrid

    ''' <summary>
    ''' Plans and positions are shown through a DataView with a custom sort object, while prices are
    ''' kept only as a DataTable.
    ''' </summary>
    Dim mdtPlans As DataTable
    Dim mdtPositions As DataTable
    Dim mdvPlans As DataView
    Dim mdvPositions As DataView
    Dim mdtPrices As DataTable
    Dim moPlansSort As CCustomSort
    Dim moPositionsSort As CCustomSort

    Dim moTradeSize As CTradeSize
    Dim mtTradeSizeParams As CTradeSize.TypeTradeSizeParameters

    Private moTradePlanManager As ITradePlanManager
    Private moOTUtility As IOTUtility
    Private moOrderSupport As IOrderSupport

    Private mlistTemplates As List(Of ITradePlanTemplate)

    Private moTradePlan As ITradePlan

    'delegate that generates quotes and price
    'points for the option graph
    Private moGraph As IOTGraph
    Private moDP As COTDPBase


    'Variable used to track the initial deployment quantity
    'Used to ensure that auto share quantity scaling does not
    'result in higher leverage than the inital requirement
    'Value is set in Window_Open event and only changed
    'if a deployment is added or the user manually edits
    'the deployment expiration or quantity
    Dim mfInitialQuantity As Single

    'Used to track whether the direction selection
    'is being changed by the user or the form.
    Dim mbAutoDirection As Boolean
    Dim mnDirection As IOptionFinderSettings.enuOptionFinderDirection

    Dim mbUpdatingGraph As Boolean
    Dim mbUpdatingLossLevel As Boolean

    'the number of new positions (not selection from available openpositions)
    Dim mnNewPositions As Integer
    Dim mfIVMultiplier As Single

    Dim mlistResults As List(Of COptionFinderResult)  'Sorted list of results.

    Dim mnNumOpenPositions As Integer
    Dim mbOpenPositions As Boolean

    'The following collection stores all the futures and options
    'positions on the chain. It is used to add and remove contracts
    'from the chain as the user selects or deselects these contracts
    'in the positions grid or in the deployment grid.
    Dim mcolGridPositions As SortedList(Of String, CPositionInfo)

    'Although mcolGridPositions can change, the following collection
    'stores the initial conditions and is used to compare
    'current collection and assess if a change to mcolGridPositions
    'was made by the user
    Dim mcolAllPositions As List(Of CPositionInfo)


    Dim mbInit As Boolean                                       'True if init has run.
    Dim mbRunningFinder As Boolean                              'Gets whether the finder is currently running.
    ''' <summary>
    ''' Being a Public field, any holder of this control can replace or change the array.
    ''' </summary>
    Public maoArrOptionParams As TypeOptionableHistoryRecord()  'Stores option parameters.

    Private mdVolatilityDate As Date
    Private mnVolatilityBar As Integer


    Private mbAnimationPlaying As Boolean
    ''' <summary>
    ''' Mouse state for the 3D chart is kept in fields because press, move and release arrive as
    ''' separate events.
    ''' </summary>
    Private mn3dChartMouseDownX As Integer
    Private mn3dChartMouseDownY As Integer
    Private mn3dChartRotZ As Integer
    Private mn3dChartRotXY As Integer
    Private mb3dChartButtonDepressed As Boolean

    ''' <summary>
    ''' InitializeComponent creates every designer control declared below, so any code that reads
    ''' those fields must run after this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes MyBase.Dispose run even when disposing the designer components
        ' throws, so the base control always releases its own resources.
        Try
            ' Components are disposed only on an explicit Dispose call, because during
            ' finalization the contained objects may already have been finalized.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Friend WithEvents cmdBuyUnderlier As System.Windows.Forms.Button
    Friend WithEvents optBearish As System.Windows.Forms.RadioButton
    Friend WithEvents optNeutral As System.Windows.Forms.RadioButton
    Friend WithEvents optBullish As System.Windows.Forms.RadioButton
    Friend WithEvents fraInitialTarget As System.Windows.Forms.GroupBox
    Friend WithEvents panDirection As System.Windows.Forms.Panel
    Friend WithEvents chkAutoRun As System.Windows.Forms.CheckBox
    Friend WithEvents ctlOptionChain As LanbeRa.ctlOptionChain
    Friend WithEvents lblChainLastUpdated As System.Windows.Forms.Label
    Friend WithEvents lblChainUpdatedCaption As System.Windows.Forms.Label
    Friend WithEvents lblChainLastChange As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbVolatilityViewer As System.Windows.Forms.TabPage
    Friend WithEvents c1cVolatility3D As C1.Win.C1Chart3D.C1Chart3D
    Friend WithEvents optPut As System.Windows.Forms.RadioButton
    Friend WithEvents optCall As System.Windows.Forms.RadioButton
    Friend WithEvents lblVolatilityDate As System.Windows.Forms.Label
    Friend WithEvents dtVolatilityDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblDaysSegs As System.Windows.Forms.Label
    Friend WithEvents txtDaySeg As System.Windows.Forms.TextBox
    Friend WithEvents lblMoneynessSegs As System.Windows.Forms.Label
    Friend WithEvents txtMoneynessSegs As System.Windows.Forms.TextBox
    Friend WithEvents lblMaxDays As System.Windows.Forms.Label
    Friend WithEvents lblMinDays As System.Windows.Forms.Label
    Friend WithEvents txtMaxDays As System.Windows.Forms.TextBox
    Friend WithEvents txtMinDays As System.Windows.Forms.TextBox
    Friend WithEvents cmdAnimateVolatility As System.Windows.Forms.Button
    Friend WithEvents sbVolatilityScrollbar As System.Windows.Forms.HScrollBar
    Friend WithEvents sbAnimationSpeed As System.Windows.Forms.HScrollBar
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handler can update the chart and
    ''' scroll bars directly, but a long tick blocks the whole form.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents fraAnimation As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents fraVolatilityViewerSettings As System.Windows.Forms.GroupBox
End Class
