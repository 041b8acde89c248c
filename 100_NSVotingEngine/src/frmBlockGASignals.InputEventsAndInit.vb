' Handles input events and setup for the genetic-algorithm signal block editor. Initialize stores
' the path, ID and parameter delegate, then builds a working GA through InitGA and fills the gene,
' filter and target editors. When a delegate is given, it locks the form into a read-only mode
' where the MouseUp handlers pass a setting name and field type to the delegate and key presses
' are dropped. EditInput clears stored rules for an edited gene and moves it between long and
' short signals. The add-input handlers refresh tab captions and set the dirty and resample flags
' that later saving relies on.
Option Explicit On

Imports CallaRo.modMain
Imports CallaRo.modLocalize
Imports EvmeRen
Imports PelviLix.CAzAPI
Imports PelviLix.modGASig
Imports System.IO
Imports PelviLix.modAITypes

Partial Friend Class frmBlockGASignals
	Inherits CallaRo.frmBase

	''' <summary>
	''' Runs when an existing gene input is edited. It looks up which long and short genes the input
	''' maps to, deletes their rules, resets their grid values, and then switches the signal type if
	''' the editor chose a different one. For example, if input 3 maps only to long gene 5, snLongs
	''' becomes {5:5}, DeleteRules(True, {5:5}) and ResetGridValues(True, 5, cutoff) run, nSignal is
	''' Longs, and ChangeGeneSignal runs only when nSignalNew is not Longs.
	''' </summary>
	Private Sub ctlAIEditor1_EditInput(ByVal nInput As Integer, ByVal tInput As TypeInput, ByVal nSignalNew As enuAISignalType) Handles ctlAIEditor1.EditInput
		Dim snLongs As New SortedList(Of Integer, Integer)
		Dim snShorts As New SortedList(Of Integer, Integer)
		' A fixed 1/1/1970 cutoff is passed to both the grid reset and the signal change, so the
		' same date bound applies to each.
		Dim ldtCutoffDate As Date = #1/1/1970#
		Dim snLongGenes As SortedList(Of Integer, Integer)
		Dim snShortGenes As SortedList(Of Integer, Integer)
		Dim nSignal As enuAISignalType

		' Busy is paired with Done at the end of the method; the throw below leaves the method
		' before Done is reached.
		goMouse.Busy()

		' Backs up the tables once, before any rules are deleted below, and only when no backup
		' exists yet.
		If moGA.BackupTableExists = False Then moGA.BackupTables(True, True, True)

		'do we need to delete this input from long or short tables?
		Using oCon As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
			oCon.Open()
			' Each mapping is keyed by input index, and its value is the gene number in the long
			' or short table.
			snLongGenes = moGA.GetGeneMapping(oCon, True)
			snShortGenes = moGA.GetGeneMapping(oCon, False)
			oCon.Close()
		End Using


		' The key and value of the one-entry list are both the gene number, because DeleteRules
		' takes a list of genes to remove.
		If snLongGenes.ContainsKey(nInput) Then
			snLongs.Add(snLongGenes(nInput), snLongGenes(nInput))
			moGA.DeleteRules(True, snLongs)
			moGA.ResetGridValues(True, snLongGenes(nInput), ldtCutoffDate)
		End If
		If snShortGenes.ContainsKey(nInput) Then
			snShorts.Add(snShortGenes(nInput), snShortGenes(nInput))
			moGA.DeleteRules(False, snShorts)
			moGA.ResetGridValues(False, snShortGenes(nInput), ldtCutoffDate)
		End If

		' The current signal comes from which of the two tables hold the input: both, long only or
		' short only.
		If snLongGenes.ContainsKey(nInput) AndAlso snShortGenes.ContainsKey(nInput) Then
			nSignal = enuAISignalType.LongsAndShorts
		ElseIf snLongGenes.ContainsKey(nInput) Then
			nSignal = enuAISignalType.Longs
		ElseIf snShortGenes.ContainsKey(nInput) Then
			nSignal = enuAISignalType.Shorts
		Else
			' An input missing from both mappings is treated as new, and that case is meant to go
			' through the add path, not here.
			Throw New ArgumentException("Adding a new input should not call this function")
		End If
		' Moving the gene between signals happens only on a real change; if the signal is
		' unchanged, the rule deletion and grid reset above are the only effects.
		If Not (nSignal = nSignalNew) Then moGA.ChangeGeneSignal(nInput, tInput, nSignal, nSignalNew, ldtCutoffDate)



		goMouse.Done()
	End Sub

	''' <summary>
	''' Runs after the gene list changes. The caller decides whether the change marks the block
	''' dirty, but new samples are always requested.
	''' </summary>
	Private Sub ctlAIEditor1_AddNewInput(ByVal bSetDirtyFlag As Boolean) Handles ctlAIEditor1.AddNewInput
		'update the dirty flag so we know to save changes when closing
		Dim colInputs As Collection

		' Reads the editor's current inputs into colInputs, which the count logic below relies on.
		ctlAIEditor1.GetValues(colInputs)

		' In automatic mode, the gene count follows the input count, and the GA settings and form
		' controls are rebuilt from it.
		If Not moGA Is Nothing And chkAutomatic.Checked Then
			'changed the number of inputs, automatically updateing the constraints!
			moGA.Genes = colInputs.Count
			moGA.InitializeSettings(False, ctlAIEditor1.GetNumFDs)

			InitSettings(True)
		End If

		If colInputs.Count = 0 Then
			tabGenes.Text = String.Format("Genes")
		Else
			' The caption count comes from CountInputs with the long-view flag, so it can differ
			' from colInputs.Count.
			tabGenes.Text = String.Format("Genes ({0})", PelviLix.modMiningUtils.CountInputs(colInputs, optViewLong.Checked))
		End If

		If bSetDirtyFlag Then mbDirty = True
		mbNeedNewSamples = True
	End Sub

	''' <summary>
	''' Runs after the filter list changes. The caption shows the raw filter count, and both flags
	''' are always set.
	''' </summary>
	Private Sub ctlAIDataFilters1_AddNewInput() Handles ctlAIDataFilters1.AddNewInput
		'update the dirty flag so we know to save changes when closing
		Dim colInputs As Collection

		ctlAIDataFilters1.GetValues(colInputs)

		If colInputs.Count = 0 Then
			tabFilters.Text = String.Format("Data Filters")
		Else
			tabFilters.Text = String.Format("Data Filters ({0})", colInputs.Count)
		End If
		mbDirty = True
		mbNeedNewSamples = True
	End Sub

	''' <summary>
	''' In parameter mode, clicking a control passes its setting name and field type to the delegate
	''' instead of editing the value.
	''' </summary>
	Private Sub lstDynamicStep_MouseUp(sender As Object, e As MouseEventArgs) Handles lstDynamicStep.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "DynamicInterval"}, _
			CallaRo.enuFieldType.Combo, False, 0, 0, 0)
	End Sub

	''' <summary>
	''' Both the static and dynamic options register the same "Dynamic" setting as a checkbox with
	''' trailing arguments -1, 0 and 1; text and combo settings pass zeros.
	''' </summary>
	Private Sub optDynamic_MouseUp(sender As Object, e As MouseEventArgs) Handles optDynamic.MouseUp, optStatic.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "Dynamic"}, _
							  CallaRo.enuFieldType.CheckBox, False, -1, 0, 1)
	End Sub

	Private Sub txtBarsPriorTo_MouseUp(sender As Object, e As MouseEventArgs) Handles txtBarsPriorTo.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "BarsPrior"}, _
			CallaRo.enuFieldType.Combo, False, 0, 0, 0)
	End Sub
	''' <summary>
	''' The custom-date and backtest options share the single "Backtest" checkbox setting.
	''' </summary>
	Private Sub optBacktest_MouseUp(sender As Object, e As MouseEventArgs) Handles optCustomDate.MouseUp, optBacktest.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "Backtest"}, _
								 CallaRo.enuFieldType.CheckBox, False, -1, 0, 1)

	End Sub

	Private Sub txtProfit_MouseUp(sender As Object, e As MouseEventArgs) Handles txtProfit.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinProfit"}, _
			CallaRo.enuFieldType.Text, False, 0, 0, 0)
	End Sub

	Private Sub txtHitRate_MouseUp(sender As Object, e As MouseEventArgs) Handles txtHitRate.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinHitRate"}, _
			CallaRo.enuFieldType.Text, False, 0, 0, 0)
	End Sub

	Private Sub txtMinProfit_MouseUp(sender As Object, e As MouseEventArgs) Handles txtMinProfit.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		' txtMinProfit registers under "MinHRProfit", not "MinProfit", which txtProfit uses.
		mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinHRProfit"}, _
			CallaRo.enuFieldType.Text, False, 0, 0, 0)
	End Sub

	Private Sub txtAPR_MouseUp(sender As Object, e As MouseEventArgs) Handles txtAPR.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinAPR"}, _
			CallaRo.enuFieldType.Text, False, 0, 0, 0)
	End Sub
	Private Sub txtMinHits_MouseUp(sender As Object, e As MouseEventArgs) Handles txtMinHits.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinHits"}, _
			CallaRo.enuFieldType.Combo, False, 0, 0, 0)
	End Sub

	Private Sub txtMaxHits_MouseUp(sender As Object, e As MouseEventArgs) Handles txtMaxHits.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "MaxHits"}, _
			CallaRo.enuFieldType.Combo, False, 0, 0, 0)
	End Sub

	Private Sub txtUniqueness_MouseUp(sender As Object, e As MouseEventArgs) Handles txtUniqueness.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "Uniqueness"}, _
			CallaRo.enuFieldType.Text, False, 0, 0, 0)
	End Sub

	Private Sub txtMinGenes_MouseUp(sender As Object, e As MouseEventArgs) Handles txtMinGenes.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinGenes"}, _
			CallaRo.enuFieldType.Combo, False, 0, 0, 0)
	End Sub
	Private Sub txtMaxGenes_MouseUp(sender As Object, e As MouseEventArgs) Handles txtMaxGenes.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "MaxGenes"}, _
			CallaRo.enuFieldType.Combo, False, 0, 0, 0)
	End Sub

	Private Sub txtNumRules_MouseUp(sender As Object, e As MouseEventArgs) Handles txtNumRules.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "NumRules"}, _
			CallaRo.enuFieldType.Combo, False, 0, 0, 0)
	End Sub

	Private Sub txtDiscretization_MouseUp(sender As Object, e As MouseEventArgs) Handles txtDiscretization.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "Discretization"}, _
			CallaRo.enuFieldType.Combo, False, 0, 0, 0)
	End Sub
	Private Sub txtPopSize_MouseUp(sender As Object, e As MouseEventArgs) Handles txtPopSize.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "PopulationSize"}, _
			CallaRo.enuFieldType.Combo, False, 0, 0, 0)
	End Sub
	Private Sub txtMutation_MouseUp(sender As Object, e As MouseEventArgs) Handles txtMutation.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "MutationRate"}, _
			CallaRo.enuFieldType.Text, False, 0, 0, 0)
	End Sub

	Private Sub txtConsecutiveBars_MouseUp(sender As Object, e As MouseEventArgs) Handles txtConsecutiveBars.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "ConsecutiveBars"}, _
			CallaRo.enuFieldType.Combo, False, 0, 0, 0)
	End Sub

	Private Sub txtIterations_MouseUp(sender As Object, e As MouseEventArgs) Handles txtIterations.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "Iterations"}, _
			CallaRo.enuFieldType.Combo, False, 0, 0, 0)
	End Sub

	Private Sub txtReInitialize_MouseUp(sender As Object, e As MouseEventArgs) Handles txtReInitialize.MouseUp
		If mdelAddParam Is Nothing Then Exit Sub

		mdelAddParam.Invoke(New String() {Nothing, Nothing, "ReInitPopulation"}, _
			CallaRo.enuFieldType.Combo, False, 0, 0, 0)
	End Sub

	''' <summary>
	''' In parameter mode, key presses on these fields are dropped so their values can't be typed
	''' over; in normal mode, keys pass through.
	''' </summary>
	Private Sub SuppressKeyPressEvent(sender As Object, e As KeyEventArgs) Handles txtDiscretization.KeyDown, _
		txtMutation.KeyDown, txtPopSize.KeyDown, txtNumRules.KeyDown, txtIterations.KeyDown, txtHitRate.KeyDown, _
		txtMinHits.KeyDown, txtProfit.KeyDown, txtAPR.KeyDown, txtReInitialize.KeyDown, txtMinGenes.KeyDown, txtMinProfit.KeyDown, _
		txtBarsPriorTo.KeyDown, txtUniqueness.KeyDown, txtMaxHits.KeyDown, txtConsecutiveBars.KeyDown, txtLastDate.KeyDown, txtMaxGenes.KeyDown
		If mdelAddParam Is Nothing Then Exit Sub
		e.SuppressKeyPress = True
	End Sub
	''' <summary>
	''' Auto inputs depend on uploaded input stats, so turning auto inputs on also turns the upload
	''' on. Its two count fields are enabled only while auto inputs are on.
	''' </summary>
	Private Sub chkAutoInput_CheckedChanged(sender As Object, e As EventArgs) Handles chkAutoInputs.CheckedChanged
		If chkAutoInputs.Checked Then chkUploadInputStats.Checked = True
		txtNumInputReplacement.Enabled = chkAutoInputs.Checked
		txtNumMaxInputs.Enabled = chkAutoInputs.Checked
	End Sub
	''' <summary>
	''' Keeps the rule from the other direction: turning the upload off also turns auto inputs off,
	''' which in turn disables their two fields through the handler above.
	''' </summary>
	Private Sub chkUploadInputStats_CheckedChanged(sender As Object, e As EventArgs) Handles chkUploadInputStats.CheckedChanged
		If (chkUploadInputStats.Checked = False) AndAlso chkAutoInputs.Checked Then
			chkAutoInputs.Checked = False
		End If
	End Sub
	''' <summary>
	''' The dialog edits copies of the validation fields, which are written back only when it closes
	''' with OK. The delegate is passed so the dialog can work in parameter mode too.
	''' </summary>
	Private Sub cmdInternalValidationSettings_Click(sender As Object, e As EventArgs) Handles cmdInternalValidationSettings.Click
		Dim oForm As New frmBlockGAInternaValidation

		oForm.Initialize(mnDataSetValidationMethod, mnNumValidationDataSets, mnValidationTrainNumBars, mnValidateNumBars, mdelAddParam)
		If oForm.ShowDialog = Windows.Forms.DialogResult.OK Then
			oForm.GetValues(mnDataSetValidationMethod, mnNumValidationDataSets, mnValidationTrainNumBars, mnValidateNumBars)
		End If

	End Sub
	''' <summary>
	''' The tuning flags follow the same pattern: they are handed to the dialog and read back only
	''' on OK.
	''' </summary>
	Private Sub cmdTuningSettings_Click(sender As Object, e As EventArgs) Handles cmdTuningSettings.Click
		Dim oForm As New frmBlockGATuning

		oForm.Initialize(mbTuning_TunePPT, mbTuning_TuneHR, mbTuning_TuneEC, mbTuning_TuneAPR, mbTuning_TuneUniqueness, mbTuning_TuneHits, _
			mdelAddParam)
		If oForm.ShowDialog = Windows.Forms.DialogResult.OK Then
			oForm.GetValues(mbTuning_TunePPT, mbTuning_TuneHR, mbTuning_TuneEC, mbTuning_TuneAPR, mbTuning_TuneUniqueness, mbTuning_TuneHits)
		End If
	End Sub

	''' <summary>
	''' Sets up the editor from the block's saved state. The GA copy must exist before its settings
	''' are initialized or read into the controls, and the dirty flags are cleared last.
	''' </summary>
	Public Overloads Sub Initialize(sPath As String, sUniqueID As String, colInputs As Collection, colFilters As Collection, _
	  oStopNBar As CallaRo.CStopBase, oStopNPP As CallaRo.CStopBase, _
	  oGA As DaldeVex.CGeneticAlgorithm, _
	  sVBABaseName As String, sVBATargetLong As String, sVBATargetShort As String, _
	  delAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter)

		'note: should get copied over when editor closes...
		Dim nNumTargetInputs As Integer

		' The delegate is stored first because the editors, the target control and the read-only
		' block below all depend on it.
		mdelAddParam = delAddParam

		msPath = sPath
		msUniqueID = sUniqueID
		msVBABaseName = sVBABaseName
		' The last-date field is shown only when the registry product name starts with "Windows
		' 10".
		mbWindows10 = CStr(Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion").GetValue("ProductName")).StartsWith("Windows 10")
		txtLastDate.Visible = mbWindows10

		' The dynamic step choices are added in a fixed order, so the list position of each entry
		' stays the same across runs.
		lstDynamicStep.Items.Clear()
		lstDynamicStep.Items.Add(TL("Daily"))
		lstDynamicStep.Items.Add(TL("Weekly"))
		lstDynamicStep.Items.Add(TL("Monthly"))
		lstDynamicStep.Items.Add(TL("Quarterly"))
		lstDynamicStep.Items.Add(TL("Biyearly"))
		lstDynamicStep.Items.Add(TL("Yearly"))

		' Builds moGA, a separate working GA object, from oGA; the editors below still read some
		' values directly from oGA.
		InitGA(sUniqueID, colInputs.Count, sPath, oGA)

		' With no inputs, the GA gets fresh default settings, using the editor's number of
		' frequency-domain items.
		If colInputs.Count = 0 Then
			moGA.InitializeSettings(True, ctlAIEditor1.GetNumFDs)
		End If

		InitSettings(False)

		CheckExistance()

		'populate input data
		ctlAIEditor1.Initialize(colInputs, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", _
		 False, enuAIType.Index, False, (mbLong Or mbShort), True, optViewLong.Checked, _
		 False, oGA.Dynamic, False, Nothing, Nothing)

		ctlAIDataFilters1.Initialize(colFilters, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Filter", _
		 False, enuAIType.Index, True, False, True, _
		 False, oGA.Dynamic, Nothing, Nothing)


		ctlAITarget1.Initialize(System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Target", _
		  oStopNBar, oStopNPP, oGA.FitnessType, True, False, _
		  nNumTargetInputs, sVBATargetLong, sVBATargetShort, _
		  oGA.ECMaxPositions, oGA.RecencyWeighting, oGA.WeightingCoefficient, _
		  oGA.PenaltyFunction, oGA.PenaltyMultiplier, mdelAddParam)


		chkRerun.Checked = oGA.ReRun

		' Tab captions are set only for non-empty lists, so an empty list keeps its default
		' caption.
		If colInputs.Count <> 0 Then
			tabGenes.Text = String.Format("Genes ({0})", PelviLix.modMiningUtils.CountInputs(colInputs, optViewLong.Checked))
		End If
		If colFilters.Count <> 0 Then
			tabFilters.Text = String.Format("Data Filters ({0})", colFilters.Count)
		End If

		'reset the form to no changes
		mbDirty = False
		mbNeedNewSamples = False

		' The load-inputs button is shown only when the security customer number equals one fixed
		' value.
		cmdLoadInputs.Visible = (goSecurity.CustomerNumber = 202750)

		' A delegate means the form is used to pick parameters, so editing controls are disabled.
		' Controls that register a parameter on click get a hand cursor.
		If Not (mdelAddParam Is Nothing) Then
			'disable everything
			BlockReadOnly = True
			cmdOK.Text = "Close"
			cmdCancel.Visible = False
			cmdReset.Visible = False

			chkRerun.Enabled = False
			ctlAIEditor1.Enabled = False
			ctlAIDataFilters1.cmdAdd.Enabled = False
			ctlAIEditor1.cmdAdd.Enabled = False
			ctlAIDataFilters1.Enabled = False
			fraGenRules.Enabled = False

			tpLastDate.Enabled = False
			txtLastDate.Enabled = False

			optStatic.Cursor = Cursors.Hand
			optDynamic.Cursor = Cursors.Hand
			lstDynamicStep.Cursor = Cursors.Hand
			optBacktest.Cursor = Cursors.Hand
			optCustomDate.Cursor = Cursors.Hand
			txtBarsPriorTo.Cursor = Cursors.Hand

			chkProfit.Cursor = Cursors.Hand
			txtProfit.Cursor = Cursors.Hand
			chkHitRate.Cursor = Cursors.Hand
			txtHitRate.Cursor = Cursors.Hand
			txtMinProfit.Cursor = Cursors.Hand
			chkAPR.Cursor = Cursors.Hand
			txtAPR.Cursor = Cursors.Hand
			chkMinHits.Cursor = Cursors.Hand
			txtMinHits.Cursor = Cursors.Hand
			chkMaxHits.Cursor = Cursors.Hand
			txtMaxHits.Cursor = Cursors.Hand
			chkUniqueness.Cursor = Cursors.Hand
			txtUniqueness.Cursor = Cursors.Hand

			chkAutomatic.Cursor = Cursors.Hand
			chkDontCare.Cursor = Cursors.Hand
			txtMinGenes.Cursor = Cursors.Hand
			txtNumRules.Cursor = Cursors.Hand
			txtDiscretization.Cursor = Cursors.Hand
			txtPopSize.Cursor = Cursors.Hand
			txtMutation.Cursor = Cursors.Hand

			chkCombineHits.Cursor = Cursors.Hand
			txtConsecutiveBars.Cursor = Cursors.Hand
			chkFrequencyDomain.Cursor = Cursors.Hand

			optManual.Enabled = False
			optMaxIter.Enabled = False

			txtIterations.Cursor = Cursors.Hand
			txtReInitialize.Cursor = Cursors.Hand

			cmdTuningSettings.Cursor = Cursors.Hand
			cmdInternalValidationSettings.Cursor = Cursors.Hand
		End If
	End Sub

	''' <summary>
	''' Creates moGA from the unique ID, input count and path. With inputs present, it then copies
	''' the block's settings from oGA property by property, so a setting not listed here keeps its
	''' constructor default.
	''' </summary>
	Private Sub InitGA(sUniqueID As String, nCount As Short, sPath As String, oGA As DaldeVex.CGeneticAlgorithm)
		'copy in the base GA settings so that copy from table functions, etc. work
		moGA = New DaldeVex.CGeneticAlgorithm(sUniqueID, nCount, sPath)

		' With no inputs, nothing is copied from oGA, and both automatic mode and automatic
		' constraint tuning are turned on.
		If nCount = 0 Then
			moGA.Automatic = True
			moGA.AutomaticConstraintTuning = True
		Else
			moGA.ORFilters = oGA.ORFilters
			moGA.AutomaticConstraintTuning = oGA.AutomaticConstraintTuning
			moGA.Automatic = oGA.Automatic
			moGA.RunFor = oGA.RunFor

			moGA.Dynamic = oGA.Dynamic
			moGA.DynamicStep = oGA.DynamicStep
			moGA.DynamicLockTrainedPeriods = oGA.DynamicLockTrainedPeriods
			moGA.DataPeriod = oGA.DataPeriod
			moGA.BarsPriorTo = oGA.BarsPriorTo
			moGA.LastDate = oGA.LastDate

			moGA.ConstraintMinProfitEnabled = oGA.ConstraintMinProfitEnabled
			moGA.ConstraintMinProfit = oGA.ConstraintMinProfit
			moGA.ConstraintMinAPREnabled = oGA.ConstraintMinAPREnabled
			moGA.ConstraintMinAPR = oGA.ConstraintMinAPR
			moGA.ConstraintMinHitsEnabled = oGA.ConstraintMinHitsEnabled
			moGA.ConstraintMinHits = oGA.ConstraintMinHits
			moGA.mfConstraintMinHitsPercentage = oGA.mfConstraintMinHitsPercentage
			moGA.mbConstraintMinHitsAsPercentage = oGA.mbConstraintMinHitsAsPercentage
			moGA.ConstraintMaxHitsEnabled = oGA.ConstraintMaxHitsEnabled
			moGA.ConstraintMaxHits = oGA.ConstraintMaxHits
			moGA.mfConstraintMaxHitsPercentage = oGA.mfConstraintMaxHitsPercentage
			moGA.mbConstraintMaxHitsAsPercentage = oGA.mbConstraintMaxHitsAsPercentage
			moGA.ConstraintMinHitRateEnabled = oGA.ConstraintMinHitRateEnabled
			moGA.ConstraintMinHitRate = oGA.ConstraintMinHitRate
			moGA.ConstraintMinHRProfit = oGA.ConstraintMinHRProfit
			moGA.ConstraintMinUniquenessEnabled = oGA.ConstraintMinUniquenessEnabled
			moGA.ConstraintMinUniqueness = oGA.ConstraintMinUniqueness
			moGA.ConstraintMinEC = oGA.ConstraintMinEC
			moGA.ConstraintMinECEnabled = oGA.ConstraintMinECEnabled

			moGA.Manual = oGA.Manual
			moGA.Iterations = oGA.Iterations
			moGA.Reinitialize = oGA.Reinitialize
			' Genes comes from oGA here, not from nCount, so the two can differ until automatic
			' mode resets Genes to the input count.
			moGA.Genes = oGA.Genes
			moGA.Discretization = oGA.Discretization
			moGA.PopulationSize = oGA.PopulationSize
			moGA.NoOfRules = oGA.NoOfRules
			moGA.MutationRate = oGA.MutationRate

			moGA.DontCare = oGA.DontCare
			moGA.ConstraintMinNumActiveGenes = oGA.ConstraintMinNumActiveGenes
			moGA.ConstraintMaxNumActiveGenes = oGA.ConstraintMaxNumActiveGenes
			moGA.ConstraintMaxGenesEnabled = oGA.ConstraintMaxGenesEnabled
			moGA.CombineHits = oGA.CombineHits
			moGA.CombineUpToExit = oGA.CombineUpToExit
			moGA.ConsecutiveBars = oGA.ConsecutiveBars
			moGA.FrequencyDomain = oGA.FrequencyDomain
			' This overwrites the path given to the constructor with oGA's path.
			moGA.Path = oGA.Path
			moGA.ECMaxPositions = oGA.ECMaxPositions

			moGA.mbTraining_EnableValidation = oGA.mbTraining_EnableValidation
			moGA.mnDataSetValidationMethod = oGA.mnDataSetValidationMethod
			moGA.mnNumValidationDataSets = oGA.mnNumValidationDataSets
			moGA.mnValidationTrainingNumBars = oGA.mnValidationTrainingNumBars
			moGA.mnValidateNumBars = oGA.mnValidateNumBars

			moGA.mbTuning_TunePPT = oGA.mbTuning_TunePPT
			moGA.mbTuning_TuneHR = oGA.mbTuning_TuneHR
			moGA.mbTuning_TuneEC = oGA.mbTuning_TuneEC
			moGA.mbTuning_TuneAPR = oGA.mbTuning_TuneAPR
			moGA.mbTuning_TuneUniqueness = oGA.mbTuning_TuneUniqueness
			moGA.mbTuning_TuneHits = oGA.mbTuning_TuneHits

			' The auto-input settings are copied together, matching the rule between auto inputs
			' and the stats upload enforced by the checkbox handlers.
			moGA.AutoInputs = oGA.AutoInputs
			moGA.UploadInputStatsEnabled = oGA.UploadInputStatsEnabled
			moGA.AutoInputsMaxInputs = oGA.AutoInputsMaxInputs
			moGA.AutoInputsNumInputReplacement = oGA.AutoInputsNumInputReplacement
		End If
	End Sub

End Class
