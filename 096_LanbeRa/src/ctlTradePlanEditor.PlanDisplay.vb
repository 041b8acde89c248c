' Builds and fills the trade plan editor. Initialize creates the backing DataTables for plan rows,
' virtual stop conditions, stop parameters and stop options, binds them to the grids and wires the
' context-menu handlers. EditTradePlan then loads a plan, gives every condition its own copies of
' the stop parameter and option tables under the key "step_condition", and calls DisplayTradePlan
' to list each step's header row followed by its condition rows. SetupTabs reads the selected grid
' row and shows either that condition's virtual stop tables or its orders. The shared mbInit flag
' makes handlers and update routines return at once, so values set from code are not written back
' into the plan and updates do not re-enter. Initialize has to run before EditTradePlan, because
' EditTradePlan copies the base tables that Initialize fills.
#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Rebar

Imports C1.Win.C1TrueDBGrid

Imports PelviLix
Imports PelviLix.modAppUtils
Imports PelviLix.modFileIO

Imports Organic_Trader = CallaRo.IOrderSupport
Imports Stop_Object = CallaRo.CStopBase

#End Region

Partial Public Class ctlTradePlanEditor
  Inherits CallaRo.ctlBase

#Region " Member Variables "

#End Region

#Region " Setup Form "

  ''' <summary>
  ''' Copies the checkbox into the plan's option search setting. It is skipped while mbInit is set,
  ''' so EditTradePlan can load the checkbox from the plan without writing the same value straight
  ''' back.
  ''' </summary>
  Private Sub chkEnableSearch_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnableSearch.CheckedChanged
    If mbInit = True Then Exit Sub
    moTradePlan.OptionSearchSettings.SearchOptionSpace = chkEnableSearch.Checked
  End Sub

  Private Sub cmdOrderAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOrderAdd.Click
    AddOrder()
  End Sub

  ''' <summary>
  ''' Uses the same mbInit guard as the search checkbox, so loading the plan does not write
  ''' CloseAllOnComplete back into it.
  ''' </summary>
  Private Sub chkCloseAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCloseAll.CheckedChanged
    If mbInit = True Then Exit Sub
    moTradePlan.CloseAllOnComplete = chkCloseAll.Checked
  End Sub

  ''' <summary>
  ''' Stores the collaborators, fills the combos, then builds the tables and grids. The tables must
  ''' exist before the grids bind to them. The stop parameter and option tables must be created
  ''' before InitVirtualsData, because every virtual condition it adds appends its default rows to
  ''' those two tables.
  ''' </summary>
  Friend Sub Initialize(ByVal oOrderSupport As Organic_Trader, ByVal oOTUtility As CallaRo.IOTUtility,
                        ByVal colStops As SortedList, ByVal oIni As PelviLix.CIni, ByVal dCurrentClose As Double, ByVal sStrategy As String,
                        ByVal delAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter)
    Me.moOrderSupport = oOrderSupport
    Me.moOTUtility = oOTUtility
    mcolStops = colStops
    mdCurrentClose = dCurrentClose
    msStrategy = sStrategy
    mdelAddParam = delAddParam

    ' Hook up menu events
    AddHandler mnuInsertStep.Click, AddressOf InsertTradeStep
    AddHandler mnuDeleteStep.Click, AddressOf DeleteTradeStep
    AddHandler mnuStartStep.Click, AddressOf StartTradeStep
    AddHandler mnuAddCondition.Click, AddressOf AddCondition
    AddHandler mnuRemoveCondition.Click, AddressOf RemoveCondition

    ' The four unit names are passed through localization, and the first entry, ATR, is selected
    ' by default.
    cmbVirtualUnits.Items.Add(CallaRo.modLocalize.TL("ATR"))
    cmbVirtualUnits.Items.Add(CallaRo.modLocalize.TL("Percent"))
    cmbVirtualUnits.Items.Add(CallaRo.modLocalize.TL("Points"))
    cmbVirtualUnits.Items.Add(CallaRo.modLocalize.TL("PIP"))
    cmbVirtualUnits.SelectedIndex = 0

    PopulateMultiLegOrderTypes()
    PopulateMultiLegOrderTIFs()
    PopulateMultiLegUnits()
    PopulateMultiLegOffsets()

    ' This order matters. InitStopParamsData and InitStopOptionsData create mdtStopParamsBase and
    ' mdtStopOptionsBase, and InitVirtualsData then fills them through AddVirtualCondition.
    InitTradePlanData()
    InitStopParamsData()
    InitStopOptionsData()
    InitVirtualsData(oIni, mcolStops)

    InitTradePlanGrid()
    InitVirtualsGrid()
    InitStopParamsGrid()

    ' The hand cursor is set only when a delegate for adding strategy finder parameters is
    ' supplied. SetupTabs also checks that delegate, and disables adding orders when it is
    ' present.
    If mdelAddParam IsNot Nothing Then
      tdbStopParams.Cursor = Cursors.Hand
    End If

    ' Sets the right padding to the system vertical scroll bar width, which reserves room for the
    ' scroll bar beside the order controls.
    flpOrders.Padding = New Padding(flpOrders.Padding.Left, flpOrders.Padding.Top, SystemInformation.VerticalScrollBarWidth, flpOrders.Padding.Bottom)

    ' Initialize Editors
    moTextEditorControl = New Editor.TextEditorControl(True, AppPath(), modTradePlanEngine.msLanguageDll)
    moTextEditorControl.ShowLineNumbers = False
    SetControlSize(moTextEditorControl, lblVBAEditor)
  End Sub

  ''' <summary>
  ''' Holds one row per step header and one row per condition. StepNumber, ConditionNumber and
  ''' Locked are hidden key columns that GetCurrentSelections reads back. DisplayTradePlan gives
  ''' header rows a ConditionNumber and Next of -1.
  ''' </summary>
  Private Sub InitTradePlanData()
    mdtTradePlan = New DataTable("TradePlanData")
    mdtTradePlan.Columns.Add("Step", GetType(Integer))
    mdtTradePlan.Columns.Add("Condition", GetType(String))
    mdtTradePlan.Columns.Add("OrdersSummary", GetType(String))
    mdtTradePlan.Columns.Add("Next", GetType(Integer))
    mdtTradePlan.Columns.Add("StepNumber", GetType(Integer))
    mdtTradePlan.Columns.Add("ConditionNumber", GetType(Integer))
    mdtTradePlan.Columns.Add("Locked", GetType(Boolean))
  End Sub

  Private Sub InitTradePlanGrid()
    CGrid.InitGrid(tdbTPView)
    moGridTradePlan = New CGrid(tdbTPView, CGrid.enuMultiSelect.SingleCell, False)

    tdbTPView.MarqueeStyle = MarqueeEnum.NoMarquee

    ' FetchRowStyles makes the TrueDBGrid raise a row-style event for every row, which lets locked
    ' rows be styled separately.
    tdbTPView.FetchRowStyles = True

    ' The "FormatText Event" number format makes the grid raise its FormatText event, so the
    ' displayed text for Step and Next comes from a handler rather than from the raw integers.
    tdbTPView.Columns("Step").NumberFormat = "FormatText Event"
    tdbTPView.Columns("Next").NumberFormat = "FormatText Event"

    ' FetchStyle on these two columns makes the grid request each cell's style through its
    ' FetchCellStyle event.
    tdbTPView.Splits(0).DisplayColumns("OrdersSummary").FetchStyle = True
    tdbTPView.Splits(0).DisplayColumns("Next").FetchStyle = True

    ' These columns are needed only for lookups and stay hidden.
    tdbTPView.Splits(0).DisplayColumns("StepNumber").Visible = False
    tdbTPView.Splits(0).DisplayColumns("ConditionNumber").Visible = False
    tdbTPView.Splits(0).DisplayColumns("Locked").Visible = False

    ' Merging is turned off so that every condition row shows its own Step cell.
    tdbTPView.Splits(0).DisplayColumns("Step").Merge = ColumnMergeEnum.None
    tdbTPView.Splits(0).DisplayColumns("Step").Locked = True
    tdbTPView.Splits(0).DisplayColumns("Condition").Locked = True
    tdbTPView.Splits(0).DisplayColumns("OrdersSummary").Locked = True

    'For Enabled - In the panel when entering the condition info
    tdbTPView.Splits(0).DisplayColumns("Next").Locked = False

    ' Binds the table directly. DisplayTradePlan refills the same table instance, so this binding
    ' never has to be redone.
    tdbTPView.SetDataBinding(mdtTradePlan, "", True)
  End Sub

  ''' <summary>
  ''' Adds one virtual condition per key in colStops, in key order, with OmniScript always last.
  ''' "Reversing Signals" is skipped (case-insensitive), and so is any stop whose ini entry "Show"
  ''' in section "Virtuals_&lt;name&gt;" is false; a missing entry counts as true. For example, keys
  ''' A, Reversing Signals and B, with B's Show set to false, give the rows A and OmniScript.
  ''' </summary>
  Private Sub InitVirtualsData(ByVal oIni As PelviLix.CIni, ByVal colStops As SortedList)
    Dim msName As String

    mdtVirtuals = New DataTable("Virtuals")
    mdtVirtuals.Columns.Add(New DataColumn("Enabled", Type.GetType("System.Boolean")))
    mdtVirtuals.Columns.Add(New DataColumn("Condition", Type.GetType("System.String")))
    mdtVirtuals.Columns.Add(New DataColumn("Show", Type.GetType("System.Boolean")))
    ' The DataView wrapping the table is what the virtuals grid binds to.
    mdvVirtuals = New DataView(mdtVirtuals)

    'Append all other available Virtual Stops
    For Each msName In colStops.Keys
      If Not StrComp(msName, "Reversing Signals", CompareMethod.Text) = 0 Then
        Dim bShow As Boolean = oIni.LoadData(String.Format("{0}_{1}", "Virtuals", msName), "Show", True)
        If bShow Then
          AddVirtualCondition(msName)
        End If
      End If
    Next

    'Append OmniScript
    AddVirtualCondition("OmniScript")
  End Sub

  ''' <summary>
  ''' Condition is locked, so only the checkbox columns can be edited. Column index 2, which is
  ''' Show, is passed to the CGrid no-select list.
  ''' </summary>
  Private Sub InitVirtualsGrid()
    CGrid.InitGrid(tdbVirtuals)
    moGridVirtuals = New CGrid(tdbVirtuals, CGrid.enuMultiSelect.SingleCell, False)
    moGridVirtuals.AddColToNoSelectList(2)

    tdbVirtuals.MarqueeStyle = MarqueeEnum.NoMarquee
    tdbVirtuals.AllowColSelect = False

    tdbVirtuals.Splits(0).DisplayColumns("Condition").Locked = True

    tdbVirtuals.SetDataBinding(mdvVirtuals, "", True)
  End Sub

  ''' <summary>
  ''' Has one row per stop parameter, identified by StopName plus Parameter Num. SetupTabs sorts a
  ''' condition's copy by Parameter Num so parameters show in their index order.
  ''' </summary>
  Private Sub InitStopParamsData()
    mdtStopParamsBase = New DataTable("StopParameters")
    mdtStopParamsBase.Columns.Add("StopName", GetType(String))
    mdtStopParamsBase.Columns.Add("Parameter Num", GetType(Integer))
    mdtStopParamsBase.Columns.Add("Parameter Name", GetType(String))
    mdtStopParamsBase.Columns.Add("Value", GetType(Single))
    mdvStopParams = New DataView(mdtStopParamsBase)
  End Sub

  ''' <summary>
  ''' Has one row per stop, holding its default calculation flags, unit and VBA rule. EditTradePlan
  ''' and SetupTabs copy this table per condition.
  ''' </summary>
  Private Sub InitStopOptionsData()
    mdtStopOptionsBase = New DataTable("StopOptions")
    mdtStopOptionsBase.Columns.Add("StopName", GetType(String))
    mdtStopOptionsBase.Columns.Add("EntryCalcOption", GetType(Integer))
    mdtStopOptionsBase.Columns.Add("UseClose", GetType(Boolean))
    mdtStopOptionsBase.Columns.Add("UseInitialOrderLevel", GetType(Boolean))
    mdtStopOptionsBase.Columns.Add("UseThreshold", GetType(Boolean))
    mdtStopOptionsBase.Columns.Add("TestTick", GetType(Boolean))
    mdtStopOptionsBase.Columns.Add("InSession", GetType(Boolean))
    mdtStopOptionsBase.Columns.Add("PriceBased", GetType(Boolean))
    mdtStopOptionsBase.Columns.Add("StopLossType", GetType(Boolean))
    mdtStopOptionsBase.Columns.Add("StopUnit", GetType(Integer))
    mdtStopOptionsBase.Columns.Add("VBARule", GetType(String))
    mdvStopOptions = New DataView(mdtStopOptionsBase)
  End Sub

  Private Sub InitStopParamsGrid()
    CGrid.InitGrid(tdbStopParams)
    moGridStopParams = New CGrid(tdbStopParams, CGrid.enuMultiSelect.SingleCell, False)

    tdbStopParams.MarqueeStyle = MarqueeEnum.NoMarquee
    tdbStopParams.Splits(0).DisplayColumns("Parameter Name").Locked = True

    tdbStopParams.SetDataBinding(mdvStopParams, "", True)
  End Sub

  ''' <summary>
  ''' Adds a disabled row to the virtuals table and leaves Show unset. A named stop is created
  ''' through moOTUtility from its colStops entry so that its default parameters and options can be
  ''' read. OmniScript has no stop object, so it gets a fixed option row and no parameter rows.
  ''' </summary>
  Private Sub AddVirtualCondition(ByVal sName As String)
    Dim oStop As Stop_Object
    Dim drVRuleRow As DataRow = mdtVirtuals.NewRow
    Dim drOptionsRow As DataRow

    drVRuleRow("Enabled") = False
    drVRuleRow("Condition") = sName
    mdtVirtuals.Rows.Add(drVRuleRow)

    If StrComp(sName, "OmniScript", CompareMethod.Text) <> 0 Then
      ' sName must be a key in mcolStops. InitVirtualsData passes only those keys, or the literal
      ' OmniScript, which takes the other branch.
      oStop = moOTUtility.CreateStop(mcolStops(sName))
      ' Populate Params
      AddStopParams(oStop)

      ' Populate Options
      AddStopOptions(oStop)

      ' The instance is needed only to read names, defaults and flags, so it is disposed right
      ' after the rows are copied.
      oStop.Dispose()

    Else 'OmniScript
      ' OmniScript defaults: entry calculated from the open, in session only, no threshold or tick
      ' testing, dollar units and an empty VBA rule.
      drOptionsRow = mdtStopOptionsBase.NewRow
      drOptionsRow("StopName") = "OmniScript"
      drOptionsRow("EntryCalcOption") = CallaRo.INorriVo.enuEntryCalcOptions.enuOpen
      drOptionsRow("UseClose") = False
      drOptionsRow("UseInitialOrderLevel") = False
      drOptionsRow("UseThreshold") = False
      drOptionsRow("TestTick") = False
      drOptionsRow("InSession") = True
      drOptionsRow("PriceBased") = False
      drOptionsRow("StopLossType") = False
      drOptionsRow("StopUnit") = CallaRo.enuPriceUnit.eDollars
      drOptionsRow("VBARule") = ""
      mdtStopOptionsBase.Rows.Add(drOptionsRow)

    End If

  End Sub

  ''' <summary>
  ''' Writes one row for each parameter index from 0 to NumParameters-1. A stop with three
  ''' parameters gives rows with Parameter Num 0, 1 and 2, and a stop with none adds nothing.
  ''' </summary>
  Private Sub AddStopParams(ByVal oStop As CallaRo.CStopBase)
    Dim drRow As DataRow
    Dim nCount As Integer

    For nCount = 0 To oStop.NumParameters - 1
      drRow = mdtStopParamsBase.NewRow

      drRow("StopName") = oStop.Name
      drRow("Parameter Num") = nCount
      drRow("Parameter Name") = oStop.ParameterName(nCount)
      drRow("Value") = oStop.ParameterValue(nCount)

      mdtStopParamsBase.Rows.Add(drRow)
    Next
  End Sub

  ''' <summary>
  ''' UseClose, PriceBased, StopLossType and StopUnit come from the stop itself. The other columns
  ''' are fixed defaults: entry from the open, threshold and tick testing on, initial order level
  ''' off, in session, and no VBA rule.
  ''' </summary>
  Private Sub AddStopOptions(ByVal oStop As CallaRo.CStopBase)
    Dim drRow As DataRow

    drRow = mdtStopOptionsBase.NewRow

    drRow("StopName") = oStop.Name
    drRow("EntryCalcOption") = CallaRo.INorriVo.enuEntryCalcOptions.enuOpen
    drRow("UseClose") = oStop.UseClosePrice
    drRow("UseInitialOrderLevel") = False
    drRow("UseThreshold") = True
    drRow("TestTick") = True
    drRow("InSession") = True
    drRow("PriceBased") = oStop.PriceBased
    drRow("StopLossType") = oStop.StopLossType
    drRow("StopUnit") = oStop.Unit
    drRow("VBARule") = ""

    mdtStopOptionsBase.Rows.Add(drRow)
  End Sub
#End Region

#Region " Terminate "

  ''' <summary>
  ''' Clears the delegate, deletes the temporary VBA files for edit mode, removes the menu handlers,
  ''' and saves the grid layouts and the bottom panel height to the ini.
  ''' </summary>
  Friend Sub Terminate(ByVal oIni As PelviLix.CIni)
    mdelAddParam = Nothing

    ' EditTradePlan deletes the same "VBA_EDIT_PLAN" files when it loads a plan, so those files do
    ' not outlive an editing session.
    Call CVBAUtils.DeleteAllVBAFiles(CallaRo.enuMode.TRADE_PLAN, "VBA_EDIT_PLAN", "", "", CallaRo.enuSymbolType.eUnknown)

    ' Unhook menu events
    RemoveHandler mnuInsertStep.Click, AddressOf InsertTradeStep
    RemoveHandler mnuDeleteStep.Click, AddressOf DeleteTradeStep
    RemoveHandler mnuAddCondition.Click, AddressOf AddCondition
    RemoveHandler mnuRemoveCondition.Click, AddressOf RemoveCondition

    ' Save Grid
    CGrid.SaveGrid(oIni, tdbTPView)
    CGrid.SaveGrid(oIni, tdbVirtuals)
    CGrid.SaveGrid(oIni, tdbStopParams)

    oIni.SaveData(INI_SECTION_EDITOR, INI_ITEM_PANEL_HEIGHT, pnlBottom.Height)
  End Sub

#End Region

#Region " Edit Trade Plan "


  ''' <summary>
  ''' Everything inside the Try runs with mbInit set, so assigning the checkboxes and clearing
  ''' selections does not feed back into the plan. Finally clears the flag even after an exception.
  ''' DisplayTradePlan and the panel settings run after the flag has been cleared.
  ''' </summary>
  Friend Sub EditTradePlan(ByRef oTradePlan As CallaRo.ITradePlan, ByVal nSelectedStep As Integer,
                           ByVal nSelectedCondition As Integer, ByVal bReApply As Boolean, ByVal bLockEditing As Boolean,
                           ByVal bShowOptionSearch As Boolean)
    Dim oStep As CallaRo.ITradeStep
    Dim nIndex As Integer
    Dim nStep As Integer
    Dim sKey As String

    mbInit = True
    Try
      moTradePlan = oTradePlan
      mbLockEditing = bLockEditing

      tdbTPView.SelectedRows.Clear()
      tdbVirtuals.SelectedRows.Clear()

      ' Maps the template target to the order class the editor allows: single leg gives Primary,
      ' multi leg gives MultiLeg, and any other target gives Undefined.
      If moTradePlan.TemplateTarget = CallaRo.ITradePlanTemplate.enuTemplateTarget.etSingleLeg Then
        mnAllowedClass = CallaRo.IOrder.enuOrderClass.ePrimary
      ElseIf moTradePlan.TemplateTarget = CallaRo.ITradePlanTemplate.enuTemplateTarget.etMultiLeg Then
        mnAllowedClass = CallaRo.IOrder.enuOrderClass.eMultiLeg
      Else
        mnAllowedClass = CallaRo.IOrder.enuOrderClass.eUndefined
      End If

      ' The start-step menu item is shown and enabled only when the plan is being re-applied.
      mnuStartStep.Visible = bReApply
      mnuStartStep.Enabled = bReApply

      'Init Stop Params and Option Tables
      mcolStopParams.Clear()
      mcolStopOptions.Clear()
      For nStep = 0 To moTradePlan.Steps.Count - 1
        oStep = moTradePlan.Steps(nStep)
        For nIndex = 0 To oStep.Conditions.Count - 1
          sKey = CStr(nStep) & "_" & CStr(nIndex)
          mcolStopParams.Add(sKey, CType(mdtStopParamsBase.Copy, DataTable))
          mcolStopOptions.Add(sKey, CType(mdtStopOptionsBase.Copy, DataTable))
        Next nIndex
      Next nStep

      ' The order controls for the previous plan are thrown away; DisplayOrders rebuilds them when
      ' the orders tab is shown.
      flpOrders.Controls.Clear()
      mlistOrderContols.Clear()

      chkCloseAll.Checked = moTradePlan.CloseAllOnComplete
      chkEnableSearch.Checked = moTradePlan.OptionSearchSettings.SearchOptionSpace

      Call CVBAUtils.DeleteAllVBAFiles(CallaRo.enuMode.TRADE_PLAN, "VBA_EDIT_PLAN", "", "", CallaRo.enuSymbolType.eUnknown)
    Finally
      mbInit = False
    End Try

    DisplayTradePlan(moTradePlan, PelviLix.COrderUtils.DefaultRoute, nSelectedStep, nSelectedCondition)

    ' The Next column can be edited only while editing is unlocked. The option search frames
    ' follow bShowOptionSearch, and the search frame is disabled when editing is locked.
    tdbTPView.Splits(0).DisplayColumns("Next").Locked = mbLockEditing
    fraMultiLegOrders.Visible = bShowOptionSearch
    fraOptionSearch.Visible = bShowOptionSearch
    fraOptionSearch.Enabled = Not mbLockEditing

    tabCondition.SelectedIndex = 0
  End Sub

  ''' <summary>
  ''' Reads the hidden key columns of the first selected row. A step header row returns a condition
  ''' of -1. With nothing selected it returns step -1, condition -1, unlocked.
  ''' </summary>
  Friend Sub GetCurrentSelections(ByRef nStep As Integer, ByRef nCondition As Integer, ByRef bLocked As Boolean)
    Dim nRow As Integer

    If tdbTPView.SelectedRows.Count > 0 Then
      nRow = tdbTPView.SelectedRows(0)

      nStep = CInt(tdbTPView.Columns("StepNumber").CellValue(nRow))
      nCondition = CInt(tdbTPView.Columns("ConditionNumber").CellValue(nRow))
      bLocked = CBool(tdbTPView.Columns("Locked").CellValue(nRow))
    Else
      nStep = -1
      nCondition = -1
      bLocked = False 'want it editable
    End If
  End Sub

  ''' <summary>
  ''' Scans the rows in order and selects the first one whose step and condition both match. With no
  ''' match the selection is left unchanged. Passing a condition of -1 selects that step's header
  ''' row.
  ''' </summary>
  Friend Sub SetSelections(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer)
    Dim nIndex As Integer

    For nIndex = 0 To mdtTradePlan.Rows.Count - 1
      If CInt(mdtTradePlan.Rows(nIndex)("StepNumber")) = nStepIndex And CInt(mdtTradePlan.Rows(nIndex)("ConditionNumber")) = nConditionIndex Then
        moGridTradePlan.SelectRow(nIndex)
        Exit For
      End If
    Next nIndex
  End Sub

  ''' <summary>
  ''' Uses nStep directly as the grid row index, with no lookup by StepNumber.
  ''' </summary>
  Friend Sub SetSelectedStep(ByVal nStep As Integer)
    moGridTradePlan.SelectRow(nStep)
  End Sub

  ''' <summary>
  ''' Refreshes one condition's grid row from the plan, and also its virtual panel when it is the
  ''' selected row. The mbInit guard stops re-entry. A negative step or condition returns early
  ''' after reading the selection, and Finally still clears the flag.
  ''' </summary>
  Friend Sub UpdateCondition(ByVal nStep As Integer, ByVal nCondition As Integer)
    Dim oTradeCondition As CallaRo.ITradeCondition
    Dim nCurStep As Integer
    Dim nCurCondition As Integer
    Dim bLocked As Boolean

    If moTradePlan Is Nothing Then Exit Sub
    If mbInit = True Then Exit Sub
    mbInit = True
    Try
      GetCurrentSelections(nCurStep, nCurCondition, bLocked)
      If nStep < 0 OrElse nCondition < 0 Then Exit Sub

      oTradeCondition = moTradePlan.Steps(nStep).Conditions(nCondition)

      If nStep = nCurStep And nCondition = nCurCondition Then
        EnsureConditionType(oTradeCondition)

        ShowVirtualData(oTradeCondition, nStep, bLocked)
      End If

      ' This calls the five-argument overload that writes the summary text into the grid row; it
      ' is not a recursive call.
      UpdateCondition(nStep, nCondition, oTradeCondition.ConditionSummary, oTradeCondition.OrdersSummary(False, 0.0F, Nothing, -1, False), oTradeCondition.NextStep)
    Finally
      mbInit = False
    End Try

  End Sub

  ''' <summary>
  ''' Works like UpdateCondition. In addition, when the changed condition is selected and has
  ''' orders, it pushes order nOrderIndex into the order control at the same position, which relies
  ''' on mlistOrderContols following the condition's order list.
  ''' </summary>
  Friend Sub UpdateOrder(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrderIndex As Integer)
    Dim oTradeCondition As CallaRo.ITradeCondition
    Dim oOrder As CallaRo.ITradePlanOrder

    Dim OC As ctlOrder

    Dim nCurStep As Integer
    Dim nCurCondition As Integer
    Dim bLocked As Boolean

    If moTradePlan Is Nothing Then Exit Sub
    If mbInit = True Then Exit Sub
    mbInit = True
    Try
      GetCurrentSelections(nCurStep, nCurCondition, bLocked)

      oTradeCondition = moTradePlan.Steps(nStep).Conditions(nCondition)

      If nStep = nCurStep And nCondition = nCurCondition AndAlso oTradeCondition.Orders().Count > 0 Then
        EnsureConditionType(oTradeCondition)

        ShowVirtualData(oTradeCondition, nStep, bLocked)

        If mlistOrderContols.Count > 0 Then
          oOrder = oTradeCondition.Orders()(nOrderIndex)
          OC = mlistOrderContols(nOrderIndex)
          OC.SetValues(nCurStep, oOrder)
        End If
      End If

      UpdateCondition(nStep, nCondition, oTradeCondition.ConditionSummary, oTradeCondition.OrdersSummary(False, 0.0F, Nothing, -1, False), oTradeCondition.NextStep)
    Finally
      mbInit = False
    End Try

  End Sub

  ''' <summary>
  ''' Calls UpdateOrderData for each order control index, starting at 0. An empty list runs no
  ''' iterations, because the test 0 &gt; -1 is already true. The routine does nothing while mbInit
  ''' is set.
  ''' </summary>
  Private Sub UpdateAllOrders()
    Dim nIndex As Integer

    If mbInit = True Then Exit Sub

    Do Until nIndex > mlistOrderContols.Count - 1
      UpdateOrderData(nIndex)
      nIndex += 1
    Loop
  End Sub

  ''' <summary>
  ''' Rebuilds the plan table from scratch. Each step adds a header row with ConditionNumber -1 and
  ''' Next -1: step 0 is titled "Initial Order" and later steps use GetStepSummary. Each condition
  ''' then adds its own row. Afterwards the row matching the requested step and condition is
  ''' selected, if one exists.
  ''' </summary>
  Private Sub DisplayTradePlan(ByVal oTradePlan As CallaRo.ITradePlan, ByVal sDefaultRoute As String, ByVal nSelectStep As Integer, ByVal nSelectCondition As Integer)
    Dim oStep As CallaRo.ITradeStep
    Dim oCondition As CallaRo.ITradeCondition
    Dim bLocked As Boolean
    Dim bMultiLeg As Boolean
    Dim nStepNumber As Integer
    Dim nConditionNumber As Integer
    Dim nRow As Integer

    If oTradePlan Is Nothing Then Exit Sub
    If mdtTradePlan Is Nothing Then Exit Sub

    mdtTradePlan.Clear()
    moGridTradePlan.ClearRowSelections()

    For Each oStep In oTradePlan.Steps
      ' A step is locked once the plan has moved past it. With CurrentStep 2, steps 0 and 1 are
      ' locked and steps 2 onward are not.
      bLocked = oTradePlan.CurrentStep > nStepNumber

      If nStepNumber > 0 Then
        AddTradePlanRow(nStepNumber, -1, moTradePlan.GetStepSummary(nStepNumber), "", -1, bLocked)
      Else
        AddTradePlanRow(nStepNumber, -1, CallaRo.modLocalize.TL("Initial Order"), "", -1, bLocked)
      End If

      For Each oCondition In oStep.Conditions
        ' A condition with submitted orders is also locked when HasAdjustableOrders is true. A
        ' condition with no submitted orders is locked only through its step.
        If oCondition.SubmittedOrders().Count > 0 Then
          bMultiLeg = oCondition.HasAdjustableOrders()
        Else
          bMultiLeg = False
        End If
        AddTradePlanRow(nStepNumber, nConditionNumber, oCondition.ConditionSummary, oCondition.OrdersSummary(False, 0.0F, Nothing, -1, False), oCondition.NextStep, bMultiLeg Or bLocked)
        nConditionNumber += 1
      Next oCondition

      nStepNumber += 1
      ' Condition numbers restart at 0 for each step, so they line up with that step's Conditions
      ' index, which the rest of the editor depends on.
      nConditionNumber = 0
    Next oStep

    ' Row selection was cleared above, so if no row matches, the grid is left with nothing
    ' selected.
    For nRow = 0 To mdtTradePlan.Rows.Count - 1
      If CInt(mdtTradePlan.Rows(nRow)("StepNumber")) = nSelectStep And CInt(mdtTradePlan.Rows(nRow)("ConditionNumber")) = nSelectCondition Then
        moGridTradePlan.SelectRow(nRow)
        Exit For
      End If
    Next nRow
  End Sub

  ''' <summary>
  ''' LO is index 0. SetupTabs enables the limit offsets and the stop time limit only while index 0
  ''' is selected.
  ''' </summary>
  Private Sub PopulateMultiLegOrderTypes()
    cmbOrderTypes.Items.Clear()
    cmbOrderTypes.Items.Add(PelviLix.COrderUtils.OrderTypeToString(CallaRo.IOrder.enuOrderType.LO))
    cmbOrderTypes.Items.Add(PelviLix.COrderUtils.OrderTypeToString(CallaRo.IOrder.enuOrderType.BTC))

    cmbOrderTypes.SelectedIndex = 0
  End Sub

  ''' <summary>
  ''' Percent is at index 0 and is the default. SetupTabs compares the selected text against the
  ''' Percent and ELevels strings.
  ''' </summary>
  Private Sub PopulateMultiLegUnits()
    cmbLimitUnits.Items.Clear()
    cmbLimitUnits.Items.Add(PelviLix.COrderUtils.OffsetUnitToString(CallaRo.IOrder.enuOffsetUnit.Percent))
    cmbLimitUnits.Items.Add(PelviLix.COrderUtils.OffsetUnitToString(CallaRo.IOrder.enuOffsetUnit.Pips))
    cmbLimitUnits.Items.Add(PelviLix.COrderUtils.OffsetUnitToString(CallaRo.IOrder.enuOffsetUnit.Dollars_Share))
    cmbLimitUnits.Items.Add(PelviLix.COrderUtils.OffsetUnitToString(CallaRo.IOrder.enuOffsetUnit.Dollars_Option))
    cmbLimitUnits.Items.Add(PelviLix.COrderUtils.OffsetUnitToString(CallaRo.IOrder.enuOffsetUnit.ELevels))

    cmbLimitUnits.SelectedIndex = 0
  End Sub

  ''' <summary>
  ''' Index 1, DAY, is the default time in force.
  ''' </summary>
  Private Sub PopulateMultiLegOrderTIFs()
    cmbOrderTIFs.Items.Clear()
    cmbOrderTIFs.Items.Add(PelviLix.COrderUtils.OrderTIFToString(CallaRo.IOrder.enuTimeInForce.GTC))
    cmbOrderTIFs.Items.Add(PelviLix.COrderUtils.OrderTIFToString(CallaRo.IOrder.enuTimeInForce.DAY))

    cmbOrderTIFs.SelectedIndex = 1
  End Sub

  ''' <summary>
  ''' Index 2, Below, is the default offset direction.
  ''' </summary>
  Private Sub PopulateMultiLegOffsets()
    cmbLimitOffsets.Items.Clear()
    cmbLimitOffsets.Items.Add(PelviLix.COrderUtils.OffsetDirectionToString(CallaRo.IOrder.enuOffsetDirection.NoChange))
    cmbLimitOffsets.Items.Add(PelviLix.COrderUtils.OffsetDirectionToString(CallaRo.IOrder.enuOffsetDirection.Above))
    cmbLimitOffsets.Items.Add(PelviLix.COrderUtils.OffsetDirectionToString(CallaRo.IOrder.enuOffsetDirection.Below))
    cmbLimitOffsets.Items.Add(PelviLix.COrderUtils.OffsetDirectionToString(CallaRo.IOrder.enuOffsetDirection.ToMktUp))
    cmbLimitOffsets.Items.Add(PelviLix.COrderUtils.OffsetDirectionToString(CallaRo.IOrder.enuOffsetDirection.ToMktDn))
    cmbLimitOffsets.Items.Add(PelviLix.COrderUtils.OffsetDirectionToString(CallaRo.IOrder.enuOffsetDirection.towardMid))
    cmbLimitOffsets.Items.Add(PelviLix.COrderUtils.OffsetDirectionToString(CallaRo.IOrder.enuOffsetDirection.AwayMid))
    cmbLimitOffsets.Items.Add(PelviLix.COrderUtils.OffsetDirectionToString(CallaRo.IOrder.enuOffsetDirection.ToMid))
    cmbLimitOffsets.Items.Add(PelviLix.COrderUtils.OffsetDirectionToString(CallaRo.IOrder.enuOffsetDirection.Auto))

    cmbLimitOffsets.SelectedIndex = 2
  End Sub

  ''' <summary>
  ''' Works in three cases. A step header row disables the virtual panels and orders and raises a
  ''' chart refresh. A condition row sets up either the virtual tab or the orders tab. With no
  ''' selection, only the combo enabling at the end runs.
  ''' </summary>
  Private Sub SetupTabs()
    Dim nStep As Integer
    Dim nCondition As Integer
    Dim bLocked As Boolean
    Dim oTradeCondition As CallaRo.ITradeCondition
    Dim sKey As String

    GetCurrentSelections(nStep, nCondition, bLocked)

    ' A header row can take a new condition but cannot be removed as a condition.
    If nStep > -1 And nCondition = -1 Then
      fraVirtuals.Enabled = False
      fraStopParams.Enabled = fraVirtuals.Enabled
      mnuAddCondition.Enabled = Not mbLockEditing
      mnuRemoveCondition.Enabled = False

      ShowHideOrders(False)


      cmdOrderAdd.Enabled = False

      RaiseEvent OnRefreshChart()
    ElseIf nCondition > -1 Then
      oTradeCondition = moTradePlan.Steps(nStep).Conditions(nCondition)

      ' On the virtual tab, the stop grid is rebound to the selected condition's own table copies,
      ' so edits go into that condition only.
      If tabCondition.SelectedTab Is tpVirtual Then
        fraVirtuals.Enabled = Not mbLockEditing
        fraStopParams.Enabled = fraVirtuals.Enabled

        'we get here when we click on a condition and want to show the virtuals
        tdbVirtuals.SelectedRows.Clear()
        tdbStopParams.SelectedRows.Clear()

        sKey = CStr(nStep) & "_" & CStr(nCondition)
        ' When either table is missing for this key, both are replaced with fresh copies of the
        ' base tables, so the condition shows default values.
        If mcolStopParams.Contains(sKey) = False OrElse mcolStopOptions.Contains(sKey) = False Then
          'Something screwed-up, just re-create these!
          mcolStopParams.Remove(sKey)
          mcolStopOptions.Remove(sKey)
          mcolStopParams.Add(sKey, CType(mdtStopParamsBase.Copy, DataTable))
          mcolStopOptions.Add(sKey, CType(mdtStopOptionsBase.Copy, DataTable))
        End If
        mdtStopParams = mcolStopParams(sKey)
        mdvStopParams = New DataView(mdtStopParams)
        ' The view is sorted so parameters appear in their index order.
        mdvStopParams.Sort = "[Parameter Num] Asc"

        mdtStopOptions = mcolStopOptions(sKey)
        mdvStopOptions = New DataView(mdtStopOptions)

        tdbStopParams.SetDataBinding(mdvStopParams, "", True)

        ShowVirtualData(oTradeCondition, nStep, bLocked)


      Else

        'We are working with orders...
        mcolOrderLegs.Clear()
        Dim oDictionary = moTradePlan.GetExpectedLegs(nStep, Nothing, -1)
        For Each leg In oDictionary.Values
          Me.mcolOrderLegs.Add(leg.LegID, $"Leg {CTradePlanUtils.LegIDToAlpha(leg.LegID)}")
        Next

        'Orders tab...
        DisplayOrders(nStep, oTradeCondition)
      End If

      ' Passing False runs the next-step handling without rewriting any row descriptions.
      ConditionDataChanged(False)
      mnuAddCondition.Enabled = Not mbLockEditing
      mnuRemoveCondition.Enabled = Not mbLockEditing
      ' Adding an order needs editing unlocked and no add-parameter delegate. In addition, the
      ' template must be multi-leg or the condition must have no orders yet, so a single-leg
      ' condition can get only its first order from this button.
      cmdOrderAdd.Enabled = Not mbLockEditing AndAlso (mdelAddParam Is Nothing) AndAlso
                            (moTradePlan.TemplateTarget = CallaRo.ITradePlanTemplate.enuTemplateTarget.etMultiLeg OrElse oTradeCondition.Orders.Count = 0)

      ' The multi-leg frame appears only for multi-leg templates where the options module is
      ' authorized. The orders panel sits 4 pixels below the frame, or moves up to the frame's top
      ' plus 2 when the frame is hidden.
      If moTradePlan.TemplateTarget = CallaRo.ITradePlanTemplate.enuTemplateTarget.etMultiLeg AndAlso goSecurity.AuthorizedOptionsModule4() Then
        fraMultiLegOrders.Visible = True
        flpOrders.Top = fraMultiLegOrders.Bottom + 4
      Else
        fraMultiLegOrders.Visible = False
        flpOrders.Top = fraMultiLegOrders.Top + 2
      End If
    End If

    ' Limit offsets are enabled only for LO with a unit other than Percent or ELevels. LO with
    ' Pips enables them, LO with Percent disables them, and BTC disables them whatever the unit.
    cmbLimitOffsets.Enabled = cmbOrderTypes.SelectedIndex = 0 AndAlso cmbLimitUnits.SelectedItem.ToString <> PelviLix.COrderUtils.OffsetUnitToString(CallaRo.IOrder.enuOffsetUnit.Percent) AndAlso cmbLimitUnits.SelectedItem.ToString <> PelviLix.COrderUtils.OffsetUnitToString(CallaRo.IOrder.enuOffsetUnit.ELevels)

    txtStopTimeLimit.Enabled = cmbOrderTypes.SelectedIndex = 0
  End Sub

  ''' <summary>
  ''' For the selected condition, this ensures the condition type and calls NextStepUpdated. When
  ''' bUpdateDescription is true, it also refreshes the rows of conditions in later steps whose
  ''' NextStep is 0, and the selected condition's own row. It always raises a chart refresh. The
  ''' mbInit guard stops re-entry, and a header row or empty selection returns early.
  ''' </summary>
  Private Sub ConditionDataChanged(ByVal bUpdateDescription As Boolean)
    Dim nStep As Integer
    Dim nIndex As Integer
    Dim nCondition As Integer
    Dim nConditionIndex As Integer
    Dim oTradeCondition As CallaRo.ITradeCondition
    Dim oCondition As CallaRo.ITradeCondition
    Dim bLocked As Boolean

    If mbInit = True Then Exit Sub
    mbInit = True
    Try
      GetCurrentSelections(nStep, nCondition, bLocked)
      If nStep < 0 Or nCondition < 0 Then Exit Sub

      oTradeCondition = moTradePlan.Steps(nStep).Conditions(nCondition)
      EnsureConditionType(oTradeCondition)

      NextStepUpdated(nStep, nCondition, bUpdateDescription)

      For nIndex = nStep + 1 To moTradePlan.Steps.Count - 1
        For nConditionIndex = 0 To moTradePlan.Steps(nIndex).Conditions.Count - 1
          oCondition = moTradePlan.Steps(nIndex).Conditions(nConditionIndex)
          If oCondition.NextStep = 0 Then
            If bUpdateDescription = True Then
              UpdateCondition(nIndex, nConditionIndex, oCondition.ConditionSummary, oCondition.OrdersSummary(False, 0.0F, Nothing, -1, False), oCondition.NextStep)
            End If
          End If
        Next nConditionIndex
      Next nIndex

      If bUpdateDescription = True Then
        UpdateCondition(nStep, nCondition, oTradeCondition.ConditionSummary, oTradeCondition.OrdersSummary(False, 0.0F, Nothing, -1, False), oTradeCondition.NextStep)
      End If

      RaiseEvent OnRefreshChart()
    Finally
      mbInit = False
    End Try

  End Sub

#End Region

End Class
