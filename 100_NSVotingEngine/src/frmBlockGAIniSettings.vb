' Shows the genetic-algorithm settings in a dialog, checks the user's edits and writes them back.
' Initialize keeps an optional delegate and calls DisplaySettings. DisplaySettings loads a fresh
' CGeneticAlgorithm and fills the controls, showing fractional settings as whole percents. OK runs
' ValidateData before SaveData, which loads the settings again, overwrites them from the controls
' and saves them. When a delegate is supplied, the controls get a hand cursor, and a mouse-up on
' one passes that setting's name and field type to the delegate.
Imports CallaRo
Imports DaldeVex
Imports PelviLix.modAppUtils

Public Class frmBlockGAIniSettings
    Inherits frmBase

    ''' <summary>
    ''' Optional callback for registering a setting as a strategy-finder parameter. Nothing means
    ''' the form is a plain settings editor, and every method that uses it checks for Nothing first.
    ''' </summary>
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter = Nothing

    Protected Overrides Sub InitializeNSComponents()

    End Sub

    ''' <summary>
    ''' Sets the window and button captions through TL. The setting labels are not translated here.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        Me.Text = TL("ARM6 INI settings")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")

    End Sub

    ''' <summary>
    ''' Call this before showing the form, because it is the only place that fills the controls. The
    ''' delegate may be Nothing.
    ''' </summary>
    Public Sub Initialize(delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        mdelAddParam = delAddParam

        DisplaySettings(AppPath & "\arm6.ini")

        ' Without a delegate the controls keep their default cursors, since a mouse-up on them
        ' then does nothing.
        If mdelAddParam Is Nothing Then Exit Sub

        txtDeltaIterations.Cursor = Cursors.Hand
        txtDeltaRules.Cursor = Cursors.Hand
        txtExploratoryPercent.Cursor = Cursors.Hand
        txtKickSurvivorsMinRules.Cursor = Cursors.Hand
        txtKickSurvivorsNumIterations.Cursor = Cursors.Hand
        txtMinDeltaFitnessPercent.Cursor = Cursors.Hand
        txtMinRulesFoundToEnableTuning.Cursor = Cursors.Hand
        txtPopulationIndex.Cursor = Cursors.Hand
        txtRestoreAfterNIterations.Cursor = Cursors.Hand
        txtRuleCrossoverPercent.Cursor = Cursors.Hand

        chkFilterInTrade.Cursor = Cursors.Hand
        chkDumpGeneOutput.Cursor = Cursors.Hand
        chkDebugAutoInput.Cursor = Cursors.Hand
        cmbDeletionMethod.Cursor = Cursors.Hand

    End Sub

    ''' <summary>
    ''' Validation runs first so that the CInt conversions in SaveData only see text that has
    ''' already passed the numeric and range checks. On failure the message is shown, nothing is
    ''' saved and the form stays open.
    ''' </summary>
    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        Dim sError As String = ""

        If ValidateData(sError) = False Then
            MsgBox(sError, MsgBoxStyle.Exclamation, "Invalid Value")
            Exit Sub
        End If

        SaveData()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Fractional settings are stored as fractions and shown as percents. For example, a crossover
    ''' of 0.25 becomes 0.25 * 100 = "25" in the box.
    ''' </summary>
    Private Sub DisplaySettings(sIniPath As String)
        Dim GA As New CGeneticAlgorithm
        Call GA.LoadInternalSettings()

        txtKickSurvivorsMinRules.Text = GA.mnEvolve_KickSurvivorsMinRules.ToString
        txtKickSurvivorsNumIterations.Text = GA.mnEvolve_KickSurvivorsNumIterations.ToString
        txtRuleCrossoverPercent.Text = (GA.mfEvolve_RuleCrossoverPercent * 100.0!).ToString
        chkFilterInTrade.Checked = GA.mbFilterInTrade

        txtMinDeltaFitnessPercent.Text = (GA.mfGeneReduction_MinDeltaFitnessPerc * 100.0!).ToString
        chkDumpGeneOutput.Checked = GA.mbGeneReduction_Log

        ' The combo's items are rebuilt on every call so they cannot pile up. Setting Text then
        ' selects the entry whose label matches: True gives "Used/Iteration" and False gives
        ' "Delta Fitness".
        cmbDeletionMethod.Items.Clear()
        cmbDeletionMethod.Items.Add("Used/Iteration")
        cmbDeletionMethod.Items.Add("Delta Fitness")
        txtExploratoryPercent.Text = (GA.mfAutoInputs_ExploratoryPercent * 100.0!).ToString
        cmbDeletionMethod.Text = If(GA.mbAutoInputs_DeleteByUsedStatistic, "Used/Iteration", "Delta Fitness")
        chkDebugAutoInput.Checked = GA.mbAutoInputs_Log

        txtMinRulesFoundToEnableTuning.Text = GA.mnTuning_MinRulesFoundToEnableTuning.ToString
        txtDeltaRules.Text = GA.mnTuning_DeltaRules.ToString
        txtDeltaIterations.Text = GA.mnTuning_DeltaIterations.ToString
        txtPopulationIndex.Text = GA.mnTuning_PopulationIndex.ToString
        txtRestoreAfterNIterations.Text = GA.mnTuning_RestoreAfterNIterations.ToString

    End Sub

    ''' <summary>
    ''' Starts from the loaded settings, so any member this form does not touch keeps its loaded
    ''' value rather than a default when the instance is saved.
    ''' </summary>
    Private Sub SaveData()
        Dim GA As New CGeneticAlgorithm
        Call GA.LoadInternalSettings()


        GA.mnEvolve_KickSurvivorsMinRules = CInt(txtKickSurvivorsMinRules.Text)
        GA.mnEvolve_KickSurvivorsNumIterations = CInt(txtKickSurvivorsNumIterations.Text)
        ' The percent text is rounded to a whole number by CInt before the division. "25" gives
        ' 0.25, while "12.5" rounds to 12 and is stored as 0.12.
        GA.mfEvolve_RuleCrossoverPercent = CInt(txtRuleCrossoverPercent.Text) / 100.0!
        GA.mbFilterInTrade = chkFilterInTrade.Checked

        GA.mfGeneReduction_MinDeltaFitnessPerc = CInt(txtMinDeltaFitnessPercent.Text) / 100.0!
        GA.mbGeneReduction_Log = chkDumpGeneOutput.Checked

        ' The chosen label is read before the list is cleared and refilled just below, so the
        ' selection cannot be lost by the rebuild.
        Dim sDeletionMethod As String = cmbDeletionMethod.Text
        cmbDeletionMethod.Items.Clear()
        cmbDeletionMethod.Items.Add("Used/Iteration")
        cmbDeletionMethod.Items.Add("Delta Fitness")

        GA.mfAutoInputs_ExploratoryPercent = CInt(txtExploratoryPercent.Text) / 100.0!
        ' The label is compared in lower case. If the text matches neither label, the flag keeps
        ' the value that was loaded.
        Select Case sDeletionMethod.ToLower
            Case "used/iteration"
                GA.mbAutoInputs_DeleteByUsedStatistic = True
            Case "delta fitness"
                GA.mbAutoInputs_DeleteByUsedStatistic = False
        End Select

        GA.mbAutoInputs_Log = chkDebugAutoInput.Checked

        GA.mnTuning_MinRulesFoundToEnableTuning = CInt(txtMinRulesFoundToEnableTuning.Text)
        GA.mnTuning_DeltaRules = CInt(txtDeltaRules.Text)
        GA.mnTuning_DeltaIterations = CInt(txtDeltaIterations.Text)
        GA.mnTuning_PopulationIndex = CInt(txtPopulationIndex.Text)
        GA.mnTuning_RestoreAfterNIterations = CInt(txtRestoreAfterNIterations.Text)

        Call GA.SaveInternalSettings()


    End Sub

    ''' <summary>
    ''' Checks each field in a fixed order and stops at the first failure, returning False with the
    ''' message in sErrorMsg. IsNumeric is checked before CInt so that text like "abc" gets a
    ''' message instead of a conversion exception. CInt rounds, so "0.4" becomes 0 and fails the
    ''' positive test, while "100.4" becomes 100 and passes the percent range.
    ''' </summary>
    Private Function ValidateData(ByRef sErrorMsg As String) As Boolean
        sErrorMsg = ""

        If IsNumeric(txtKickSurvivorsMinRules.Text) = False Then
            sErrorMsg = "'Kick Survivors Min Rules' needs to be a numeric value."
            Return False
        End If
        If CInt(txtKickSurvivorsMinRules.Text) <= 0 Then
            sErrorMsg = "'Kick Survivors Min Rules' needs to be a positive value."
            Return False
        End If

        If IsNumeric(txtKickSurvivorsNumIterations.Text) = False Then
            sErrorMsg = "'Kick Survivors Num Iterations' needs to be a numeric value."
            Return False
        End If
        If CInt(txtKickSurvivorsNumIterations.Text) <= 0 Then
            sErrorMsg = "'Kick Survivors Num Iterations' needs to be a positive value."
            Return False
        End If

        ' Percent fields allow both 0 and 100. The count fields above and below require at least
        ' 1.
        If IsNumeric(txtRuleCrossoverPercent.Text) = False Then
            sErrorMsg = "'Rule Crossover Percent' needs to be a numeric value."
            Return False
        End If
        If CInt(txtRuleCrossoverPercent.Text) < 0 OrElse CInt(txtRuleCrossoverPercent.Text) > 100 Then
            sErrorMsg = "'Rule Crossover Percent' needs to be between 0 and 100."
            Return False
        End If

        If IsNumeric(txtMinDeltaFitnessPercent.Text) = False Then
            sErrorMsg = "'Min Delta Fitness Percent' needs to be a numeric value."
            Return False
        End If
        If CInt(txtMinDeltaFitnessPercent.Text) < 0 OrElse CInt(txtMinDeltaFitnessPercent.Text) > 100 Then
            sErrorMsg = "'Min Delta Fitness Percent' needs to be between 0 and 100."
            Return False
        End If

        If IsNumeric(txtExploratoryPercent.Text) = False Then
            sErrorMsg = "'Exploratory Percent needs to be a numeric value."
            Return False
        End If
        If CInt(txtExploratoryPercent.Text) < 0 OrElse CInt(txtExploratoryPercent.Text) > 100 Then
            sErrorMsg = "'Exploratory Percent' needs to be between 0 and 100."
            Return False
        End If
        If IsNumeric(txtMinRulesFoundToEnableTuning.Text) = False Then
            sErrorMsg = "'Min Rules to Start Tuning' needs to be a numeric value."
            Return False
        End If
        If CInt(txtMinRulesFoundToEnableTuning.Text) <= 0 Then
            sErrorMsg = "'Min Rules to Start Tuning' needs to be a positive value."
            Return False
        End If

        If IsNumeric(txtDeltaRules.Text) = False Then
            sErrorMsg = "'Delta Rules' needs to be a numeric value."
            Return False
        End If
        If CInt(txtDeltaRules.Text) <= 0 Then
            sErrorMsg = "'Delta Rules' needs to be a positive value."
            Return False
        End If

        If IsNumeric(txtDeltaIterations.Text) = False Then
            sErrorMsg = "'Delta Iterations' needs to be a numeric value."
            Return False
        End If
        If CInt(txtDeltaIterations.Text) <= 0 Then
            sErrorMsg = "'Delta Iterations' needs to be a positive value."
            Return False
        End If
        If IsNumeric(txtPopulationIndex.Text) = False Then
            sErrorMsg = "'Population Index' needs to be a numeric value."
            Return False
        End If
        If CInt(txtPopulationIndex.Text) <= 0 Then
            sErrorMsg = "'Population Index' needs to be a positive value."
            Return False
        End If
        If IsNumeric(txtRestoreAfterNIterations.Text) = False Then
            sErrorMsg = "'Restore After N-Iterations' needs to be a numeric value."
            Return False
        End If
        If CInt(txtRestoreAfterNIterations.Text) <= 0 Then
            sErrorMsg = "'Restore After N-Iterations' needs to be a positive value."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Registers the setting with the field type ftInt. The three helpers differ only in the field
    ''' type they pass: each sends the name as the third element of the array, with the first two
    ''' left as Nothing, followed by False and zeros. All of them do nothing without a delegate.
    ''' </summary>
    Private Sub AddStrategyWizardIntParam(sParam As String)
        If mdelAddParam Is Nothing Then Exit Sub

        mdelAddParam.Invoke(New String() {Nothing, Nothing, sParam}, enuFieldType.ftInt, False, 0!, 0!, 0.0!)
    End Sub

    Private Sub AddStrategyWizardSingleParam(sParam As String)
        If mdelAddParam Is Nothing Then Exit Sub
        mdelAddParam.Invoke(New String() {Nothing, Nothing, sParam}, enuFieldType.ftSingle, False, 0!, 0!, 0.0!)
    End Sub

    Private Sub AddStrategyWizardBoolParam(sParam As String)
        If mdelAddParam Is Nothing Then Exit Sub

        mdelAddParam.Invoke(New String() {Nothing, Nothing, sParam}, enuFieldType.ftBool, False, 0!, 0!, 0.0!)
    End Sub


    ''' <summary>
    ''' Each mouse-up handler forwards a fixed setting name through a typed helper. These names are
    ''' independent of the control names.
    ''' </summary>
    Private Sub txtKickSurvivorsNumIterations_MouseUp(sender As System.Object, e As System.EventArgs) Handles txtKickSurvivorsNumIterations.MouseUp
        Call AddStrategyWizardIntParam("KickSurvivorsNumIterations")
    End Sub

    Private Sub txtKickSurvivorsMinRules_MouseUp(sender As System.Object, e As System.EventArgs) Handles txtKickSurvivorsMinRules.MouseUp
        Call AddStrategyWizardIntParam("KickSurvivorsMinRules")
    End Sub

    ''' <summary>
    ''' Registered as an integer because the box holds a whole percent, even though the stored
    ''' setting is a fraction.
    ''' </summary>
    Private Sub txtRuleCrossoverPercent_MouseUp(sender As System.Object, e As System.EventArgs) Handles txtRuleCrossoverPercent.MouseUp
        Call AddStrategyWizardIntParam("RuleCrossoverPercent")
    End Sub

    Private Sub chkFilterInTrade_MouseUp(sender As System.Object, e As System.EventArgs) Handles chkFilterInTrade.MouseUp
        Call AddStrategyWizardBoolParam("FilterInTrade")
    End Sub

    ''' <summary>
    ''' Unlike the other percent boxes, this one is registered as a single.
    ''' </summary>
    Private Sub txtMinDeltaFitnessPercent_MouseUp(sender As System.Object, e As System.EventArgs) Handles txtMinDeltaFitnessPercent.MouseUp
        Call AddStrategyWizardSingleParam("MinDeltaFitnessPercent")
    End Sub

    ''' <summary>
    ''' The name sent is "DumpGene", which does not match the control's name.
    ''' </summary>
    Private Sub chkDumpGeneOutput_MouseUp(sender As System.Object, e As System.EventArgs) Handles chkDumpGeneOutput.MouseUp
        Call AddStrategyWizardBoolParam("DumpGene")
    End Sub

    Private Sub txtMinRulesFoundToEnableTuning_MouseUp(sender As System.Object, e As System.EventArgs) Handles txtMinRulesFoundToEnableTuning.MouseUp
        Call AddStrategyWizardIntParam("MinRulesFoundToEnableTuning")
    End Sub

    Private Sub txtDeltaRules_MouseUp(sender As System.Object, e As System.EventArgs) Handles txtDeltaRules.MouseUp
        Call AddStrategyWizardIntParam("DeltaRules")
    End Sub

    Private Sub txtDeltaIterations_MouseUp(sender As System.Object, e As System.EventArgs) Handles txtDeltaIterations.MouseUp
        Call AddStrategyWizardIntParam("DeltaIterations")
    End Sub

    Private Sub txtPopulationIndex_MouseUp(sender As System.Object, e As System.EventArgs) Handles txtPopulationIndex.MouseUp
        Call AddStrategyWizardIntParam("PopulationIndex")
    End Sub

    Private Sub txtRestoreAfterNIterations_MouseUp(sender As System.Object, e As System.EventArgs) Handles txtRestoreAfterNIterations.MouseUp
        Call AddStrategyWizardIntParam("RestoreAfterNIterations")
    End Sub

    Private Sub txtExploratoryPercent_MouseUp(sender As System.Object, e As System.EventArgs) Handles txtExploratoryPercent.MouseUp
        Call AddStrategyWizardIntParam("ExploratoryPercent")
    End Sub

    ''' <summary>
    ''' Calls the delegate directly because it needs True and the values 0, 1 and 1 instead of the
    ''' helpers' False and zeros.
    ''' </summary>
    Private Sub cmbDeletionMethod_MouseUp(sender As System.Object, e As System.EventArgs) Handles cmbDeletionMethod.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        mdelAddParam.Invoke(New String() {Nothing, Nothing, "DeletionMethod"}, enuFieldType.ftInt, True, 0!, 1.0!, 1.0!)
    End Sub

    ''' <summary>
    ''' Sent as a boolean parameter named "DebugAutoInput".
    ''' </summary>
    Private Sub chkDebugAutoInput_MouseUp(sender As System.Object, e As System.EventArgs) Handles chkDebugAutoInput.MouseUp
        Call AddStrategyWizardBoolParam("DebugAutoInput")
    End Sub

End Class
