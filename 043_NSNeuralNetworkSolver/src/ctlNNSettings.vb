' Edits two CNeuralNetwork objects, a long one and a short one, through one set of controls.
' Initialize copies the caller's networks into private fields, DisplaySettings fills the controls
' from whichever one is shown, and GetValues writes the controls back and returns those copies.
' Shape and learning settings (inputs, hidden neurons, extra layer, transfer function, samples,
' learning rate, momentum, max error, automatic) go only to the shown network through
' SaveSettings. The other form settings go to both networks through SaveGeneralSettings. When a
' parameter delegate is supplied, clicks call the delegate with a parameter name, and change
' handlers put controls back to the stored values. Initialize must run first, because the network
' fields are Nothing until then.
Imports CallaRo

Public Class ctlNNSettings
    Inherits CallaRo.ctlBase

    ''' <summary>
    ''' True once a tracked control has changed. Initialize clears it at its end, so values loaded
    ''' during setup don't count, and nothing else in this class sets it back to False.
    ''' </summary>
    Public ReadOnly Property Dirty() As Boolean
        Get
            Return mbDirty
        End Get
    End Property

    ''' <summary>
    ''' With a delegate set, clicking a control offers its setting as a parameter. The delegate gets
    ''' a three-slot name array with only the last slot filled, a field type and fixed numbers.
    ''' Without a delegate, each of these MouseUp handlers returns at once.
    ''' </summary>
    Private Sub txtBarsPriorTo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBarsPriorTo.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Call mdelAddParam.Invoke(New String() {Nothing, Nothing, "Number of Bars"}, enuFieldType.enuTextBox, False, 0, 0, 0)
    End Sub
    Private Sub txtSamplesOutOfRange_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtSamplesOutOfRange.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Call mdelAddParam.Invoke(New String() {Nothing, Nothing, "Samples Out of Range"}, enuFieldType.enuTextBox, False, 0, 0, 0)
    End Sub
    Private Sub txtIterations_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtIterations.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Call mdelAddParam.Invoke(New String() {Nothing, Nothing, "Iterations"}, enuFieldType.enuTextBox, False, 0, 0, 0)
    End Sub
    ''' <summary>
    ''' All three precision options report the one Precision parameter. Unlike the other text-box
    ''' parameters, it passes 0, 2 and 1 as its last numbers instead of zeros.
    ''' </summary>
    Private Sub optLowMediumHigh_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optLow.MouseUp, optMedium.MouseUp, optHigh.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Call mdelAddParam.Invoke(New String() {Nothing, Nothing, "Precision"}, enuFieldType.enuTextBox, False, 0, 2, 1)
    End Sub
    ''' <summary>
    ''' Per-network settings take a Long or Short prefix from the list selection, where index 0
    ''' means long, so the name refers to the network now shown. The shared settings above have no
    ''' prefix.
    ''' </summary>
    Private Sub lstTransferFunction_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstTransferFunction.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim sName As String
        If lstShowSettings.SelectedIndex = 0 Then sName = "Long" Else sName = "Short"
        sName = sName & " Transfer Function"
        ' Transfer function and extra layer are offered as true/false fields with the flag set and
        ' -1, 0, 1. The symbol, dynamic and cluster options near the end of the class are offered
        ' the same way.
        Call mdelAddParam.Invoke(New String() {Nothing, Nothing, sName}, enuFieldType.enuTrueFalse, True, -1, 0, 1)
    End Sub
    Private Sub txtHiddenNeurons_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtHiddenNeurons.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim sName As String
        If lstShowSettings.SelectedIndex = 0 Then sName = "Long" Else sName = "Short"
        sName = sName & " Hidden Neurons"
        Call mdelAddParam.Invoke(New String() {Nothing, Nothing, sName}, enuFieldType.enuTextBox, False, 0, 0, 0)
    End Sub
    Private Sub txtMaxSamples_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxSamples.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim sName As String
        If lstShowSettings.SelectedIndex = 0 Then sName = "Long" Else sName = "Short"
        sName = sName & " Max Samples"
        Call mdelAddParam.Invoke(New String() {Nothing, Nothing, sName}, enuFieldType.enuTextBox, False, 0, 0, 0)
    End Sub
    Private Sub txtHiddenNeuronsEL_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtHiddenNeuronsEL.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim sName As String
        If lstShowSettings.SelectedIndex = 0 Then sName = "Long" Else sName = "Short"
        sName = sName & " Hidden Neurons EL"
        Call mdelAddParam.Invoke(New String() {Nothing, Nothing, sName}, enuFieldType.enuTextBox, False, 0, 0, 0)
    End Sub
    Private Sub lstExtraLayer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstExtraLayer.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Dim sName As String
        If lstShowSettings.SelectedIndex = 0 Then sName = "Long" Else sName = "Short"
        sName = sName & " Extra Layer"
        Call mdelAddParam.Invoke(New String() {Nothing, Nothing, sName}, enuFieldType.enuTrueFalse, True, -1, 0, 1)
    End Sub





    ''' <summary>
    ''' Set by Initialize. When it is not Nothing, the MouseUp handlers call it, and several change
    ''' handlers undo what the user picked instead of accepting it.
    ''' </summary>
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter
    ''' <summary>
    ''' Caption for every validation message box, passed through TL when the field is created.
    ''' </summary>
    Private BLOCK As String = TL("NN Score Block")
    
    'True if initialization is completed
    Private mbInitialized As Boolean

    'Void the dirty flag caused by initialization values
    Private mbDirty As Boolean

    'The starting networks
    Private moLongNN As CNeuralNetwork
    ''' <summary>
    ''' Both network fields hold the fresh objects built by InitNetwork, not the caller's objects.
    ''' Edits land here and reach the caller only through GetValues, which returns these same
    ''' references.
    ''' </summary>
    Private moShortNN As CNeuralNetwork

    'True for the long net
    Private mbShowLong As Boolean

    'True if the strategy is made available for editing, false if just for display
    Private mbEditable As Boolean

    Private mbResearch As Boolean

    ''' <summary>
    ''' Prepares the control for one editing session. Frames are enabled only when bEditable is set.
    ''' With delAddParam supplied, the train-for, period and automatic controls are locked and each
    ''' parameter control gets a hand cursor. mbInitialized is set last, so change events raised
    ''' while the controls are filled neither validate nor save.
    ''' </summary>
    Public Sub Initialize(ByVal oLongNN As CNeuralNetwork, ByVal oShortNN As CNeuralNetwork, ByVal bShowLong As Boolean, ByVal bEditable As Boolean, ByVal bResearch As Boolean, delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        mdelAddParam = delAddParam

        moLongNN = oLongNN
        moShortNN = oShortNN

        mbShowLong = bShowLong

        mbEditable = bEditable

        mbResearch = bResearch

        fraTrainFor.Enabled = mbEditable
        fraTrainNets.Enabled = mbEditable
        fraDataPeriod.Enabled = mbEditable
        fraData.Enabled = mbEditable
        fraNNSettings.Enabled = mbEditable
        fraConvergenceSettings.Enabled = mbEditable

        ' This order must match the DynamicStep mapping in DisplaySettings, SaveGeneralSettings
        ' and lstDynamicStep_SelectedIndexChanged: index 0 is daily and index 5 is yearly.
        lstDynamicStep.Items.Clear()
        lstDynamicStep.Items.Add(TL("Daily"))
        lstDynamicStep.Items.Add(TL("Weekly"))
        lstDynamicStep.Items.Add(TL("Monthly"))
        lstDynamicStep.Items.Add(TL("Quarterly"))
        lstDynamicStep.Items.Add(TL("Biyearly"))
        lstDynamicStep.Items.Add(TL("Yearly"))

        ' The combo index is stored as RescaleMethod as it is, so this order defines those codes.
        ' Index 1 is the one that enables txtSamplesOutOfRange.
        cmbRescaleMethod.Items.Clear()
        cmbRescaleMethod.Items.Add(TL("None"))
        cmbRescaleMethod.Items.Add(TL("Linear"))
        cmbRescaleMethod.Items.Add(TL("Z Score"))

        ' The copies must exist before the list selection below. Setting SelectedIndex can raise
        ' lstShowSettings_SelectedIndexChanged, which calls DisplaySettings on a copy.
        InitNetwork(True, oLongNN)
        InitNetwork(False, oShortNN)

        ' mbShowLong is already set, so the raised handler shows the right network. That handler
        ' only redisplays, because mbInitialized is still False. The explicit DisplaySettings call
        ' covers the case where the index doesn't change and no event fires.
        lstShowSettings.SelectedIndex = IIf(mbShowLong, 0, 1)
        DisplaySettings()

        ' Filling the controls raises DirtyEvent and other handlers that set mbDirty. Clearing the
        ' flag here drops those.
        mbDirty = False

        ' EnableControls is called here only when the automatic box ends up checked. Otherwise the
        ' controls keep their designer enabled states.
        If chkAutomatic.Checked Then EnableControls()

        ' Data mining replaces the manual network and convergence settings, so those frames stay
        ' disabled while it is checked. chkDataMining_CheckedChanged keeps the same rule later.
        If mbEditable Then
            fraNNSettings.Enabled = (chkDataMining.Checked = False)
            fraConvergenceSettings.Enabled = (chkDataMining.Checked = False)
        End If

        ' Controls that can become parameters get a hand cursor. Options that can't be offered are
        ' disabled.
        If mdelAddParam IsNot Nothing Then
            optAllSymbols.Cursor = Cursors.Hand
            optOneSymbol.Cursor = Cursors.Hand
            optStatic.Cursor = Cursors.Hand
            optDynamic.Cursor = Cursors.Hand
            lstDynamicStep.Cursor = Cursors.Hand
            optIndividual.Cursor = Cursors.Hand
            optCluster.Cursor = Cursors.Hand
            txtNumIndividuals.Cursor = Cursors.Hand
            txtBarsPriorTo.Cursor = Cursors.Hand
            txtSamplesOutOfRange.Cursor = Cursors.Hand
            lstTransferFunction.Cursor = Cursors.Hand
            txtHiddenNeurons.Cursor = Cursors.Hand
            txtMaxSamples.Cursor = Cursors.Hand
            txtHiddenNeuronsEL.Cursor = Cursors.Hand
            lstExtraLayer.Cursor = Cursors.Hand
            txtIterations.Cursor = Cursors.Hand
            optLow.Cursor = Cursors.Hand
            optMedium.Cursor = Cursors.Hand
            optHigh.Cursor = Cursors.Hand

            fraTrainFor.Enabled = False
            optBacktest.Enabled = False
            optCustomDate.Enabled = False
            chkAutomatic.Enabled = False
            txtLastDate.Enabled = False
        End If

        ' Cleared once more just before mbInitialized is set. From here on, DirtyEvent also
        ' validates and saves the general settings.
        mbDirty = False
        mbInitialized = True

    End Sub

    ''' <summary>
    ''' Overrides the base control's hook to set frame captions, option texts and tooltips, each
    ''' text passed through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        fraTrainFor.Text = TL("Generate Networks for")
        optLongs.Text = TL("Longs")
        optShorts.Text = TL("Shorts")
        optBoth.Text = TL("Both")

        fraTrainNets.Text = TL("Train Networks")
        optOneSymbol.Text = TL("Individually for each Symbol")
        optAllSymbols.Text = TL("Global for all Symbols in list")

        fraDataPeriod.Text = TL("Data Collection Period")
        optBacktest.Text = TL("Use backtest period")
        lblBars.Text = TL("bars")

        fraNNSettings.Text = TL("Neural Network Settings")
        chkAutomatic.Text = TL("Automatic")
        lblHiddenNeurons.Text = TL("Hidden Neurons:")
        lblHiddenNeuronsEL.Text = TL("Hidden Neurons in Extra Layer:")
        lblIterations.Text = TL("Max Iterations:")
        lblInputs.Text = TL("Inputs:")
        lblExtraLayer.Text = TL("Extra Layer:")
        lblMaxSamples.Text = TL("Max Samples:")
        lblTransferFunction.Text = TL("Transfer Function:")

        optClassic.Text = TL("Use Training Samples with")
        optCrossValidation.Text = TL("Reserve")
        optLow.Text = TL("Low")
        optMedium.Text = TL("Medium")
        optHigh.Text = TL("High Precision")

        ToolTip1.SetToolTip(chkAutomatic, TL("Automatically configure the network."))
        ToolTip1.SetToolTip(optLongs, TL("Train networks for long signals only."))
        ToolTip1.SetToolTip(optShorts, TL("Train networks for short signals only."))
        ToolTip1.SetToolTip(optBoth, TL("Train networks for long and short signals."))

        ToolTip1.SetToolTip(optBacktest, TL("Train using the backtest period."))
        ToolTip1.SetToolTip(optCustomDate, TL("Train using a custom defined period."))

        ToolTip1.SetToolTip(optOneSymbol, TL("Train a network for each individual symbol."))
        ToolTip1.SetToolTip(optAllSymbols, TL("Train one network for all symbols."))


        ToolTip1.SetToolTip(optLow, TL("Use a low convergence precision."))
        ToolTip1.SetToolTip(optMedium, TL("Use a medium convergence precision."))
        ToolTip1.SetToolTip(optHigh, TL("Use a high convergence precision."))

    End Sub
    ''' <summary>
    ''' Clears mbInitialized, so later change events stop validating and saving into the networks.
    ''' The network copies themselves are kept.
    ''' </summary>
    Public Sub Terminate()
        mbInitialized = False
    End Sub
    ''' <summary>
    ''' Copies the network picked by mbShowLong, not by the list, into the controls. Setting control
    ''' values raises their change handlers, so DirtyEvent, chkAutomatic_CheckedChanged and the
    ''' delegate-mode reverts may run during this call. That is why Initialize clears mbDirty
    ''' afterwards.
    ''' </summary>
    Private Sub DisplaySettings()

        Dim oNN As CNeuralNetwork

        If mbShowLong Then oNN = moLongNN Else oNN = moShortNN

        txtInputs.Text = TL(oNN.Inputs)

        ' If this changes the box's state, chkAutomatic_CheckedChanged runs. For an editable,
        ' automatic network it recomputes that same network's derived settings from Inputs before
        ' the remaining controls are filled.
        If oNN.Automatic Then
            chkAutomatic.Checked = True
        Else
            chkAutomatic.Checked = False
        End If
        txtHiddenNeurons.Text = TL(oNN.HiddenNeurons)
        txtHiddenNeuronsEL.Text = TL(oNN.HiddenNeuronsTwo)
        ' ExtraLayer True maps to index 0 and False to index 1. SaveSettings and
        ' lstExtraLayer_SelectedIndexChanged use the same mapping.
        lstExtraLayer.SelectedIndex = IIf(oNN.ExtraLayer = True, 0, 1)
        ' TransferFunction is used as the list index as it is, so the list items must follow the
        ' enum's values.
        lstTransferFunction.SelectedIndex = oNN.TransferFunction
        txtMaxSamples.Text = TL(oNN.MaxSamples)
        txtIterations.Text = TL(oNN.Epochs)
        ' Codes 0, 1 and 2 select low, medium and high. Any other value leaves the previously
        ' checked option as it was.
        Select Case oNN.Precision
            Case 0
                optLow.Checked = True
            Case 1
                optMedium.Checked = True
            Case 2
                optHigh.Checked = True
        End Select
        Select Case oNN.TrainFor
            Case CNeuralNetwork.enuTrainFor.enuBoth
                optBoth.Checked = True
            Case CNeuralNetwork.enuTrainFor.enuLong
                optLongs.Checked = True
            Case CNeuralNetwork.enuTrainFor.enuShort
                optShorts.Checked = True
        End Select
        optBacktest.Checked = oNN.BackTest
        optCustomDate.Checked = Not oNN.BackTest
        optAllSymbols.Checked = oNN.Global
        optOneSymbol.Checked = Not oNN.Global

        optStatic.Checked = Not oNN.Dynamic
        optDynamic.Checked = oNN.Dynamic
        optIndividual.Checked = Not oNN.Cluster
        optCluster.Checked = oNN.Cluster
        txtNumIndividuals.Text = TL(oNN.NumIndividuals)
        ' Same index order as the items added in Initialize. A DynamicStep outside these six cases
        ' leaves the selection unchanged.
        Select Case oNN.DynamicStep
            Case CNeuralNetwork.enuDynamicStepType.enuDaily
                lstDynamicStep.SelectedIndex = 0
            Case CNeuralNetwork.enuDynamicStepType.enuWeekly
                lstDynamicStep.SelectedIndex = 1
            Case CNeuralNetwork.enuDynamicStepType.enuMonthly
                lstDynamicStep.SelectedIndex = 2
            Case CNeuralNetwork.enuDynamicStepType.enuQuarterly
                lstDynamicStep.SelectedIndex = 3
            Case CNeuralNetwork.enuDynamicStepType.enuBiyearly
                lstDynamicStep.SelectedIndex = 4
            Case CNeuralNetwork.enuDynamicStepType.enuYearly
                lstDynamicStep.SelectedIndex = 5

        End Select
        txtBarsPriorTo.Text = TL(oNN.BarsPriorTo)
        txtLastDate.Text = TL(oNN.LastDate)
        txtWarmup.Text = TL(oNN.WarmUp)
        chkDicretize.Checked = oNN.Discretize
        txtBins.Text = TL(oNN.NumBins)
        chkDataMining.Checked = oNN.DataMining
        ' When the index changes, this raises cmbRescaleMethod_SelectedIndexChanged, which enables
        ' the out-of-range box only for index 1.
        cmbRescaleMethod.SelectedIndex = oNN.RescaleMethod
        txtSamplesOutOfRange.Text = TL(oNN.SamplesOutOfRange)
        optAdaptive.Checked = oNN.Adaptive
        optConstant.Checked = Not oNN.Adaptive

        txtLearningRate.Text = TL(oNN.LearningRate)
        txtMomentum.Text = TL(oNN.Momentum)
        txtMaxError.Text = TL(oNN.MaxError)
        txtOutlierStDev.Text = TL(oNN.OutlierStDev)

        optClassic.Checked = Not oNN.Validation
        optCrossValidation.Checked = oNN.Validation
        txtValidation.Text = TL(oNN.ValidationSamples)

        chkGeneralization.Checked = oNN.Generalization
        txtGeneralization.Text = TL(oNN.GeneralizationSamples)


    End Sub

    ''' <summary>
    ''' Locks each manual network and learning field while automatic is checked, since
    ''' SetAutomaticSettings computes those values. The extra-layer neuron box also needs an extra
    ''' layer selected (index 0). Its second assignment is the one that takes effect.
    ''' </summary>
    Private Sub EnableControls()

        lstExtraLayer.Enabled = Not chkAutomatic.Checked
        lstTransferFunction.Enabled = Not chkAutomatic.Checked
        txtHiddenNeurons.Enabled = Not chkAutomatic.Checked
        txtHiddenNeuronsEL.Enabled = Not chkAutomatic.Checked
        txtMaxSamples.Enabled = Not chkAutomatic.Checked
        txtHiddenNeuronsEL.Enabled = ((Not chkAutomatic.Checked) And (lstExtraLayer.SelectedIndex = 0))
        optAdaptive.Enabled = Not chkAutomatic.Checked
        optConstant.Enabled = Not chkAutomatic.Checked
        txtLearningRate.Enabled = Not chkAutomatic.Checked
        txtMomentum.Enabled = Not chkAutomatic.Checked
        txtMaxError.Enabled = Not chkAutomatic.Checked

    End Sub

    ''' <summary>
    ''' SaveSettings runs first and is passed each network's own current Inputs, so input counts
    ''' stay unchanged. SaveGeneralSettings then writes the shared settings to both networks. The
    ''' returned objects are this control's copies, so later edits in the control reach them too.
    ''' The conversions throw on text that ValidateInput would reject.
    ''' </summary>
    Public Sub GetValues(ByRef oLongNN As CNeuralNetwork, ByRef oShortNN As CNeuralNetwork, ByRef bShowLong As Boolean)

        SaveSettings(moLongNN.Inputs, moShortNN.Inputs)
        SaveGeneralSettings()
        oLongNN = moLongNN
        oShortNN = moShortNN
        ' The list, not mbShowLong, decides which network is reported as shown. The two can differ
        ' after a switch in lstShowSettings_SelectedIndexChanged that failed validation.
        bShowLong = lstShowSettings.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Builds a new CNeuralNetwork and copies settings from oNN property by property. Anything not
    ''' copied keeps the new object's defaults. Both branches copy the same properties, so a new
    ''' setting must be added to both branches, and to DisplaySettings and the save methods, to
    ''' survive an edit.
    ''' </summary>
    Private Sub InitNetwork(ByVal bLong As Boolean, ByVal oNN As CNeuralNetwork)
        If bLong Then


            moLongNN = New CNeuralNetwork

            moLongNN.Inputs = oNN.Inputs
            moLongNN.HiddenNeurons = oNN.HiddenNeurons
            moLongNN.ExtraLayer = oNN.ExtraLayer
            moLongNN.TransferFunction = oNN.TransferFunction
            moLongNN.HiddenNeuronsTwo = oNN.HiddenNeuronsTwo
            moLongNN.MaxSamples = oNN.MaxSamples
            moLongNN.Epochs = oNN.Epochs
            moLongNN.TrainFor = oNN.TrainFor
            moLongNN.Global = oNN.Global

            moLongNN.Dynamic = oNN.Dynamic
            moLongNN.DynamicStep = oNN.DynamicStep
            moLongNN.Cluster = oNN.Cluster
            moLongNN.NumIndividuals = oNN.NumIndividuals

            moLongNN.BarsPriorTo = oNN.BarsPriorTo
            moLongNN.LastDate = oNN.LastDate
            moLongNN.BackTest = oNN.BackTest
            moLongNN.Precision = oNN.Precision
            moLongNN.Validation = oNN.Validation
            moLongNN.ValidationSamples = oNN.ValidationSamples
            moLongNN.Generalization = oNN.Generalization
            moLongNN.GeneralizationSamples = oNN.GeneralizationSamples
            moLongNN.Automatic = oNN.Automatic

            ' Path has no control on this form, so this copy is what carries it through to
            ' GetValues.
            moLongNN.Path = oNN.Path

            moLongNN.Adaptive = oNN.Adaptive
            moLongNN.LearningRate = oNN.LearningRate
            moLongNN.Momentum = oNN.Momentum
            moLongNN.MaxError = oNN.MaxError
            moLongNN.OutlierStDev = oNN.OutlierStDev

            moLongNN.WarmUp = oNN.WarmUp


            moLongNN.Discretize = oNN.Discretize
            moLongNN.NumBins = oNN.NumBins


            moLongNN.DataMining = oNN.DataMining
            moLongNN.RescaleMethod = oNN.RescaleMethod
            moLongNN.SamplesOutOfRange = oNN.SamplesOutOfRange

        Else

            moShortNN = New CNeuralNetwork
            moShortNN.Inputs = oNN.Inputs
            moShortNN.SamplesOutOfRange = oNN.SamplesOutOfRange
            moShortNN.HiddenNeurons = oNN.HiddenNeurons
            moShortNN.ExtraLayer = oNN.ExtraLayer
            moShortNN.TransferFunction = oNN.TransferFunction
            moShortNN.HiddenNeuronsTwo = oNN.HiddenNeuronsTwo
            moShortNN.MaxSamples = oNN.MaxSamples
            moShortNN.Epochs = oNN.Epochs
            moShortNN.TrainFor = oNN.TrainFor
            moShortNN.Global = oNN.Global

            moShortNN.Dynamic = oNN.Dynamic
            moShortNN.DynamicStep = oNN.DynamicStep
            moShortNN.Cluster = oNN.Cluster
            moShortNN.NumIndividuals = oNN.NumIndividuals

            moShortNN.BarsPriorTo = oNN.BarsPriorTo
            moShortNN.LastDate = oNN.LastDate
            moShortNN.BackTest = oNN.BackTest
            moShortNN.Precision = oNN.Precision
            moShortNN.Validation = oNN.Validation
            moShortNN.ValidationSamples = oNN.ValidationSamples
            moShortNN.Generalization = oNN.Generalization
            moShortNN.GeneralizationSamples = oNN.GeneralizationSamples
            moShortNN.Automatic = oNN.Automatic
            moShortNN.Path = oNN.Path

            moShortNN.Adaptive = oNN.Adaptive
            moShortNN.LearningRate = oNN.LearningRate
            moShortNN.Momentum = oNN.Momentum
            moShortNN.MaxError = oNN.MaxError
            moShortNN.OutlierStDev = oNN.OutlierStDev
            moShortNN.WarmUp = oNN.WarmUp


            moShortNN.Discretize = oNN.Discretize
            moShortNN.NumBins = oNN.NumBins


            moShortNN.DataMining = oNN.DataMining
            moShortNN.RescaleMethod = oNN.RescaleMethod
            moShortNN.SamplesOutOfRange = oNN.SamplesOutOfRange

        End If
    End Sub
    
    ''' <summary>
    ''' Writes the settings shared by the long and short networks from the controls into both, so
    ''' after it runs they hold equal values. The delegate-mode reverts read these settings back
    ''' from moLongNN alone for that reason. Called by DirtyEvent after a silent validation passes,
    ''' and by GetValues.
    ''' </summary>
    Private Sub SaveGeneralSettings()

        ' Select Case True takes the first checked option. If none of the three is checked,
        ' TrainFor keeps its current value.
        Select Case True
            Case optBoth.Checked
                moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuBoth
            Case optLongs.Checked
                moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuLong
            Case optShorts.Checked
                moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuShort
            Case Else
                'Invalid condition
        End Select

        moLongNN.Global = optAllSymbols.Checked

        moLongNN.Dynamic = optDynamic.Checked
        ' An index of -1, when nothing is selected, matches no case and leaves DynamicStep
        ' unchanged.
        Select Case lstDynamicStep.SelectedIndex
            Case 0
                moLongNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuDaily
            Case 1
                moLongNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuWeekly
            Case 2
                moLongNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuMonthly
            Case 3
                moLongNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuQuarterly
            Case 4
                moLongNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuBiyearly
            Case 5
                moLongNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuYearly
        End Select

        moLongNN.Cluster = optCluster.Checked
        ' CInt, CDate, CShort and CSng throw on text that isn't a number or date, so DirtyEvent
        ' calls this only after ValidateInput passes.
        moLongNN.NumIndividuals = CInt(txtNumIndividuals.Text)

        moLongNN.BackTest = optBacktest.Checked
        moLongNN.BarsPriorTo = CInt(txtBarsPriorTo.Text)
        moLongNN.LastDate = CDate(txtLastDate.Text)

        moLongNN.Epochs = CInt(txtIterations.Text)
        moLongNN.WarmUp = CInt(txtWarmup.Text)
        moLongNN.Discretize = chkDicretize.Checked
        ' With discretizing off, ValidateInput may already have replaced bad bins text with 10, so
        ' a number reaches this conversion.
        moLongNN.NumBins = CShort(txtBins.Text)
        moLongNN.DataMining = chkDataMining.Checked
        ' The combo index is stored as the method code, in the Initialize order: 0 none, 1 linear,
        ' 2 Z score.
        moLongNN.RescaleMethod = cmbRescaleMethod.SelectedIndex
        moLongNN.SamplesOutOfRange = CInt(txtSamplesOutOfRange.Text)
        moLongNN.OutlierStDev = CSng(txtOutlierStDev.Text)

        Select Case True
            Case optLow.Checked
                moLongNN.Precision = 0
            Case optMedium.Checked
                moLongNN.Precision = 1
            Case optHigh.Checked
                moLongNN.Precision = 2
        End Select

        moLongNN.Validation = optCrossValidation.Checked
        moLongNN.ValidationSamples = CSng(txtValidation.Text)

        moLongNN.Generalization = chkGeneralization.Checked
        moLongNN.GeneralizationSamples = CSng(txtGeneralization.Text)


        ' The same shared settings again for the short network, in the same order. Keep the two
        ' halves in step when adding a setting.
        Select Case True
            Case optBoth.Checked
                moShortNN.TrainFor = CNeuralNetwork.enuTrainFor.enuBoth
            Case optLongs.Checked
                moShortNN.TrainFor = CNeuralNetwork.enuTrainFor.enuLong
            Case optShorts.Checked
                moShortNN.TrainFor = CNeuralNetwork.enuTrainFor.enuShort
            Case Else
                'Invalid condition
        End Select

        moShortNN.Global = optAllSymbols.Checked

        moShortNN.Dynamic = optDynamic.Checked
        Select Case lstDynamicStep.SelectedIndex
            Case 0
                moShortNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuDaily
            Case 1
                moShortNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuWeekly
            Case 2
                moShortNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuMonthly
            Case 3
                moShortNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuQuarterly
            Case 4
                moShortNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuBiyearly
            Case 5
                moShortNN.DynamicStep = CNeuralNetwork.enuDynamicStepType.enuYearly
        End Select

        moShortNN.Cluster = optCluster.Checked
        moShortNN.NumIndividuals = CInt(txtNumIndividuals.Text)

        moShortNN.BackTest = optBacktest.Checked
        moShortNN.BarsPriorTo = CInt(txtBarsPriorTo.Text)
        moShortNN.LastDate = CDate(txtLastDate.Text)

        moShortNN.Epochs = CInt(txtIterations.Text)
        moShortNN.WarmUp = CInt(txtWarmup.Text)
        moShortNN.Discretize = chkDicretize.Checked
        moShortNN.NumBins = CShort(txtBins.Text)
        moShortNN.DataMining = chkDataMining.Checked
        moShortNN.RescaleMethod = cmbRescaleMethod.SelectedIndex
        moShortNN.SamplesOutOfRange = CInt(txtSamplesOutOfRange.Text)
        moShortNN.OutlierStDev = CSng(txtOutlierStDev.Text)

        Select Case True
            Case optLow.Checked
                moShortNN.Precision = 0
            Case optMedium.Checked
                moShortNN.Precision = 1
            Case optHigh.Checked
                moShortNN.Precision = 2
        End Select

        moShortNN.Validation = optCrossValidation.Checked
        moShortNN.ValidationSamples = CSng(txtValidation.Text)

        moShortNN.Generalization = chkGeneralization.Checked
        moShortNN.GeneralizationSamples = CSng(txtGeneralization.Text)

    End Sub

    ''' <summary>
    ''' Sets both input counts without touching the controls, so txtInputs keeps showing the old
    ''' count until DisplaySettings runs again. CShort throws if a count is outside the Short range.
    ''' </summary>
    Public Sub ChangeInput(ByVal nInputsLong As Integer, nInputsShort As Integer)

        moLongNN.Inputs = CShort(nInputsLong)
        moShortNN.Inputs = CShort(nInputsShort)
    End Sub

    ''' <summary>
    ''' Writes the per-network controls into the network picked by mbShowLong and sets its Inputs
    ''' from the matching argument; the other argument is ignored. Callers pass each network's
    ''' current Inputs when the count should stay. The fields written are exactly those
    ''' EnableControls locks in automatic mode, plus Inputs and Automatic.
    ''' </summary>
    Public Sub SaveSettings(ByVal nInputsLong As Integer, nInputsShort As Integer)

        Dim oNN As CNeuralNetwork = IIf(mbShowLong, moLongNN, moShortNN)

        If mbShowLong Then oNN.Inputs = CShort(nInputsLong) Else oNN.Inputs = CShort(nInputsShort)

        oNN.Automatic = chkAutomatic.Checked

        oNN.HiddenNeurons = CShort(txtHiddenNeurons.Text)
        oNN.ExtraLayer = (lstExtraLayer.SelectedIndex = 0)
        oNN.TransferFunction = lstTransferFunction.SelectedIndex
        oNN.HiddenNeuronsTwo = CShort(txtHiddenNeuronsEL.Text)
        oNN.MaxSamples = CInt(txtMaxSamples.Text)
        oNN.Adaptive = optAdaptive.Checked
        oNN.LearningRate = CSng(txtLearningRate.Text)
        oNN.Momentum = CSng(txtMomentum.Text)
        oNN.MaxError = CSng(txtMaxError.Text)

        If mbShowLong = True Then
            moLongNN = oNN
        Else
            moShortNN = oNN
        End If

    End Sub

    ''' <summary>
    ''' Only a network with Automatic set gets new values, derived from the input count. Either way
    ''' the method ends with DisplaySettings, which shows the network picked by mbShowLong. That may
    ''' not be the one bLong chose.
    ''' </summary>
    Public Sub SetAutomaticSettings(ByVal nInputs As Integer, ByVal bLong As Boolean)

        Dim oNN As CNeuralNetwork = IIf(bLong, moLongNN, moShortNN)
        Dim nSamples As Integer

        If oNN.Automatic Then
            oNN.Inputs = CShort(nInputs)

            ' Hidden neurons are 1.5 times the inputs, and CShort rounds halves to even. So 3
            ' inputs give CShort(4.5) = 4, and 10 inputs give 15.
            oNN.HiddenNeurons = CShort(1.5 * oNN.Inputs)
            oNN.ExtraLayer = False
            oNN.TransferFunction = CNeuralNetwork.enuTransferFunction.enuHyperbolicTangent
            oNN.HiddenNeuronsTwo = 0

            ' Samples are five times the hidden count times (inputs + 1), kept between 500 and
            ' 20000. For example, 10 inputs give 5 × 15 × 11 = 825, 3 inputs give 5 × 4 × 4 = 80,
            ' raised to 500, and 60 inputs give 5 × 90 × 61 = 27450, cut to 20000.
            nSamples = 5 * CInt(1.5 * oNN.Inputs) * (oNN.Inputs + 1)
            nSamples = Math.Min(Math.Max(nSamples, 500), 20000)

            oNN.MaxSamples = nSamples

            oNN.Adaptive = True
            oNN.LearningRate = 0.05
            oNN.Momentum = 0.75
            oNN.MaxError = 3
        End If

        If bLong Then
            moLongNN = oNN
        Else
            moShortNN = oNN
        End If

        DisplaySettings()
    End Sub

    ''' <summary>
    ''' Stops at the first failing field. The function returns False through Exit Function, and True
    ''' only when all checks pass. Message boxes appear only when bThrowWarnings is set, so
    ''' DirtyEvent can call this silently on each change. OrElse makes sure CInt and CSng run only
    ''' on numeric text.
    ''' </summary>
    Public Function ValidateInput(ByVal bThrowWarnings As Boolean) As Boolean


        If Not IsNumeric(txtNumIndividuals.Text) OrElse CInt(txtNumIndividuals.Text) < 2 Then
            If bThrowWarnings Then MsgBox(TL("The 'Num Individuals' value needs to be a numeric value greater than 1!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If

        If Not IsNumeric(txtBarsPriorTo.Text) OrElse CInt(txtBarsPriorTo.Text) < 1 Then
            If bThrowWarnings Then MsgBox(TL("The 'Data Collection Number of Bars' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If

        If Not (IsDate(txtLastDate.Text)) Then
            If bThrowWarnings Then MsgBox(TL("The 'Data Collection Last Date' value needs to be in date format!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If

        If Not IsNumeric(txtWarmup.Text) OrElse CSng(txtWarmup.Text) < 0 Then
            If bThrowWarnings Then MsgBox(TL("The 'Warm up period' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If

        ' Bins matter only when discretizing; then a non-numeric value or one below 2 fails.
        ' Otherwise the bad text is replaced by 10, which raises txtBins.TextChanged and so
        ' DirtyEvent again.
        If Not IsNumeric(txtBins.Text) OrElse CSng(txtBins.Text) < 2 Then
            If chkDicretize.Checked = True Then
                If bThrowWarnings Then MsgBox(TL("The 'Number of Bins' value needs to be greater or equal to 2!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            Else
                txtBins.Text = "10"
            End If

        End If

        ' Accepts 0 to 49, so "50" and "-1" both fail. For non-numeric text the first operand is
        ' already True, so OrElse skips the CInt in the second.
        If Not (IsNumeric(txtSamplesOutOfRange.Text) AndAlso CInt(txtSamplesOutOfRange.Text) >= 0) OrElse CInt(txtSamplesOutOfRange.Text) > 49 Then
            If bThrowWarnings Then MsgBox(TL("The 'Percent Samples Within Rescaling Range' value needs to be a positive numeric value between 0 and 49!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If

        If Not IsNumeric(txtOutlierStDev.Text) OrElse CSng(txtOutlierStDev.Text) < 0 Then
            If bThrowWarnings Then MsgBox(TL("The 'Outlier Standard Deviation' value needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If

        ' ValidateNNSettings checks the per-network fields. lstShowSettings_SelectedIndexChanged
        ' runs it alone before saving the shown network.
        If Not ValidateNNSettings(bThrowWarnings) Then
            Exit Function
        End If

        ' Zero passes here and in the two checks that follow; only negative values fail.
        If Not IsNumeric(txtIterations.Text) OrElse CInt(txtIterations.Text) < 0 Then
            If bThrowWarnings Then MsgBox(TL("The 'Max Iterations' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If

        If Not IsNumeric(txtValidation.Text) OrElse CInt(txtValidation.Text) < 0 Then
            If bThrowWarnings Then MsgBox(TL("The 'Cross-Validation Samples' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If

        If Not IsNumeric(txtGeneralization.Text) OrElse CInt(txtGeneralization.Text) < 0 Then
            If bThrowWarnings Then MsgBox(TL("The 'Generalization Samples' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If

        ValidateInput = True

    End Function

    ''' <summary>
    ''' Checks the per-network fields that SaveSettings converts. Max samples must be at least 1.
    ''' The shape and learning checks run only when txtInputs holds a count above zero, so with zero
    ''' inputs those boxes are not checked.
    ''' </summary>
    Private Function ValidateNNSettings(ByVal bThrowWarnings As Boolean) As Boolean


        If Not IsNumeric(txtMaxSamples.Text) OrElse CInt(txtMaxSamples.Text) < 1 Then
            If bThrowWarnings Then MsgBox(TL("The 'Max Samples' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
            Exit Function
        End If

        If CInt(txtInputs.Text) > 0 Then

            If Not IsNumeric(txtHiddenNeurons.Text) OrElse CInt(txtHiddenNeurons.Text) < 1 Then
                If bThrowWarnings Then MsgBox(TL("The 'Hidden Neurons' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If

            If Not IsNumeric(txtHiddenNeuronsEL.Text) OrElse CInt(txtHiddenNeuronsEL.Text) < 0 Then
                If bThrowWarnings Then MsgBox(TL("The 'Extra Layer Hidden Neurons' value needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If

            If Not IsNumeric(txtLearningRate.Text) OrElse CSng(txtLearningRate.Text) <= 0 Then
                If bThrowWarnings Then MsgBox(TL("The 'Learning Rate' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If

            ' Momentum must lie within 0 to 1 inclusive. Learning rate must be above zero, and max
            ' error zero or more.
            If Not IsNumeric(txtMomentum.Text) OrElse CSng(txtMomentum.Text) < 0 OrElse CSng(txtMomentum.Text) > 1 Then
                If bThrowWarnings Then MsgBox(TL("The 'Momentum' value needs to be a numeric value between 0 and 1!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If

            If Not IsNumeric(txtMaxError.Text) OrElse CSng(txtMaxError.Text) < 0 Then
                If bThrowWarnings Then MsgBox(TL("The 'Max Error' value needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If

        End If

        ValidateNNSettings = True

    End Function

    ''' <summary>
    ''' After Initialize, each change saves the shared settings into both networks, but only if the
    ''' whole form passes silent validation. An invalid edit leaves the networks as they were until
    ''' a later change makes the form valid. Per-network boxes such as hidden neurons also raise
    ''' this handler but are stored only by SaveSettings. The dirty flag is set either way.
    ''' </summary>
    Private Sub DirtyEvent(ByVal sender As Object, ByVal e As EventArgs) Handles txtMomentum.TextChanged, txtMaxError.TextChanged, txtWarmup.TextChanged, txtBins.TextChanged, txtOutlierStDev.TextChanged, txtGeneralization.TextChanged, txtValidation.TextChanged, optAdaptive.CheckedChanged, optHigh.CheckedChanged, optMedium.CheckedChanged, optLow.CheckedChanged, optCluster.CheckedChanged, optIndividual.CheckedChanged, optAllSymbols.CheckedChanged, optOneSymbol.CheckedChanged, optDynamic.CheckedChanged, optStatic.CheckedChanged, lstDynamicStep.SelectedIndexChanged, lstTransferFunction.SelectedIndexChanged, txtLearningRate.TextChanged, txtLearningRate.TextChanged, txtNumIndividuals.TextChanged, txtLastDate.TextChanged, txtIterations.TextChanged, txtSamplesOutOfRange.TextChanged, txtBarsPriorTo.TextChanged, txtHiddenNeurons.TextChanged, txtMaxSamples.TextChanged, txtHiddenNeuronsEL.TextChanged, chkGeneralization.CheckedChanged
        If mbInitialized Then
            If ValidateInput(False) Then
                SaveGeneralSettings()
            End If
        End If

        mbDirty = True

    End Sub
    ''' <summary>
    ''' Data mining takes over the manual network and convergence settings, so both frames are
    ''' disabled while it is checked. The checkbox value reaches the networks only when
    ''' SaveGeneralSettings next runs.
    ''' </summary>
    Private Sub chkDataMining_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDataMining.CheckedChanged

        fraNNSettings.Enabled = (chkDataMining.Checked = False)
        fraConvergenceSettings.Enabled = (chkDataMining.Checked = False)
        mbDirty = True

    End Sub

    ''' <summary>
    ''' Ignored when not editable. Stores the box on the shown network. When checked, it overwrites
    ''' that network's manual settings with derived ones and redisplays them. Unchecking keeps the
    ''' derived values and unlocks them for editing.
    ''' </summary>
    Private Sub chkAutomatic_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutomatic.CheckedChanged

        Dim nInputs As Integer

        If Not mbEditable Then Exit Sub

        If mbShowLong Then
            moLongNN.Automatic = chkAutomatic.Checked
            nInputs = moLongNN.Inputs
        Else
            moShortNN.Automatic = chkAutomatic.Checked
            nInputs = moShortNN.Inputs
        End If

        If chkAutomatic.Checked Then
            SetAutomaticSettings(nInputs, mbShowLong)
            ' SetAutomaticSettings already ends with DisplaySettings. The checkbox it sets there
            ' already matches the network's value, so no further CheckedChanged is raised.
            DisplaySettings()
        End If

        EnableControls()
        mbDirty = True

    End Sub

    ''' <summary>
    ''' TrainFor is shared, so it is written to both networks at once, in addition to
    ''' SaveGeneralSettings.
    ''' </summary>
    Private Sub optBoth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBoth.CheckedChanged

        If optBoth.Checked Then
            moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuBoth
            moShortNN.TrainFor = CNeuralNetwork.enuTrainFor.enuBoth
        End If

        mbDirty = True

    End Sub

    ''' <summary>
    ''' Choosing longs brings the long network into view. The list index is set before mbShowLong,
    ''' so lstShowSettings_SelectedIndexChanged still saves the previously shown network under the
    ''' old flag. The assignment afterwards also covers a switch that failed validation or happened
    ''' before initialization.
    ''' </summary>
    Private Sub optLongs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optLongs.CheckedChanged

        If optLongs.Checked Then
            moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuLong
            moShortNN.TrainFor = CNeuralNetwork.enuTrainFor.enuLong
            lstShowSettings.SelectedIndex = 0
            mbShowLong = True
        End If

        mbDirty = True

    End Sub

    ''' <summary>
    ''' Mirror of optLongs_CheckedChanged: the short network is brought into view in the same order,
    ''' so the previously shown network is saved first.
    ''' </summary>
    Private Sub optShorts_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optShorts.CheckedChanged

        If optShorts.Checked Then
            moLongNN.TrainFor = CNeuralNetwork.enuTrainFor.enuShort
            moShortNN.TrainFor = CNeuralNetwork.enuTrainFor.enuShort
            lstShowSettings.SelectedIndex = 1
            mbShowLong = False
        End If

        mbDirty = True

    End Sub

    ''' <summary>
    ''' Bar count and last date are editable only while a custom period is selected.
    ''' </summary>
    Private Sub optBacktest_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBacktest.CheckedChanged

        txtBarsPriorTo.Enabled = optCustomDate.Checked
        txtLastDate.Enabled = optCustomDate.Checked

        mbDirty = True

    End Sub

    ''' <summary>
    ''' With a delegate set, the option goes back to the stored value. Otherwise a dynamic network
    ''' needs a custom period, so custom date is selected and the backtest option disabled.
    ''' Selecting custom date raises optBacktest_CheckedChanged, which enables txtLastDate, so the
    ''' last line must come after it to disable the box again.
    ''' </summary>
    Private Sub optDynamic_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDynamic.CheckedChanged

        If mdelAddParam IsNot Nothing Then
            optDynamic.Checked = moLongNN.Dynamic
            Exit Sub
        End If

        If optDynamic.Checked Then optCustomDate.Checked = True
        optBacktest.Enabled = Not optDynamic.Checked
        lstDynamicStep.Enabled = optDynamic.Checked
        lblPriorTo.Enabled = Not optDynamic.Checked
        txtLastDate.Enabled = Not optDynamic.Checked

    End Sub

    ''' <summary>
    ''' Delegate-mode revert: the option goes back to the value stored in moLongNN, which
    ''' SaveGeneralSettings keeps equal in both networks. Setting it raises this handler once more,
    ''' which then finds nothing to change.
    ''' </summary>
    Private Sub optCluster_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCluster.CheckedChanged
        If mdelAddParam Is Nothing Then Exit Sub
        optCluster.Checked = moLongNN.Cluster
    End Sub
    Private Sub optAllSymbols_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAllSymbols.CheckedChanged
        If mdelAddParam Is Nothing Then Exit Sub
        optAllSymbols.Checked = moLongNN.Global
    End Sub
    ''' <summary>
    ''' Same revert for precision. DirtyEvent also handles these three options.
    ''' </summary>
    Private Sub optPrecision_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optLow.CheckedChanged, optMedium.CheckedChanged, optHigh.CheckedChanged
        If mdelAddParam Is Nothing Then Exit Sub
        Select Case moLongNN.Precision
            Case 0
                optLow.Checked = True
            Case 1
                optMedium.Checked = True
            Case 2
                optHigh.Checked = True
        End Select
    End Sub
    ''' <summary>
    ''' The step list is put back to the stored step, using the same index mapping as
    ''' DisplaySettings.
    ''' </summary>
    Private Sub lstDynamicStep_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDynamicStep.SelectedIndexChanged
        If mdelAddParam Is Nothing Then Exit Sub
        Select Case moLongNN.DynamicStep
            Case CNeuralNetwork.enuDynamicStepType.enuDaily
                lstDynamicStep.SelectedIndex = 0
            Case CNeuralNetwork.enuDynamicStepType.enuWeekly
                lstDynamicStep.SelectedIndex = 1
            Case CNeuralNetwork.enuDynamicStepType.enuMonthly
                lstDynamicStep.SelectedIndex = 2
            Case CNeuralNetwork.enuDynamicStepType.enuQuarterly
                lstDynamicStep.SelectedIndex = 3
            Case CNeuralNetwork.enuDynamicStepType.enuBiyearly
                lstDynamicStep.SelectedIndex = 4
            Case CNeuralNetwork.enuDynamicStepType.enuYearly
                lstDynamicStep.SelectedIndex = 5
        End Select
    End Sub
    ''' <summary>
    ''' Transfer function is per network, so the revert reads whichever network the list shows.
    ''' </summary>
    Private Sub lstTransferFunction_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTransferFunction.SelectedIndexChanged
        If mdelAddParam Is Nothing Then Exit Sub
        If lstShowSettings.SelectedIndex = 0 Then
            lstTransferFunction.SelectedIndex = CInt(moLongNN.TransferFunction)
        Else
            lstTransferFunction.SelectedIndex = CInt(moShortNN.TransferFunction)
        End If
    End Sub
   
    ''' <summary>
    ''' The old network is saved first, while mbShowLong still points at it, so its edits aren't
    ''' written into the network being opened. If the silent check fails, nothing is saved and
    ''' mbShowLong stays. DisplaySettings then reloads the old network's stored values over the
    ''' rejected edits.
    ''' </summary>
    Private Sub lstShowSettings_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstShowSettings.SelectedIndexChanged

        If mbInitialized Then
            If ValidateNNSettings(False) Then
                SaveSettings(moLongNN.Inputs, moShortNN.Inputs)
                mbShowLong = (lstShowSettings.SelectedIndex = 0)
            End If
        End If

        DisplaySettings()

    End Sub

    ''' <summary>
    ''' Without a delegate, turning the extra layer on proposes two thirds of the hidden neurons: 15
    ''' gives 10, and 10 gives CInt(6.67) = 7. Turning it off disables the box and sets it to 0.
    ''' With a delegate, the list goes back to the shown network's stored value.
    ''' </summary>
    Private Sub lstExtraLayer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstExtraLayer.SelectedIndexChanged
        If mdelAddParam Is Nothing Then
            If lstExtraLayer.SelectedIndex = 0 Then
                txtHiddenNeuronsEL.Enabled = True
                txtHiddenNeuronsEL.Text = CStr(CInt(CInt(txtHiddenNeurons.Text) * 2 / 3))
            Else
                txtHiddenNeuronsEL.Enabled = False
                txtHiddenNeuronsEL.Text = "0"
            End If
            mbDirty = True
        Else
            If lstShowSettings.SelectedIndex = 0 Then
                lstExtraLayer.SelectedIndex = IIf(moLongNN.ExtraLayer, 0, 1)
            Else
                lstExtraLayer.SelectedIndex = IIf(moShortNN.ExtraLayer, 0, 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The out-of-range box is enabled only for index 1, linear in the Initialize order.
    ''' </summary>
    Private Sub cmbRescaleMethod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRescaleMethod.SelectedIndexChanged

        txtSamplesOutOfRange.Enabled = (cmbRescaleMethod.SelectedIndex = 1)
        mbDirty = True

    End Sub
    ''' <summary>
    ''' These option pairs and the step list offer one parameter each with no Long or Short prefix,
    ''' since SaveGeneralSettings writes them to both networks.
    ''' </summary>
    Private Sub optSymbol_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optOneSymbol.MouseUp, optAllSymbols.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Call mdelAddParam.Invoke(New String() {Nothing, Nothing, "Symbol Network"}, enuFieldType.enuTrueFalse, True, -1, 0, 1)
    End Sub
    Private Sub optDynamic_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optStatic.MouseUp, optDynamic.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Call mdelAddParam.Invoke(New String() {Nothing, Nothing, "Dynamic Network"}, enuFieldType.enuTrueFalse, True, -1, 0, 1)
    End Sub
    Private Sub lstDynamicStep_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstDynamicStep.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Call mdelAddParam.Invoke(New String() {Nothing, Nothing, "Dynamic Step"}, enuFieldType.enuTextBox, False, 0, 5, 1)
    End Sub
    Private Sub optCluster_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optCluster.MouseUp, optIndividual.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Call mdelAddParam.Invoke(New String() {Nothing, Nothing, "Cluster Network"}, enuFieldType.enuTrueFalse, True, -1, 0, 1)
    End Sub
    Private Sub txtNumIndividuals_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtNumIndividuals.MouseUp
        If mdelAddParam Is Nothing Then Exit Sub
        Call mdelAddParam.Invoke(New String() {Nothing, Nothing, "Number of Individuals"}, enuFieldType.enuTextBox, False, 0, 0, 0)
    End Sub

End Class
