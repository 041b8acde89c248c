' Handles the events of the settings dialog for a genetic-algorithm signal block. It sets up
' tooltips, enables or disables dependent controls as options change, and raises the shared flags
' mbDirty, mbNeedNewSamples and mbReset. When OK is clicked those flags decide whether knowledge
' bases, samples and info tables are deleted through moGA, after the user confirms. Most handlers
' switch on mdelAddParam: when it is set, a checkbox click is undone and its field name is passed
' to mdelAddParam instead, so the setting itself does not change. Handlers that would rebuild
' lists or act on clicks return while mbInit is set, and the reset and delete paths call
' CheckExistance again once stored data has changed.
Imports CallaRo
Imports CallaRo.modMain
Imports CallaRo.modLocalize
Imports CallaRo.CStrategyBlockBase

Imports PelviLix
Imports PelviLix.modAITypes
Imports PelviLix.modDBUtils
Imports PelviLix.CIni

Imports DaldeVex
Imports DaldeVex.CGeneticAlgorithm
Imports DaldeVex.frmGAReset

Partial Friend Class frmBlockGASignals
    Inherits CallaRo.frmBase

#Region " Windows Form Designer generated code "

    '-meta
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("GA Signals")
        cmdCancel.Text = TL("&Cancel")

        Me.ToolTip1.SetToolTip(optLongs, TL("Train the GA for longs only."))
        Me.ToolTip1.SetToolTip(optShorts, TL("Train the GA for shorts only."))
        Me.ToolTip1.SetToolTip(optBoth, TL("Train the GA for both longs and shorts."))

        Me.ToolTip1.SetToolTip(optBacktest, TL("Use the baktest period for data collection."))
        Me.ToolTip1.SetToolTip(optCustomDate, TL("Use a custom data collection period."))
        Me.ToolTip1.SetToolTip(txtBarsPriorTo, TL("Number of bars used for data collection."))
        Me.ToolTip1.SetToolTip(tpLastDate, TL("Date of the last bar used for data collection."))

        Me.ToolTip1.SetToolTip(chkProfit, TL("Enable the Profit requirement for training."))
        Me.ToolTip1.SetToolTip(chkHitRate, TL("Enable the Hit Rate requirement for training."))
        Me.ToolTip1.SetToolTip(chkAPR, TL("Enable the APR requirement for training."))
        Me.ToolTip1.SetToolTip(chkMinHits, TL("Enable the Min Hits requirement for training."))
        Me.ToolTip1.SetToolTip(chkMaxHits, TL("Enable the Max Hits requirement for training."))

        Me.ToolTip1.SetToolTip(txtProfit, TL("Specify the minimum required Average Profit for rules."))
        Me.ToolTip1.SetToolTip(txtHitRate, TL("Specify the minimum required Average Hit Rate for rules."))
        Me.ToolTip1.SetToolTip(txtMinEC, TL("Specify the minimum required Equity Curve daily gain for rules."))
        Me.ToolTip1.SetToolTip(txtMinProfit, TL("Specify the minimum Profit required for successful hits."))
        Me.ToolTip1.SetToolTip(txtAPR, TL("Specify the minimum required Average APR for rules."))
        Me.ToolTip1.SetToolTip(txtMinHits, TL("Specify the minimum required number of Hits for rules."))
        Me.ToolTip1.SetToolTip(txtMaxHits, TL("Specify the maximum number of Hits for rules."))
        Me.ToolTip1.SetToolTip(txtUniqueness, TL("Specify the minimum required Uniqueness for rules."))

        Me.ToolTip1.SetToolTip(chkAutomatic, TL("Automatically conifgure the GA."))
        Me.ToolTip1.SetToolTip(chkDontCare, TL("Allow Don't Care genes during training."))
        Me.ToolTip1.SetToolTip(chkFrequencyDomain, TL("Only Allow one Active Gene for each Frequency Domain."))
        Me.ToolTip1.SetToolTip(txtMinGenes, TL("Specify the minimum number of active genes when Don't Care genes are allowed."))
        Me.ToolTip1.SetToolTip(txtNumRules, TL("Specify the number of surviving chromosomes at the end of each iteration."))
        Me.ToolTip1.SetToolTip(txtDiscretization, TL("Specify the number of intervals in which to discretize the continuous measurements."))
        Me.ToolTip1.SetToolTip(txtPopSize, TL("Specify the total number of population size."))
        Me.ToolTip1.SetToolTip(txtMutation, TL("Specify the percentage of chromosomes that undergo mutation at each iteration."))
        Me.ToolTip1.SetToolTip(txtConsecutiveBars, TL("Specify the number of consecutive bars which constitute one hit on a given symbol."))

        Me.ToolTip1.SetToolTip(optManual, TL("Manually stop the training session."))
        Me.ToolTip1.SetToolTip(optMaxIter, TL("Stop training after a set number of iterations."))
        Me.ToolTip1.SetToolTip(txtIterations, TL("Specify the total number of iterations."))
        Me.ToolTip1.SetToolTip(txtReInitialize, TL("Specify the number of iteration after which the population is randomly reinitialized."))
        Me.ToolTip1.SetToolTip(chkRerun, TL("Enable training."))

        Me.ToolTip1.SetToolTip(cmdReset, TL("Delete current Knowledge Bases and/or collected Samples."))
        Me.ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        Me.ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
    End Sub
    '+meta

    Protected Overrides Sub InitializeNSComponents()
        ' Each embedded AI control is sized from the label control paired with it.
        ctlAIEditor1.SetControlSize(lblctlAIEditor)
        ctlAIDataFilters1.SetControlSize(lblctlAIDataFilters)
        ctlAITarget1.SetControlSize(lblctlAITarget)
    End Sub

#End Region

#Region " Form and Interface Code "

	Private Sub frmBlockGASignals_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' CheckExistance runs here and again at the end of the reset and editor-delete handlers,
		' so it is recomputed each time stored knowledge bases or samples may have changed.
		CheckExistance()
	End Sub

    Private Sub frmBlockGASignals_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Len returns 0 for Nothing, so an unset path or unique ID skips the reload below.
        If Len(msPath) > 0 And Len(msUniqueID) > 0 Then
            'explicitly reload Cini to make sure that it gets closed before main initialization module and then gets deleted prior to the module being initialized once again.
            'there have been rare instances of Cini being deleted in the main initialization module when it wasn't really necessary because the indeterminate closure of the localize module caused a false report of Cini not being closed
            Dim oIni As New CIni(msPath, msUniqueID)
            oIni.Dispose()
        End If
    End Sub

	''' <summary>
	''' Validates the gene list, asks before deleting whatever the accumulated changes make stale,
	''' compacts the database, and only then closes with OK; any refusal or validation failure exits
	''' early and leaves the dialog open.
	''' </summary>
	Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		Dim sMsg As String
		Dim anGAInputMapping As New SortedList(Of Integer, Integer)
		Dim elInputs As Collection = Nothing
		Dim nNumInputs As Integer
		Dim nNumFDs As Integer

		' A read-only block skips all validation and deletion and reports Cancel to the caller.
		If mbBlockReadOnly = True Then
			Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Exit Sub
		End If

		ctlAIEditor1.GetValues(elInputs)

		nNumInputs = elInputs.Count
		If nNumInputs = 0 Then
			MsgBox(TL("No genes were specified!"), MsgBoxStyle.OkOnly, BLOCK)
			Exit Sub
        Else
            Dim udtTypeInput As TypeInput
            ' The frequency domains are collected as keys, so duplicates count once: genes with
            ' domains 3, 5 and 3 give nNumInputs = 3 and nNumFDs = 2.
            For Each vInput As Object In elInputs
                udtTypeInput = DirectCast(vInput, TypeInput)
                If Not anGAInputMapping.ContainsKey(udtTypeInput.nFrequencyDomain) Then anGAInputMapping.Add(udtTypeInput.nFrequencyDomain, udtTypeInput.nFrequencyDomain)
            Next
            nNumFDs = anGAInputMapping.Count
			' ValidateInput gets both counts; when it returns False the handler stops before any
			' deletion happens.
			If Not ValidateInput(nNumInputs, nNumFDs) Then Exit Sub
		End If

		' The target control keeps its own change flags, which are merged here so changes made
		' inside it also trigger deletion below.
		mbNeedNewSamples = mbNeedNewSamples Or ctlAITarget1.NeedSamples
		mbDirty = mbDirty Or ctlAITarget1.Dirty

		sMsg = TL("The changes you have made require that you delete the ")
        ' Only the first matching branch runs. Example: with mbNeedNewSamples and mbSamples True,
        ' mbDirty False and mbLong True, the first two branches fail on mbDirty and only samples
        ' are deleted. With mbDirty True and no long or short knowledge base, only the third
        ' branch can apply. Answering No in any branch exits, so nothing is compacted or saved.
        If mbNeedNewSamples And mbSamples And mbDirty And (mbLong Or mbShort) Then
            sMsg &= TL("knowledge bases and data samples. Are you sure?")
			If MsgBox(sMsg, MsgBoxStyle.YesNo, BLOCK) = MsgBoxResult.Yes Then
				moGA.DeleteKBs(elInputs, False)
				moGA.DeleteSamples()
				' DeleteInfoTable is called once with True and once with False, the same flag pair
				' that selects the long and short gene mappings further down.
				moGA.DeleteInfoTable(True)
				moGA.DeleteInfoTable(False)
				' After a deletion the rerun box is forced on so training starts again, and
				' mbReset records that knowledge bases were removed.
				chkRerun.Checked = True
				mbReset = True
			Else
				Exit Sub
			End If
		ElseIf mbDirty And (mbLong Or mbShort) Then
			sMsg &= TL("knowledge bases. Are you sure?")
			If MsgBox(sMsg, MsgBoxStyle.YesNo, BLOCK) = MsgBoxResult.Yes Then
				moGA.DeleteKBs(elInputs, False)
				moGA.DeleteInfoTable(True)
				moGA.DeleteInfoTable(False)
				chkRerun.Checked = True
				mbReset = True
			Else
				Exit Sub
			End If
		ElseIf mbNeedNewSamples And mbSamples Then
			sMsg &= TL("data samples. Are you sure?")
			If MsgBox(sMsg, MsgBoxStyle.YesNo, BLOCK) = MsgBoxResult.Yes Then
				moGA.DeleteSamples()
				chkRerun.Checked = True
			Else
				Exit Sub
			End If
		End If
		' Compaction runs whenever validation passed, whether or not anything was deleted.
		goMouse.Busy()
		DBCompact(msPath)
		goMouse.Done()
		' This test runs before Genes is overwritten, so it checks the previous gene count; a zero
		' count or a zero minimum of active genes gets default settings first.
		If moGA.Genes = 0 Or moGA.ConstraintMinNumActiveGenes = 0 Then moGA.InitializeSettings(True, 0)
        ' CShort raises an OverflowException above 32767 genes.
        moGA.Genes = CShort(nNumInputs)

		Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Close()
	End Sub

	Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
	End Sub

	Private Sub cmdReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReset.Click
		Dim frmGA As New frmGAReset
		Dim elInputs As Collection = Nothing
		Dim bDeleteKBs As Boolean
		Dim bDeleteSamples As Boolean

		' In parameter mode the reset button does nothing.
		If mdelAddParam IsNot Nothing Then Exit Sub
		' The reset dialog is told whether any long or short knowledge base exists and whether
		' samples exist, and it returns the user's two delete choices through GetValues.
		frmGA.Initialize(mbLong Or mbShort, mbSamples)
		If frmGA.ShowDialog = System.Windows.Forms.DialogResult.OK Then
			frmGA.GetValues(bDeleteKBs, bDeleteSamples)
			If bDeleteKBs Then
				ctlAIEditor1.GetValues(elInputs)
				' Here DeleteKBs gets True as its second argument, whereas the OK handler and the
				' editor event pass False.
				moGA.DeleteKBs(elInputs, True)
				' The editor is rebuilt from the inputs read just before the deletion, so the gene
				' list survives; the seventh argument is False here, where the view handlers pass
				' mbLong Or mbShort.
				ctlAIEditor1.Initialize(elInputs, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", False, enuAIType.AIType_AIGene, False, False, True, optViewLong.Checked, False, moGA.Dynamic, False, Nothing, Nothing)
				mbReset = True
			End If
			If bDeleteSamples Then moGA.DeleteSamples()
			If bDeleteKBs Or bDeleteSamples Then chkRerun.Checked = True
		End If
		' The reset dialog is disposed whatever the user chose, and the existence check then runs
		' again.
		frmGA.Dispose()
		CheckExistance()
	End Sub

	Private Sub optViewLong_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optViewLong.CheckedChanged
		Dim elInputs As Collection = Nothing
		Dim elFilters As Collection = Nothing

		' While mbInit is set, changing this option during setup does not rebuild the lists.
		If mbInit Then Exit Sub
		' Switching views fires CheckedChanged for both options; each handler returns unless its
		' own option became checked, so the lists are rebuilt once per switch.
		If optViewLong.Checked = False Then Exit Sub

		'View the Long Gene list...

		ctlAIEditor1.GetValues(elInputs)
		ctlAIEditor1.Initialize(elInputs, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", False, enuAIType.AIType_AIGene, False, mbLong Or mbShort, True, optViewLong.Checked, False, moGA.Dynamic, False, Nothing, Nothing)

		ctlAIDataFilters1.GetValues(elFilters)
		ctlAIDataFilters1.Initialize(elFilters, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Filter", False, enuAIType.AIType_AIGene, True, False, optViewLong.Checked, False, False, Nothing, Nothing)
	End Sub

	Private Sub optViewShort_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optViewShort.CheckedChanged
		Dim elInputs As Collection = Nothing
		Dim elFilters As Collection = Nothing

		If mbInit Then Exit Sub
		If optViewShort.Checked = False Then Exit Sub

		'View the Short Gene list...

		ctlAIEditor1.GetValues(elInputs)
		' optViewLong.Checked is False at this point, so this same call rebuilds the lists for the
		' short view.
		ctlAIEditor1.Initialize(elInputs, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", False, enuAIType.AIType_AIGene, False, mbLong Or mbShort, True, optViewLong.Checked, False, moGA.Dynamic, False, Nothing, Nothing)
		ctlAIDataFilters1.GetValues(elFilters)
		ctlAIDataFilters1.Initialize(elFilters, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Filter", False, enuAIType.AIType_AIGene, True, False, optViewLong.Checked, False, False, Nothing, Nothing)
	End Sub

	''' <summary>
	''' Wired to Click rather than CheckedChanged, so setting Checked from code does not run it. By
	''' the time Click fires the box has already toggled; in parameter mode that toggle is undone
	''' and only Fields(2) is filled before the array goes to mdelAddParam.
	''' </summary>
	Private Sub chkAutomatic_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutomatic.Click
		Dim Fields(2) As String

		If mbInit Then Exit Sub
		If mdelAddParam Is Nothing Then
			' Only when Automatic is switched on do the GA settings get recomputed from the number
			' of frequency domains in the editor, after which InitSettings(True) runs.
			If Not moGA Is Nothing And chkAutomatic.Checked Then
				moGA.InitializeSettings(False, ctlAIEditor1.GetNumFDs)
				InitSettings(True)
			End If
			' Switching Automatic on enables chkDontCare; switching it off leaves that box's
			' enabled state as it was.
			If chkAutomatic.Checked Then chkDontCare.Enabled = True
            ' Example: with Automatic off and DontCare on, txtMinGenes is enabled; with Automatic
            ' on, all five tuning boxes are disabled whatever DontCare says.
            txtMinGenes.Enabled = Not chkAutomatic.Checked And chkDontCare.Checked
			txtNumRules.Enabled = Not chkAutomatic.Checked
			txtPopSize.Enabled = Not chkAutomatic.Checked
			txtDiscretization.Enabled = Not chkAutomatic.Checked
            txtMutation.Enabled = Not chkAutomatic.Checked
            ' Any click outside parameter mode marks the settings dirty, including one that turns
            ' Automatic off.
            mbDirty = True
        Else
            DirectCast(sender, CheckBox).Checked = Not DirectCast(sender, CheckBox).Checked
            Fields(2) = "Automatic"
            mdelAddParam(Fields, enuFieldType.FieldType_Bool, False, -1, 0, 1)
		End If
	End Sub

	''' <summary>
	''' No mbDirty here, because chkDontCare.CheckedChanged is also wired to GenericUIEvent, which
	''' sets it.
	''' </summary>
	Private Sub chkDontCare_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDontCare.Click
		Dim Fields(2) As String

		If mbInit Then Exit Sub

		If mdelAddParam Is Nothing Then
            txtMinGenes.Enabled = Not chkAutomatic.Checked And chkDontCare.Checked
            txtNumRules.Enabled = Not chkAutomatic.Checked
            txtPopSize.Enabled = Not chkAutomatic.Checked
            txtDiscretization.Enabled = Not chkAutomatic.Checked
            txtMutation.Enabled = Not chkAutomatic.Checked
            ' This click also refreshes txtIterations from the stop mode, which otherwise only the
            ' stop-option handler does.
            txtIterations.Enabled = Not optManual.Checked
        Else
            DirectCast(sender, CheckBox).Checked = Not DirectCast(sender, CheckBox).Checked
            Fields(2) = "DontCare"
            mdelAddParam(Fields, enuFieldType.FieldType_Bool, False, -1, 0, 1)
        End If
    End Sub

    Private Sub chkProfit_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkProfit.Click
        Dim Fields(2) As String

        If mbInit Then Exit Sub
        If mdelAddParam Is Nothing Then
            txtProfit.Enabled = chkProfit.Checked
        Else
            DirectCast(sender, CheckBox).Checked = Not DirectCast(sender, CheckBox).Checked
            Fields(2) = "ReqProfit"
            mdelAddParam(Fields, enuFieldType.FieldType_Bool, False, -1, 0, 1)
        End If
    End Sub

    Private Sub chkHitRate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHitRate.Click
        Dim Fields(2) As String

        If mbInit Then Exit Sub
        If mdelAddParam Is Nothing Then
            txtHitRate.Enabled = chkHitRate.Checked
            ' The hit-rate requirement gates two boxes: the required hit rate and the minimum
            ' profit that counts as a hit.
            txtMinProfit.Enabled = chkHitRate.Checked
        Else
            DirectCast(sender, CheckBox).Checked = Not DirectCast(sender, CheckBox).Checked
            Fields(2) = "ReqHitRate"
            mdelAddParam(Fields, enuFieldType.FieldType_Bool, False, -1, 0, 1)
        End If
    End Sub

    Private Sub chkAPR_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAPR.Click
        Dim Fields(2) As String

        If mbInit Then Exit Sub
        If mdelAddParam Is Nothing Then
            txtAPR.Enabled = chkAPR.Checked
        Else
            DirectCast(sender, CheckBox).Checked = Not DirectCast(sender, CheckBox).Checked
            Fields(2) = "ReqAPR"
            mdelAddParam(Fields, enuFieldType.FieldType_Bool, False, -1, 0, 1)
        End If
    End Sub

    Private Sub chkMinHits_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMinHits.Click
        Dim Fields(2) As String

        If mbInit Then Exit Sub
        If mdelAddParam Is Nothing Then
            txtMinHits.Enabled = chkMinHits.Checked
        Else
            DirectCast(sender, CheckBox).Checked = Not DirectCast(sender, CheckBox).Checked
            Fields(2) = "ReqMinHits"
            mdelAddParam(Fields, enuFieldType.FieldType_Bool, False, -1, 0, 1)
        End If
    End Sub

    Private Sub chkMaxHits_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMaxHits.Click
        Dim Fields(2) As String

        If mbInit Then Exit Sub
        If mdelAddParam Is Nothing Then
            txtMaxHits.Enabled = chkMaxHits.Checked
        Else
            DirectCast(sender, CheckBox).Checked = Not DirectCast(sender, CheckBox).Checked
            Fields(2) = "ReqMaxHits"
            mdelAddParam(Fields, enuFieldType.FieldType_Bool, False, -1, 0, 1)
        End If
    End Sub

    ''' <summary>
    ''' Same revert-and-forward pattern as the other requirement boxes; outside parameter mode the
    ''' text box simply follows the check state.
    ''' </summary>
    Private Sub chkMaxGenesEnabled_CheckedChanged(sender As Object, e As EventArgs) Handles chkMaxGenesEnabled.Click
        Dim Fields(2) As String

        If mbInit Then Exit Sub
        If mdelAddParam Is Nothing Then
            txtMaxGenes.Enabled = chkMaxGenesEnabled.Checked
        Else
            DirectCast(sender, CheckBox).Checked = Not DirectCast(sender, CheckBox).Checked
            Fields(2) = "MaxGenesEnabled"
            mdelAddParam(Fields, enuFieldType.FieldType_Bool, False, -1, 0, 1)
        End If
    End Sub

    Private Sub chkUniqueness_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUniqueness.Click
        Dim Fields(2) As String

        If mbInit Then Exit Sub
        If mdelAddParam Is Nothing Then
            txtUniqueness.Enabled = chkUniqueness.Checked
        Else
            DirectCast(sender, CheckBox).Checked = Not DirectCast(sender, CheckBox).Checked
            Fields(2) = "ReqUniqueness"
            mdelAddParam(Fields, enuFieldType.FieldType_Bool, False, -1, 0, 1)
        End If
    End Sub

	''' <summary>
	''' Both date options share this handler, so one switch runs it twice; mbWindows10 selects which
	''' last-date control, text box or picker, is enabled.
	''' </summary>
	Private Sub optBacktest_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCustomDate.CheckedChanged, optBacktest.CheckedChanged
		If mdelAddParam IsNot Nothing Then Exit Sub
		txtBarsPriorTo.Enabled = optCustomDate.Checked
		If mbWindows10 Then
			txtLastDate.Enabled = optCustomDate.Checked
		Else
			tpLastDate.Enabled = optCustomDate.Checked
		End If
		mbDirty = True
		mbNeedNewSamples = True
	End Sub

	''' <summary>
	''' Iterations can only be edited when training stops after a maximum number of iterations.
	''' </summary>
	Private Sub optManual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optManual.CheckedChanged, optMaxIter.CheckedChanged
		If mdelAddParam IsNot Nothing Then Exit Sub
		txtIterations.Enabled = optMaxIter.Checked
	End Sub

	''' <summary>
	''' These changes alter training settings but not the collected data, so they set mbDirty
	''' without asking for new samples.
	''' </summary>
	Private Sub GenericUIEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDiscretization.TextChanged, _
																									chkDontCare.CheckedChanged, _
																									txtMinGenes.TextChanged, _
																									chkFrequencyDomain.CheckedChanged, _
																									txtConsecutiveBars.TextChanged, _
																									chkCombineHits.CheckedChanged, _
																									optFilterAny.CheckedChanged, optFilterAll.CheckedChanged
        If mdelAddParam IsNot Nothing Then Exit Sub
        mbDirty = True
    End Sub

    ''' <summary>
    ''' Runs only in parameter mode; Select Case True takes the first case whose condition holds,
    ''' naming the field from the clicked box. Unlike the other forwarders, this one passes True as
    ''' the third argument.
    ''' </summary>
    Private Sub GenericUIEvent3(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFrequencyDomain.Click, chkCombineHits.Click
        Dim Fields() As String = Nothing

        If mdelAddParam Is Nothing Then Exit Sub
        DirectCast(sender, CheckBox).Checked = Not DirectCast(sender, CheckBox).Checked
        Select Case True
            Case sender Is chkFrequencyDomain : Fields = New String() {Nothing, Nothing, "FrequencyDomain"}
            Case sender Is chkCombineHits : Fields = New String() {Nothing, Nothing, "CombineHits"}
        End Select
        mdelAddParam(Fields, enuFieldType.FieldType_Bool, True, -1, 0, 1)
    End Sub

    Private Sub optDynamic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDynamic.CheckedChanged
		If mdelAddParam IsNot Nothing Then Exit Sub
		' Dynamic mode forces the custom-date option, which also fires the date-option handler and
		' disables the backtest choice.
		If optDynamic.Checked Then optCustomDate.Checked = True
		optBacktest.Enabled = Not optDynamic.Checked
		lstDynamicStep.Enabled = optDynamic.Checked
		mbNeedNewSamples = True
		mbDirty = True
	End Sub

	''' <summary>
	''' Changes to the data window invalidate existing samples, so both flags are set.
	''' </summary>
	Private Sub GenericUIEvent2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtBarsPriorTo.TextChanged, optDynamic.CheckedChanged, tpLastDate.TextChanged, txtLastDate.TextChanged

		If mdelAddParam IsNot Nothing Then Exit Sub
		' Only the date control in use on this platform counts: with mbWindows10 set, picker
		' changes are ignored and text-box edits mark the flags, and the reverse otherwise.
		If mbWindows10 Then
			If sender Is tpLastDate Then Exit Sub
		Else
			If sender Is txtLastDate Then Exit Sub
		End If

		mbDirty = True
		mbNeedNewSamples = True
	End Sub

#End Region

	''' <summary>
	''' Raised by the gene editor. Whatever the two flags say, rerun and mbReset are set afterwards
	''' and the existence check runs again.
	''' </summary>
	Private Sub ctlAIEditor1_DeleteKBs(ByVal bDeleteSamples As Boolean, ByVal bDeleteRules As Boolean) Handles ctlAIEditor1.DeleteKBs
		Dim elInputs As Collection = Nothing

		If bDeleteSamples Then moGA.DeleteSamples()
		If bDeleteRules Then
			' The inputs are read from the editor because DeleteKBs takes the current gene list.
			ctlAIEditor1.GetValues(elInputs)
			moGA.DeleteKBs(elInputs, False)
			moGA.DeleteInfoTable(True)
			moGA.DeleteInfoTable(False)
		End If
		chkRerun.Checked = True
		mbReset = True
		CheckExistance()
    End Sub

    ''' <summary>
    ''' Adds genes from the editor. The tables are backed up the first time, before any change.
    ''' </summary>
    Private Sub ctlAIEditor1_AddInput(ByVal anInputs() As TypeInput) Handles ctlAIEditor1.AddInput
        Dim anInputTracking As New SortedList(Of String, CInputTracking)
        Dim udtInputTracking As CInputTracking
        Dim nIndex As Integer
        Dim dtCreationDate As Date = New Date(1970, 1, 1)           '*** the date here is whatever you want it to be and is not important for GA applications.

        goMouse.Busy()

        If Not moGA.BackupTableExists Then moGA.BackupTables(True, True, True)

		' Keys are zero-padded so the string-sorted list keeps array order: index 12 gives
		' "000012", which sorts after "000009", whereas "12" would sort before "9".
		For nIndex = 0 To anInputs.Length - 1
            udtInputTracking = New CInputTracking(anInputs(nIndex))
			anInputTracking.Add(Format(nIndex, "000000"), udtInputTracking)
		Next

		' New inputs are passed with empty long and short deletion maps.
		moGA.ReplaceInputs(anInputTracking, Nothing, -1, -1, 0, New SortedList(Of Integer, Integer), New SortedList(Of Integer, Integer), dtCreationDate)
		goMouse.Done()
    End Sub

    ''' <summary>
    ''' Turns the editor's deleted input numbers into long and short gene numbers read from the
    ''' database, removes rules using those genes, then passes the same maps to ReplaceInputs.
    ''' </summary>
    Private Sub ctlAIEditor1_DeleteInputs(ByVal anDeleteInput() As Integer) Handles ctlAIEditor1.DeleteInputs
        Dim anDeleteLong As New SortedList(Of Integer, Integer)
        Dim anDeleteShort As New SortedList(Of Integer, Integer)
        Dim anGeneMappingLong As SortedList(Of Integer, Integer)
        Dim anGeneMappingShort As SortedList(Of Integer, Integer)
        Dim nIndex As Integer
        Dim nResult As Integer
		Dim dtCreationDate As Date = New Date(1970, 1, 1)           '*** the date here is whatever you want it to be and is not important for GA applications.

		goMouse.Busy()

		If Not moGA.BackupTableExists Then moGA.BackupTables(True, True, True)

		' The Jet OLEDB connection to the database at msPath stays open only while both gene
		' mappings are read, and Using closes it even if a read throws.
		Using oConnection As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
			oConnection.Open()
			anGeneMappingLong = moGA.GetGeneMapping(oConnection, True)
			anGeneMappingShort = moGA.GetGeneMapping(oConnection, False)
			oConnection.Close()
		End Using
		For nIndex = 0 To anDeleteInput.Length - 1
			' An input missing from a side's mapping is skipped for that side; if two deleted
			' inputs map to the same gene number, SortedList.Add throws ArgumentException.
			If anGeneMappingLong.ContainsKey(anDeleteInput(nIndex)) Then
                nResult = anGeneMappingLong(anDeleteInput(nIndex))
                anDeleteLong.Add(nResult, nResult)
            End If
            If anGeneMappingShort.ContainsKey(anDeleteInput(nIndex)) Then
                nResult = anGeneMappingShort(anDeleteInput(nIndex))
                anDeleteShort.Add(nResult, nResult)
            End If
		Next

		' Rules are removed for each side before ReplaceInputs gets the same maps together with an
		' empty list of new inputs.
		moGA.DeleteRules(True, anDeleteLong)
		moGA.DeleteRules(False, anDeleteShort)

		moGA.ReplaceInputs(New SortedList(Of String, CInputTracking), Nothing, -1, -1, 0, anDeleteLong, anDeleteShort, dtCreationDate)
		goMouse.Done()
	End Sub

End Class
