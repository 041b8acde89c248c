Option Strict Off
Option Explicit On

Partial Class ctlOmniScans
	Inherits CallaRo.ctlVB6UserControlBase

	Friend WithEvents cmdApplySort As System.Windows.Forms.Button
	Friend WithEvents cmdSortTechnical As System.Windows.Forms.Button
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents cmdClear As System.Windows.Forms.Button
	Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents pnlUpdateFrequency As System.Windows.Forms.Panel
    Friend WithEvents fraUpdateInterval As System.Windows.Forms.GroupBox
	Friend WithEvents optDontUpdateAutomatically As System.Windows.Forms.RadioButton
	Friend WithEvents optAutomaticListUpdate As System.Windows.Forms.RadioButton
	Friend WithEvents btnApplyUpdateFrequency As System.Windows.Forms.Button
	Friend WithEvents lblUpdateMinute As System.Windows.Forms.Label
	Friend WithEvents upDownUpdateIntervalMinutes As System.Windows.Forms.NumericUpDown
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents upDownUpdateIntervalSeconds1 As System.Windows.Forms.NumericUpDown

    Public Sub New()
        msLanguageDll = New String() {"\Dlls\OTLanguage.dll"}
        mbUISetFromCode = True
        InitializeComponent()
        mbUISetFromCode = False
        modPrilaVikMain.gctlOmniScans = Me
        moListTimeframes = New System.Collections.Generic.List(Of PelviLix.CPeriod)(6)
        moListTimeframes.Add(New PelviLix.CPeriod(CallaRo.enuPeriodicity.Daily, 1))
        moListTimeframes.Add(New PelviLix.CPeriod(CallaRo.enuPeriodicity.Intraday, 1))
        moListTimeframes.Add(New PelviLix.CPeriod(CallaRo.enuPeriodicity.Intraday, 5))
        moListTimeframes.Add(New PelviLix.CPeriod(CallaRo.enuPeriodicity.Intraday, 15))
        moListTimeframes.Add(New PelviLix.CPeriod(CallaRo.enuPeriodicity.Intraday, 30))
        moListTimeframes.Add(New PelviLix.CPeriod(CallaRo.enuPeriodicity.Intraday, 60))
        pnlUpdateFrequency.Visible = False
        mcolIgnoreFundFields = New System.Collections.Specialized.StringCollection()
        mcolIgnoreFundFields.Add("ECAT")
        mcolIgnoreFundFields.Add("EFAM")
        mcolIgnoreFundFields.Add("INDSECTOR")
        mcolIgnoreFundFields.Add("INDGROUP")
        mcolIgnoreFundFields.Add("INDSUBGRP")
        mcolIgnoreFundFields.Add("OPEN")
        mcolIgnoreFundFields.Add("HIGH")
        mcolIgnoreFundFields.Add("LOW")
        mcolIgnoreFundFields.Add("CLOSE")
        mcolIgnoreFundFields.Add("VOLUME")
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        mnodCurrentFolderNode = Nothing
        mnodCurrentListNode = Nothing
        moTreeView = Nothing
        modPrilaVikMain.gctlOmniScans = Nothing
    End Sub

    Public Shadows Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            mbVisible = value
            MyBase.Visible = value
        End Set
    End Property

    Public Property MinListUpdateInterval() As Integer
        Get
            Return CInt(upDownUpdateIntervalMinutes.Minimum * 60)
        End Get
        Set(ByVal value As Integer)
            mbUISetFromCode = True
            upDownUpdateIntervalMinutes.Minimum = Math.Max(1, value \ 60)
            mbUISetFromCode = False
        End Set
    End Property

    Public ReadOnly Property WindowHandle() As Integer
        Get
            Return MyBase.Handle.ToInt32()
        End Get
    End Property

    Public Property Timeframes() As List(Of PelviLix.CPeriod)
        Get
            Return moListTimeframes
        End Get
        Set(ByVal value As List(Of PelviLix.CPeriod))
            moListTimeframes = value
        End Set
    End Property

    Public Shadows Sub Initialize(ByVal nWndParent As IntPtr)
        Visible = False
        Me.ctlNSTreeview.Visible = False
        Try
            CallaRo.modMain.goMouse.Busy()
            InitializeFundamentalFieldsMenu()
            AddEditorControl()
            CallaRo.modMain.goProcess.ProcessMajor = CallaRo.modLocalize.TL("Initializing OmniScan User Interface...")
            If IsInitialized Then
                Terminate()
            End If
            MyBase.Initialize(nWndParent)
            mbUserListsChanged = False
            Me.ctlNSTreeview.LoadingTreeview = True
            modPrilaVikMain.goSymbolListManager.LoadOmniVest(Nothing)
            InitializeSymbolLists()
            Me.ctlNSTreeview.LoadingTreeview = False
            moTreeView = Me.ctlNSTreeview.TreeView
            mnuList_RestoreOTListsAuto.Visible = False
            mnuList_RestoreOTListsManual.Visible = False
            AddListMenuEventHandlers()
            AddFolderMenuEventHandlers()
            AddOtherEventHandlers()
            cmbSortOrder.SelectedIndex = 0
            mbIsInitialized = True
            moCriteriaLibrary = CCriteriaRuleLibrary.GetInstance()
        Finally
            CallaRo.modMain.goProcess.ProcessMajor = CallaRo.modLocalize.TL("")
            CallaRo.modMain.goMouse.Done()
            Me.ctlNSTreeview.Visible = True
            Visible = True
        End Try
    End Sub

    Public Function EnterEditMode() As Boolean
        ExitEditMode()
        moOmniScanUILock = New System.Threading.Mutex(False, "OmniScanUI")
        If Not moOmniScanUILock.WaitOne(0, False) Then
            moOmniScanUILock.Close()
            moOmniScanUILock = Nothing
            MsgBox(CallaRo.modLocalize.TL("Another application is currently editing the OmniScan lists." & vbCrLf & "Please close the OmniScan editor in the other application and try again."), MsgBoxStyle.Exclamation, "OmniScan Already Opened")
            EnterEditMode = False
        Else
            EnterEditMode = True
        End If
    End Function

    Public Sub ExitEditMode()
        If moOmniScanUILock IsNot Nothing Then
            moOmniScanUILock.ReleaseMutex()
            moOmniScanUILock.Close()
            moOmniScanUILock = Nothing
        End If
    End Sub

    Public Sub ReleaseDatabase()
        RaiseEvent ReleaseDatabaseObjects()
    End Sub

    Public Sub ReOpenDatabase()
        RaiseEvent ReOpenDatabaseObjects()
    End Sub

    Public Sub Terminate()
        ExitEditMode()
        If IsInitialized Then
            RemoveListNodeEventHandlers()
            RemoveFolderMenuEventHandlers()
            RemoveOtherEventHandlers()
            If mbUserListsChanged Then
                modPrilaVikMain.goSymbolListManager.BackupOmniScan(False)
            End If
            mbIsInitialized = False
        End If
    End Sub

    Public Shadows Sub SetPosition(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
        Dim oIni As New PelviLix.CIni(PelviLix.modAppUtils.UserAppPath & "\OT.otd", "INI")
        MyBase.SetPosition(nLeft, nTop, nWidth, nHeight)
        If Not mbPositionInitialized Then
            pnlTreeViewControls.Width = oIni.LoadData(MyBase.Name, "pnlTreeViewControlsWidth", pnlTreeViewControls.Width)
            grpStartLists.Height = oIni.LoadData(MyBase.Name, "grpStartListsHeight", grpStartLists.Height)
            colListName.Width = oIni.LoadData(MyBase.Name, "StartListNameColumnWidth", colListName.Width)
            colStartCount.Width = oIni.LoadData(MyBase.Name, "StartListCountColumnWidth", colStartCount.Width)
            colRuleText.Width = oIni.LoadData(MyBase.Name, "CriteriaRuleTextColumnWidth", colRuleText.Width)
            colSymbol.Width = oIni.LoadData(MyBase.Name, "CriteriaSymbolColumnWidth", colSymbol.Width)
            colCount.Width = oIni.LoadData(MyBase.Name, "CriteriaCountColumnWidth", colCount.Width)
            mbPositionInitialized = True
        End If
        oIni.Dispose()
    End Sub

    Public Overloads Sub Dispose()
        Dim oIni As New PelviLix.CIni(PelviLix.modAppUtils.UserAppPath & "\OT.otd", "INI")
        oIni.SaveData(MyBase.Name, "pnlTreeViewControlsWidth", pnlTreeViewControls.Width)
        oIni.SaveData(MyBase.Name, "grpStartListsHeight", grpStartLists.Height)
        oIni.SaveData(MyBase.Name, "StartListNameColumnWidth", colListName.Width)
        oIni.SaveData(MyBase.Name, "StartListCountColumnWidth", colStartCount.Width)
        oIni.SaveData(MyBase.Name, "CriteriaRuleTextColumnWidth", colRuleText.Width)
        oIni.SaveData(MyBase.Name, "CriteriaSymbolColumnWidth", colSymbol.Width)
        oIni.SaveData(MyBase.Name, "CriteriaCountColumnWidth", colCount.Width)
        oIni.Dispose()
        ExitEditMode()
        MyBase.Dispose()
    End Sub

    Public Shadows Sub SetFocus()
        MyBase.SetFocus()
    End Sub

    Public Sub Reload()
        If IsInitialized Then
            Me.ctlNSTreeview.LoadingTreeview = True
            Me.ctlNSTreeview.Hide()
            Try
                AddTreeViewNodes()
                Me.ctlNSTreeview.RefreshSymbolCount(False)
            Finally
                Me.ctlNSTreeview.LoadingTreeview = False
                Me.ctlNSTreeview.Show()
            End Try
            modDataGlobal.goFundamentalScans.RaiseFieldsUpdatedEvent()
        End If
    End Sub

    Public Sub ReloadMySymbols()
        If IsInitialized Then
            Me.ctlNSTreeview.LoadingTreeview = True
            Dim nodFolder As CNSTreeNodeFolder = FindStaticFolderNode()
            nodFolder.Nodes.Clear()
            AddListNodes(nodFolder, nodFolder.Folder.Lists)
            Me.ctlNSTreeview.RefreshSymbolCount(False)
            Me.ctlNSTreeview.LoadingTreeview = False
            modDataGlobal.goFundamentalScans.RaiseFieldsUpdatedEvent()
        End If
    End Sub

    Public Sub ReloadMyGroups()
        modPrilaVikMain.goSymbolListManager.LoadCustomGroups(Nothing)
        modPrilaVikMain.goSymbolListManager.SetListsAnalyzedFlag()
        If IsInitialized Then
            Me.ctlNSTreeview.LoadingTreeview = True
            Dim nodFolder As CNSTreeNodeFolder = FindGroupsFolderNode()
            nodFolder.Nodes.Clear()
            AddListNodes(nodFolder, nodFolder.Folder.Lists)
            Me.ctlNSTreeview.RefreshSymbolCount(False)
            Me.ctlNSTreeview.LoadingTreeview = False
        End If
        modDataGlobal.goFundamentalScans.RaiseFieldsUpdatedEvent()
    End Sub

    Public Sub RefreshSymbolCount()
        If IsInitialized Then
            Me.ctlNSTreeview.RefreshSymbolCount(False)
        End If
    End Sub

    Public Sub UpdateListCount(ByVal sListId As String, ByVal nNewCount As Integer)
        modPrilaVikMain.goSymbolListManager.UpdateListCount(sListId, nNewCount)
        If IsInitialized AndAlso Not Me.ctlNSTreeview.LoadingTreeview Then
            Me.ctlNSTreeview.RefreshSymbolCount(False)
        End If
    End Sub

    Friend Function MsgBox(ByVal sMessage As String, ByVal nStyle As MsgBoxStyle, ByVal sTitle As String) As MsgBoxResult
        Dim nResult As Integer
        RaiseEvent MessageBox(sMessage, nStyle, sTitle, nResult)
        Return CType(nResult, MsgBoxResult)
    End Function

    Friend WithEvents ctlRangeFinder As PrilaVik.ctlRangeFinder
    Friend WithEvents pnlListDefinition As System.Windows.Forms.Panel
    Friend WithEvents splListSplitter As System.Windows.Forms.Splitter
    Friend WithEvents mnuStartLists As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuCriteriaRules As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddCriteriaRule As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteCriteriaRule As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMoveCriteriaRuleUp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMoveCriteriaRuleDown As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddStartList As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteStartList As System.Windows.Forms.MenuItem
    Friend WithEvents pnlTreeViewControls As System.Windows.Forms.Panel
    Friend WithEvents cmdDeleteList As System.Windows.Forms.Button
    Friend WithEvents cmdNewList As System.Windows.Forms.Button
    Friend WithEvents ctlNSTreeview As PrilaVik.ctlNSTreeview
    Friend WithEvents mnuAddFundamentalRangeRule As System.Windows.Forms.MenuItem
End Class
