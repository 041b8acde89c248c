Imports CallaRo
Imports CallaRo.NSConstants
Imports CallaRo.NSDatabaseSchema
Imports CallaRo.CUtility
Imports PelviLix.modMain
Imports LanbeRa.modPlanUtil

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ctlTrade
    Inherits CallaRo.ctlBase
    ''' <summary>
    ''' This holds non-visual components created by the designer, and Dispose releases them together
    ''' with the control.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
#Region "Events"
    'event is raised whenever a resize takes place because of a trade submit or a change in the quick stops
    'the event that gets raised when an order is added to the collection of orders
    Public Event OnOrderAdded As OnOrderAddedEventHandler
    'the event that gets raised when an order is deleted from the collection of orders
    Public Event OnOrderDeleted As OnOrderDeletedEventHandler
    'the event that gets raised when the user asks for more details
    'on a selected trade plan
    Public Event OnExpand As OnExpandEventHandler
    ''' <summary>
    ''' These are raised when the panel is collapsed, cancelled or submitted, so the host can react.
    ''' </summary>
    Public Event OnCollapse As OnCollapseEventHandler
    Public Event OnCancel As OnCancelEventHandler
    Public Event OnSubmit As OnSubmitEventHandler
#End Region
#Region "Constants"
    Private Const HEIGHT_VBA_EDITOR As Short = 160
    ''' <summary>
    ''' These strings are used as stored setting names. Renaming one means values saved under the
    ''' old text are no longer found.
    ''' </summary>
    Private Const INI_SECTION_QUICK_STOPS As String = "Quick Stop Settings"
    Private Const INI_SECTION_MULTI_LEG As String = "MultiLeg Settings"
    Private Const INI_ITEM_POINTS As String = "Points"
    Private Const INI_ITEM_PERCENT As String = "Percent"
#End Region
#Region "Members"
    Private moOTUtility As IOTUtility
    Private moIndicatorLib As CIndicatorLibBase
    Private moOrderSupport As IOrderSupport
    'the trade plan that holds all the information for this control
    Private moTradePlan As ITradePlan
    'the positions object that has all the positions and the totals values for positions
    Private maoPositions() As CPositionInfo
    'declare a symbol object
    Private moSymbol As LandeBex
    'declare DP object for NextTrade
    Private moDP As CNSDPBase
    'declare a data manager object
    Private moDataManager As IDataManager
    'declare a sorted list for the stops
    Private mcolStops As SortedList
    'this sorted list holds the stops that are shown
    Private mcolShownStops As SortedList(Of String, CStopInfo)
    'this sorted list holds the type of quick stop and it's value
    Private mcolQuickStops As Dictionary(Of String, String)
    'the current advisor
    Private mnAdvisor As Integer
    'the minimum width of this control
    Private mnMinWidth As Integer
    'the width of the symbol box
    Private mnSymbolWidth As Integer
    'holds the value whether quick stops should be shown
    Private mbShowQuickStops As Boolean
    Private mbIsExpanded As Boolean
#End Region

    ''' <summary>
    ''' InitializeComponent creates every child control. Until it returns, all WithEvents fields are
    ''' Nothing, so nothing in the constructor may use them before this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The debugger steps over this generated cleanup method.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Only a disposing call releases the designer's component container. On a finalizer
            ' call, other managed objects may already be gone. The check also covers a form whose
            ' designer added no non-visual components, leaving the container Nothing.
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            ' This runs in Finally so the base control always releases its handle and child
            ' controls, even if disposing the container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
