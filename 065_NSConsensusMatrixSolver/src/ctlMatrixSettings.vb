' A user control that shows the training settings of a CMatrix, lets the user edit them, checks
' the typed values and writes them back into the matrix. Initialize loads the matrix through
' DisplaySettings and then clears the change flags. After that, the TextChanged and CheckedChanged
' handlers set those flags, and the parent reads them through Dirty, NeedSamples and NeedMining.
' The parent should call ValidateInput before GetValues, because GetValues converts the text boxes
' directly and cannot handle non-numeric or non-date text. When a parameter delegate is supplied,
' clicks on several fields forward a parameter description to it instead of editing the matrix.
Imports CallaRo
Public Class ctlMatrixSettings
    Inherits ctlBase

    Private mbShowLong As Boolean, mbEditable As Boolean, mbResearch As Boolean, mbInitialized As Boolean
    ''' <summary>
    ''' Stays Nothing unless Initialize receives a delegate; every MouseUp handler below exits at
    ''' once in that case.
    ''' </summary>
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

    ''' <summary>
    ''' These are change levels of rising cost. mbDirty marks any edit. mbNeedMining adds bins and
    ''' max samples. mbNeedSamples is set only by inputs that change which data is collected: trade
    ''' direction, symbol scope and the collection period.
    ''' </summary>
    Private mbDirty As Boolean, mbNeedSamples As Boolean, mbNeedMining As Boolean


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Used as the title of every validation message box.
    ''' </summary>
    Private BLOCK As String = TL("Consensus Block")

    Protected Overrides Sub TranslateForm()
        fraTrainFor.Text = TL("Generate Matrix for")
        optLongs.Text = TL("Longs")
        optShorts.Text = TL("Shorts")
        optBoth.Text = TL("Both")

        fraTrainMatrix.Text = TL("Train Matrix")
        optOneSymbol.Text = TL("Individually for each Symbol")
        optAllSymbols.Text = TL("Global for all Symbols in list")

        fraDataPeriod.Text = TL("Data Collection Period")
        optBacktest.Text = TL("Use backtest period")
        lblBars.Text = TL("bars")
        lblPriorTo.Text = TL("prior to")

        fraSearchSettings.Text = TL("Search Settings")
        fraMatrixSettings.Text = TL("Matrix Training Settings")
        chkAutomatic.Text = TL("Automatic")
        lblBins.Text = TL("Number of Bins:")
        lblSurvivors.Text = TL("Survivors:")
        lblIterations.Text = TL("Max Iterations:")
        lblPopulation.Text = TL("Population Size:")
        lblConvergence.Text = TL("Convergence Iterations:")

        'TOOLTIPS
        ToolTip1.SetToolTip(chkAutomatic, TL("Automatically configure the trianing settings."))
        ToolTip1.SetToolTip(optLongs, TL("Train a matrix for long signals only."))
        ToolTip1.SetToolTip(optShorts, TL("Train a matrix for short signals only."))
        ToolTip1.SetToolTip(optBoth, TL("Train matrices for long and short signals."))
        ToolTip1.SetToolTip(optBacktest, TL("Train using the backtest period."))
        ToolTip1.SetToolTip(optCustomDate, TL("Train using a custom defined period."))
        ToolTip1.SetToolTip(optOneSymbol, TL("Train a matrix for each individual symbol."))
        ToolTip1.SetToolTip(optAllSymbols, TL("Train one matrix for all symbols."))
        ToolTip1.SetToolTip(txtBins, TL("Number of bins for mesurement discretization."))
        ToolTip1.SetToolTip(txtSurvivors, TL("Number of survivors at each iteration."))
        ToolTip1.SetToolTip(txtPopulation, TL("Population size for solution search."))
        ToolTip1.SetToolTip(txtMutation, TL("Percentage of individuals that mutate at each iteration."))
        ToolTip1.SetToolTip(txtMaxSamples, TL("Number of samples to use for training."))
        ToolTip1.SetToolTip(txtIterations, TL("Maximum number of iterations."))
        ToolTip1.SetToolTip(txtConvergence, TL("Stop training if certainty hasn't changed in so many iterations."))
    End Sub
    ''' <summary>
    ''' Must run before the parent reads values, because it fills the controls and sets the editable
    ''' and research modes that later handlers depend on.
    ''' </summary>
    Public Sub Initialize(ByVal oMatrix As CMatrix, ByVal bEditable As Boolean, ByVal bResearch As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        mdelAddParam = delAddParam

        mbEditable = bEditable
        mbResearch = bResearch
        ' The warm-up field exists only in research mode; DisplaySettings, GetValues and
        ' ValidateInput touch it only when mbResearch is set.
        lblWarmup.Visible = bResearch
        txtWarmup.Visible = bResearch
        fraTrainFor.Enabled = mbEditable
        fraTrainMatrix.Enabled = mbEditable
        fraDataPeriod.Enabled = mbEditable
        fraMatrixSettings.Enabled = mbEditable
        fraSearchSettings.Enabled = mbEditable
        fraConvergenceSettings.Enabled = mbEditable

        ' Loading the controls raises their change events, which set the dirty flags; those flags
        ' are cleared again at the end of this routine. mbEditable is already set here, so
        ' chkAutomatic_CheckedChanged can act during the load.
        DisplaySettings(oMatrix)

        ' Forces the fixed automatic values over whatever the matrix stored and locks the fields
        ' that automatic mode owns.
        If chkAutomatic.Checked Then
            SetAutomaticSettings()
            EnableControls()
        End If

        ' In parameter-picking mode, a hand cursor marks the controls whose clicks are forwarded
        ' to the delegate. Direction, period choice, automatic mode and last date are locked.
        If Not delAddParam Is Nothing Then
            optAllSymbols.Cursor = Cursors.Hand
            optOneSymbol.Cursor = Cursors.Hand
            txtBarsPriorTo.Cursor = Cursors.Hand
            txtBins.Cursor = Cursors.Hand
            txtPopulation.Cursor = Cursors.Hand
            txtSurvivors.Cursor = Cursors.Hand
            txtIterations.Cursor = Cursors.Hand
            txtConvergence.Cursor = Cursors.Hand

            fraTrainFor.Enabled = False
            optBacktest.Enabled = False
            optCustomDate.Enabled = False
            chkAutomatic.Enabled = False
            txtLastDate.Enabled = False
        End If

        ' Reset last, so that edits made programmatically during the load do not count as user
        ' changes.
        mbDirty = False
        mbNeedSamples = False
        mbNeedMining = False

        mbInitialized = True
    End Sub
    Public Sub Terminate()
        'termination routine for the form.
        mbInitialized = False

    End Sub


    Private Sub DisplaySettings(ByVal oMatrix As CMatrix)
        If oMatrix.Automatic Then chkAutomatic.Checked = True Else chkAutomatic.Checked = False
        txtBins.Text = TL(oMatrix.NumBins)
        txtPopulation.Text = TL(oMatrix.Population)
        txtMaxSamples.Text = TL(oMatrix.MaxSamples)
        txtSurvivors.Text = TL(oMatrix.Survivors)
        txtMutation.Text = TL(oMatrix.MutationRate)
        txtIterations.Text = TL(oMatrix.Epochs)
        txtConvergence.Text = TL(oMatrix.ConvergenceStop)
        chkDataMining.Checked = oMatrix.DataMining

        ' If TrainFor matches no case, the three direction buttons keep their current state.
        Select Case oMatrix.TrainFor
            Case CMatrix.enuTrainFor.enuBoth : optBoth.Checked = True
            Case CMatrix.enuTrainFor.enuLong : optLongs.Checked = True
            Case CMatrix.enuTrainFor.enuShort : optShorts.Checked = True
        End Select

        ' Both buttons of each pair are set, so exactly one is checked whatever the stored Boolean
        ' is.
        optBacktest.Checked = oMatrix.BackTest
        optCustomDate.Checked = Not oMatrix.BackTest

        optAllSymbols.Checked = oMatrix.Global
        optOneSymbol.Checked = Not oMatrix.Global
        txtBarsPriorTo.Text = TL(oMatrix.BarsPriorTo)
        txtLastDate.Text = TL(oMatrix.LastDate)

        If mbResearch Then txtWarmup.Text = TL(oMatrix.WarmUp)
    End Sub
    ''' <summary>
    ''' Only the three fields that SetAutomaticSettings overwrites are locked; bins, samples and
    ''' iteration counts stay editable.
    ''' </summary>
    Private Sub EnableControls()
        txtSurvivors.Enabled = Not chkAutomatic.Checked
        txtPopulation.Enabled = Not chkAutomatic.Checked
        txtMutation.Enabled = Not chkAutomatic.Checked
    End Sub

    'DESCRIPTION:  This routine is invoked from the parent to retrieve
    'changes made here.  the oMatrix argument here is passed ByRef and therefore
    'will retain all changes to its members for use in the parent.
    Public Sub GetValues(ByRef oMatrix As CMatrix)
        ' CShort, CInt and CDate throw on text that is not numeric or not a date, so these lines
        ' assume ValidateInput has passed. For example, a mutation rate of "10.6" is stored as 11
        ' by CShort.
        oMatrix.Automatic = chkAutomatic.Checked
        oMatrix.NumBins = CShort(txtBins.Text)
        oMatrix.Population = CInt(txtPopulation.Text)
        oMatrix.Survivors = CShort(txtSurvivors.Text)
        oMatrix.MutationRate = CShort(txtMutation.Text)
        oMatrix.MaxSamples = CInt(txtMaxSamples.Text)

        ' Select Case True takes the first checked button; if none is checked, TrainFor is left
        ' unchanged.
        Select Case True
            Case optBoth.Checked : oMatrix.TrainFor = CMatrix.enuTrainFor.enuBoth
            Case optLongs.Checked : oMatrix.TrainFor = CMatrix.enuTrainFor.enuLong
            Case optShorts.Checked : oMatrix.TrainFor = CMatrix.enuTrainFor.enuShort
        End Select

        oMatrix.Global = optAllSymbols.Checked
        oMatrix.BackTest = optBacktest.Checked
        oMatrix.BarsPriorTo = CInt(txtBarsPriorTo.Text)
        ' CDate parses with the current culture, the same rules IsDate used during validation.
        oMatrix.LastDate = CDate(txtLastDate.Text)

        oMatrix.Epochs = CInt(txtIterations.Text)
        oMatrix.ConvergenceStop = CInt(txtConvergence.Text)
        oMatrix.DataMining = chkDataMining.Checked
        If mbResearch Then oMatrix.WarmUp = CInt(txtWarmup.Text)
    End Sub

    'DESCRIPTION:  This counters whatever the user selects for these search settings
    'if the user has the setting for automatic set to true.
    Public Sub SetAutomaticSettings()

        ' Writing these fixed values raises TextChanged, so calling this marks the control dirty.
        If chkAutomatic.Checked Then
            txtPopulation.Text = 100
            txtSurvivors.Text = 5
            txtMutation.Text = 10
        End If

    End Sub

    ''' <summary>
    ''' Returns False through the default value of Exit Function. Checks run in order and stop at
    ''' the first failure, so at most one message appears. With bThrowWarnings False, it acts as a
    ''' silent check.
    ''' </summary>
    Public Function ValidateInput(ByVal bThrowWarnings As Boolean) As Boolean

        If mbResearch Then
            ' OrElse keeps CSng from running on non-numeric text. A warm-up of 0 is accepted.
            If Not IsNumeric(txtWarmup.Text) OrElse CSng(txtWarmup.Text) < 0 Then
                If bThrowWarnings Then MsgBox(TL("The 'Warm up period' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
        End If

        ' CInt rounds before the comparison: "0.6" becomes 1 and passes, while "0.4" becomes 0 and
        ' fails.
        If Not IsNumeric(txtBarsPriorTo.Text) OrElse CInt(txtBarsPriorTo.Text) < 1 Then
            If bThrowWarnings Then MsgBox(TL("The 'Data Collection Number of Bars' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If

        If Not IsDate(txtLastDate.Text) Then
            If bThrowWarnings Then MsgBox(TL("The 'Data Collection Last Date' value needs to be in date format!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If

        ' The bins, population, survivors, mutation and sample checks run here, between the date
        ' check and the iteration checks.
        If Not ValidateFLSettings(bThrowWarnings) Then Exit Function

        ' "Not > 0" rejects zero and negative counts alike.
        If Not IsNumeric(txtIterations.Text) OrElse Not CInt(txtIterations.Text) > 0 Then
            If bThrowWarnings Then MsgBox(TL("The 'Max Iterations' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If

        If Not IsNumeric(txtConvergence.Text) OrElse Not CInt(txtConvergence.Text) > 0 Then
            If bThrowWarnings Then MsgBox(TL("The 'Convergence Iterations' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If

        'if you got here then you pass the validation gauntlet
        Return True

    End Function
    ''' <summary>
    ''' Enforces bins of at least 2, population and max samples of at least 1, and survivors and
    ''' mutation of at least 0. Every failure also clears mbInitialized before returning False.
    ''' </summary>
    Private Function ValidateFLSettings(ByVal bThrowWarnings As Boolean) As Boolean

        ' Rounding by CInt means "1.6" counts as 2 and passes, while "1.4" counts as 1 and fails.
        If Not IsNumeric(txtBins.Text) OrElse CInt(txtBins.Text) < 2 Then
            If bThrowWarnings Then MsgBox(TL("The 'Bins' value needs to be a numeric value greater than 1!"), MsgBoxStyle.Exclamation, BLOCK)
            mbInitialized = False
            Exit Function
        End If

        If Not IsNumeric(txtPopulation.Text) OrElse CInt(txtPopulation.Text) < 1 Then
            If bThrowWarnings Then MsgBox(TL("The 'Popoulation Size' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            mbInitialized = False
            Exit Function
        End If

        If Not IsNumeric(txtSurvivors.Text) OrElse CInt(txtSurvivors.Text) < 0 Then
            If bThrowWarnings Then MsgBox(TL("The 'Survivors' value needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            mbInitialized = False
            Exit Function
        End If

        ' Mutation is tested with CSng, so fractional rates such as "2.5" pass here; GetValues
        ' later stores them through CShort.
        If Not IsNumeric(txtMutation.Text) OrElse CSng(txtMutation.Text) < 0 Then
            If bThrowWarnings Then MsgBox(TL("The 'Mutation Rate' value needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            mbInitialized = False
            Exit Function
        End If

        If Not IsNumeric(txtMaxSamples.Text) OrElse CInt(txtMaxSamples.Text) < 1 Then
            If bThrowWarnings Then MsgBox(TL("The 'Max Samples' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            mbInitialized = False
            Exit Function
        End If

        'if you got here then you made it past all tests
        Return True

    End Function

    ''' <summary>
    ''' These search and convergence fields affect only the solver run, so only the general dirty
    ''' flag is set.
    ''' </summary>
    Private Sub DirtyEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIterations.TextChanged, txtSurvivors.TextChanged, txtPopulation.TextChanged, txtConvergence.TextChanged, txtWarmup.TextChanged, txtMutation.TextChanged
        mbDirty = True
    End Sub
    ''' <summary>
    ''' These inputs change which bars and symbols are sampled, so both resampling and remining are
    ''' requested.
    ''' </summary>
    Private Sub DirtyEvent2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optBoth.CheckedChanged, optShorts.CheckedChanged, optLongs.CheckedChanged, optAllSymbols.CheckedChanged, optOneSymbol.CheckedChanged, txtLastDate.TextChanged, txtBarsPriorTo.TextChanged
        mbNeedSamples = True
        mbNeedMining = True
        mbDirty = True
    End Sub
    ''' <summary>
    ''' Bins and the sample count change how collected data is processed, not which data is
    ''' collected, so NeedSamples is left alone.
    ''' </summary>
    Private Sub DirtyEvent3(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMaxSamples.TextChanged, txtBins.TextChanged
        mbNeedMining = True
        mbDirty = True
    End Sub
    ''' <summary>
    ''' Has no effect in read-only mode. Unchecking automatic re-enables the three fields but keeps
    ''' the fixed values it wrote.
    ''' </summary>
    Private Sub chkAutomatic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutomatic.CheckedChanged
        If Not mbEditable Then Exit Sub

        If chkAutomatic.Checked Then SetAutomaticSettings()
        EnableControls()
        mbDirty = True
    End Sub

    Private Sub chkDataMining_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDataMining.CheckedChanged
        ' Search and convergence settings are locked while data mining is checked, and never
        ' unlocked in read-only mode.
        fraSearchSettings.Enabled = mbEditable AndAlso Not chkDataMining.Checked
        fraConvergenceSettings.Enabled = mbEditable AndAlso Not chkDataMining.Checked
        mbDirty = True
    End Sub

    ''' <summary>
    ''' This fires both when optBacktest gains its check and when it loses it, so switching to a
    ''' custom date also lands here. The bars and date fields are enabled only while the custom date
    ''' is chosen.
    ''' </summary>
    Private Sub optBacktest_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optBacktest.CheckedChanged
        txtBarsPriorTo.Enabled = optCustomDate.Checked
        txtLastDate.Enabled = optCustomDate.Checked

        mbNeedSamples = True
        mbNeedMining = True
        mbDirty = True
    End Sub

    Private Sub optAllSymbols_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAllSymbols.CheckedChanged
        If mdelAddParam Is Nothing Then Exit Sub
    End Sub

    ''' <summary>
    ''' Sends a name array whose first two entries are Nothing and whose third is the label,
    ''' followed by the field type and the remaining arguments exactly as written.
    ''' </summary>
    Private Sub optSymbol_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optOneSymbol.MouseUp, optAllSymbols.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        mdelAddParam.Invoke(New String() {Nothing, Nothing, "Symbol Matrix"}, enuFieldType.eFTCheck, True, -1, 0, 1)
    End Sub

    Private Sub txtBarsPriorTo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBarsPriorTo.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        mdelAddParam.Invoke(New String() {Nothing, Nothing, "Number of Bars"}, enuFieldType.eFTNumerical, False, Nothing, Nothing, Nothing)
    End Sub

    Private Sub txtIterations_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtIterations.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        mdelAddParam.Invoke(New String() {Nothing, Nothing, "Iterations"}, enuFieldType.eFTNumerical, False, Nothing, Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Clicking the bins box forwards the parameter under the label "Order".
    ''' </summary>
    Private Sub txtOrder_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBins.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim sName As String = "Order"
        mdelAddParam.Invoke(New String() {Nothing, Nothing, sName}, enuFieldType.eFTNumerical, False, Nothing, Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' This handler is attached to the population box and forwards the label "Max Samples".
    ''' </summary>
    Private Sub txtMaxSamples_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtPopulation.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim sName As String = "Max Samples"
        mdelAddParam.Invoke(New String() {Nothing, Nothing, sName}, enuFieldType.eFTNumerical, False, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Read by the parent after editing to decide whether anything has to be saved or rerun; this
    ''' and the two flags below are cleared only by Initialize.
    ''' </summary>
    Public ReadOnly Property Dirty() As Boolean
        Get
            Return mbDirty
        End Get
    End Property

    Public ReadOnly Property NeedSamples() As Boolean
        Get
            Return mbNeedSamples
        End Get
    End Property

    Public ReadOnly Property NeedMining() As Boolean
        Get
            Return mbNeedMining
        End Get
    End Property
End Class
