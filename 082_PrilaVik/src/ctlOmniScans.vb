' Holds the state of a COM-visible partial user control built on ctlVB6UserControlBase: designer
' controls, editor forms, a criteria rule library, layout sizes, boolean guards, timeframe filter
' settings and a mutex. Fields declared WithEvents connect to handlers elsewhere in the partial
' class. The two private window message codes and the PostMessage import let the control queue
' work for its own window instead of running it at once.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Collections.Specialized
Imports PelviLix
Imports CallaRo
Imports PelviLix.VBtoVBnet
Imports VeltaDor
Imports CALMEVIA

<Microsoft.VisualBasic.ComClass("AF9E0AAD-7945-48AE-9DB0-306505655EC3", "2753F70E-D064-42F1-A463-8367E570E820", _
 "0C111B72-D951-4AC7-9D6C-B305BD6393B4")> Partial Public Class ctlOmniScans

    Inherits ctlVB6UserControlBase

#Region "Data Members"

    Friend msLanguageDll() As String

    ''' <summary>
    ''' For each WithEvents field, handlers with a Handles clause attach when the field is assigned
    ''' and detach from the previous object when it is reassigned, so replacing a form or control
    ''' here also moves its event wiring.
    ''' </summary>
    Friend WithEvents txtSortCriteria As Editor.TextEditorControl
    Friend WithEvents moTreeView As TreeView
    Friend WithEvents mfrmTechFormulaEditor As frmFormulaBuilder
    Friend WithEvents mfrmTechFormulaEditorSort As frmFormulaBuilder
    Friend WithEvents mfrmFundamentalEditor As frmFundamentalRuleEditor
    Friend WithEvents mfrmSaveAsDlg As frmSaveAs

    Private msSortCriteriaBeforeEdit As String
    Dim mnodCurrentFolderNode As TreeNode
    Dim mnodCurrentListNode As TreeNode
    Dim masFundamentalFields As ArrayList
    Dim mnTreeViewMinWidth As Integer
    Dim mdblTreeViewWidthProportion As Double
    Dim mnTabListDefinitionMinWidth As Integer
    Dim mdblTabCriteriaWidthProportion As Double
    ''' <summary>
    ''' Like every Boolean field in this block, this starts as False until code sets it, since VB
    ''' initializes fields to their default value.
    ''' </summary>
    Dim mbCriteriaRuleUpdating As Boolean
    Dim mbIsInitialized As Boolean
    Dim mbIsProcessing As Boolean
    Dim mbSuspendSetSelectedList As Boolean
    Dim mbSuspendTreeViewMouseMove As Boolean
    Dim mbPositionInitialized As Boolean
    Dim mbUserListsChanged As Boolean
    ''' <summary>
    ''' The list starts as Nothing and must be created before items are added or read.
    ''' </summary>
    Dim moListTimeframes As List(Of CPeriod)
    Dim moSelectedTimeframe As CPeriod
    Dim mnTimeframeFilter As enuTimeframeFilter
    Dim mbStrictTimeframeFilter As Boolean
    ''' <summary>
    ''' The collection starts as Nothing, so code must create it before calling Add or Contains.
    ''' </summary>
    Dim mcolIgnoreFundFields As StringCollection
    Dim mbVisible As Boolean
    Dim mbProgrammatic As Boolean

    Friend WithEvents mnuList_RestoreOTListsManual As MenuItem
    Friend WithEvents mnuList_RestoreOTListsAuto As MenuItem
    Friend WithEvents grpStartLists As GroupBox
    Friend WithEvents lvStartLists As ListView
    Friend WithEvents colListName As ColumnHeader
    Friend WithEvents colStartCount As ColumnHeader
    Friend WithEvents cmdAddStartList As Button
    Friend WithEvents cmdDeleteStartList As Button
    Friend WithEvents moCriteriaLibrary As CCriteriaRuleLibrary
    Friend WithEvents cmdScanNow As Button
    Dim mbUISetFromCode As Boolean
    Friend WithEvents mnulist_AddPairTrader As MenuItem
    Friend WithEvents mnuFolder_AddPairTrader As MenuItem
    Friend WithEvents mnuList_DeleteList As MenuItem
    Friend WithEvents mnuSortFundamentals As ContextMenu
    Friend WithEvents pnlCriteriaRules As Panel
    Friend WithEvents grpCriteriaRules As GroupBox
    Friend WithEvents ctlLibrary As ctlDropDownButton
    Friend WithEvents cmdAddTechRule As Button
    Friend WithEvents cmdAddFundRule As Button
    Friend WithEvents lblNewRule As Label
    Friend WithEvents cmdDeleteRule As Button
    Friend WithEvents cmdMoveCriteriaUp As Button
    Friend WithEvents cmdMoveCriteriaDown As Button
    Friend WithEvents lvCriteriaRules As ListView
    Friend WithEvents colRuleText As ColumnHeader
    Friend WithEvents colSymbol As ColumnHeader
    Friend WithEvents colTimeframe As ColumnHeader
    Friend WithEvents colCount As ColumnHeader
    Friend WithEvents cmdEditRule As Button
    Friend WithEvents pnlSortValue As Panel
    Friend WithEvents grpSortValue As GroupBox
    Friend WithEvents Label3 As Label
    Friend WithEvents lblEditorSize As Label
    Friend WithEvents numTopMembers As NumericUpDown
    Friend WithEvents cmbSortOrder As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents cmdSortFundamental As Button
    ''' <summary>
    ''' The mutex is Nothing until created; once acquired it belongs to the acquiring thread, and
    ''' only that thread can release it.
    ''' </summary>
    Dim moOmniScanUILock As Mutex

#End Region


#Region "Windows Form Designer generated code"

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region

#Region "Declarations"

    ''' <summary>
    ''' Message numbers from WM_APP (&amp;H8000, 32768) upward are reserved for private application
    ''' use, so &amp;H8001 and &amp;H8002 (WM_APP + 1 and + 2) cannot clash with system messages.
    ''' </summary>
    Private Const WM_APP As Integer = &H8000
    Private Const OS_RENAME_LIST As Integer = &H8001
    Private Const OS_ADDNEW_LIST As Integer = &H8002

#End Region


    ''' <summary>
    ''' PostMessageA queues the message and returns at once without waiting for it to be handled,
    ''' giving a nonzero result on success, so the posted work runs only after the current event
    ''' handler returns.
    ''' </summary>
    Private Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer,
                                                                           ByVal wParam As Integer,
                                                                           ByVal lParam As Integer) As Integer

End Class
