' Event handlers for the trade plan editor control. They translate captions, restore grid column
' widths the first time the control is shown, and react to edits in the plan grid, the
' virtual-conditions grid, the stop-parameter grid and the order-setting controls. Edits are
' written back into the steps and conditions of moTradePlan. Most handlers first call
' GetCurrentSelections for the zero-based step and condition; a condition number below zero means
' a step row or no condition. The shared mbInit flag stops handlers from reacting while code fills
' controls, and handlers finish by calling UpdateAllOrders, UpdateStopData or ConditionDataChanged
' so that the plan reflects the edit.
Option Strict Off
Option Explicit On

Imports C1.Win.C1TrueDBGrid

Imports CallaRo
Imports CallaRo.GardaRixHandler

Imports QuariRex
Imports PelviLix
Imports PelviLix.CGrid
Imports PelviLix.CIni
Imports PelviLix.CUtility
Imports PelviLix.modAppUtils
Imports PelviLix.modDBUtils
Imports PelviLix.RoutineID
Imports PelviLix.StackUtilities

Imports System.Runtime.InteropServices

Imports CallaRo.modLocalize

Partial Public Class ctlTradePlanEditor
    Inherits CallaRo.ctlBase

    ''' <summary>
    ''' Gives every frame, label, option, check box and button caption, and the listed tooltips, the
    ''' result of TL applied to its English text; it is reached through the ctlBase override rather
    ''' than called from this file.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        fraTradePlanView.Text = TL("Trade Plan View")
        fraVirtuals.Text = TL("Virtual Conditions")
        fraStopParams.Text = TL("Stop Parameters")
        fraAdjustEntryStop.Text = TL("Adjust entry stop level based on:")
        lblPriorBar.Text = TL("Prior Bar:")
        lblCurrentBar.Text = TL("Current Bar:")
        fraAdjustStop.Text = TL("Adjust stop after entry  based on:")
        optHighLowPrice.Text = TL("High\Low Prices")
        optClosePrice.Text = TL("Close Prices")
        optEntryHighLow.Text = TL("High\Low Price")
        optEntryClose.Text = TL("Close Price")
        optEntryEntry.Text = TL("Entry Price")
        optEntryOpen.Text = TL("Open Price")
        fraThresholdStop.Text = TL("Threshold setting:")
        optUseThreshold.Text = TL("Use Threshold")
        optIgnoreThreshold.Text = TL("Ignore Threshold")
        fraTestStop.Text = TL("Test stop against:")
        optTestBar.Text = TL("Entire Bar")
        optTestTick.Text = TL("Last Price")
        lblVirtualUnits.Text = TL("Units:")
        chkVirtualBrokerStop.Text = TL("Use enabled stop as a broker stop.")
        cmdOrderAdd.Text = TL("Add Order")
        chkCloseAll.Text = TL("Close all positions for symbol when plan completes.")
        lblNoOrders.Text = TL("There are no orders to display for the current selection.")

        ttMain.SetToolTip(tdbTPView, TL("Trade Plan display of steps and their conditions."))
        ttMain.SetToolTip(tdbVirtuals, TL("All available virtual conditions to add to trade plan."))
        ttMain.SetToolTip(tdbStopParams, TL("Parameters for the selected virtual condition above."))
        ttMain.SetToolTip(optHighLowPrice, TL("Use high\low prices to adjust stop level."))
        ttMain.SetToolTip(optClosePrice, TL("Use close prices to adjust stop level."))
        ttMain.SetToolTip(cmbVirtualUnits, TL("Available units that level can be calculated from."))
    End Sub

    Private Sub ctlTradePlanEditor_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Dim oIni As CIni
        ' Default column widths handed to LoadGrid, one entry per column in grid order;
        ' tdbTPView's list holds nine entries and tdbVirtuals' holds three.
        Dim alTradePlanView() As Integer = {31, 136, 356, 29, 0, 0, 0, 0, 0}
        Dim alTradePlanVirtuals() As Integer = {50, 162, 34}
        Dim alTradePlanStops() As Integer = {140, 70}
        Dim alOrderColumns() As Integer = {45, 70, 48, 386, 24}

        ' In the designer the control must not open the brokerage INI store, so layout loading is
        ' skipped there.
        If DesignMode Then Exit Sub

        ' mbSizeInfoSet makes the stored layout load only on the first time the control becomes
        ' visible, so hiding and showing it later does not undo column sizes the user changed
        ' since.
        If Visible AndAlso Not mbSizeInfoSet Then
            oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

            LoadGrid(oIni, tdbTPView, alTradePlanView)
            LoadGrid(oIni, tdbVirtuals, alTradePlanVirtuals)
            LoadGrid(oIni, tdbStopParams, alTradePlanStops)

            ' The bottom panel's stored height comes from the editor section, with the current
            ' height passed as the last argument to LoadData.
            pnlBottom.Height = oIni.LoadData(INI_SECTION_EDITOR, INI_ITEM_PANEL_HEIGHT, pnlBottom.Height)

            ' The INI object is disposed before the flag is set, and it is created fresh for each
            ' load.
            oIni.Dispose()

            mbSizeInfoSet = True
        End If
    End Sub

    ''' <summary>
    ''' Only ever narrows fraVirtuals, and only when its right edge has reached fraStopParams.
    ''' Example: Left 10 and Width 300 against fraStopParams.Left 320 gives 310 &lt; 320, so the
    ''' handler exits; with Width 320 the edge is 330, so Width becomes 320 - 10 - Margin.Left (3
    ''' gives 307).
    ''' </summary>
    Private Sub ctlTradePlanEditor_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If fraVirtuals.Left + fraVirtuals.Width < fraStopParams.Left Then Exit Sub

        fraVirtuals.Width = fraStopParams.Left - fraVirtuals.Left - fraStopParams.Margin.Left
    End Sub

    '   Change properties of other controls on the form based on the current tab
    '
    Private Sub tabCondition_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabCondition.SelectedIndexChanged
        SetupTabs()
    End Sub

    Private Sub flpOrders_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles flpOrders.Layout
        ' An empty panel has nothing to size; only the first child control is resized below.
        If flpOrders.Controls.Count = 0 Then Exit Sub

        ' Without a horizontal scroll bar, the scroll bar's width is added back onto the display
        ' width, so the first order control stretches under where a vertical bar would sit.
        If flpOrders.HorizontalScroll.Visible Then
            flpOrders.Controls(0).Width = flpOrders.DisplayRectangle.Width
        Else
            flpOrders.Controls(0).Width = flpOrders.DisplayRectangle.Width + SystemInformation.VerticalScrollBarWidth
        End If
    End Sub

    '   Handle event to display edit options search space form
    '
    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        Dim oForm As frmOptionSearchSpace
        Dim result As DialogResult

        oForm = New frmOptionSearchSpace()
        ' The dialog is sized to the plan's current leg count before the current search settings
        ' are copied into it.
        oForm.Initialize(moTradePlan.LegCount())

        oForm.SetValues(moTradePlan.OptionSearchSettings)
        result = oForm.ShowDialog(Me)
        ' Settings are copied back into moTradePlan only on OK, so Cancel leaves
        ' OptionSearchSettings exactly as they were.
        If result = DialogResult.OK Then
            oForm.GetValues(moTradePlan.OptionSearchSettings)
        End If
        oForm.Dispose()
    End Sub

    '   Handle event to display edit options finder settings form
    '
    Private Sub cmdSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSettings.Click
        Dim oForm As frmOptionFinderSettings
        Dim result As DialogResult

        oForm = New frmOptionFinderSettings()
        ' A non-empty msStrategy opens the dialog for that strategy with True; otherwise it is
        ' opened for the plan's TradePlanBase with False.
        If msStrategy.Length <> 0 Then
            oForm.Initialize(msStrategy, True)
        Else
            oForm.Initialize(moTradePlan.TradePlanBase, False)
        End If

        oForm.SetValues(moTradePlan.OptionFinderSettings)
        result = oForm.ShowDialog(Me)
        ' As with the search dialog, OptionFinderSettings change only when the user confirms with
        ' OK.
        If result = DialogResult.OK Then
            oForm.GetValues(moTradePlan.OptionFinderSettings)
        End If
        oForm.Dispose()

    End Sub

    Private Sub chkMultiLegOrder_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMultiLegOrder.CheckedChanged
        Dim oOrderContol As ctlOrder
        Dim lngOrderIndex As Integer

        ' Pushes the multi-leg setting into each order control in mlistOrderContols before the
        ' panel is redrawn and every order is rebuilt from the controls.
        For lngOrderIndex = 0 To mlistOrderContols.Count - 1
            oOrderContol = mlistOrderContols.Item(lngOrderIndex)
            oOrderContol.SetMultiLeg(chkMultiLegOrder.Checked)
        Next lngOrderIndex

        flpOrders.Refresh()
        UpdateAllOrders()
    End Sub

    Private Sub OrderData_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStopTimeLimit.KeyPress, txtLimitLevel.KeyPress
        Dim oControl As TextBox

        oControl = DirectCast(sender, TextBox)

        ' Character codes 45 through 57 (minus, period, slash and the digits 0 to 9) pass through;
        ' outside that range only backspace (8) and comma (44) are accepted. Example: typing "a"
        ' (97) sets Handled, so the key is dropped. Text that still is not a number is caught by
        ' the Validating handlers below.
        If (Asc(e.KeyChar) < 45) Or (Asc(e.KeyChar) > 57) Then
            If Not Asc(e.KeyChar) = 8 And _
               Not Asc(e.KeyChar) = 46 And _
               Not Asc(e.KeyChar) = 44 Then e.Handled = True
        End If

        oControl.Focus()
    End Sub

    Private Sub cmbOrderTypes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOrderTypes.SelectedIndexChanged
        ' Limit level, limit units and stop time limit are editable only while the first order
        ' type in the combo is selected.
        txtLimitLevel.Enabled = cmbOrderTypes.SelectedIndex = 0
        cmbLimitUnits.Enabled = cmbOrderTypes.SelectedIndex = 0
        txtStopTimeLimit.Enabled = cmbOrderTypes.SelectedIndex = 0
        ' The Nothing check avoids calling ToString when no unit is chosen yet; offsets stay
        ' enabled only for units other than points and price.
        If Not (cmbLimitUnits.SelectedItem Is Nothing) Then
            cmbLimitOffsets.Enabled = cmbOrderTypes.SelectedIndex = 0 AndAlso cmbLimitUnits.SelectedItem.ToString <> COrderUtils.OffsetUnitToString(IOrder.enuOffsetUnit.kPoints) AndAlso
                                                                                                              cmbLimitUnits.SelectedItem.ToString <> COrderUtils.OffsetUnitToString(IOrder.enuOffsetUnit.kPrice)
        End If
        UpdateAllOrders()
    End Sub

    Private Sub cmbOrderTIFs_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOrderTIFs.SelectedIndexChanged
        UpdateAllOrders()
    End Sub

    Private Sub cmbLimitUnits_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLimitUnits.SelectedIndexChanged
        ' During initialization the combo is being filled, so nothing is recomputed; after that a
        ' unit is expected to be selected because SelectedItem is used without a check.
        If mbInit Then Exit Sub

        cmbLimitOffsets.Enabled = cmbLimitUnits.SelectedItem.ToString() <> COrderUtils.OffsetUnitToString(IOrder.enuOffsetUnit.kPoints) AndAlso
                                                    cmbLimitUnits.SelectedItem.ToString() <> COrderUtils.OffsetUnitToString(IOrder.enuOffsetUnit.kPrice)
        UpdateAllOrders()
    End Sub

    Private Sub cmbLimitOffsets_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLimitOffsets.SelectedIndexChanged
        UpdateAllOrders()
    End Sub

    Private Sub txtLimitLevel_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtLimitLevel.Validating
        Dim oControl As TextBox

        If mbInit Then Exit Sub

        oControl = DirectCast(sender, TextBox)

        ' Cancelling keeps focus in the box, and Undo puts back the last accepted text; only a
        ' numeric value reaches UpdateAllOrders.
        e.Cancel = Not IsNumeric(oControl.Text)

        If e.Cancel Then
            oControl.Undo()
        Else
            UpdateAllOrders()
        End If
    End Sub

    Private Sub txtStopTimeLimit_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtStopTimeLimit.Validating
        Dim oControl As TextBox

        If mbInit Then Exit Sub

        oControl = DirectCast(sender, TextBox)

        e.Cancel = Not IsNumeric(oControl.Text)
        ' Beyond being numeric, the limit must not be negative. Example: "-5" passes IsNumeric,
        ' but CInt gives -5 < 0, so it is cancelled and undone; "2.6" passes because CInt rounds
        ' it to 3.
        If Not e.Cancel Then e.Cancel = CInt(oControl.Text) < 0

        If e.Cancel Then
            oControl.Undo()
        Else
            UpdateAllOrders()
        End If
    End Sub

    Private Sub moGridTradePlan_SelectionChanged() Handles moGridTradePlan.SelectionChanged
        ' A new row in the plan grid can switch between a step and a condition, so the tabs are
        ' rebuilt exactly as they are on a tab change.
        SetupTabs()
    End Sub

    Private Sub tdbTPView_FormatText(ByVal sender As Object, ByVal e As FormatTextEventArgs) Handles tdbTPView.FormatText
        Dim lngStepNumber As Integer
        Dim lngConditionNumber As Integer
        Dim lngNext As Integer

        ' Negative rows (such as the add-new row) carry no data to format.
        If e.Row < 0 Then Exit Sub

        lngStepNumber = CInt(tdbTPView.Columns("StepNumber").CellValue(e.Row))
        lngConditionNumber = CInt(tdbTPView.Columns("ConditionNumber").CellValue(e.Row))
        ' Next is read only for condition rows; step rows leave lngNext at 0.
        If lngConditionNumber >= 0 Then lngNext = CInt(tdbTPView.Columns("Next").CellValue(e.Row))

        Select Case e.Column.DataField.ToUpper
            Case "STEP"
                ' Step rows show the one-based step number in the Step column; condition rows
                ' leave it blank.
                If lngConditionNumber >= 0 Then
                    e.Value = ""
                Else
                    e.Value = (lngStepNumber + 1).ToString
                End If
            Case "NEXT"
                If lngConditionNumber >= 0 Then
                    ' A stored Next of 0 or less is shown as "End", so step index 0 can never be
                    ' shown as a target. Example: a stored 2 is shown as "3".
                    If lngNext > 0 Then
                        e.Value = (lngNext + 1).ToString
                    Else
                        e.Value = TL("End")
                    End If
                Else
                    e.Value = ""
                End If
        End Select

    End Sub

    Private Sub tdbTPView_FetchRowStyle(ByVal sender As Object, ByVal e As FetchRowStyleEventArgs) Handles tdbTPView.FetchRowStyle
        ' Locked rows take LOCKED_COLOR ahead of anything else; among unlocked rows only step rows
        ' (ConditionNumber < 0) get STEPCOLOR, and condition rows keep the grid's default.
        If CBool(tdbTPView.Columns("Locked").CellValue(e.Row)) Then
            e.CellStyle.BackColor = LOCKED_COLOR
        Else
            Select Case CInt(tdbTPView.Columns("ConditionNumber").CellValue(e.Row))
                Case Is < 0
                    e.CellStyle.BackColor = STEPCOLOR
            End Select
        End If
    End Sub

    Private Sub tdbTPView_FetchCellStyle(ByVal sender As Object, ByVal e As FetchCellStyleEventArgs) Handles tdbTPView.FetchCellStyle
        Dim lngStepNumber As Integer
        Dim lngConditionNumber As Integer
        Dim sCode As String = ""
        Dim bValid As Boolean
        Dim eValidationError As ITradePlan.enuValidationError

        lngStepNumber = CInt(tdbTPView.Columns("StepNumber").CellValue(e.Row))
        lngConditionNumber = CInt(tdbTPView.Columns("ConditionNumber").CellValue(e.Row))

        Dim bOrdersSummaryColumn As Boolean = StrComp(e.Column.DataColumn.DataField, "ORDERSSUMMARY", vbTextCompare) = 0
        Dim bNextColumn As Boolean = StrComp(e.Column.DataColumn.DataField, "NEXT", vbTextCompare) = 0

        ' Only condition rows are validated, and the validation runs again for every cell painted
        ' on that row.
        If lngConditionNumber >= 0 Then
            moTradePlan.ValidateCondition(moTradePlan.SymbolType, lngStepNumber, lngConditionNumber, moOrderSupport, bValid, eValidationError, sCode)

            ' A failing condition colours only the cell tied to its error: OrdersSummary for
            ' kNoOrders, Next for kCycleError. Other errors leave the row unmarked.
            If (bOrdersSummaryColumn And eValidationError = ITradePlan.enuValidationError.kNoOrders) Or (bNextColumn And eValidationError = ITradePlan.enuValidationError.kCycleError) Then
                e.CellStyle.BackColor = INVALIDCOLOR
            End If
        End If
    End Sub

    Private Sub tdbTPView_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles tdbTPView.MouseUp
        Dim lngStepNumber As Integer
        Dim lngConditionNumber As Integer
        Dim bLocked As Boolean

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            GetCurrentSelections(lngStepNumber, lngConditionNumber, bLocked)

            ' Delete Step shows only for an unlocked step row; a step number of -1 means nothing
            ' is selected.
            mnuDeleteStep.Visible = (lngStepNumber > -1) AndAlso (lngConditionNumber = -1) AndAlso Not bLocked
            ' Remove Condition shows only for an unlocked condition row whose condition has no
            ' submitted orders.
            If lngStepNumber >= 0 And lngConditionNumber >= 0 Then mnuRemoveCondition.Visible = Not (bLocked) AndAlso Not (moTradePlan.Steps.Item(lngStepNumber).Conditions.Item(lngConditionNumber).SubmittedOrders().Count > 0) Else mnuRemoveCondition.Visible = False

            ' No menu appears for locked rows, or while mdelAddParam is set (parameter-picking
            ' mode, see tdbStopParams_MouseUp).
            If Not bLocked AndAlso mdelAddParam Is Nothing Then
                mnuTradePlan.Show(tdbTPView, New Point(e.X, e.Y))
            End If
        End If
    End Sub

    Private Sub tdbTPView_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbTPView.BeforeColUpdate
        Dim lngCurrentNumber As Integer
        Dim bLocked As Boolean
        Dim lngConditionNumber As Integer

        ' The row is read from mdtTradePlan by the grid's Bookmark, so grid rows and table rows
        ' must stay in the same order.
        lngCurrentNumber = CInt(mdtTradePlan.Rows(tdbTPView.Bookmark)("StepNumber"))
        lngConditionNumber = CInt(mdtTradePlan.Rows(tdbTPView.Bookmark)("ConditionNumber"))
        bLocked = CBool(mdtTradePlan.Rows(tdbTPView.Bookmark)("Locked"))

        If lngConditionNumber >= 0 Then
            If StrComp(e.Column.DataColumn.DataField, "NEXT", vbTextCompare) = 0 Then
                If bLocked Then
                    MsgBox(TL("This condition cannot be edited due to an order being submitted for it."), MsgBoxStyle.Information, TL("Condition Locked"))
                    e.Cancel = True
                Else
                    ' Turns the one-based step the user typed into the stored zero-based value,
                    ' with 0 meaning end. Example on the second step (lngCurrentNumber 1): 5
                    ' becomes 4; 1, 0 or "x" become 0; 2 (its own step) becomes 0.
                    If Not IsNumeric(e.Column.DataColumn.Value) Then
                        e.Column.DataColumn.Value = 0
                    ElseIf Not CInt(e.Column.DataColumn.Value) > 1 Then
                        e.Column.DataColumn.Value = 0
                    ElseIf CInt(e.Column.DataColumn.Value) = lngCurrentNumber + 1 Then
                        e.Column.DataColumn.Value = 0
                    Else
                        e.Column.DataColumn.Value = CInt(e.Column.DataColumn.Value) - 1
                    End If
                End If
            End If
        Else
            ' Step rows have no Next target, so any edit made on them is stored as 0.
            e.Column.DataColumn.Value = 0
        End If
    End Sub

    Private Sub tdbTPView_AfterColUpdate(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbTPView.AfterColUpdate
        Dim lngStepNumber As Integer
        Dim lngConditionNumber As Integer
        Dim bLocked As Boolean

        ' A negative Bookmark means no data row was edited.
        If tdbTPView.Bookmark < 0 Then Exit Sub

        lngStepNumber = CInt(mdtTradePlan.Rows(tdbTPView.Bookmark)("StepNumber"))
        lngConditionNumber = CInt(mdtTradePlan.Rows(tdbTPView.Bookmark)("ConditionNumber"))
        NextStepUpdated(lngStepNumber, lngConditionNumber, True)

        ' The step and condition from the table are used for NextStepUpdated; fresh selections are
        ' then read so that the redrawn plan reselects the same row.
        GetCurrentSelections(lngStepNumber, lngConditionNumber, bLocked)
        DisplayTradePlan(moTradePlan, moOrderSupport.DefaultRoute, lngStepNumber, lngConditionNumber)
    End Sub

    Private Sub lblLinkVirtualsInfo_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblLinkVirtualsInfo.LinkClicked
        ' Opens the help page under the application folder's HTML directory through the shell,
        ' using show command 1.
        ShellExecute(0, Nothing, AppPath() & "\HTML\Virtual_Conditions.htm", Nothing, Nothing, 1)
    End Sub

    Private Sub tdbVirtuals_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbVirtuals.EnabledChanged
        ' The grid background doubles as the enabled indicator: white when usable, LOCKED_COLOR
        ' when disabled.
        If tdbVirtuals.Enabled Then
            tdbVirtuals.Splits.Item(0).Style.BackColor = System.Drawing.Color.White
        Else
            tdbVirtuals.Splits.Item(0).Style.BackColor = LOCKED_COLOR
        End If
    End Sub

    Private Sub tdbStopParams_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbStopParams.EnabledChanged
        If tdbStopParams.Enabled Then
            tdbStopParams.Splits.Item(0).Style.BackColor = System.Drawing.Color.White
        Else
            tdbStopParams.Splits.Item(0).Style.BackColor = LOCKED_COLOR
        End If
    End Sub

    '   Displays stop data for the selected condition
    '
    Private Sub moGridVirtuals_SelectionChanged() Handles moGridVirtuals.SelectionChanged
        Dim bEnabled As Boolean

        ' mbInit blocks re-entry and, while set, keeps the combo, option and check-box handlers
        ' from recalculating as ShowVirtualData or ShowVirtualParameters fill the controls.
        If mbInit Then Exit Sub

        mbInit = True

        Try
            If tdbVirtuals.SelectedRows.Count > 0 Then
                Dim oCondition As ITradeCondition
                Dim lngStepNumber As Integer
                Dim lngConditionNumber As Integer
                Dim lngCurrentRow As Integer
                Dim bLocked As Boolean
                Dim sCondition As String

                GetCurrentSelections(lngStepNumber, lngConditionNumber, bLocked)
                ' Exit Sub inside Try still runs Finally, so mbInit is always cleared.
                If lngStepNumber < 0 Or lngConditionNumber < 0 Then Exit Sub
                lngCurrentRow = tdbVirtuals.SelectedRows.Item(0)
                ' The selected grid row must lie within mdvVirtuals, because the row's Enabled and
                ' Condition values are read from that view by index.
                If lngCurrentRow >= 0 And mdvVirtuals.Count > lngCurrentRow Then
                    With moTradePlan.Steps.Item(lngStepNumber)
                        oCondition = .Conditions.Item(lngConditionNumber)
                    End With
                    bEnabled = CBool(mdvVirtuals.Item(lngCurrentRow)("Enabled"))
                    sCondition = CStr(mdvVirtuals.Item(lngCurrentRow)("Condition"))
                    ' An enabled virtual shows the condition's own stored settings; a row that is
                    ' not enabled shows the parameters for the condition name in that row instead.
                    If bEnabled Then
                        ShowVirtualData(oCondition, lngStepNumber, bLocked)
                    Else
                        ShowVirtualParameters(oCondition, sCondition)
                    End If
                End If
            End If
        Finally
            mbInit = False
        End Try
    End Sub

    Private Sub tdbVirtuals_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbVirtuals.BeforeColUpdate
        Dim dvVirtuals As DataView
        Dim drvVirtual As DataRowView

        ' While picking a parameter (mdelAddParam set) the virtuals grid is read-only, so every
        ' edit is cancelled.
        If mdelAddParam Is Nothing Then
            '   Handle disallowing multiple VBA selected in virtual conditions

            If StrComp("ENABLED", e.Column.DataColumn.DataField, vbTextCompare) = 0 Then
                ' Makes Enabled act like a radio button. Before the new value lands, every enabled
                ' row in mdtVirtuals is cleared, so at most the edited row ends up enabled.
                ' Unchecking the enabled row clears all of them.
                dvVirtuals = New DataView(mdtVirtuals)
                dvVirtuals.RowFilter = "[Enabled] = True"

                If dvVirtuals.Count > 0 Then
                    For Each drvVirtual In dvVirtuals
                        drvVirtual("Enabled") = False
                    Next
                End If
            End If
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub tdbVirtuals_AfterColUpdate(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbVirtuals.AfterColUpdate
        If StrComp("ENABLED", e.Column.DataColumn.DataField, vbTextCompare) = 0 Or
           StrComp("SHOW", e.Column.DataColumn.DataField, vbTextCompare) = 0 Then
            ' Commits the row at once for Enabled and Show, so AfterUpdate runs without the user
            ' leaving the row.
            tdbVirtuals.UpdateData()
        End If
    End Sub

    '   Updates the trade plan after the user unchecks one or checks one base stop
    '
    Private Sub tdbVirtuals_AfterUpdate(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbVirtuals.AfterUpdate
        Dim dvCondition As DataView
        Dim lngStepNumber As Integer
        Dim lngConditionNumber As Integer
        Dim oCondition As ITradeCondition
        Dim bLocked As Boolean

        dvCondition = New DataView(mdtVirtuals)

        GetCurrentSelections(lngStepNumber, lngConditionNumber, bLocked)
        If lngStepNumber < 0 Or lngConditionNumber < 0 Then Exit Sub
        oCondition = moTradePlan.Steps.Item(lngStepNumber).Conditions.Item(lngConditionNumber)

        ' After the exclusive edit above, at most one row matches, and item 0 is that row.
        dvCondition.RowFilter = "[Enabled] = True"

        If dvCondition.Count > 0 Then
            Dim sCondition As String

            sCondition = CStr(dvCondition.Item(0)("Condition"))
            ' "No Condition" and "OmniScript" are matched by name, case-insensitively, and carry
            ' no stop object; any other name is looked up in mcolStops to build a base stop.
            If StrComp(sCondition, "No Condition", vbTextCompare) = 0 Then
                oCondition.Stop = Nothing
                oCondition.VirtualType = ITradeCondition.enuVirtualType.kVirtualNone
            ElseIf StrComp(sCondition, "OmniScript", vbTextCompare) = 0 Then
                oCondition.Stop = Nothing
                oCondition.VirtualType = ITradeCondition.enuVirtualType.kOmniScript
            Else
                ' Stop is assigned before GetVirtualParameters runs, and VirtualType is set last.
                oCondition.Stop = moOTUtility.CreateStop(CStr(mcolStops.Item(sCondition)))
                GetVirtualParameters(oCondition)
                oCondition.VirtualType = ITradeCondition.enuVirtualType.kBaseStop
            End If
        Else
            ' With no enabled row, the condition is reset to no virtual at all.
            oCondition.Stop = Nothing
            oCondition.VirtualType = ITradeCondition.enuVirtualType.kVirtualNone
        End If

        dvCondition.Dispose()

        ' Every outcome, including the reset, is reported through ConditionDataChanged.
        ConditionDataChanged(True)
    End Sub

    Private Sub tdbStopParams_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbStopParams.BeforeColUpdate
        Dim oGrid As C1TrueDBGrid

        ' TryCast is used because frmStopParameters wires the same handler to its own grid.
        oGrid = TryCast(sender, C1TrueDBGrid)
        If oGrid Is Nothing Then Exit Sub

        ' Skips the check only when the grid has neither a current row nor a selection.
        If oGrid.Bookmark < 0 AndAlso oGrid.SelectedRows.Count = 0 Then Exit Sub

        ' Parameter values must parse as Single; otherwise the cell goes back to its old value
        ' rather than the edit being cancelled.
        If Not ValidateGridData(e, GetType(Single), oGrid.Columns(e.ColIndex).Text) Then
            oGrid.Columns(e.ColIndex).Text = CStr(e.OldValue)
        End If
    End Sub

    Private Sub tdbStopParams_AfterColUpdate(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbStopParams.AfterColUpdate
        UpdateStopData()
    End Sub

    Private Sub tdbStopParams_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles tdbStopParams.MouseUp
        Dim oGrid As C1TrueDBGrid
        Dim lngStepNumber As Integer
        Dim lngConditionNumber As Integer
        Dim bLocked As Boolean

        oGrid = TryCast(sender, C1TrueDBGrid)
        If oGrid Is Nothing Then Exit Sub

        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            Dim oGrid2 As C1TrueDBGrid
            Dim sCondition As String
            Dim sParameter As String
            Dim foo As String()

            ' A left click matters only in parameter-picking mode, where it hands the clicked
            ' parameter to mdelAddParam.
            If mdelAddParam Is Nothing Then Exit Sub

            GetCurrentSelections(lngStepNumber, lngConditionNumber, bLocked)

            If lngStepNumber < 0 Or lngConditionNumber < 0 Then Exit Sub

            oGrid2 = tdbVirtuals

            sCondition = CStr(oGrid2.Columns("Condition").CellValue(oGrid2.Row))
            sParameter = CStr(oGrid.Columns("Parameter Name").CellValue(oGrid.Row))
            ' Seven-part path: three Nothing slots, one-based "Step n" and "Condition m", the
            ' virtual's name from the virtuals grid's current row, and the parameter name.
            ' Example: step 0, condition 1 gives "Step 1" and "Condition 2".
            foo = {Nothing, Nothing, Nothing, "Step " + (lngStepNumber + 1).ToString, "Condition " + (lngConditionNumber + 1).ToString, sCondition, sParameter}
            mdelAddParam(foo, enuFieldType.kConstant, False, 0, 0, 0)
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' The parameter menu opens only on this control's own grid, not on the grid in
            ' frmStopParameters that shares the handler.
            If oGrid Is tdbStopParams Then
                mnuStopParams.Show(oGrid, New Point(e.X, e.Y))
            End If
        End If
    End Sub

    Private Sub Virtuals_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbVirtualUnits.SelectedIndexChanged
        UpdateStopData()
    End Sub

    ''' <summary>
    ''' Each radio pair lists one member only: checking the other member unchecks this one, which
    ''' still raises CheckedChanged, so either choice triggers UpdateStopData.
    ''' </summary>
    Private Sub Virtuals_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optEntryEntry.CheckedChanged, optEntryOpen.CheckedChanged,
                                                                                                                optEntryClose.CheckedChanged, optEntryHighLow.CheckedChanged,
                                                                                                                optClosePrice.CheckedChanged, optUseThreshold.CheckedChanged,
                                                                                                                chkTestStopInSession.CheckedChanged, optTestBar.CheckedChanged
        UpdateStopData()
    End Sub

    '   Handle auto insertion of broker stop when a base stop is enabled and
    '   user checks the "Use enabled stop as a broker stop" checkbox
    '
    Private Sub chkVirtualBrokerStop_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkVirtualBrokerStop.CheckedChanged
        Dim oConditions As DataView
        Dim oDataRowView As DataRowView
        Dim oOrder As ITradePlanOrder
        Dim bLocked As Boolean
        Dim bIsStopLoss As Boolean
        Dim bHasVirtualDependent As Boolean
        Dim lngStepNumber As Integer
        Dim lngConditionNumber As Integer
        Dim oCondition As ITradeCondition
        Dim oBrokerOrder As ITradePlanOrder
        Dim lngUnderlyerLegID As Integer = moTradePlan.UnderlyerLegID()

        ' Broker stops are placed on the underlying leg, so a plan without one (negative ID) is
        ' ignored.
        If lngUnderlyerLegID < 0 Then Exit Sub

        GetCurrentSelections(lngStepNumber, lngConditionNumber, bLocked)

        If lngStepNumber < 0 OrElse lngConditionNumber < 0 Then Exit Sub

        oCondition = moTradePlan.Steps.Item(lngStepNumber).Conditions.Item(lngConditionNumber)

        ' Only base stops can be mirrored by a broker order.
        If oCondition.VirtualType <> ITradeCondition.enuVirtualType.kBaseStop Then Exit Sub

        oConditions = New DataView(mdtStopOptionsBase)
        ' SQLFixup escapes the stop name for the quoted RowFilter literal; a stop missing from
        ' mdtStopOptionsBase ends the handler.
        oConditions.RowFilter = "[StopName] = '" & SQLFixup(oCondition.StopInfo.sName) & "'"

        oConditions.RowFilter = "[StopName] = '" & SQLFixup(oCondition.StopInfo.sName) & "'"
        If oConditions.Count > 0 Then
            oDataRowView = oConditions.Item(0)
            bIsStopLoss = CBool(oDataRowView("StopLossType"))
        Else
            Exit Sub
        End If

        ' Whether the condition already holds a broker order tied to the virtual decides below
        ' whether anything is added or removed.
        bHasVirtualDependent = COrderUtils.HasVirtualDependent(oCondition, lngUnderlyerLegID, bIsStopLoss)

        If chkVirtualBrokerStop.Checked Then
            If Not bHasVirtualDependent Then
                ' Loops over OrdersCopy while removing from Orders, dropping every order on the
                ' underlying leg before the single broker order is added.
                For Each oOrder In oCondition.OrdersCopy
                    If oOrder.LegID = lngUnderlyerLegID Then oCondition.Orders.Remove(oOrder)
                Next oOrder

                oBrokerOrder = New CTradePlanOrder
                oBrokerOrder.LegID = lngUnderlyerLegID
                ' Option templates get an option-class order, all others an equity-class order,
                ' both as day orders on the default route.
                If moTradePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.kOption Then
                    oBrokerOrder.OrderClass = IOrder.enuOrderClass.kOptionClass
                Else
                    oBrokerOrder.OrderClass = IOrder.enuOrderClass.kEquityClass
                End If
                oBrokerOrder.OrderTIF = IOrder.enuTimeInForce.kDay
                oBrokerOrder.OrderRoute = moOrderSupport.DefaultRoute
                CTradePlanUtils.SetOrderAction(moTradePlan, oBrokerOrder, lngStepNumber)
                oCondition.Orders.Add(oBrokerOrder)

                ' A stop-loss style stop becomes a stop order with a percent stop offset; any
                ' other becomes a limit order with a percent limit offset.
                If bIsStopLoss Then
                    oBrokerOrder.OrderType = IOrder.enuOrderType.kStopOrder
                    oBrokerOrder.StopOffsetUnit = IOrder.enuOffsetUnit.kPercent
                Else
                    oBrokerOrder.OrderType = IOrder.enuOrderType.kLimitOrder
                    oBrokerOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.kPercent
                End If
                ConditionDataChanged(True)
            End If
        Else
            If Not chkVirtualBrokerStop.Checked AndAlso bHasVirtualDependent Then
                ' Unchecking removes every order on the underlying leg, but only when a dependent
                ' order exists.
                For Each oOrder In oCondition.OrdersCopy
                    If oOrder.LegID = lngUnderlyerLegID Then oCondition.Orders.Remove(oOrder)
                Next oOrder

                ConditionDataChanged(True)
            End If
        End If
    End Sub

    Private Sub cmdVirtualDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVirtualDefaults.Click
        Dim sStopName As String
        Dim oStop As CStopBase
        Dim lngParameterIndex As Integer

        If mbInit Then Exit Sub

        With mdvStopParams
            If .Count > 0 Then
                ' The stop name comes from the first parameter row, and a fresh stop of that type
                ' supplies the defaults.
                sStopName = CStr(mdvStopParams.Item(0)("StopName"))
                oStop = moOTUtility.CreateStop(CStr(mcolStops.Item(sStopName)))

                If oStop Is Nothing Then Exit Sub

                ' Writes defaults into rows by parameter index, so the view must hold at least
                ' NumParameters rows in parameter order; AcceptChanges commits each row as it
                ' goes.
                For lngParameterIndex = 0 To oStop.NumParameters - 1
                    mdvStopParams.Item(lngParameterIndex).Item("Value") = oStop.ParameterFixedValue(lngParameterIndex)
                    mdtStopParams.AcceptChanges()
                Next lngParameterIndex

                ' mbInit keeps the option and combo handlers quiet while they are set, so
                ' UpdateStopData runs once at the end with all defaults in place.
                mbInit = True
                Try
                    ' With no underlying leg, the entry option is forced to close price.
                    If moTradePlan.UnderlyerLegID < 0 Then oStop.EntryCalcOption = INorriVo.enuEntryCalcOptions.kClose

                    Select Case oStop.EntryCalcOption
                        Case INorriVo.enuEntryCalcOptions.kHighOrLow
                            optEntryHighLow.Checked = True
                        Case INorriVo.enuEntryCalcOptions.kClose
                            optEntryClose.Checked = True
                        Case INorriVo.enuEntryCalcOptions.kEntry
                            optEntryEntry.Checked = True
                        Case INorriVo.enuEntryCalcOptions.kOpen
                            optEntryOpen.Checked = True
                    End Select

                    optClosePrice.Checked = oStop.UseClosePrice
                    optUseThreshold.Checked = True
                    optTestTick.Checked = True
                    chkTestStopInSession.Checked = True
                    ' Units are one-based on the stop and zero-based in the combo: Unit 1 selects
                    ' index 0.
                    cmbVirtualUnits.SelectedIndex = CInt(oStop.Unit) - 1
                    oStop.Dispose()
                Finally
                    mbInit = False
                End Try

                UpdateStopData()
            End If
        End With
    End Sub

    Private Sub moTextEditorControl_DocumentChanged(ByVal sender As Object, ByVal e As Editor.Document.DocumentEventArgs) Handles moTextEditorControl.DocumentChanged
        Dim lngStepNumber As Integer
        Dim lngConditionNumber As Integer
        Dim bLocked As Boolean
        Dim oCondition As ITradeCondition

        GetCurrentSelections(lngStepNumber, lngConditionNumber, bLocked)

        ' Text typed with no condition selected is not stored anywhere.
        If lngStepNumber < 0 Or lngConditionNumber < 0 Then Exit Sub

        oCondition = moTradePlan.Steps.Item(lngStepNumber).Conditions.Item(lngConditionNumber)
        ' The rule is rewritten, trimmed, on every document change, not only when Apply is
        ' pressed.
        oCondition.VBARule = e.Document.TextContent.Trim
    End Sub

    Private Sub mnuStopParamsExpandedView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStopParamsExpandedView.Click
        Dim oForm As frmStopParameters

        oForm = New frmStopParameters
        ' The dialog works on the same mdvStopParams view and reuses this control's handlers, so
        ' validation, UpdateStopData and parameter picking behave there as they do in
        ' tdbStopParams.
        oForm.Initialize(mdvStopParams, AddressOf tdbStopParams_BeforeColUpdate, AddressOf tdbStopParams_AfterColUpdate, AddressOf tdbStopParams_MouseUp)

        oForm.ShowDialog(Me)
        oForm.Dispose()
    End Sub

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        ' Applies the rule text through ApplyVBA.
        ApplyVBA()
    End Sub
End Class
