''' <summary>
''' Lists trade plan templates in three tabbed grids (equity, option and spread targets) and lets
''' the user pick the default template, hide or show templates, delete them, and start new or
''' existing ones in a separate editor form. One DataTable holds every template row, and three
''' DataViews filter it by the Target column, one per grid. The owning code must call Initialize
''' (which also supplies the editor and the parent window handle) before the form loads, feed rows
''' through UpdateTemplateList, and respond to the events, since loading, cloning, removing and
''' persisting the templates themselves happens in the handlers. Closing by the user only hides the
''' form and raises OnSessionClosed; the form really closes, and saves its settings, only through
''' Shutdown.
''' </summary>
Friend Class frmTemplateManager
    Inherits CallaRo.frmBase

#Region " Member Variables "

    ''' <summary>
    ''' Holds every template row for all targets; the per-target views and the default-template
    ''' checks all read this one table, so a default flag set on any tab is visible to the others.
    ''' </summary>
    Private mdtTemplates As DataTable
    ''' <summary>
    ''' Each of these three views is this table filtered to one Target value and sorted by name; its
    ''' row indexes are the indexes the matching grid reports as selected.
    ''' </summary>
    Private mdvEquities As DataView
    Private mdvOptions As DataView
    Private mdvSpreads As DataView
    ''' <summary>
    ''' Selection helpers wrapped around the three grids, created in the Init*Grid methods;
    ''' SelectRow is called on them only after Initialize has built them.
    ''' </summary>
    Private WithEvents moGridSymbol As PelviLix.CGrid
    Private WithEvents moGridOption As PelviLix.CGrid
    Private WithEvents moGridSpread As PelviLix.CGrid
    Private moEditor As frmTemplateEditor
    ''' <summary>
    ''' Set only by Shutdown; while False, the Closing handler cancels every close and hides the
    ''' form instead.
    ''' </summary>
    Private mbShutdown As Boolean
    Private mbHookInstalled As Boolean
    Private mbStrategyEdit As Boolean
    ''' <summary>
    ''' Stored by Initialize and used in the Load handler, so Initialize has to run before the form
    ''' is first shown.
    ''' </summary>
    Private mnMainWindowHandle As Integer

#End Region


#Region " Events "

    Friend Event OnCloneTradePlan(ByVal oSourcePlan As CallaRo.ITradePlan, ByRef oClone As CallaRo.ITradePlan)
    Friend Event OnDefaultTemplateChanged(ByVal sDefault As String)
    Friend Event OnLoadTemplate(ByVal sTemplate As String)
    Friend Event OnRemoveTemplate(ByVal nTarget As CallaRo.ITradePlanTemplate.enuTemplateTarget, ByVal sName As String)
    Friend Event OnSessionClosed()
    Friend Event OnTemplateCreated(ByRef oTradePlan As CallaRo.ITradePlan)

#End Region

#Region " windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region " windows Form Event Handlers "

    ''' <summary>
    ''' Parents the window to the handle from Initialize, then restores the saved position from the
    ''' brokerage INI table.
    ''' </summary>
    Private Sub frmTemplateManager_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim oIni As New PelviLix.CIni(QuariRex.CDBUtils.BrokerageDBPath, QuariRex.CDBUtils.INITableName)

        'Set Parent Window
        QuariRex.CFormUtils.SetParentWindow(mnMainWindowHandle, Me.Handle.ToInt32)

        'Restore Form Position
        oIni.RestoreFormPosition(Me, Me.Location, Me.Size)

        'Clean up
        oIni.Dispose()

    End Sub

    ''' <summary>
    ''' A user close is validated first and, if it passes, still cancelled so the form is only
    ''' hidden; when Shutdown has set mbShutdown, validation is skipped and the close goes ahead.
    ''' </summary>
    Private Sub frmTemplateManager_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing


        If Not mbShutdown Then

            'Validate
            If Not ValidateInput() Then
                ' Leaves the form open and visible so the user can fix the missing default or the
                ' all-hidden list.
                e.Cancel = True
                Exit Sub
            End If

        End If

        'Don't actually close if this is not from the shutdown procedure
        e.Cancel = Not mbShutdown

        'Close Form
        If Not e.Cancel Then

            'Save Form Position
            Dim oIni As New PelviLix.CIni(QuariRex.CDBUtils.BrokerageDBPath, QuariRex.CDBUtils.INITableName)
            ' Position is written only on the real close, so hiding and reshowing keeps the
            ' position in memory without an INI write.
            oIni.SaveFormPosition(Me)

            'Clean up
            oIni.Dispose()

        Else

            'Hide
            Me.Hide()

            'Inform
            RaiseEvent OnSessionClosed()

        End If

    End Sub

#End Region

#Region " Control Event Handlers "

    ''' <summary>
    ''' The validation here shows its message before Close runs, and the Closing handler validates
    ''' again, so a failing list is never hidden.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        'Validate Input
        If Not ValidateInput() Then Exit Sub

        'Trigger the window close so that the information gets saved to the database.
        Me.Close()

    End Sub

    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        'Allow editing of trade plan
        EditPlan()
    End Sub

    ''' <summary>
    ''' Builds a new template with a long and a short plan and hands it to the editor. The long plan
    ''' has two steps: step 0 holds one conditional condition that jumps to step 1 and carries a
    ''' single market, day, open-long order using the editor's default route and the default
    ''' quantity; step 1 is an empty final step.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click

        'Declare
        Dim oTemplate As CallaRo.ITradePlanTemplate = New CTradePlanTemplate

        'Create Long Outline
        Dim oPlan As CallaRo.ITradePlan = New CTradePlan, oStep0 As CallaRo.ITradeStep = New CTradeStep, oCondition As CallaRo.ITradeCondition = New CTradeCondition, oOrder As CallaRo.ITradePlanOrder = New CTradePlanOrder, oStep1 As CallaRo.ITradeStep = New CTradeStep
        ' Pointing the condition at step 1 is what links the first step to the final step added
        ' below.
        oCondition.ConditionType = CallaRo.ITradeCondition.enuConditionType.Conditional
        oCondition.NextStep = 1

        'Fill Order
        Select Case True
            Case tabTemplates.SelectedTab Is tpSymbolBased
                oOrder.OrderClass = CallaRo.IOrder.enuOrderClass.eEquityOrder
            Case tabTemplates.SelectedTab Is tpOptionBased
                oOrder.OrderClass = CallaRo.IOrder.enuOrderClass.eEquityOrder
            Case tabTemplates.SelectedTab Is tpSpreadBased
                oOrder.OrderClass = CallaRo.IOrder.enuOrderClass.eSpreadOrder
            Case Else
                oOrder.OrderClass = CallaRo.IOrder.enuOrderClass.eEquityOrder
        End Select
        oOrder.OrderType = CallaRo.IOrder.enuOrderType.Market
        oOrder.OrderTIF = CallaRo.IOrder.enuTimeInForce.Day
        ' Reads from moEditor, so this handler depends on Initialize having supplied the editor.
        oOrder.OrderRoute = moEditor.OrderSupport.DefaultRoute
        oOrder.QuantityPercent = PelviLix.COrderUtils.DefaultQuantity
        oOrder.OrderAction = CallaRo.IOrder.enuOrderAction.OpenLong

        'Update Condition
        oCondition.Orders.Add(oOrder)

        'Update Steps
        oStep0.Conditions.Add(oCondition)
        oPlan.AddTradeStep(oStep0)

        'Add Final Step
        oPlan.AddTradeStep(oStep1)

        'Flag Trade Plans as Being Based Upon Symbol Type
        oPlan.SymbolType = CallaRo.enuSymbolType.Equity
        oPlan.LongSide = True

        'Raise Event to Initiate Trade Plan Editing
        RaiseEvent OnTemplateCreated(oPlan)

        'Complete the template structure
        Select Case True
            Case tabTemplates.SelectedTab Is tpSymbolBased
                oTemplate.Target = CallaRo.ITradePlanTemplate.enuTemplateTarget.eEquity
            Case tabTemplates.SelectedTab Is tpOptionBased
                oTemplate.Target = CallaRo.ITradePlanTemplate.enuTemplateTarget.eOption
                oTemplate.OptionsClass = CallaRo.ITradePlanTemplate.enuOptionsClass.AllOptions
            Case tabTemplates.SelectedTab Is tpSpreadBased
                oTemplate.Target = CallaRo.ITradePlanTemplate.enuTemplateTarget.eSpread
            Case Else
                oTemplate.Target = CallaRo.ITradePlanTemplate.enuTemplateTarget.eEquity
        End Select

        'Add plan
        oPlan.TemplateTarget = oTemplate.Target
        oTemplate.LongPlan = oPlan
        ' ShortPlan is a property passed ByRef, so whatever clone the handler assigns to oClone is
        ' written back into the template's ShortPlan when the event returns; the lines below rely
        ' on a handler supplying it.
        RaiseEvent OnCloneTradePlan(oPlan, oTemplate.ShortPlan)

        'Correct short plan
        oTemplate.ShortPlan.SetPlanDirection(CallaRo.IOrder.enuOrderAction.OpenShort)
        oTemplate.ShortPlan.LongSide = False

        'Create Template
        oTemplate.CopyLong = True

        'Initiate Edit
        moEditor.EditTemplate(oTemplate, 0, 0, True, CallaRo.ITradePlan.enuEntryType.Both, False, False)
        ' The template is only handed to the editor here; it reaches the list later through
        ' whatever code calls UpdateTemplateList.
        moEditor.Show()

    End Sub

    ''' <summary>
    ''' Deletes the selected row of the visible tab after confirmation, moves the default to a
    ''' neighbouring row if needed, and raises OnRemoveTemplate so the owning code can drop the
    ''' template elsewhere.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click

        Dim dvList As System.Data.DataView = ActiveDataView()
        Dim gList As C1.Win.C1TrueDBGrid.C1TrueDBGrid = ActiveGrid()

        'Make sure we have at least 2 items
        If dvList.Count > 1 Then
            'Make sure we have a selection
            If gList.SelectedRows.Count > 0 Then
                'Cycle Through each selected row
                Dim nRow As Integer, sName As String, nSetDefaultRow As Integer, nTarget As CallaRo.ITradePlanTemplate.enuTemplateTarget, bIsDefault As Boolean
                ' SelectedRows holds indexes into the sorted, filtered view, so the row is read
                ' through dvList rather than the table.
                nRow = gList.SelectedRows.Item(0)
                ' Name, target and default flag are read before the delete because the row's
                ' position in the view is gone afterwards.
                bIsDefault = CBool(dvList.Item(nRow).Item("Default"))
                sName = CStr(dvList.Item(nRow).Item("Template Name"))
                nTarget = CType(CInt(dvList.Item(nRow).Item("Target")), CallaRo.ITradePlanTemplate.enuTemplateTarget)
                'Confirm Delete
                If MsgBox(CallaRo.TL("Are you sure you want to delete '%1'?", sName), MsgBoxStyle.YesNo, CallaRo.TL("Delete Confirmation")) = MsgBoxResult.Yes Then

                    'Delete
                    dvList.Delete(nRow)

                    ' After the delete the rows below shift up by one; for example deleting index
                    ' 3 of 5 makes index 2 the new default and selection, while deleting index 0
                    ' keeps index 0, which is now the former second row.
                    If nRow > 0 Then
                        nSetDefaultRow = nRow - 1
                    Else
                        nSetDefaultRow = nRow
                    End If

                    'Set new default
                    If bIsDefault Then
                        ' bIsDefault is True here, so this marks the neighbouring row in the same
                        ' tab as the new default.
                        dvList.Item(nSetDefaultRow).Item("Default") = bIsDefault
                        ' Commits the table's pending changes, including the delete, only on this
                        ' path; otherwise the deleted row stays in the table as Deleted, which
                        ' Shutdown skips.
                        mdtTemplates.AcceptChanges()
                        RaiseEvent OnDefaultTemplateChanged(CStr(dvList.Item(nSetDefaultRow).Item("Template Name")))
                    End If

                    'Remove From Conditions
                    RaiseEvent OnRemoveTemplate(nTarget, sName)

                    'Select Previous Row
                    If tabTemplates.SelectedTab Is tpSymbolBased Then
                        moGridSymbol.SelectRow(nSetDefaultRow)
                    ElseIf tabTemplates.SelectedTab Is tpSpreadBased Then
                        moGridSpread.SelectRow(nSetDefaultRow)
                    Else
                        moGridOption.SelectRow(nSetDefaultRow)
                    End If

                End If
            Else
                'Otherwise Not Selection
                MsgBox(CallaRo.TL("Please select a template before trying to remove one."), MsgBoxStyle.Information, CallaRo.TL("No Template Selected"))
            End If
        Else
            'You must have at least 1 item at all times.
            MsgBox(CallaRo.TL("You must have at least one template at all times."), MsgBoxStyle.Information, CallaRo.TL("Not Enough Templates"))
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds all three filters at once, keeping each view on its own target and adding the Show
    ''' test only while the box is checked; setting Checked from code, as Initialize and
    ''' ValidateInput do, runs this too.
    ''' </summary>
    Private Sub chkTemplatesShow_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTemplatesShow.CheckedChanged
        'Set row filter
        If chkTemplatesShow.Checked Then
            chkTemplatesShow.Text = CallaRo.TL("Show All")
            ' For a target whose enum value is n the filter becomes "[Target] = n AND [Show] =
            ' True".
            mdvEquities.RowFilter = GetBaseRowFilter(CallaRo.ITradePlanTemplate.enuTemplateTarget.eEquity) & " AND [Show] = True"
            mdvOptions.RowFilter = GetBaseRowFilter(CallaRo.ITradePlanTemplate.enuTemplateTarget.eOption) & " AND [Show] = True"
            mdvSpreads.RowFilter = GetBaseRowFilter(CallaRo.ITradePlanTemplate.enuTemplateTarget.eSpread) & " AND [Show] = True"
        Else
            chkTemplatesShow.Text = CallaRo.TL("Show Selected")
            mdvEquities.RowFilter = GetBaseRowFilter(CallaRo.ITradePlanTemplate.enuTemplateTarget.eEquity)
            mdvOptions.RowFilter = GetBaseRowFilter(CallaRo.ITradePlanTemplate.enuTemplateTarget.eOption)
            mdvSpreads.RowFilter = GetBaseRowFilter(CallaRo.ITradePlanTemplate.enuTemplateTarget.eSpread)
        End If
    End Sub

#End Region

#Region " Grid Event Handlers "

    Private Sub tdbSymbolBased_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbSymbolBased.HeadClick
        moGridSymbol.SelectRow(-1)
    End Sub

    Private Sub tdbOptionBased_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbOptionBased.HeadClick
        moGridOption.SelectRow(-1)
    End Sub

    Private Sub tdbSpreadBased_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbSpreadBased.HeadClick
        moGridSpread.SelectRow(-1)
    End Sub

    ''' <summary>
    ''' When the Default checkbox is about to change on any grid, clears Default on every row of the
    ''' whole table, not just the visible tab, so only the cell being edited can set the new
    ''' default.
    ''' </summary>
    Private Sub Grid_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbSymbolBased.BeforeColUpdate, tdbOptionBased.BeforeColUpdate, tdbSpreadBased.BeforeColUpdate

        Dim dvTemp As DataView
        ' The DataField match is case-insensitive, so any casing of "Default" triggers the reset.
        If StrComp("DEFAULT", e.Column.DataColumn.DataField, CompareMethod.Text) = 0 Then
            'Remove Default From Other
            dvTemp = New DataView(mdtTemplates)
            dvTemp.RowFilter = "[Default] = True"
            If dvTemp.Count > 0 Then
                For Each drvRow As DataRowView In dvTemp
                    drvRow.Item("Default") = False
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Committing the row right after a Default or Show edit pushes it into the bound view at once,
    ''' which is what lets Grid_AfterUpdate report the new default without waiting for the user to
    ''' leave the row.
    ''' </summary>
    Private Sub Grid_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbSymbolBased.AfterColUpdate, tdbOptionBased.AfterColUpdate, tdbSpreadBased.AfterColUpdate
        'Trip update on default click or show click.
        If StrComp("DEFAULT", e.Column.DataColumn.DataField, CompareMethod.Text) = 0 _
        Or StrComp("SHOW", e.Column.DataColumn.DataField, CompareMethod.Text) = 0 Then
            Select Case True
                Case tabTemplates.SelectedTab Is tpSymbolBased : tdbSymbolBased.UpdateData()
                Case tabTemplates.SelectedTab Is tpOptionBased : tdbOptionBased.UpdateData()
                Case tabTemplates.SelectedTab Is tpSpreadBased : tdbSpreadBased.UpdateData()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Reports the first row of the whole table flagged as default; if no row is flagged, nothing
    ''' is raised.
    ''' </summary>
    Private Sub Grid_AfterUpdate(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbSymbolBased.AfterUpdate, tdbOptionBased.AfterUpdate, tdbSpreadBased.AfterUpdate
        Dim dvTemp As New DataView(mdtTemplates)
        dvTemp.RowFilter = "[Default] = True"
        If dvTemp.Count > 0 Then
            Dim sDefault As String = CStr(dvTemp.Item(0).Item("Template Name"))
            RaiseEvent OnDefaultTemplateChanged(sDefault)
        End If
        'Clean up
        dvTemp.Dispose()
    End Sub

    Private Sub Grid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbSymbolBased.DoubleClick, tdbOptionBased.DoubleClick, tdbSpreadBased.DoubleClick
        EditPlan()
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Applies translated text to the form, frame, tabs, buttons and tooltips through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        Me.Text = CallaRo.TL("Trade Plan Template Manager")
        fraTemplates.Text = CallaRo.TL("Trade Plan Template List")
        tpSymbolBased.Text = CallaRo.TL("Symbol Based")
        tpOptionBased.Text = CallaRo.TL("Option Based")
        cmdClose.Text = CallaRo.TL("&Close")
        cmdDelete.Text = CallaRo.TL("&Delete")
        cmdNew.Text = CallaRo.TL("&New")
        cmdEdit.Text = CallaRo.TL("&Edit")
        chkUseSignalPlan.Text = CallaRo.TL("Always use trade plan from strategy if a signal is present.")
        ttMain.SetToolTip(chkUseSignalPlan, "Check this to always use the trade plan from the current signal if present.")
        ttMain.SetToolTip(cmdClose, CallaRo.TL("Done with template management."))
        ttMain.SetToolTip(cmdDelete, CallaRo.TL("Delete the selected template."))
        ttMain.SetToolTip(cmdNew, CallaRo.TL("Create a new template."))
        ttMain.SetToolTip(cmdEdit, CallaRo.TL("Edit the selected template."))

    End Sub

    ''' <summary>
    ''' Must run before the form is shown and before UpdateTemplateList. The order inside matters:
    ''' the table and views must exist before the grids bind to them and before chkTemplatesShow is
    ''' set, because setting Checked runs the handler that rewrites the view filters.
    ''' </summary>
    Friend Sub Initialize(ByVal oEditor As frmTemplateEditor, ByVal bStrategyEdit As Boolean, ByVal nMainWindowHandle As Integer)

        'Declare
        Dim oIni As New PelviLix.CIni(QuariRex.CDBUtils.BrokerageDBPath, QuariRex.CDBUtils.INITableName)

        'Declare Editor and mode
        mbStrategyEdit = bStrategyEdit
        ' Kept for the Load handler, which makes this form a child of that window.
        mnMainWindowHandle = nMainWindowHandle

        'Create Table
        mdtTemplates = New DataTable("Conditions")
        mdtTemplates.Columns.Add(New DataColumn("Default", Type.GetType("System.Boolean")))
        mdtTemplates.Columns.Add(New DataColumn("Template Name", Type.GetType("System.String")))
        ' Target holds the template target enum as a number; GetBaseRowFilter compares against the
        ' same number.
        mdtTemplates.Columns.Add(New DataColumn("Target", Type.GetType("System.Int16")))
        mdtTemplates.Columns.Add(New DataColumn("Sentiment", Type.GetType("System.String")))
        ' Show is filled from the INI per template name in UpdateTemplateList and written back
        ' under the same key in Shutdown.
        mdtTemplates.Columns.Add(New DataColumn("Show", Type.GetType("System.Boolean")))

        'Split the data by target type
        mdvEquities = New DataView(mdtTemplates)
        mdvEquities.RowFilter = GetBaseRowFilter(CallaRo.ITradePlanTemplate.enuTemplateTarget.eEquity)
        mdvEquities.Sort = "[Template Name] Asc"
        mdvOptions = New DataView(mdtTemplates)
        mdvOptions.RowFilter = GetBaseRowFilter(CallaRo.ITradePlanTemplate.enuTemplateTarget.eOption)
        mdvOptions.Sort = "[Template Name] Asc"
        mdvSpreads = New DataView(mdtTemplates)
        mdvSpreads.RowFilter = GetBaseRowFilter(CallaRo.ITradePlanTemplate.enuTemplateTarget.eSpread)
        mdvSpreads.Sort = "[Template Name] Asc"

        'Init
        InitSymbolBasedGrid(oIni)
        InitOptionBasedGrid(oIni)
        InitSpreadBasedGrid(oIni)
        ' The CGrid wrappers exist only after the three Init calls above, so selecting rows has to
        ' come after them.
        moGridSymbol.SelectRow(0)
        moGridOption.SelectRow(0)
        moGridSpread.SelectRow(0)

        'Editor
        moEditor = oEditor

        'Disable grid based on edit type
        cmdEdit.Visible = Not mbStrategyEdit
        cmdNew.Visible = Not mbStrategyEdit

        'Set Template view options
        chkTemplatesShow.Checked = oIni.LoadData("Trade Plan Templates", "Show Templates", False)
        chkUseSignalPlan.Checked = oIni.LoadData("Trade Plan Settings", "Use Signal Plan", True)

        'Clean up
        oIni.Dispose()

        'License Remove Options Tab
        If Not goSecurity.AuthorizedOptionsModule Then
            ' Removing the tab rather than hiding it means SelectedTab can never be that page, so
            ' every tab test falls through to the equity or other branch.
            tabTemplates.TabPages.Remove(tpOptionBased)
        End If

        'Remove spread tab
        If Not goSecurity.AuthorizedPairTrader Then
            tabTemplates.TabPages.Remove(tpSpreadBased)
        End If

    End Sub

    ''' <summary>
    ''' Prepares the equity grid with default column widths and saved customisations from the INI,
    ''' wraps it for single selection, and binds it to the equity view last.
    ''' </summary>
    Private Sub InitSymbolBasedGrid(ByVal oIni As PelviLix.CIni)

        'Declare
        Dim anWidths() As Integer = {43, 275, 32}

        'Init
        PelviLix.CGrid.InitGrid(tdbSymbolBased)

        'Load Grid Customization Settings
        PelviLix.CGrid.LoadGrid(oIni, tdbSymbolBased, anWidths)
        moGridSymbol = New PelviLix.CGrid(Me.tdbSymbolBased, PelviLix.CGrid.enuMultiSelect.SingleSelect, False)
        tdbSymbolBased.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbSymbolBased.AllowColSelect = False
        ' Locking the name column stops the grid from renaming a row, whose name keys the INI Show
        ' entries and the template events.
        tdbSymbolBased.Splits(0).DisplayColumns("Template Name").Locked = True

        'Bind
        tdbSymbolBased.SetDataBinding(mdvEquities, "", True)

    End Sub

    ''' <summary>
    ''' Same setup as the equity grid, with four default widths, bound to the option view.
    ''' </summary>
    Private Sub InitOptionBasedGrid(ByVal oIni As PelviLix.CIni)

        'Declare
        Dim anWidths() As Integer = {45, 190, 84, 33}

        'Init
        PelviLix.CGrid.InitGrid(tdbOptionBased)

        'Load Grid Customization Settings
        PelviLix.CGrid.LoadGrid(oIni, tdbOptionBased, anWidths)
        moGridOption = New PelviLix.CGrid(Me.tdbOptionBased, PelviLix.CGrid.enuMultiSelect.SingleSelect, False)
        tdbOptionBased.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbOptionBased.AllowColSelect = False
        tdbOptionBased.Splits(0).DisplayColumns("Template Name").Locked = True

        'Bind
        tdbOptionBased.SetDataBinding(mdvOptions, "", True)

    End Sub

    ''' <summary>
    ''' Same setup as the equity grid, bound to the spread view.
    ''' </summary>
    Private Sub InitSpreadBasedGrid(ByVal oIni As PelviLix.CIni)

        'Declare
        Dim anWidths() As Integer = {43, 275, 32}

        'Init
        PelviLix.CGrid.InitGrid(tdbSpreadBased)

        'Load Grid Customization Settings
        PelviLix.CGrid.LoadGrid(oIni, tdbSpreadBased, anWidths)
        moGridSpread = New PelviLix.CGrid(Me.tdbSpreadBased, PelviLix.CGrid.enuMultiSelect.SingleSelect, False)
        tdbSpreadBased.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbSpreadBased.AllowColSelect = False
        tdbSpreadBased.Splits(0).DisplayColumns("Template Name").Locked = True

        'Bind
        tdbSpreadBased.SetDataBinding(mdvSpreads, "", True)

    End Sub

    ''' <summary>
    ''' Saves the toggles, each template's Show flag and the three grids' layouts, then sets
    ''' mbShutdown so the Close that follows passes the Closing handler without validation or
    ''' hiding.
    ''' </summary>
    Friend Sub Shutdown()

        'Declare
        Dim oIni As New PelviLix.CIni(QuariRex.CDBUtils.BrokerageDBPath, QuariRex.CDBUtils.INITableName)

        'First, save everything to the database
        If Not mdtTemplates Is Nothing Then

            'Save Data
            oIni.SaveData("Trade Plan Templates", "Show Templates", chkTemplatesShow.Checked)

            'Save Data
            oIni.SaveData("Trade Plan Settings", "Use Signal Plan", chkUseSignalPlan.Checked)

            'Save data for each template row
            Dim drRow As DataRow
            For Each drRow In mdtTemplates.Rows
                ' Deleted rows cannot be read normally, so they are skipped; each remaining
                ' template writes a key built from its name, for example TemplateShow_ followed by
                ' the name.
                If drRow.RowState <> DataRowState.Deleted Then oIni.SaveData("Trade Plan Templates", "TemplateShow_" & CStr(drRow("Template Name")), CBool(drRow("Show")))
            Next

            'Save Grid Customization Settings
            PelviLix.CGrid.SaveGrid(oIni, Me.tdbSymbolBased)
            PelviLix.CGrid.SaveGrid(oIni, Me.tdbOptionBased)
            PelviLix.CGrid.SaveGrid(oIni, Me.tdbSpreadBased)

        End If

        'Clean up
        oIni.Dispose()

        'Shutdown Flag
        mbShutdown = True

        'Close Form
        Me.Close()

    End Sub

    ''' <summary>
    ''' Replaces every row with one per supplied template; the default flag comes from a
    ''' case-insensitive name match with sDefaultTemplate, so a name differing only in case still
    ''' becomes the default.
    ''' </summary>
    Friend Sub UpdateTemplateList(ByVal listTemplates As List(Of CallaRo.ITradePlanTemplate), ByVal sDefaultTemplate As String)

        'Declare
        Dim oIni As New PelviLix.CIni(QuariRex.CDBUtils.BrokerageDBPath, QuariRex.CDBUtils.INITableName)

        'Remove All rows
        With mdtTemplates
            ' Rows are removed one at a time from the front until the table is empty.
            While .Rows.Count > 0
                .Rows.RemoveAt(0)
            End While
        End With

        'Setup rows to match template collection
        If listTemplates.Count > 0 Then
            'Fill feature information for each class
            For Each oTemplate As CallaRo.ITradePlanTemplate In listTemplates
                'Add Row
                Dim drRow As DataRow = mdtTemplates.NewRow()
                drRow.Item("Default") = (StrComp(oTemplate.TemplateName, sDefaultTemplate, CompareMethod.Text) = 0)
                drRow.Item("Template Name") = oTemplate.TemplateName
                drRow.Item("Target") = oTemplate.Target
                drRow.Item("Sentiment") = CTradePlanTemplate.OptionsClassToString(oTemplate.OptionsClass)
                ' A template with no saved Show entry starts hidden.
                drRow.Item("Show") = oIni.LoadData("Trade Plan Templates", "TemplateShow_" & oTemplate.TemplateName, False)
                mdtTemplates.Rows.Add(drRow)
            Next
            ' Rows are only re-selected when the list was non-empty; an empty list leaves the
            ' table cleared with no selection call.
            moGridSymbol.SelectRow(0)
            moGridOption.SelectRow(0)
            moGridSpread.SelectRow(0)
        End If

        'Clean up
        oIni.Dispose()

    End Sub

    ''' <summary>
    ''' Refreshes the Sentiment text of an option template already in the list; other targets are
    ''' ignored.
    ''' </summary>
    Public Sub UpdateTemplateData(ByVal oTemplate As CallaRo.ITradePlanTemplate)

        'Only matters if you have changed a long plan to a short plan
        If oTemplate.Target = CallaRo.ITradePlanTemplate.enuTemplateTarget.eOption Then
            'Locate Template
            Dim dvRows As New DataView(mdtTemplates)
            ' The name is run through SQLFixup before being wrapped in quotes in the filter
            ' expression.
            dvRows.RowFilter = "[Template Name] = '" & PelviLix.modDBUtils.SQLFixup(oTemplate.TemplateName) & "'"
            'The template may no longer be in the list
            If dvRows.Count > 0 Then dvRows.Item(0).Item("Sentiment") = CTradePlanTemplate.OptionsClassToString(oTemplate.OptionsClass)
        End If

    End Sub

    ''' <summary>
    ''' Opens an existing template in the editor; the editor call matches the one in cmdNew_Click
    ''' except that its fourth argument is False.
    ''' </summary>
    Friend Sub EditTemplate(ByVal oTemplate As CallaRo.ITradePlanTemplate, ByVal bCopyLongPlan As Boolean)

        moEditor.EditTemplate(oTemplate, 0, 0, False, CallaRo.ITradePlan.enuEntryType.Both, False, False)
        moEditor.Show()

    End Sub

    Friend ReadOnly Property StrategyEdit() As Boolean
        Get
            Return mbStrategyEdit
        End Get
    End Property

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Used before hiding the form: requires a default row somewhere in the whole table, and, while
    ''' the Show filter is on, at least one shown row.
    ''' </summary>
    Private Function ValidateInput() As Boolean

        'Declare
        Dim dvTemplate As New DataView(mdtTemplates)

        'Setup Default Template Filter
        dvTemplate.RowFilter = "[Default] = True"
        If dvTemplate.Count <= 0 Then
            MsgBox(CallaRo.TL("You must select a default template before saving template list."), MsgBoxStyle.Information, CallaRo.TL("No Default Template"))
            Return False
        End If

        'Filter by shown templates only
        If chkTemplatesShow.Checked Then
            dvTemplate.RowFilter = "[Show] = True"
            If dvTemplate.Count <= 0 Then
                MsgBox(CallaRo.TL("You must have at least one template to be shown.  You cannot hide them all."), MsgBoxStyle.Information, CallaRo.TL("All Templates Hidden"))
                ' Unchecking the box runs its handler, which drops the Show test from all three
                ' views so the hidden templates are listed again.
                chkTemplatesShow.Checked = False
                Return False
            End If
        End If

        'Return true
        Return True

    End Function

    ''' <summary>
    ''' Asks the owning code, through OnLoadTemplate, to load the template selected on the visible
    ''' tab; an empty tab does nothing and shows no message.
    ''' </summary>
    Private Sub EditPlan()

        'Don't allow the editing of the selected template when in strategy mode
        If mbStrategyEdit Then Exit Sub

        'Declare
        Dim dvList As DataView = ActiveDataView()

        'Make sure there are some rows
        If dvList.Count > 0 Then

            'Make sure a row is selection
            Dim gGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid = ActiveGrid()
            If gGrid.SelectedRows.Count > 0 Then
                ' The selected index is a view index, so it is read through the visible view to
                ' get the right name.
                Dim nRow As Integer = gGrid.SelectedRows.Item(0)
                Dim sTemplate As String = CStr(dvList.Item(nRow).Item("Template Name"))
                RaiseEvent OnLoadTemplate(sTemplate)
            Else
                'No Selection Made
                MsgBox(CallaRo.TL("Please select a template before trying to edit one."), MsgBoxStyle.Information, CallaRo.TL("No Template Selected"))
                Exit Sub
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns the view for the visible tab, falling back to the equity view; it pairs with
    ''' ActiveGrid so indexes from one apply to the other.
    ''' </summary>
    Private Function ActiveDataView() As DataView

        Select Case True
            Case tabTemplates.SelectedTab Is tpSymbolBased
                Return mdvEquities
            Case tabTemplates.SelectedTab Is tpOptionBased
                Return mdvOptions
            Case tabTemplates.SelectedTab Is tpSpreadBased
                Return mdvSpreads
            Case Else
                Return mdvEquities
        End Select

    End Function

    ''' <summary>
    ''' Returns the grid for the visible tab with the same fallback as ActiveDataView.
    ''' </summary>
    Private Function ActiveGrid() As C1.Win.C1TrueDBGrid.C1TrueDBGrid

        Select Case True
            Case tabTemplates.SelectedTab Is tpSymbolBased
                Return tdbSymbolBased
            Case tabTemplates.SelectedTab Is tpOptionBased
                Return tdbOptionBased
            Case tabTemplates.SelectedTab Is tpSpreadBased
                Return tdbSpreadBased
            Case Else
                Return tdbSymbolBased
        End Select

    End Function

#End Region

#Region " Utility "

    ''' <summary>
    ''' Builds the Target part of every view filter from the enum's numeric value; the Show test is
    ''' appended by the caller when needed.
    ''' </summary>
    Private Function GetBaseRowFilter(ByVal nTarget As CallaRo.ITradePlanTemplate.enuTemplateTarget) As String

        Return "[Target] = " & CInt(nTarget)

    End Function

#End Region

End Class
