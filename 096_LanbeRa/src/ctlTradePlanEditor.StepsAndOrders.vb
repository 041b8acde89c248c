Option Strict Off
Option Explicit On

Imports C1.Win.C1TrueDBGrid

Imports CallaRo
Imports CallaRo.modLocalize
Imports PelviLix

''' <summary>
''' The editor's members that its other files call and no file holds: the plan grid's rows, the
''' step and condition menu commands, the condition tab's virtual (stop or OmniScript) panel and the
''' orders tab's order controls, the formula builder. Written for this project from those callers.
''' </summary>
Partial Public Class ctlTradePlanEditor

#Region " Plan grid rows "

    Private Sub AddTradePlanRow(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal sCondition As String, ByVal sOrders As String, ByVal nNext As Integer, ByVal bLocked As Boolean)
        Dim drRow As DataRow = mdtTradePlan.NewRow

        drRow("Step") = nStep
        drRow("Condition") = sCondition
        drRow("OrdersSummary") = sOrders
        drRow("Next") = nNext
        drRow("StepNumber") = nStep
        drRow("ConditionNumber") = nCondition
        drRow("Locked") = bLocked
        mdtTradePlan.Rows.Add(drRow)
    End Sub

    ''' <summary>
    ''' Rewrites the grid row of that condition: its summary, its orders and its next step.
    ''' </summary>
    Friend Sub UpdateCondition(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal sCondition As String, ByVal sOrders As String, ByVal nNext As Integer)
        Dim drRow As DataRow

        If mdtTradePlan Is Nothing Then Exit Sub

        For Each drRow In mdtTradePlan.Rows
            If CInt(drRow("StepNumber")) = nStep AndAlso CInt(drRow("ConditionNumber")) = nCondition Then
                drRow("Condition") = sCondition
                drRow("OrdersSummary") = sOrders
                drRow("Next") = nNext
                Exit For
            End If
        Next
        tdbTPView.Invalidate()
    End Sub

    ''' <summary>
    ''' The Next cell of the condition's row (zero-based, 0 the end, as tdbTPView_BeforeColUpdate
    ''' stores it) becomes the condition's next step when it differs; with bUpdateDescription the
    ''' row's text is written again.
    ''' </summary>
    Private Sub NextStepUpdated(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bUpdateDescription As Boolean)
        Dim drRow As DataRow
        Dim oCondition As ITradeCondition
        Dim nNext As Integer

        If moTradePlan Is Nothing OrElse nStep < 0 OrElse nCondition < 0 Then Exit Sub
        If nStep >= moTradePlan.Steps.Count OrElse nCondition >= moTradePlan.Steps(nStep).Conditions.Count Then Exit Sub

        oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)
        nNext = oCondition.NextStep
        For Each drRow In mdtTradePlan.Rows
            If CInt(drRow("StepNumber")) = nStep AndAlso CInt(drRow("ConditionNumber")) = nCondition Then
                If Not IsDBNull(drRow("Next")) Then nNext = CInt(drRow("Next"))
                Exit For
            End If
        Next

        ' A step past the plan's last is the end.
        If nNext < 0 OrElse nNext >= moTradePlan.Steps.Count Then nNext = 0
        If nNext <> oCondition.NextStep Then moTradePlan.UpdateNextStep(nStep, nCondition, nNext)

        If bUpdateDescription Then
            UpdateCondition(nStep, nCondition, oCondition.ConditionSummary, oCondition.OrdersSummary(False, 0.0F, Nothing, -1, False), oCondition.NextStep)
        End If
    End Sub

    ''' <summary>
    ''' Each condition's stop tables are kept under "step_condition"; after a step or condition is
    ''' added or removed they are made again for the plan as it now is (the stops' values are the
    ''' conditions' own, which ShowVirtualData writes into them).
    ''' </summary>
    Private Sub RebuildStopTables()
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim sKey As String

        mcolStopParams.Clear()
        mcolStopOptions.Clear()
        For nStep = 0 To moTradePlan.Steps.Count - 1
            For nCondition = 0 To moTradePlan.Steps(nStep).Conditions.Count - 1
                sKey = CStr(nStep) & "_" & CStr(nCondition)
                mcolStopParams.Add(sKey, CType(mdtStopParamsBase.Copy, DataTable))
                mcolStopOptions.Add(sKey, CType(mdtStopOptionsBase.Copy, DataTable))
            Next nCondition
        Next nStep
    End Sub

    Private Sub RedisplayPlan(ByVal nStep As Integer, ByVal nCondition As Integer)
        RebuildStopTables()
        DisplayTradePlan(moTradePlan, moOrderSupport.DefaultRoute, nStep, nCondition)
        SetupTabs()
        RaiseEvent OnRefreshChart()
    End Sub

#End Region

#Region " Step and condition menu "

    ''' <summary>
    ''' A new step after the selected row's step (after the last when nothing is selected), with one
    ''' condition that ends the plan; conditions that led past the new step's place are moved on.
    ''' </summary>
    Private Sub InsertTradeStep(ByVal sender As Object, ByVal e As EventArgs)
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim bLocked As Boolean
        Dim oStep As ITradeStep

        If moTradePlan Is Nothing OrElse mbLockEditing Then Exit Sub

        GetCurrentSelections(nStep, nCondition, bLocked)
        If nStep < 0 Then nStep = moTradePlan.Steps.Count - 1

        oStep = New CTradeStep
        oStep.Conditions.Add(NewCondition(0))
        moTradePlan.InsertTradeStep(nStep + 1, oStep)

        RedisplayPlan(nStep + 1, -1)
    End Sub

    ''' <summary>
    ''' Removes the selected step (the plan keeps at least one); conditions that led to it now end
    ''' the plan.
    ''' </summary>
    Private Sub DeleteTradeStep(ByVal sender As Object, ByVal e As EventArgs)
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim bLocked As Boolean

        If moTradePlan Is Nothing OrElse mbLockEditing Then Exit Sub

        GetCurrentSelections(nStep, nCondition, bLocked)
        If nStep < 0 OrElse bLocked Then Exit Sub
        If moTradePlan.Steps.Count <= 1 Then
            MsgBox(TL("A trade plan must have at least one step."), MsgBoxStyle.Information, TL("Delete Step"))
            Exit Sub
        End If
        If moTradePlan.Steps(nStep).HasSubmittedOrder() Then
            MsgBox(TL("This step cannot be deleted due to an order being submitted for it."), MsgBoxStyle.Information, TL("Delete Step"))
            Exit Sub
        End If

        moTradePlan.RemoveTradeStep(nStep)

        RedisplayPlan(Math.Min(nStep, moTradePlan.Steps.Count - 1), -1)
    End Sub

    ''' <summary>
    ''' When a plan is applied again, it starts at the selected step.
    ''' </summary>
    Private Sub StartTradeStep(ByVal sender As Object, ByVal e As EventArgs)
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim bLocked As Boolean

        If moTradePlan Is Nothing Then Exit Sub

        GetCurrentSelections(nStep, nCondition, bLocked)
        If nStep < 0 Then Exit Sub

        moTradePlan.CurrentStep = nStep
        RedisplayPlan(nStep, -1)
    End Sub

    ''' <summary>
    ''' A new condition in the selected step, leading to the next step (or ending the plan in the
    ''' last step).
    ''' </summary>
    Private Sub AddCondition(ByVal sender As Object, ByVal e As EventArgs)
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim bLocked As Boolean
        Dim nNext As Integer

        If moTradePlan Is Nothing OrElse mbLockEditing Then Exit Sub

        GetCurrentSelections(nStep, nCondition, bLocked)
        If nStep < 0 Then Exit Sub

        nNext = If(nStep + 1 < moTradePlan.Steps.Count, nStep + 1, 0)
        moTradePlan.Steps(nStep).Conditions.Add(NewCondition(nNext))

        RedisplayPlan(nStep, moTradePlan.Steps(nStep).Conditions.Count - 1)
    End Sub

    Private Sub RemoveCondition(ByVal sender As Object, ByVal e As EventArgs)
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim bLocked As Boolean
        Dim oCondition As ITradeCondition

        If moTradePlan Is Nothing OrElse mbLockEditing Then Exit Sub

        GetCurrentSelections(nStep, nCondition, bLocked)
        If nStep < 0 OrElse nCondition < 0 OrElse bLocked Then Exit Sub

        oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)
        If oCondition.SubmittedOrders().Count > 0 Then Exit Sub

        moTradePlan.Steps(nStep).Conditions.RemoveAt(nCondition)
        moTradePlan.IdentifyLegs()

        RedisplayPlan(nStep, -1)
    End Sub

    Private Function NewCondition(ByVal nNextStep As Integer) As ITradeCondition
        Dim oCondition As ITradeCondition = New CTradeCondition

        oCondition.NextStep = nNextStep
        oCondition.VirtualType = ITradeCondition.enuVirtualType.kVirtualNone
        oCondition.TestStopDuringTradingSession = True
        EnsureConditionType(oCondition)
        Return oCondition
    End Function

#End Region

#Region " Condition type "

    ''' <summary>
    ''' A condition's type follows what it holds: a virtual (stop or OmniScript) and orders is Both,
    ''' a virtual alone Virtual, orders alone Order, neither Undefined.
    ''' </summary>
    Private Sub EnsureConditionType(ByVal oCondition As ITradeCondition)
        Dim bVirtual As Boolean
        Dim bOrders As Boolean

        If oCondition Is Nothing Then Exit Sub

        bVirtual = oCondition.VirtualType <> ITradeCondition.enuVirtualType.kVirtualNone
        bOrders = oCondition.Orders().Count > 0

        If bVirtual AndAlso bOrders Then
            oCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth
        ElseIf bVirtual Then
            oCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual
        ElseIf bOrders Then
            oCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
        Else
            oCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
        End If
    End Sub

#End Region

#Region " Virtual conditions "

    ''' <summary>
    ''' Shows the condition's virtual: its row checked in the virtuals list, its stop's parameters
    ''' and settings, or its OmniScript rule in the editor. Locked conditions (or a locked editor)
    ''' show it read only.
    ''' </summary>
    Private Sub ShowVirtualData(ByVal oCondition As ITradeCondition, ByVal nStep As Integer, ByVal bLocked As Boolean)
        Dim bInit As Boolean = mbInit
        Dim sEnabled As String = ""
        Dim drRow As DataRow
        Dim bBaseStop As Boolean
        Dim bOmniScript As Boolean
        Dim tStopInfo As ITradeCondition.TypeStopInfo
        Dim nParam As Integer

        If oCondition Is Nothing Then Exit Sub

        mbInit = True
        Try
            Select Case oCondition.VirtualType
                Case ITradeCondition.enuVirtualType.kBaseStop
                    bBaseStop = True
                    If oCondition.Stop IsNot Nothing Then oCondition.RefreshStopInfo()
                    sEnabled = If(oCondition.StopInfo.sName, "")
                Case ITradeCondition.enuVirtualType.kOmniScript
                    bOmniScript = True
                    sEnabled = "OmniScript"
            End Select

            For Each drRow In mdtVirtuals.Rows
                drRow("Enabled") = (StrComp(CStr(drRow("Condition")), sEnabled, CompareMethod.Text) = 0)
            Next
            mdtVirtuals.AcceptChanges()

            ' The stop's parameters: the condition's values into its table, the table showing them
            tStopInfo = oCondition.StopInfo
            If mdtStopParams IsNot Nothing AndAlso mdvStopParams IsNot Nothing Then
                If bBaseStop AndAlso tStopInfo.afParamValues IsNot Nothing Then
                    For Each drRow In mdtStopParams.Select("[StopName] = '" & SQLFixup(sEnabled) & "'")
                        nParam = CInt(drRow("Parameter Num"))
                        If nParam < tStopInfo.nNumParams AndAlso nParam <= tStopInfo.afParamValues.GetUpperBound(0) Then
                            drRow("Value") = tStopInfo.afParamValues(nParam)
                        End If
                    Next
                    mdtStopParams.AcceptChanges()
                End If
                mdvStopParams.RowFilter = "[StopName] = '" & SQLFixup(If(bBaseStop, sEnabled, "")) & "'"
            End If

            If bBaseStop Then
                SetEntryCalcOption(tStopInfo.nEntryCalcOption)
                optClosePrice.Checked = tStopInfo.bUseClosePrice
                optHighLowPrice.Checked = Not tStopInfo.bUseClosePrice
                If tStopInfo.nUnit >= enuPriceUnit.enuPriceUnitATR AndAlso tStopInfo.nUnit <= enuPriceUnit.enuPriceUnitPip Then
                    cmbVirtualUnits.SelectedIndex = CInt(tStopInfo.nUnit) - 1
                End If
            End If
            optUseThreshold.Checked = Not oCondition.StopAlwaysActive
            optIgnoreThreshold.Checked = oCondition.StopAlwaysActive
            optTestBar.Checked = oCondition.SimBasedTesting
            optTestTick.Checked = Not oCondition.SimBasedTesting
            chkTestStopInSession.Checked = oCondition.TestStopDuringTradingSession

            SetBrokerStopCheck(oCondition, sEnabled)

            ' The OmniScript editor holds the condition's rule
            If moTextEditorControl IsNot Nothing Then
                moTextEditorControl.Text = If(oCondition.VBARule, "")
                moTextEditorControl.Visible = True
            End If

            Dim bEditable As Boolean = Not (bLocked OrElse mbLockEditing)
            fraVirtuals.Enabled = bEditable
            tdbVirtuals.Enabled = bEditable
            fraStopParams.Enabled = bEditable
            tdbStopParams.Enabled = bEditable AndAlso bBaseStop
            fraAdjustEntryStop.Enabled = bEditable AndAlso bBaseStop
            fraAdjustStop.Enabled = bEditable AndAlso bBaseStop
            fraThresholdStop.Enabled = bEditable AndAlso bBaseStop
            fraTestStop.Enabled = bEditable AndAlso bBaseStop
            cmbVirtualUnits.Enabled = bEditable AndAlso bBaseStop
            cmdVirtualDefaults.Enabled = bEditable AndAlso bBaseStop
            chkVirtualBrokerStop.Enabled = bEditable AndAlso bBaseStop AndAlso moTradePlan.UnderlyerLegID >= 0
            fraVBAEditor.Enabled = bEditable AndAlso bOmniScript

            If bBaseStop Then
                lblVirtualMsg.Text = TL("Step %1 waits for the stop %2.", nStep + 1, sEnabled)
            ElseIf bOmniScript Then
                lblVirtualMsg.Text = TL("Step %1 waits for the OmniScript rule.", nStep + 1)
            Else
                lblVirtualMsg.Text = TL("No virtual condition: the orders are submitted when step %1 starts.", nStep + 1)
            End If
        Finally
            mbInit = bInit
        End Try
    End Sub

    ''' <summary>
    ''' Shows the parameters and settings of a stop in the list that the condition does not use (its
    ''' defaults, or the values last given for this condition), read only.
    ''' </summary>
    Private Sub ShowVirtualParameters(ByVal oCondition As ITradeCondition, ByVal sCondition As String)
        Dim drOptions() As DataRow

        If mdvStopParams IsNot Nothing Then
            mdvStopParams.RowFilter = "[StopName] = '" & SQLFixup(sCondition) & "'"
        End If
        tdbStopParams.Enabled = False

        If mdtStopOptions IsNot Nothing Then
            drOptions = mdtStopOptions.Select("[StopName] = '" & SQLFixup(sCondition) & "'")
            If drOptions.Length > 0 Then
                optClosePrice.Checked = CBool(drOptions(0)("UseClose"))
                optHighLowPrice.Checked = Not CBool(drOptions(0)("UseClose"))
                optUseThreshold.Checked = CBool(drOptions(0)("UseThreshold"))
                optIgnoreThreshold.Checked = Not CBool(drOptions(0)("UseThreshold"))
                optTestTick.Checked = CBool(drOptions(0)("TestTick"))
                optTestBar.Checked = Not CBool(drOptions(0)("TestTick"))
                chkTestStopInSession.Checked = CBool(drOptions(0)("InSession"))
                If CInt(drOptions(0)("StopUnit")) >= 1 AndAlso CInt(drOptions(0)("StopUnit")) <= cmbVirtualUnits.Items.Count Then
                    cmbVirtualUnits.SelectedIndex = CInt(drOptions(0)("StopUnit")) - 1
                End If
            End If
        End If

        fraAdjustEntryStop.Enabled = False
        fraAdjustStop.Enabled = False
        fraThresholdStop.Enabled = False
        fraTestStop.Enabled = False
        cmbVirtualUnits.Enabled = False
        cmdVirtualDefaults.Enabled = False
        fraVBAEditor.Enabled = False
        lblVirtualMsg.Text = TL("Check %1 to make it this condition's virtual.", sCondition)
    End Sub

    ''' <summary>
    ''' The condition's stop (just made, or being edited) takes this condition's parameter values
    ''' and settings from its tables; the condition takes the threshold, test and session settings.
    ''' </summary>
    Private Sub GetVirtualParameters(ByVal oCondition As ITradeCondition)
        Dim oStop As CStopBase
        Dim drRow As DataRow
        Dim drOptions() As DataRow
        Dim nParam As Integer

        oStop = oCondition.Stop
        If oStop Is Nothing Then Exit Sub

        If mdtStopParams IsNot Nothing Then
            For Each drRow In mdtStopParams.Select("[StopName] = '" & SQLFixup(oStop.Name) & "'")
                nParam = CInt(drRow("Parameter Num"))
                If nParam < oStop.NumParameters AndAlso Not IsDBNull(drRow("Value")) Then
                    oStop.ParameterValue(nParam) = CSng(drRow("Value"))
                End If
            Next
        End If

        If mdtStopOptions IsNot Nothing Then
            drOptions = mdtStopOptions.Select("[StopName] = '" & SQLFixup(oStop.Name) & "'")
            If drOptions.Length > 0 Then
                oStop.UseClosePrice = CBool(drOptions(0)("UseClose"))
                If CInt(drOptions(0)("StopUnit")) > 0 Then oStop.Unit = CType(CInt(drOptions(0)("StopUnit")), enuPriceUnit)
                oCondition.StopAlwaysActive = Not CBool(drOptions(0)("UseThreshold"))
                oCondition.SimBasedTesting = Not CBool(drOptions(0)("TestTick"))
                oCondition.TestStopDuringTradingSession = CBool(drOptions(0)("InSession"))
            End If
        End If

        ' Without an underlyer leg, the entry level is always computed from the close
        ' (cmdVirtualDefaults_Click makes the same choice).
        If moTradePlan.UnderlyerLegID < 0 Then oStop.EntryCalcOption = INorriVo.enuEntryCalcOptions.kClose

        oCondition.RefreshStopInfo()
    End Sub

    ''' <summary>
    ''' The panel's settings and the parameters grid written to the selected condition's stop.
    ''' </summary>
    Private Sub UpdateStopData()
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim bLocked As Boolean
        Dim oCondition As ITradeCondition
        Dim drOptions() As DataRow

        If mbInit OrElse moTradePlan Is Nothing Then Exit Sub

        GetCurrentSelections(nStep, nCondition, bLocked)
        If nStep < 0 OrElse nCondition < 0 OrElse bLocked Then Exit Sub

        oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)
        If oCondition.VirtualType <> ITradeCondition.enuVirtualType.kBaseStop OrElse oCondition.Stop Is Nothing Then Exit Sub

        If mdtStopOptions IsNot Nothing Then
            drOptions = mdtStopOptions.Select("[StopName] = '" & SQLFixup(oCondition.Stop.Name) & "'")
            If drOptions.Length > 0 Then
                drOptions(0)("EntryCalcOption") = CInt(GetEntryCalcOption())
                drOptions(0)("UseClose") = optClosePrice.Checked
                drOptions(0)("UseThreshold") = optUseThreshold.Checked
                drOptions(0)("TestTick") = optTestTick.Checked
                drOptions(0)("InSession") = chkTestStopInSession.Checked
                If cmbVirtualUnits.SelectedIndex >= 0 Then drOptions(0)("StopUnit") = cmbVirtualUnits.SelectedIndex + 1
                mdtStopOptions.AcceptChanges()
            End If
        End If

        If tdbStopParams.EditActive Then tdbStopParams.UpdateData()

        GetVirtualParameters(oCondition)
        If moTradePlan.UnderlyerLegID >= 0 Then oCondition.Stop.EntryCalcOption = GetEntryCalcOption()
        oCondition.RefreshStopInfo()

        ConditionDataChanged(True)
    End Sub

    Private Function GetEntryCalcOption() As INorriVo.enuEntryCalcOptions
        If optEntryHighLow.Checked Then Return INorriVo.enuEntryCalcOptions.kHighOrLow
        If optEntryEntry.Checked Then Return INorriVo.enuEntryCalcOptions.kEntry
        If optEntryOpen.Checked Then Return INorriVo.enuEntryCalcOptions.kOpen
        Return INorriVo.enuEntryCalcOptions.kClose
    End Function

    Private Sub SetEntryCalcOption(ByVal nOption As INorriVo.enuEntryCalcOptions)
        Select Case nOption
            Case INorriVo.enuEntryCalcOptions.kHighOrLow
                optEntryHighLow.Checked = True
            Case INorriVo.enuEntryCalcOptions.kEntry
                optEntryEntry.Checked = True
            Case INorriVo.enuEntryCalcOptions.kOpen
                optEntryOpen.Checked = True
            Case Else
                optEntryClose.Checked = True
        End Select
    End Sub

    ''' <summary>
    ''' "Use enabled stop as a broker stop" shows whether the condition has the broker order on the
    ''' underlyer's leg that the check adds (so setting it here adds or removes nothing).
    ''' </summary>
    Private Sub SetBrokerStopCheck(ByVal oCondition As ITradeCondition, ByVal sStopName As String)
        Dim drOptions() As DataRow
        Dim nUnderlyerLegID As Integer = moTradePlan.UnderlyerLegID()
        Dim bChecked As Boolean

        If oCondition.VirtualType = ITradeCondition.enuVirtualType.kBaseStop AndAlso nUnderlyerLegID >= 0 Then
            drOptions = mdtStopOptionsBase.Select("[StopName] = '" & SQLFixup(sStopName) & "'")
            If drOptions.Length > 0 Then
                bChecked = COrderUtils.HasVirtualDependent(oCondition, nUnderlyerLegID, CBool(drOptions(0)("StopLossType")))
            End If
        End If
        chkVirtualBrokerStop.Checked = bChecked
    End Sub

    ''' <summary>
    ''' The OmniScript editor's rule, compiled, becomes the selected condition's virtual; a rule that
    ''' does not compile is shown with its errors and not kept.
    ''' </summary>
    Private Sub ApplyVBA()
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim bLocked As Boolean
        Dim oCondition As ITradeCondition
        Dim sRule As String
        Dim sError As String = ""

        If moTradePlan Is Nothing OrElse moTextEditorControl Is Nothing Then Exit Sub

        GetCurrentSelections(nStep, nCondition, bLocked)
        If nStep < 0 OrElse nCondition < 0 OrElse bLocked Then Exit Sub

        oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)
        sRule = moTextEditorControl.Text.Trim

        If sRule.Length > 0 AndAlso Not CVBAUtils.CompileScript(nStep, nCondition, sRule, sError) Then
            MsgBox(sError, MsgBoxStyle.Exclamation, TL("OmniScript Editor"))
            Exit Sub
        End If

        oCondition.VBARule = sRule
        oCondition.Stop = Nothing
        oCondition.VirtualType = If(sRule.Length > 0, ITradeCondition.enuVirtualType.kOmniScript, ITradeCondition.enuVirtualType.kVirtualNone)

        ConditionDataChanged(True)
        ShowVirtualData(oCondition, nStep, bLocked)
    End Sub

    ''' <summary>
    ''' The formula builder, opened on the editor's rule; its OK puts the built formula in the editor
    ''' (Apply then makes it the condition's).
    ''' </summary>
    Private Sub cmdFormulaBuilder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFormulaBuilder.Click
        Dim oFrm As New CALMEVIA.frmFormulaBuilder

        oFrm.Initialize(TL("Trade Plan Condition"), Editor.Enums.UserType.TRADEPLAN)
        oFrm.ShowSaveToLibraryButton = False
        oFrm.SetApplyButton = False
        oFrm.ShowApplyButton = False
        oFrm.ShowSymbolButton = False
        oFrm.FormulaText = If(moTextEditorControl Is Nothing, "", moTextEditorControl.Text)
        oFrm.StartPosition = FormStartPosition.CenterParent

        AddHandler oFrm.OKButtonClick, AddressOf frmFormulaBuilder_OKButtonClicked
        AddHandler oFrm.CancelButtonClick, AddressOf frmFormulaBuilder_CancelButtonClicked
        oFrm.ShowDialog(Me)
        RemoveHandler oFrm.OKButtonClick, AddressOf frmFormulaBuilder_OKButtonClicked
        RemoveHandler oFrm.CancelButtonClick, AddressOf frmFormulaBuilder_CancelButtonClicked
        oFrm.Dispose()
    End Sub

    Private Sub frmFormulaBuilder_OKButtonClicked(ByVal sender As Object, ByVal e As CALMEVIA.FormulaBuilderEventArgs)
        If moTextEditorControl IsNot Nothing Then moTextEditorControl.Text = e.FormulaText
        CloseFormulaBuilder(CType(sender, CALMEVIA.frmFormulaBuilder))
    End Sub

    Private Sub frmFormulaBuilder_CancelButtonClicked(ByVal sender As Object, ByVal e As CALMEVIA.FormulaBuilderEventArgs)
        CloseFormulaBuilder(CType(sender, CALMEVIA.frmFormulaBuilder))
    End Sub

    Private Sub CloseFormulaBuilder(ByVal oFrm As CALMEVIA.frmFormulaBuilder)
        RemoveHandler oFrm.OKButtonClick, AddressOf frmFormulaBuilder_OKButtonClicked
        RemoveHandler oFrm.CancelButtonClick, AddressOf frmFormulaBuilder_CancelButtonClicked
        oFrm.Close()
    End Sub

    ''' <summary>
    ''' Opens a help page (the link's target) with the desktop's handler for it.
    ''' </summary>
    Private Function ShellExecute(ByVal hWnd As Integer, ByVal sOperation As String, ByVal sFile As String, ByVal sParameters As String, ByVal sDirectory As String, ByVal nShowCmd As Integer) As Integer
        Try
            Process.Start(New ProcessStartInfo(sFile) With {.UseShellExecute = True})
            Return 33
        Catch ex As Exception
            MsgBox(TL("The page %1 could not be opened.", sFile), MsgBoxStyle.Information)
            Return 0
        End Try
    End Function

#End Region

#Region " Orders "

    Private Sub ShowHideOrders(ByVal bShow As Boolean)
        flpOrders.Visible = bShow
        lblNoOrders.Visible = Not bShow
    End Sub

    ''' <summary>
    ''' One order control a condition's order, in the condition's order (each knows its index), and
    ''' the multi-leg settings of the condition.
    ''' </summary>
    Private Sub DisplayOrders(ByVal nStep As Integer, ByVal oCondition As ITradeCondition)
        Dim bInit As Boolean = mbInit
        Dim nIndex As Integer
        Dim oControl As ctlOrder

        mbInit = True
        Try
            For Each oControl In mlistOrderContols
                RemoveHandler oControl.OrderDataChanged, AddressOf OrderControl_OrderDataChanged
                RemoveHandler oControl.DeleteOrder, AddressOf OrderControl_DeleteOrder
                RemoveHandler oControl.AddStrategyWizardParam, AddressOf OrderControl_AddStrategyWizardParam
            Next
            flpOrders.Controls.Clear()
            mlistOrderContols.Clear()

            If oCondition Is Nothing Then
                ShowHideOrders(False)
                Exit Sub
            End If

            For nIndex = 0 To oCondition.Orders().Count - 1
                oControl = New ctlOrder
                oControl.Initialize(moTradePlan, moOrderSupport, nIndex, mnAllowedClass, mdCurrentClose, mdelAddParam)
                oControl.SetValues(nStep, oCondition.Orders()(nIndex))
                If mbLockEditing Then oControl.Enabled = False
                AddHandler oControl.OrderDataChanged, AddressOf OrderControl_OrderDataChanged
                AddHandler oControl.DeleteOrder, AddressOf OrderControl_DeleteOrder
                AddHandler oControl.AddStrategyWizardParam, AddressOf OrderControl_AddStrategyWizardParam
                mlistOrderContols.Add(oControl)
                flpOrders.Controls.Add(oControl)
                If chkMultiLegOrder.Checked Then oControl.SetMultiLeg(True)
            Next

            chkMultiLegOrder.Checked = oCondition.MultiLegOrder
            If oCondition.MultiLegOrder Then
                SelectText(cmbOrderTypes, COrderUtils.OrderTypeToString(oCondition.MultiLegOrderType))
                SelectText(cmbOrderTIFs, COrderUtils.OrderTIFToString(oCondition.MultiLegOrderTIF))
                SelectText(cmbLimitUnits, COrderUtils.OffsetUnitToString(oCondition.MultiLegOrderLevelUnit))
                SelectText(cmbLimitOffsets, COrderUtils.OffsetDirectionToString(oCondition.MultiLegOffsetDirection))
                txtLimitLevel.Text = oCondition.MultiLegOrderLevel.ToString()
                txtStopTimeLimit.Text = oCondition.MultiLegTimeLimit.ToString()
            End If
            For Each oControl In mlistOrderContols
                oControl.SetMultiLeg(chkMultiLegOrder.Checked)
            Next

            ShowHideOrders(mlistOrderContols.Count > 0)
        Finally
            mbInit = bInit
        End Try
    End Sub

    Private Shared Sub SelectText(ByVal oCombo As ComboBox, ByVal sText As String)
        Dim nIndex As Integer = oCombo.Items.IndexOf(sText)
        If nIndex >= 0 Then oCombo.SelectedIndex = nIndex
    End Sub

    ''' <summary>
    ''' A new order in the selected condition: the template's class, a day market order, its action
    ''' from what the plan holds at this step (buy or short to open, sell or cover what is held).
    ''' </summary>
    Private Sub AddOrder()
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim bLocked As Boolean
        Dim oCondition As ITradeCondition
        Dim oOrder As ITradePlanOrder

        If moTradePlan Is Nothing OrElse mbLockEditing Then Exit Sub

        GetCurrentSelections(nStep, nCondition, bLocked)
        If nStep < 0 OrElse nCondition < 0 OrElse bLocked Then Exit Sub

        oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)

        oOrder = New CTradePlanOrder
        If moTradePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.kOption Then
            oOrder.OrderClass = IOrder.enuOrderClass.kOptionClass
        Else
            oOrder.OrderClass = IOrder.enuOrderClass.kEquityClass
        End If
        oOrder.OrderType = IOrder.enuOrderType.Market
        oOrder.OrderTIF = IOrder.enuTimeInForce.kDay
        oOrder.OrderRoute = moOrderSupport.DefaultRoute
        oOrder.LegID = moTradePlan.GetLegID(oOrder)
        CTradePlanUtils.SetOrderAction(moTradePlan, oOrder, nStep)
        oCondition.Orders.Add(oOrder)
        moTradePlan.IdentifyLegs()

        EnsureConditionType(oCondition)
        DisplayOrders(nStep, oCondition)
        ConditionDataChanged(True)
        SetupTabs()
    End Sub

    ''' <summary>
    ''' The order control's values written to its order, with the condition's multi-leg settings.
    ''' </summary>
    Private Sub UpdateOrderData(ByVal nOrderIndex As Integer)
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim bLocked As Boolean
        Dim oCondition As ITradeCondition

        If moTradePlan Is Nothing Then Exit Sub

        GetCurrentSelections(nStep, nCondition, bLocked)
        If nStep < 0 OrElse nCondition < 0 Then Exit Sub

        oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)
        If nOrderIndex < 0 OrElse nOrderIndex >= oCondition.Orders().Count OrElse nOrderIndex >= mlistOrderContols.Count Then Exit Sub

        mlistOrderContols(nOrderIndex).GetValues(oCondition.Orders()(nOrderIndex))

        oCondition.MultiLegOrder = chkMultiLegOrder.Checked
        If chkMultiLegOrder.Checked Then
            If cmbOrderTypes.SelectedIndex = 0 Then
                oCondition.MultiLegOrderType = IOrder.enuOrderType.LO
            Else
                oCondition.MultiLegOrderType = IOrder.enuOrderType.BTC
            End If
            oCondition.MultiLegOrderTIF = If(cmbOrderTIFs.SelectedIndex = 0, IOrder.enuTimeInForce.GTC, IOrder.enuTimeInForce.DAY)
            If IsNumeric(txtLimitLevel.Text) Then oCondition.MultiLegOrderLevel = CDbl(txtLimitLevel.Text)
            If IsNumeric(txtStopTimeLimit.Text) Then oCondition.MultiLegTimeLimit = CInt(txtStopTimeLimit.Text)
            For Each nUnit As IOrder.enuOffsetUnit In {IOrder.enuOffsetUnit.Percent, IOrder.enuOffsetUnit.Pips, IOrder.enuOffsetUnit.Dollars_Share, IOrder.enuOffsetUnit.Dollars_Option, IOrder.enuOffsetUnit.ELevels}
                If COrderUtils.OffsetUnitToString(nUnit) = CStr(cmbLimitUnits.SelectedItem) Then oCondition.MultiLegOrderLevelUnit = nUnit
            Next
            For Each nDirection As IOrder.enuOffsetDirection In [Enum].GetValues(GetType(IOrder.enuOffsetDirection))
                If COrderUtils.OffsetDirectionToString(nDirection) = CStr(cmbLimitOffsets.SelectedItem) Then
                    oCondition.MultiLegOffsetDirection = nDirection
                    Exit For
                End If
            Next
        End If

        moTradePlan.IdentifyLegs()
        EnsureConditionType(oCondition)
        UpdateCondition(nStep, nCondition, oCondition.ConditionSummary, oCondition.OrdersSummary(False, 0.0F, Nothing, -1, False), oCondition.NextStep)
    End Sub

    Private Sub OrderControl_OrderDataChanged(ByVal nOrderIndex As Integer)
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim bLocked As Boolean

        If mbInit Then Exit Sub

        UpdateOrderData(nOrderIndex)

        ' The control shows the order again (a new class or type shows other rows)
        GetCurrentSelections(nStep, nCondition, bLocked)
        If nStep >= 0 AndAlso nCondition >= 0 AndAlso nOrderIndex < mlistOrderContols.Count Then
            mbInit = True
            Try
                mlistOrderContols(nOrderIndex).SetValues(nStep, moTradePlan.Steps(nStep).Conditions(nCondition).Orders()(nOrderIndex))
            Finally
                mbInit = False
            End Try
        End If
        ConditionDataChanged(True)
    End Sub

    Private Sub OrderControl_DeleteOrder(ByVal nOrderIndex As Integer)
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim bLocked As Boolean
        Dim oCondition As ITradeCondition

        GetCurrentSelections(nStep, nCondition, bLocked)
        If nStep < 0 OrElse nCondition < 0 OrElse bLocked Then Exit Sub

        oCondition = moTradePlan.Steps(nStep).Conditions(nCondition)
        If nOrderIndex < 0 OrElse nOrderIndex >= oCondition.Orders().Count Then Exit Sub
        If oCondition.Orders()(nOrderIndex).OrderSubmitted Then Exit Sub

        oCondition.Orders().RemoveAt(nOrderIndex)
        moTradePlan.IdentifyLegs()
        EnsureConditionType(oCondition)

        DisplayOrders(nStep, oCondition)
        ConditionDataChanged(True)
        SetupTabs()
    End Sub

    ''' <summary>
    ''' A click on an order's level while a strategy's parameters are picked: the level's path
    ''' (step, condition and order one-based) goes to the strategy finder.
    ''' </summary>
    Private Sub OrderControl_AddStrategyWizardParam(ByVal nOrderIndex As Integer, ByVal sName As String)
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim bLocked As Boolean
        Dim asPath As String()

        If mdelAddParam Is Nothing Then Exit Sub

        GetCurrentSelections(nStep, nCondition, bLocked)
        If nStep < 0 OrElse nCondition < 0 Then Exit Sub

        asPath = {Nothing, Nothing, Nothing, "Step " & (nStep + 1).ToString, "Condition " & (nCondition + 1).ToString, "Order " & (nOrderIndex + 1).ToString, sName}
        mdelAddParam(asPath, enuFieldType.kConstant, False, 0, 0, 0)
    End Sub

#End Region

End Class
