' Edits a strategy block's entry, exit and re-entry order settings, with exits delegated to an
' embedded ctlBlockStopsExits control and entry and re-entry parameters edited in two grids over
' the caller's DataTables. The caller runs Initialize, which stores the INI path and ID, restores
' grid layouts and the last tab, binds the grids through DataViews and sets the option buttons.
' After the form closes, GetValues reads the choices back. The entry and re-entry option handlers
' keep each view's RowFilter in step with the selected rule. When a parameter delegate is passed,
' the form only views and adds parameters: edit frames are disabled and OK becomes Close.
Imports C1.Win.C1TrueDBGrid
Imports CallaRo
Imports PelviLix
Imports PelviLix.CGrid

Friend Class frmBlockStops
    Inherits frmBase

    ''' <summary>
    ''' Owns the exit stops and their parameter grids. The form saves and loads the layouts of
    ''' tdbStops and tdbParameters together with its own two grids.
    ''' </summary>
    Private ctlStops As New ctlBlockStopsExits

    ''' <summary>
    ''' Set by Initialize and used with msUniqueID to open the CIni store. When either is empty, the
    ''' Closed handler saves nothing.
    ''' </summary>
    Private msPath As String
    Private msUniqueID As String

    ''' <summary>
    ''' Caller-supplied table. The matching DataView is built over this same instance in InitData,
    ''' so grid edits and resets change the caller's rows directly.
    ''' </summary>
    Private mdtEntryParameters As DataTable
    ''' <summary>
    ''' Its RowFilter selects which rule's rows are visible. Methods that rebuild rows clear the
    ''' filter first so that every row is reached.
    ''' </summary>
    Private mdvEntryParameters As DataView
    Private mdtReEntryParameters As DataTable
    Private mdvReEntryParameters As DataView

    ''' <summary>
    ''' Created in InitGrids after the grid layouts are loaded, with multi-select turned off.
    ''' </summary>
    Private WithEvents moGridEntryParameters As CGrid
    Private WithEvents moGridReEntryParameters As CGrid

    Protected Overrides Sub InitializeNSComponents()
        ' Hands lblBlockStopExits to the embedded control so it can size itself against that
        ' label.
        ctlStops.SetControlSize(lblBlockStopExits)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Orders")

        ' With a parameter delegate present the form is used to add parameters rather than edit
        ' the block. OK is relabelled Close and Cancel is hidden, and cmdOK_Click returns Cancel
        ' in that mode.
        If ctlStops.mdelAddParam Is Nothing Then
            cmdOK.Text = TL("&OK")
            cmdCancel.Text = TL("&Cancel")

            ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
            ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        Else
            cmdOK.Text = TL("&Close")
            cmdCancel.Visible = False

            ToolTip1.SetToolTip(cmdOK, TL("Closes the form."))
            ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        End If

        tabEntries.Text = TL("Entries")
        tabExits.Text = TL("Exits")
        tabReEntry.Text = TL("Re-Entry")

        fraEntryExecution.Text = TL("Execution")
        fraEntryParameters.Text = TL("Parameters")
        fraEnterTrades.Text = TL("Type of Trades to enter")
        fraReEntryExecution.Text = TL("Execution")
        fraReEntryParameters.Text = TL("Parameters")

        cmdDefaultEntryParam.Text = TL("&Defaults")
        optEntryMarketOnClose.Text = TL("M&arket on Close (current bar)")
        optEntryMarketOnOpen.Text = TL("&Market on Open (next bar)")
        optEntryMarketRange.Text = TL("Market Above/Below &Range over N-Bars")
        optEntryMarketLimit.Text = TL("&Limit Above/Below Range over N-Bars")
        optEntrySWLevel.Text = TL("Signal &Watch Level")
        optEnterLongs.Text = TL("L&ongs")
        optEnterShorts.Text = TL("S&horts")
        optEnterBoth.Text = TL("&Both")

        cmdDefaultReEntryParam.Text = TL("&Defaults")
        optReentryNone.Text = TL("Do &Not re-enter trades")
        optReentryReenter.Text = TL("Re-&Enter trades if stopped out")
        optReentryReverse.Text = TL("&Reverse trades if stopped out")

        ToolTip1.SetToolTip(cmdDefaultEntryParam, TL("Reset the parameters to the default values."))
        ToolTip1.SetToolTip(optEntryMarketOnClose, TL("Entries are executed using 'Market on Close' orders."))
        ToolTip1.SetToolTip(optEntryMarketOnOpen, TL("Entries are executed using 'Market on Open' orders."))
        ToolTip1.SetToolTip(optEntryMarketRange, TL("Entries are executed using 'Market' orders, if price is above/below the Highest-High/Lowest-Low range."))
        ToolTip1.SetToolTip(optEntryMarketLimit, TL("Entries are executed using 'Limit' orders, if price is above/below the Highest-High/Lowest-Low range."))
        ToolTip1.SetToolTip(optEntrySWLevel, TL("Entries are executed at the signal watch level."))
        ToolTip1.SetToolTip(optEnterLongs, TL("Only enter long trades."))
        ToolTip1.SetToolTip(optEnterShorts, TL("Only enter short trades."))
        ToolTip1.SetToolTip(optEnterBoth, TL("Enter both long and short trades."))

        ToolTip1.SetToolTip(cmdDefaultReEntryParam, TL("Reset the parameters to the default values."))
        ToolTip1.SetToolTip(optReentryNone, TL("Don't re-enter a trade, when the trade is stopped out."))
        ToolTip1.SetToolTip(optReentryReenter, TL("Re-enter a trade in the same direction, after it is stopped out."))
        ToolTip1.SetToolTip(optReentryReverse, TL("Re-enter a trade in the opposite direction, after it is stopped out."))
    End Sub

    Private Sub frmBlockStops_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        Dim oIni As CIni

        ' Or evaluates both sides, but Len treats Nothing as zero, so an uninitialized form exits
        ' here without touching the INI.
        If Len(msPath) = 0 Or Len(msUniqueID) = 0 Then
            Exit Sub
        Else
            oIni = New CIni(msPath, msUniqueID)

            ' Saves the same four grids that InitGrids loads, so saved layouts are restored on the
            ' next open. LastTabDisplayed is read back in Initialize with a default of 1.
            SaveGrid(oIni, ctlStops.tdbStops)
            SaveGrid(oIni, ctlStops.tdbParameters)
            SaveGrid(oIni, tdbEntryParameters)
            SaveGrid(oIni, tdbReEntryParameters)
            oIni.SaveData("General", "LastTabDisplayed", tabOrders.SelectedIndex)

            oIni.Dispose()
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' A read-only block and parameter mode both answer Cancel, so the caller gets no changed
        ' values to apply. Setting DialogResult on a form shown as a dialog also closes it.
        If mbBlockReadOnly Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        ElseIf Not ctlStops.mdelAddParam Is Nothing Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            ' On a failed validation nothing is set, so the form stays open for correction.
            If ValidateInput() = True Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdDefaultEntryParam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaultEntryParam.Click
        Dim iAnswer As MsgBoxResult

        ' YesNoCancel is used, but only Yes resets. No and Cancel both leave the rows as they are.
        iAnswer = MsgBox(TL("Do you want to reset the parameters for the entry rule to its default values?"), MsgBoxStyle.YesNoCancel, TL("Reset to default?"))
        If iAnswer = MsgBoxResult.Yes Then
            ResetEntryParameters()
        End If
    End Sub

    Private Sub cmdDefaultReEntryParam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaultReEntryParam.Click
        Dim iAnswer As MsgBoxResult

        iAnswer = MsgBox(TL("Do you want to reset the parameters for the re-entry rule to its default values?"), MsgBoxStyle.YesNoCancel, TL("Reset to default?"))
        If iAnswer = MsgBoxResult.Yes Then
            ResetReEntryParameters()
        End If
    End Sub

    ''' <summary>
    ''' Radio buttons raise CheckedChanged both when unchecked and when checked, so this runs twice
    ''' per switch and the final state wins. ResetEntryParameters also calls it directly with a
    ''' Nothing sender.
    ''' </summary>
    Private Sub optEntryCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optEntrySWLevel.CheckedChanged, optEntryMarketLimit.CheckedChanged, optEntryMarketRange.CheckedChanged, optEntryMarketOnOpen.CheckedChanged, optEntryMarketOnClose.CheckedChanged
        Dim bSWLvl As Boolean = optEntrySWLevel.Checked
        Dim bOthers As Boolean = optEntryMarketRange.Checked Or _
                                 optEntryMarketLimit.Checked

        ' Signal Watch Level shows only SWLevel rows. Range and Limit show every row. Market on
        ' Close and Market on Open show only the TimeBoundary rows. For example, checking Market
        ' on Open gives bSWLvl False and bOthers False, so the filter becomes
        ' EntryRule='TimeBoundary'.
        If bSWLvl Then
            mdvEntryParameters.RowFilter = "EntryRule='SWLevel'"
        Else
            mdvEntryParameters.RowFilter = IIf(bOthers, "", "EntryRule='TimeBoundary'")
        End If
    End Sub

    Private Sub optReentryCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optReentryNone.CheckedChanged, optReentryReverse.CheckedChanged, optReentryReenter.CheckedChanged
        Dim bEnable As Boolean = optReentryReenter.Checked Or _
                                 optReentryReverse.Checked

        ' Re-entry parameters and optimization only apply when trades are re-entered or reversed,
        ' so None disables both frames.
        fraReEntryParameters.Enabled = bEnable
        fraReEntryOptimization.Enabled = bEnable

        ' With None selected, the filter compares against 'blah', a value the rows built by
        ' ResetReEntryParameters never carry, so those rows are hidden.
        mdvReEntryParameters.RowFilter = IIf(bEnable, "", "ReEntryRule='blah'")
    End Sub

    Private Sub frmBlockStops_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' In a read-only block the single remaining button is labelled Cancel, matching the Cancel
        ' result cmdOK_Click returns.
        If mbBlockReadOnly Then
            cmdOK.Text = TL("Cancel")
            cmdCancel.Visible = False
        End If
    End Sub

    Private Sub tdbEntryParameters_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbEntryParameters.BeforeColUpdate
        Dim sColumn As String

        ' The grid column's DataField names the underlying table column. Its DataType is looked up
        ' by that name because the grid is bound through a view.
        sColumn = e.Column.DataColumn.DataField

        ' When ValidateGridData rejects the typed text, the cell is put back to its old value, so
        ' the bad entry never reaches the table.
        If ValidateGridData(e, mdtEntryParameters.Columns(sColumn).DataType, tdbEntryParameters.Columns(e.ColIndex).Text) = False Then
            tdbEntryParameters.Columns(e.ColIndex).Text = e.OldValue
        End If
    End Sub

    Private Sub tdbReEntryParameters_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbReEntryParameters.BeforeColUpdate
        Dim sColumn As String

        ' Same type lookup as for the entry grid, against the re-entry table.
        sColumn = e.Column.DataColumn.DataField

        If ValidateGridData(e, mdtReEntryParameters.Columns(sColumn).DataType, tdbReEntryParameters.Columns(e.ColIndex).Text) = False Then
            tdbReEntryParameters.Columns(e.ColIndex).Text = e.OldValue
        End If
    End Sub

    Friend Sub Initialize(ByVal sPath As String, _
                          ByVal sUniqueID As String, _
                          ByVal nEnterTrades As CBlockStops.enumEnterTrades, _
                          ByVal nEntryExecution As CBlockStops.enumEntryExecution, _
                          ByVal nOptimizeEntryBy As enuCalculationType, _
                          ByVal nExitExecution As CBlockStops.enumExitExecution, _
                          ByVal nOptimizeExitsBy As enuCalculationType, _
                          ByVal nReEntryExecution As CBlockStops.enumReEntryExecution, _
                          ByVal nOptimizeReEntryBy As enuCalculationType, _
                          ByVal dtStops As DataTable, _
                          ByVal dtParameters As DataTable, _
                          ByVal dtEntryParameters As DataTable, _
                          ByVal dtReEntryParameters As DataTable, _
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        Dim oIni As CIni
        Dim bAdvancedStrategies As Boolean

        oIni = New CIni(sPath, sUniqueID)

        ' Path and ID are stored before InitGrids, which opens its own CIni from these fields.
        msPath = sPath
        msUniqueID = sUniqueID

        ' Read once and passed both to the exit control and to the column-disabling step below.
        bAdvancedStrategies = goSecurity.AuthorizedRunAdvancedStrategies

        ctlStops.Initialize(nExitExecution, nOptimizeExitsBy, dtStops, dtParameters, bAdvancedStrategies, True, delAddParam)

        mdtEntryParameters = dtEntryParameters
        mdtReEntryParameters = dtReEntryParameters

        ' InitGrids runs before InitData, so columns are set up and layouts loaded before the
        ' grids are bound to the views.
        InitGrids()

        InitData()

        ' InitData must come first, because setting Checked here raises the option handlers, which
        ' write RowFilter on the views that InitData creates.
        InitExecution(nEnterTrades, nEntryExecution, nOptimizeEntryBy, nExitExecution, nOptimizeExitsBy, nReEntryExecution, nOptimizeReEntryBy)

        ' Restores the tab shown when the form last closed, defaulting to index 1.
        tabOrders.SelectedIndex = oIni.LoadData("General", "LastTabDisplayed", 1)

        oIni.Dispose()

        ' Without advanced-strategy authorization, the optimization columns of both parameter
        ' grids are disabled.
        If bAdvancedStrategies = False Then
            DisableColumn(tdbEntryParameters, "Optimize")
            DisableColumn(tdbEntryParameters, "Min Value")
            DisableColumn(tdbEntryParameters, "Max Value")
            DisableColumn(tdbEntryParameters, "Increment")

            DisableColumn(tdbReEntryParameters, "Optimize")
            DisableColumn(tdbReEntryParameters, "Min Value")
            DisableColumn(tdbReEntryParameters, "Max Value")
            DisableColumn(tdbReEntryParameters, "Increment")
        End If

        ' The Signal Watch Level option is only offered when SWLvls.mdb exists under the user
        ' application path.
        optEntrySWLevel.Visible = FileExists(UserAppPath & "\SWLvls.mdb")

        ' In parameter mode every entry and re-entry frame is disabled. Exits get the delegate
        ' through ctlStops.Initialize instead.
        If Not delAddParam Is Nothing Then
            fraEnterTrades.Enabled = False
            fraEntryExecution.Enabled = False
            fraEntryOptimization.Enabled = False
            fraEntryParameters.Enabled = False

            fraReEntryExecution.Enabled = False
            fraReEntryOptimization.Enabled = False
            fraReEntryParameters.Enabled = False
        End If
    End Sub

    Private Sub InitExecution(ByVal nEntryTrades As CBlockStops.enumEnterTrades, _
                              ByVal nEntryExecution As CBlockStops.enumEntryExecution, _
                              ByVal nOptimizeEntryBy As enuCalculationType, _
                              ByVal nExitExecution As CBlockStops.enumExitExecution, _
                              ByVal nOptimizeExitsBy As enuCalculationType, _
                              ByVal nReEntryExecution As CBlockStops.enumReEntryExecution, _
                              ByVal nOptimizeReEntryBy As enuCalculationType)
        ' A value outside the listed cases leaves the option buttons as they already are.
        Select Case nEntryTrades
            Case CBlockStops.enumEnterTrades.enuLongs
                optEnterLongs.Checked = True

            Case CBlockStops.enumEnterTrades.enuShorts
                optEnterShorts.Checked = True

            Case CBlockStops.enumEnterTrades.enuBoth
                optEnterBoth.Checked = True

        End Select

        Select Case nEntryExecution
            Case CBlockStops.enumEntryExecution.enuMarketOnClose
                optEntryMarketOnClose.Checked = True

            Case CBlockStops.enumEntryExecution.enuMarketOnOpen
                optEntryMarketOnOpen.Checked = True

            Case CBlockStops.enumEntryExecution.enuMarketRange
                optEntryMarketRange.Checked = True

            Case CBlockStops.enumEntryExecution.enuLimitRange
                optEntryMarketLimit.Checked = True

            Case CBlockStops.enumEntryExecution.enuSWLevel
                optEntrySWLevel.Checked = True

        End Select

        ' Selects the stored optimization metric in the entry combo box.
        ctlOptimizationMetrics.SetOptimizeByComboBox(cmbOptimizeEntryBy, nOptimizeEntryBy)

        Select Case nReEntryExecution
            Case CBlockStops.enumReEntryExecution.enuNone
                optReentryNone.Checked = True

            Case CBlockStops.enumReEntryExecution.enuReEnter
                optReentryReenter.Checked = True

            Case CBlockStops.enumReEntryExecution.enuReverse
                optReentryReverse.Checked = True

        End Select

        ctlOptimizationMetrics.SetOptimizeByComboBox(cmbOptimizeReEntryBy, nOptimizeReEntryBy)
    End Sub

    Private Sub InitGrids()
        Dim oIni As CIni
        Dim aStopWidths() As Integer
        Dim aParamWidths() As Integer
        Dim aEntryParamWidths() As Integer
        Dim aReEntryParamWidths() As Integer

        oIni = New CIni(msPath, msUniqueID)

        ' Each array holds six widths and goes to LoadGrid together with its matching grid.
        aStopWidths = New Integer() {42, 42, 70, 1, 1, 1}
        aParamWidths = New Integer() {110, 32, 32, 32, 32, 40}
        aEntryParamWidths = New Integer() {120, 32, 32, 32, 32, 30}
        aReEntryParamWidths = New Integer() {110, 32, 32, 32, 32, 40}

        ' Only the form's own grids are set up here. The exit control's grids receive only their
        ' saved layouts.
        InitGrid(tdbEntryParameters)
        InitGrid(tdbReEntryParameters)

        LoadGrid(oIni, ctlStops.tdbStops, aStopWidths)
        LoadGrid(oIni, ctlStops.tdbParameters, aParamWidths)
        LoadGrid(oIni, tdbEntryParameters, aEntryParamWidths)
        LoadGrid(oIni, tdbReEntryParameters, aReEntryParamWidths)

        oIni.Dispose()

        moGridEntryParameters = New CGrid(tdbEntryParameters, CGrid.enuMultiSelect.None, False)
        moGridReEntryParameters = New CGrid(tdbReEntryParameters, CGrid.enuMultiSelect.None, False)

        ' Locks the Parameter index column so users can change values but not the slot number that
        ' ties a row to a rule parameter.
        tdbEntryParameters.Splits(0).DisplayColumns("Parameter").Locked = True
        tdbReEntryParameters.Splits(0).DisplayColumns("Parameter").Locked = True
    End Sub

    Private Sub InitData()
        ' The view wraps the caller's table. Setting it as the data source with the third argument
        ' True binds the grid to it.
        mdvEntryParameters = New DataView(mdtEntryParameters)
        tdbEntryParameters.SetDataBinding(mdvEntryParameters, "", True)

        mdvReEntryParameters = New DataView(mdtReEntryParameters)
        tdbReEntryParameters.SetDataBinding(mdvReEntryParameters, "", True)
    End Sub

    Private Sub ResetEntryParameters()
        Dim oRow As DataRowView
        Dim oIndicator As CIndicatorBase
        Dim iParam As Integer

        ' Clears the filter so the delete loop sees every row, not just the visible ones. Each
        ' Delete removes the row from the view's count, which ends the loop.
        mdvEntryParameters.RowFilter = ""
        While mdvEntryParameters.Count > 0
            mdvEntryParameters(0).Delete()
        End While

        ' The default entry rows come from the Highest High Price indicator in the global
        ' indicator collection.
        oIndicator = CVotingEngineLib.CreateIndicatorObject(gcolAllIndicators("Highest High Price"))

        ' The two TimeBoundary rows take indices 0 and 1, as the block's new tables hold them.
        For iParam = 0 To 1
            oRow = mdvEntryParameters.AddNew
            oRow("EntryRule") = "TimeBoundary"
            oRow("Parameter") = iParam
            oRow("ParameterName") = IIf(iParam = 0, "Minutes After Open", "Minutes Before Close")
            oRow("Optimize") = False
            oRow("MinValue") = 0
            oRow("MaxValue") = 90
            oRow("Increment") = 10
            oRow("DefaultValue") = 0
            oRow.EndEdit()
        Next iParam

        ' One row per indicator parameter, indexed from 2 and stored under the indicator's own
        ' name as EntryRule.
        For iParam = 0 To oIndicator.NumParameters - 1
            oRow = mdvEntryParameters.AddNew
            oRow("EntryRule") = oIndicator.Name
            oRow("Parameter") = iParam + 2
            oRow("ParameterName") = oIndicator.ParameterName(iParam)
            oRow("Optimize") = oIndicator.ParameterOptimized(iParam)
            oRow("MinValue") = oIndicator.ParameterMinValue(iParam)
            oRow("MaxValue") = oIndicator.ParameterMaxValue(iParam)
            oRow("Increment") = oIndicator.ParameterIncrementValue(iParam)
            oRow("DefaultValue") = oIndicator.ParameterFixedValue(iParam)
            oRow.EndEdit()
        Next iParam

        ' The Time Limit row takes the next index. For example, an indicator with 2 parameters
        ' uses 2 and 3, and Time Limit gets 4.
        oRow = mdvEntryParameters.AddNew
        oRow("EntryRule") = oIndicator.Name
        oRow("Parameter") = oIndicator.NumParameters + 2
        oRow("ParameterName") = "Time Limit"
        oRow("Optimize") = False
        oRow("MinValue") = 1
        oRow("MaxValue") = 20
        oRow("Increment") = 1
        oRow("DefaultValue") = 5
        oRow.EndEdit()

        ' Re-applies the filter for the current entry option, since it was cleared above.
        optEntryCheckedChanged(Nothing, EventArgs.Empty)
    End Sub

    Private Sub ResetReEntryParameters()
        Dim oRow As DataRowView

        ' Clears the filter so all rows are deleted, as in ResetEntryParameters.
        mdvReEntryParameters.RowFilter = ""
        While mdvReEntryParameters.Count > 0
            mdvReEntryParameters(0).Delete()
        End While

        ' Three rows with Parameter indices 0, 1 and 2: N-Times, Max Loss and Time Limit.
        oRow = mdvReEntryParameters.AddNew
        oRow("ReEntryRule") = "ReEntry"
        oRow("Parameter") = 0
        oRow("ParameterName") = "N-Times"
        oRow("Optimize") = False
        oRow("MinValue") = 0
        oRow("MaxValue") = 3
        oRow("Increment") = 1
        oRow("DefaultValue") = 1
        oRow.EndEdit()

        oRow = mdvReEntryParameters.AddNew
        oRow("ReEntryRule") = "ReEntry"
        oRow("Parameter") = 1
        oRow("ParameterName") = "Max Loss"
        oRow("Optimize") = False
        oRow("MinValue") = 1
        oRow("MaxValue") = 5
        oRow("Increment") = 1
        oRow("DefaultValue") = 1
        oRow.EndEdit()

        oRow = mdvReEntryParameters.AddNew
        oRow("ReEntryRule") = "ReEntry"
        oRow("Parameter") = 2
        oRow("ParameterName") = "Time Limit"
        oRow("Optimize") = False
        oRow("MinValue") = 1
        oRow("MaxValue") = 20
        oRow("Increment") = 1
        oRow("DefaultValue") = 5
        oRow.EndEdit()

        ' Repeats the rule of optReentryCheckedChanged so the new rows stay hidden when None is
        ' selected.
        mdvReEntryParameters.RowFilter = IIf(optReentryReenter.Checked Or optReentryReverse.Checked, "", "ReEntryRule='blah'")
    End Sub

    Friend Sub GetValues(ByRef nEntryTrades As CBlockStops.enumEnterTrades, _
                         ByRef nEntryExecution As CBlockStops.enumEntryExecution, _
                         ByRef nOptimizeEntryBy As enuCalculationType, _
                         ByRef nExitExecution As CBlockStops.enumExitExecution, _
                         ByRef nOptimizeExitsBy As enuCalculationType, _
                         ByRef nReEntryExecution As CBlockStops.enumReEntryExecution, _
                         ByRef nOptimizeReEntryBy As enuCalculationType)
        ' Exit settings come from the embedded control. The entry and re-entry values are read
        ' from this form's controls.
        ctlStops.GetValues(nExitExecution, nOptimizeExitsBy)

        ' Select Case True takes the first checked option. If none is checked, the ByRef argument
        ' keeps the value the caller passed in.
        Select Case True
            Case optEnterLongs.Checked
                nEntryTrades = CBlockStops.enumEnterTrades.enuLongs

            Case optEnterShorts.Checked
                nEntryTrades = CBlockStops.enumEnterTrades.enuShorts

            Case optEnterBoth.Checked
                nEntryTrades = CBlockStops.enumEnterTrades.enuBoth

        End Select

        Select Case True
            Case optEntryMarketOnClose.Checked
                nEntryExecution = CBlockStops.enumEntryExecution.enuMarketOnClose

            Case optEntryMarketOnOpen.Checked
                nEntryExecution = CBlockStops.enumEntryExecution.enuMarketOnOpen

            Case optEntryMarketRange.Checked
                nEntryExecution = CBlockStops.enumEntryExecution.enuMarketRange

            Case optEntryMarketLimit.Checked
                nEntryExecution = CBlockStops.enumEntryExecution.enuLimitRange

            Case optEntrySWLevel.Checked
                nEntryExecution = CBlockStops.enumEntryExecution.enuSWLevel

        End Select

        ' Reads the selected optimization metric back from the entry combo box.
        nOptimizeEntryBy = ctlOptimizationMetrics.GetOptimizeByComboBoxValue(cmbOptimizeEntryBy)

        Select Case True
            Case optReentryNone.Checked
                nReEntryExecution = CBlockStops.enumReEntryExecution.enuNone

            Case optReentryReenter.Checked
                nReEntryExecution = CBlockStops.enumReEntryExecution.enuReEnter

            Case optReentryReverse.Checked
                nReEntryExecution = CBlockStops.enumReEntryExecution.enuReverse
        End Select

        nOptimizeReEntryBy = ctlOptimizationMetrics.GetOptimizeByComboBoxValue(cmbOptimizeReEntryBy)
    End Sub

    Private Function ValidateInput() As Boolean
        ' Only the exit control is checked here. Entry and re-entry cells are checked one at a
        ' time as they are edited, in the BeforeColUpdate handlers.
        If ctlStops.ValidateInput() = False Then Return False

        Return True
    End Function
End Class
