' Shows the stored long and short neural networks of a scoring block and lets the user adjust
' cutoffs, filter type and cluster method before returning the values to the caller. The caller
' calls Initialize, then ShowDialog, then GetValues and the NNResetLong/NNResetShort properties.
' Initialize copies the caller's state into fields and fills the symbol, date and individual lists
' from the networks recorded in the block's database. Each list change refreshes the network info
' labels, the certainty chart and the Analyze button. The settings and analysis dialogs take this
' state and hand back replacements. When a parameter delegate is supplied, the form becomes a
' picker: clicking a field reports its name through the delegate, and the lists stay at their
' initial values.
Imports CallaRo
Imports PelviLix

Friend Class frmBlockScore
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' Created in code rather than by the designer, and sized over the placeholder label
    ''' lblctlCurvePlot1 in InitializeNSComponents.
    ''' </summary>
    Private ctlCurvePlot1 As New PelviLix.ctlCurvePlot

    ''' <summary>
    ''' Path of the block's database file. It is the Data Source of every connection opened here,
    ''' the base of the log file names and the file CIni opens, and its file name without extension
    ''' is passed to the AI editor.
    ''' </summary>
    Private msPath As String
    ''' <summary>
    ''' Identifies this block's networks in the database queries, in CIni and in the log file names.
    ''' </summary>
    Private msUniqueID As String
    Private msVBABaseName As String
    Private mdsData As DataSet
    Private mdtSystemParams As DataTable
    ''' <summary>
    ''' Input collection shared with ctlAIEditor1 and the child dialogs, which may replace it
    ''' through their GetValues; it is handed back unchanged by this form's own GetValues.
    ''' </summary>
    Private mcolInputs As Collection

    ''' <summary>
    ''' Stop objects are only carried through to the settings dialog and back; this form never reads
    ''' them.
    ''' </summary>
    Private moStopNBar As CallaRo.CStopBase
    Private moStopNPP As CallaRo.CStopBase

    ''' <summary>
    ''' Target type, retrain and collect flags are likewise only passed through the settings dialog
    ''' and returned by GetValues.
    ''' </summary>
    Private mnTargetType As NSNeuralNetworkSolver.CNeuralNetwork.enuTargetType
    Private mbRetrain As Boolean
    Private mbCollect As Boolean
    ''' <summary>
    ''' Reset flags start False and are only ever OR-ed with the child dialogs' results; Initialize
    ''' does not clear them, so once set they stay set for the life of this form.
    ''' </summary>
    Private mbNNResetLong As Boolean
    Private mbNNResetShort As Boolean
    Private mbShowLong As Boolean

    ''' <summary>
    ''' The long network decides the whole layout: its Path, Global, Dynamic, Cluster, DataMining
    ''' and Validation flags control which lists are filled, which are required and how the chart is
    ''' labelled.
    ''' </summary>
    Private moLongNN As NSNeuralNetworkSolver.CNeuralNetwork
    Private moShortNN As NSNeuralNetworkSolver.CNeuralNetwork

    ''' <summary>
    ''' The current selection. mnIndividual is zero-based while lstIndividual shows one-based
    ''' numbers.
    ''' </summary>
    Private msSymbol As String
    Private mdDate As Date
    Private mnIndividual As Integer
    ''' <summary>
    ''' Extra-targets flag, parameter and VBA target names are passed to the child dialogs;
    ''' mbExtraTargets also decides whether ValidateInput checks the tick multiplier.
    ''' </summary>
    Private mbExtraTargets As Boolean
    Private mfParameter As Single
    Private msVBATargetLong As String
    Private msVBATargetShort As String
    ''' <summary>
    ''' Kept False while Initialize fills the lists, so that their SelectedIndexChanged handlers do
    ''' nothing until all fields are set.
    ''' </summary>
    Private mbInitialized As Boolean

    ''' <summary>
    ''' Initial filter type and cluster method; in parameter mode the list handlers force the
    ''' selection back to these values.
    ''' </summary>
    Private mbTargetCutoff As Boolean
    Private mnClusterMethod As CBlockScoring.enuClusterMethod

    ''' <summary>
    ''' When not Nothing, the form is in parameter-picking mode: editing is disabled and field
    ''' clicks are reported through this delegate.
    ''' </summary>
    Private mdelAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Friend ctlAIEditor1 As New ctlAIEditor

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

#Region " NSComponent Initialization "
    ''' <summary>
    ''' Both controls take the layout slot of a placeholder label. The AI editor copies its parent,
    ''' size, location, anchor and dock, so moving the label in the designer moves the editor.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()
        ctlCurvePlot1.SetControlSize(Me.lblctlCurvePlot1)

        ctlAIEditor1.Parent = lblctlAIEditor.Parent
        ctlAIEditor1.Width = lblctlAIEditor.Width
        ctlAIEditor1.Height = lblctlAIEditor.Height
        ctlAIEditor1.Location = lblctlAIEditor.Location
        ctlAIEditor1.Anchor = lblctlAIEditor.Anchor
        ctlAIEditor1.Dock = lblctlAIEditor.Dock
    End Sub
#End Region

#Region " Translation "
    ''' <summary>
    ''' Button captions depend on mdelAddParam at the moment this runs; in parameter mode OK becomes
    ''' Close, and Cancel and Analyze are hidden.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("NN Score")
        Me.fraFilter.Text = TL("Filter")
        Me.fraNNInfo.Text = TL("NN Information")
        Me.fraFitnessResults.Text = TL("Certainty Results")
        Me.lblCutoff.Text = TL("Use signals with")
        Me.lblGreater.Text = TL(">=")
        If mdelAddParam Is Nothing Then
            Me.cmdOK.Text = TL("&OK")
            Me.cmdCancel.Text = TL("&Cancel")
        Else
            Me.cmdOK.Text = TL("&Close")
            Me.cmdCancel.Visible = False
            Me.cmdAnalyze.Visible = False
        End If
        Me.cmdEditSettings.Text = TL("&Settings")

        Me.ToolTip1.SetToolTip(Me.cmdOK, TL("Accept the changes."))
        Me.ToolTip1.SetToolTip(Me.cmdCancel, TL("Cancel any changes made."))
        Me.ToolTip1.SetToolTip(Me.cmdEditSettings, TL("Edit the settings of the Neural Network."))
    End Sub
#End Region

#Region " Delete Log "
    Private Sub cmdDeleteLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeleteLog.Click
        Dim sBasePath As String

        ' Log files sit beside the database, named after it plus the unique ID. For example,
        ' msPath "dir\Strat.mdb" with ID "7" gives "dir\Strat_7-L.txt" for long and
        ' "dir\Strat_7-S.txt" for short.
        sBasePath = System.IO.Path.GetDirectoryName(msPath) & "\" & System.IO.Path.GetFileNameWithoutExtension(msPath) & "_" & msUniqueID
        If FileExists(sBasePath & "-L.txt") Then System.IO.File.Delete(sBasePath & "-L.txt")
        If FileExists(sBasePath & "-S.txt") Then System.IO.File.Delete(sBasePath & "-S.txt")
    End Sub
#End Region

#Region " Form Level Events "
    ''' <summary>
    ''' Three outcomes: read-only returns Cancel; parameter mode closes with Cancel, so the caller
    ''' does not read values back; otherwise ValidateInput must pass before OK is returned.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If mbBlockReadOnly Then
            Me.DialogResult = DialogResult.Cancel
        ElseIf Not mdelAddParam Is Nothing Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Else
            If Not ValidateInput() Then Exit Sub
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Read-only mode leaves only one button, relabelled Cancel, which cmdOK_Click turns into a
    ''' Cancel result.
    ''' </summary>
    Private Sub frmBlockScore_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load 'Gets called every time the form gets loaded
        If mbBlockReadOnly Then
            Me.cmdOK.Text = TL("Cancel")
            Me.cmdCancel.Visible = False
            Me.cmdAnalyze.Visible = False
            Me.cmdEditSettings.Visible = False
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the settings dialog on the current state. On OK it copies every returned value into
    ''' the fields, rebuilds the input editor and selection lists, and redraws info, chart and the
    ''' Analyze button.
    ''' </summary>
    Private Sub cmdEditSettings_Click(sender As Object, e As EventArgs) Handles cmdEditSettings.Click
        Dim oForm As New frmBlockScoring

        oForm.BlockReadOnly = Me.BlockReadOnly

        oForm.Initialize(msPath, _
                         msUniqueID, _
                         mcolInputs, _
                         moStopNBar, _
                         moStopNPP, _
                         mnTargetType, _
                         mbRetrain, _
                         mbShowLong, _
                         moLongNN, _
                         moShortNN, _
                         msVBABaseName, _
                         mbExtraTargets, _
                         mfParameter, _
                         msVBATargetLong, _
                         msVBATargetShort, _
                         mbCollect, _
                         mdelAddParam)

        If oForm.ShowDialog() = DialogResult.OK Then
            oForm.GetValues(mcolInputs, _
                            moStopNBar, _
                            moStopNPP, _
                            mnTargetType, _
                            mbRetrain, _
                            mbShowLong, _
                            moLongNN, _
                            moShortNN, _
                            mfParameter, _
                            msVBATargetLong, _
                            msVBATargetShort, _
                            mbCollect)

            ' The editor is reinitialised because GetValues may have replaced mcolInputs with a
            ' different collection.
            ctlAIEditor1.Initialize(mcolInputs, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", True, modAITypes.enuAIType.Continous, False, False, True, False, False, Nothing, Nothing)

            ' With zero inputs the lists are not refilled and keep their previous contents and
            ' selection.
            If mcolInputs.Count > 0 Then
                Me.InitSymbols(msSymbol)
                Me.InitDates(mdDate)
                Me.InitIndividuals(mnIndividual)
            End If

            Me.DisplayNNInfo(msSymbol, _
                             mdDate, _
                             mnIndividual)

            Me.DisplayCurves(msSymbol, mdDate, mnIndividual)

            Me.EnablePostTrainingAnalisis()
        End If

        ' The reset flag is read whether or not the dialog returned OK, and one flag marks both
        ' long and short as reset.
        mbNNResetLong = mbNNResetLong Or oForm.NNReset
        mbNNResetShort = mbNNResetShort Or oForm.NNReset

        oForm.Dispose()
    End Sub

    ''' <summary>
    ''' Loads fresh long and short networks for the current selection from the ini settings and the
    ''' database, separately from moLongNN/moShortNN. The analysis dialog opens only if at least one
    ''' network loaded or can be evaluated.
    ''' </summary>
    Private Sub cmdAnalyze_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAnalyze.Click
        Dim oForm As frmBlockScoreAnalysis
        Dim dLockDate As Date = #1/1/1970#
        Dim bFit, bS As Boolean
        Dim bLongRetrain, bShortRetrain As Boolean
        Dim bLongEvaluate, bShortEvaluate As Boolean
        Dim oIni As CIni
        Dim oBlockScoring As CBlockScoring
        ' oLNN and oSNN are separate instances because As New applies to each name in the list.
        Dim oLNN, oSNN As New NSNeuralNetworkSolver.CNeuralNetwork

        oBlockScoring = New CBlockScoring

        oIni = New CIni(msPath, msUniqueID)
        oLNN.Path = msPath
        oBlockScoring.LoadINISettings(oLNN, oIni, True)
        ' The first argument selects long (True) or short (False). LoadNetwork returns whether the
        ' network loaded and sets the retrain and evaluate flags through its ByRef arguments.
        bFit = oLNN.LoadNetwork(True, msUniqueID, msSymbol, mdDate, mnIndividual, GetInputTypes(mcolInputs, True), bLongRetrain, bLongEvaluate)
        oSNN.Path = msPath
        oBlockScoring.LoadINISettings(oSNN, oIni, False)
        bS = oSNN.LoadNetwork(False, msUniqueID, msSymbol, mdDate, mnIndividual, GetInputTypes(mcolInputs, False), bShortRetrain, bShortEvaluate)
        oIni.Dispose()
        oIni = Nothing

        If bFit Or bLongEvaluate Or bS Or bShortEvaluate Then
            ' For dynamic networks the lock date is the selected date moved back by BarsPriorTo
            ' days, for example 30 gives a date 30 days earlier; otherwise the fixed default
            ' stays.
            If moLongNN.Dynamic Then dLockDate = mdDate.Subtract(System.TimeSpan.FromDays(moLongNN.BarsPriorTo))

            oForm = New frmBlockScoreAnalysis()

            ' The long-fit argument is True only when the long network both loaded and needs
            ' retraining.
            oForm.Initialize(mcolInputs, _
                             msPath, _
                             msUniqueID, _
                             msVBABaseName, _
                             bLongRetrain, _
                             bShortRetrain, _
                             bLongEvaluate, _
                             bShortEvaluate, _
                             oLNN, _
                             oSNN, _
                             bFit And bLongRetrain, _
                             msSymbol, _
                             dLockDate, _
                             mdDate, _
                             mnIndividual, _
                             mbExtraTargets)

            oForm.ShowDialog()

            ' Values are read back whatever ShowDialog returned, so the inputs and both networks
            ' are always replaced after the dialog closes.
            oForm.GetValues(mcolInputs, _
                            moLongNN, _
                            moShortNN)
            oForm.Dispose()

            'Set NNReset variables
            mbNNResetLong = mbNNResetLong Or oForm.NNReset(True)
            mbNNResetShort = mbNNResetShort Or oForm.NNReset(False)

            'Refresh
            ctlAIEditor1.Initialize(mcolInputs, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", True, modAITypes.enuAIType.Continous, False, False, True, False, False, Nothing, Nothing)

            ' Inputs are saved only for a direction whose reset flag is set. Because the flags
            ' accumulate, a reset from an earlier settings dialog also triggers saving here.
            oIni = New CIni(msPath, msUniqueID)
            If mbNNResetLong Then
                oIni.SaveData("Settings", "InputsLong", moLongNN.Inputs)
            End If
            If mbNNResetShort Then
                oIni.SaveData("Settings", "InputsShort", moShortNN.Inputs)
            End If
            oIni.Dispose()

            DisplayNNInfo(msSymbol, _
                                  mdDate, _
                                  mnIndividual)

            DisplayCurves(msSymbol, mdDate, mnIndividual)

            EnablePostTrainingAnalisis()
        End If
    End Sub

    ''' <summary>
    ''' Each list handler updates one part of the selection and redraws the info, chart and Analyze
    ''' button, in the same order as Initialize.
    ''' </summary>
    Private Sub lstSymbol_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSymbol.SelectedIndexChanged
        If Not mbInitialized Then Exit Sub

        msSymbol = lstSymbol.SelectedItem

        DisplayNNInfo(msSymbol, _
                      mdDate, _
                      mnIndividual)

        DisplayCurves(msSymbol, mdDate, mnIndividual)

        EnablePostTrainingAnalisis()
    End Sub

    Private Sub lstDate_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDate.SelectedIndexChanged
        If Not mbInitialized Then Exit Sub

        mdDate = lstDate.SelectedItem

        DisplayNNInfo(msSymbol, _
                      mdDate, _
                      mnIndividual)

        DisplayCurves(msSymbol, mdDate, mnIndividual)

        EnablePostTrainingAnalisis()
    End Sub

    Private Sub lstIndividual_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstIndividual.SelectedIndexChanged
        If Not mbInitialized Then Exit Sub

        ' The list shows one-based numbers; for example, selecting "3" stores individual 2.
        mnIndividual = CInt(lstIndividual.SelectedItem) - 1

        DisplayNNInfo(msSymbol, _
                      mdDate, _
                      mnIndividual)

        DisplayCurves(msSymbol, mdDate, mnIndividual)

        EnablePostTrainingAnalisis()
    End Sub
#End Region

#Region " Delegate Parameters "
    ''' <summary>
    ''' In parameter mode a click reports this field's name. Only element 2 of the source array is
    ''' filled; elements 0 and 1 stay Nothing.
    ''' </summary>
    Private Sub txtLongCutoff_MouseUp(sender As Object, e As MouseEventArgs) Handles txtLongCutoff.MouseUp
        Dim sSource(2) As String

        If mdelAddParam Is Nothing Then Exit Sub
        sSource(2) = "Long Cutoff"
        mdelAddParam(sSource, CallaRo.enuFieldType.Text, False, 0, 0, 0)
    End Sub

    Private Sub txtShortCutoff_MouseUp(sender As Object, e As MouseEventArgs) Handles txtShortCutoff.MouseUp
        Dim sSource(2) As String

        If mdelAddParam Is Nothing Then Exit Sub
        sSource(2) = "Short Cutoff"
        mdelAddParam(sSource, CallaRo.enuFieldType.Text, False, 0, 0, 0)
    End Sub

    Private Sub txtIgnore_MouseUp(sender As Object, e As MouseEventArgs) Handles txtIgnore.MouseUp
        Dim sSource(2) As String

        If mdelAddParam Is Nothing Then Exit Sub
        sSource(2) = "Ingore Samples"
        mdelAddParam(sSource, CallaRo.enuFieldType.Number, False, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' In parameter mode the selection is snapped back to the initial value, so the list only acts
    ''' as a click target for lstClusterMethod_MouseUp.
    ''' </summary>
    Private Sub lstClusterMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstClusterMethod.SelectedIndexChanged
        If mdelAddParam Is Nothing Then Exit Sub
        lstClusterMethod.SelectedIndex = mnClusterMethod
    End Sub

    Private Sub lstFilterType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFilterType.SelectedIndexChanged
        If mdelAddParam Is Nothing Then Exit Sub
        ' IIf maps the stored flag to the InitFilterType order: 1 for Target, 0 for Score.
        lstFilterType.SelectedIndex = IIf(mbTargetCutoff, 1, 0)
    End Sub

    Private Sub lstClusterMethod_MouseUp(sender As Object, e As MouseEventArgs) Handles lstClusterMethod.MouseUp
        Dim sSource(2) As String

        If mdelAddParam Is Nothing Then Exit Sub
        sSource(2) = "Cluster Method"
        mdelAddParam(sSource, CallaRo.enuFieldType.Number, False, 0, 0, 0)
    End Sub

    Private Sub lstFilterType_MouseUp(sender As Object, e As MouseEventArgs) Handles lstFilterType.MouseUp
        Dim sSource(2) As String

        If mdelAddParam Is Nothing Then Exit Sub
        sSource(2) = "Filter Type"
        mdelAddParam(sSource, CallaRo.enuFieldType.Number, False, 0, 0, 0)
    End Sub
#End Region

    ''' <summary>
    ''' Must run before the form is shown. It stores the caller's state, clears the selection and
    ''' lets InitSymbols, InitDates and InitIndividuals pick a selection from the networks actually
    ''' stored. It then draws info and chart explicitly, because the list handlers are muted until
    ''' mbInitialized is set.
    ''' </summary>
    Public Sub Initialize(ByVal sPath As String, _
                          ByVal sUniqueID As String, _
                          ByVal colInputs As Collection, _
                          ByVal oStopNBar As CallaRo.CStopBase, _
                          ByVal oStopNPP As CallaRo.CStopBase, _
                          ByVal nTargetType As NSNeuralNetworkSolver.CNeuralNetwork.enuTargetType, _
                          ByVal bRetrain As Boolean, _
                          ByVal fLongCutoff As Single, _
                          ByVal fShortCutoff As Single, _
                          ByVal bShowLong As Boolean, _
                          ByVal oLongNN As NSNeuralNetworkSolver.CNeuralNetwork, _
                          ByVal oShortNN As NSNeuralNetworkSolver.CNeuralNetwork, _
                          ByVal sVBABaseName As String, _
                          ByVal sSelectedSymbol As String, _
                          ByVal dSelectedDate As Date, _
                          ByVal nSelectedIndividual As Integer, _
                          ByVal nIgnoreSamples As Integer, _
                          ByVal bLogScore As Boolean, _
                          ByVal bExtraTargets As Boolean, _
                          ByVal fParameter As Single, _
                          ByVal sVBATargetLong As String, _
                          ByVal sVBATargetShort As String, _
                          ByVal bCollect As Boolean, _
                          ByVal bTargetCutoff As Boolean, _
                          ByVal fTickMultiplier As Single, _
                          ByVal nClusterMethod As CBlockScoring.enuClusterMethod, _
                          ByVal delAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        mdelAddParam = delAddParam

        mbInitialized = False

        msPath = sPath
        msUniqueID = sUniqueID
        mcolInputs = colInputs

        moStopNBar = oStopNBar
        moStopNPP = oStopNPP

        mnTargetType = nTargetType
        mbRetrain = bRetrain
        mbShowLong = bShowLong

        moLongNN = oLongNN
        moShortNN = oShortNN

        msVBABaseName = sVBABaseName

        ' If no stored network lists fill them, these cleared values are what DisplayNNInfo and
        ' DisplayCurves receive.
        msSymbol = vbNullString
        mdDate = Date.MinValue
        mnIndividual = 0

        mbExtraTargets = bExtraTargets
        mfParameter = fParameter
        msVBATargetLong = sVBATargetLong
        msVBATargetShort = sVBATargetShort

        mbCollect = bCollect
        mbTargetCutoff = bTargetCutoff
        mnClusterMethod = nClusterMethod

        ' Parameter mode blocks the settings dialog and shows a hand cursor on the fields that
        ' report themselves when clicked.
        If Not mdelAddParam Is Nothing Then
            cmdEditSettings.Enabled = False
            lstClusterMethod.Cursor = System.Windows.Forms.Cursors.Hand
            lstFilterType.Cursor = System.Windows.Forms.Cursors.Hand
            txtLongCutoff.Cursor = System.Windows.Forms.Cursors.Hand
            txtShortCutoff.Cursor = System.Windows.Forms.Cursors.Hand
            txtIgnore.Cursor = System.Windows.Forms.Cursors.Hand

        End If


        ' The tick multiplier stays hidden, but it is still filled here, checked by ValidateInput
        ' in target mode with extra targets, and converted by GetValues.
        lblTickMultiplier.Visible = False
        txtTickMultiplier.Visible = False


        txtIgnore.Text = nIgnoreSamples

        'INIT INPUTS VIEW
        ctlAIEditor1.Initialize(colInputs, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", True, modAITypes.enuAIType.Continous, False, False, True, False, False, Nothing, Nothing)

        txtLongCutoff.Text = fLongCutoff.ToString
        txtShortCutoff.Text = fShortCutoff.ToString
        txtTickMultiplier.Text = fTickMultiplier.ToString

        ' The delete-log button appears only when score logging is on.
        cmdDeleteLog.Visible = bLogScore

        'INIT CLUSTER METHOD
        InitClusterMethod(nClusterMethod)

        'INIT FILTER TYPE
        InitFilterType(bTargetCutoff)

        ' Symbols must be listed before dates and individuals only by convention; each Init method
        ' reads only moLongNN and msPath.
        If colInputs.Count > 0 Then
            InitSymbols(sSelectedSymbol)
            InitDates(dSelectedDate)
            InitIndividuals(nSelectedIndividual)
        End If

        'INIT NN INFO
        DisplayNNInfo(msSymbol, _
                      mdDate, _
                      mnIndividual)

        'INIT CHART
        DisplayCurves(msSymbol, mdDate, mnIndividual)

        mbInitialized = True

        EnablePostTrainingAnalisis()

        ' This runs after the Init methods because they enable their frames when lists are found;
        ' parameter mode then disables them again.
        If Not mdelAddParam Is Nothing Then
            fraDynamic.Enabled = False
            fraIndividual.Enabled = False
            fraSymbol.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' The item order defines the meaning: index 0 is Score and index 1 is Target, which GetValues
    ''' and ValidateInput rely on.
    ''' </summary>
    Private Sub InitFilterType(ByVal bTargetCutoff As Boolean)
        lstFilterType.Items.Clear()
        lstFilterType.Items.Add("Score")
        lstFilterType.Items.Add("Target")
        lstFilterType.SelectedIndex = IIf(bTargetCutoff, 1, 0)
    End Sub
    ''' <summary>
    ''' The index is assigned straight from the enum and read back as the enum in GetValues, so the
    ''' item order must match enuClusterMethod. The list is editable only for clustered long
    ''' networks.
    ''' </summary>
    Private Sub InitClusterMethod(ByVal nClusterMethod As CBlockScoring.enuClusterMethod)
        lstClusterMethod.Items.Clear()
        lstClusterMethod.Items.Add("Average")
        lstClusterMethod.Items.Add("Minimum")
        lstClusterMethod.Items.Add("Maximum")
        lstClusterMethod.SelectedIndex = nClusterMethod
        lstClusterMethod.Enabled = moLongNN.Cluster
    End Sub
    ''' <summary>
    ''' Lists the symbols that have symbol-specific trained networks. The frame stays disabled when
    ''' the long network has no path, is global, or returns no symbols. With no symbol passed, the
    ''' first listed symbol is chosen.
    ''' </summary>
    Private Sub InitSymbols(ByVal sSelectedSymbol As String)
        Dim sTempSymbols() As String = Nothing
        Dim oCon As CADOConnection
        Dim sTemp As String

        fraSymbol.Enabled = False

        If moLongNN.Path Is Nothing Then Exit Sub

        ' Global networks have no per-symbol list, and EnablePostTrainingAnalisis does not require
        ' a symbol selection for them.
        If Not moLongNN.Global Then
            oCon = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            oCon.Open()

            Me.lstSymbol.Items.Clear()

            ' GetTrainedNets fills only the array that matches the network type requested; the
            ' other arrays are passed as Nothing.
            If moLongNN.GetTrainedNets(oCon, msUniqueID, NSNeuralNetworkSolver.CNeuralNetwork.enuNetworkType.SymbolSpecific, sTempSymbols, Nothing, Nothing) Then
                msSymbol = sSelectedSymbol
                If Not sTempSymbols Is Nothing Then
                    fraSymbol.Enabled = True
                    For Each sTemp In sTempSymbols
                        lstSymbol.Items.Add(sTemp)
                    Next sTemp

                    If msSymbol Is Nothing OrElse msSymbol.Length = 0 Then
                        If sTempSymbols.Length > 0 Then msSymbol = sTempSymbols(0)
                    End If
                End If
                Me.lstSymbol.SelectedItem = msSymbol
            End If
            oCon.Close()
            oCon.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Lists the dates of dynamic trained networks as strings. If the passed date is not among
    ''' them, the last listed date is used, so a caller passing Date.MinValue gets the final entry.
    ''' </summary>
    Private Sub InitDates(ByVal dSelectedDate As Date)
        Dim dTempDates() As Date = Nothing
        Dim oCon As CADOConnection
        Dim dTemp As Date

        fraDynamic.Enabled = False

        If moLongNN.Path Is Nothing Then Exit Sub

        If moLongNN.Dynamic Then
            oCon = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            oCon.Open()

            Me.lstDate.Items.Clear()

            If moLongNN.GetTrainedNets(oCon, msUniqueID, NSNeuralNetworkSolver.CNeuralNetwork.enuNetworkType.Dynamic, Nothing, dTempDates, Nothing) Then
                mdDate = dSelectedDate

                If Not dTempDates Is Nothing Then
                    fraDynamic.Enabled = True
                    For Each dTemp In dTempDates
                        lstDate.Items.Add(dTemp.ToString)
                    Next dTemp
                End If
                ' The match is done on ToString text, so the passed date must format exactly as
                ' the listed one.
                If Not Me.lstDate.Items.Contains(mdDate.ToString) Then
                    ' If the passed date is not listed, the last date in the list is used.
                    If Me.lstDate.Items.Count > 0 Then mdDate = CDate(Me.lstDate.Items(Me.lstDate.Items.Count - 1))
                End If
                Me.lstDate.SelectedItem = mdDate.ToString
            End If
            oCon.Close()
            oCon.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Lists the individuals of clustered networks, sorted ascending and shown one-based. For
    ''' example, stored indices 0 and 2 appear as "1" and "3".
    ''' </summary>
    Private Sub InitIndividuals(ByVal nSelectedIndividual As Integer)
        Dim nTempIndividuals() As Integer = Nothing
        Dim nTemp As Integer
        Dim oCon As CADOConnection

        fraIndividual.Enabled = False

        If moLongNN.Path Is Nothing Then Exit Sub

        If moLongNN.Cluster Then
            oCon = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            oCon.Open()

            Me.lstIndividual.Items.Clear()

            If moLongNN.GetTrainedNets(oCon, msUniqueID, NSNeuralNetworkSolver.CNeuralNetwork.enuNetworkType.Cluster, Nothing, Nothing, nTempIndividuals) Then
                ' The passed individual is kept even if it is not among the stored ones.
                mnIndividual = nSelectedIndividual

                If Not nTempIndividuals Is Nothing Then
                    Array.Sort(nTempIndividuals)
                    fraIndividual.Enabled = True
                    For Each nTemp In nTempIndividuals
                        lstIndividual.Items.Add((nTemp + 1).ToString)
                    Next nTemp
                    Me.lstIndividual.SelectedItem = (nSelectedIndividual + 1).ToString
                End If
            End If
            oCon.Close()
            oCon.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Copies the form's state into the caller's ByRef arguments. The cutoffs and ignore count are
    ''' written only when their text boxes hold something (the short cutoff only when numeric), and
    ''' the cluster method only for clustered long networks; otherwise the caller's values are left
    ''' as they were.
    ''' </summary>
    Public Sub GetValues(ByRef colInputs As Collection, _
                         ByRef oStopNBar As CallaRo.CStopBase, _
                         ByRef oStopNPP As CallaRo.CStopBase, _
                         ByRef nTargetType As NSNeuralNetworkSolver.CNeuralNetwork.enuTargetType, _
                         ByRef bRetrain As Boolean, _
                         ByRef fLongCutoff As Single, _
                         ByRef fShortCutoff As Single, _
                         ByRef bShowLong As Boolean, _
                         ByRef oLongNN As NSNeuralNetworkSolver.CNeuralNetwork, _
                         ByRef oShortNN As NSNeuralNetworkSolver.CNeuralNetwork, _
                         ByRef sSelectedSymbol As String, _
                         ByRef nIgnoreSamples As Integer, _
                         ByRef sVBATargetLong As String, _
                         ByRef sVBATargetShort As String, _
                         ByRef bCollect As Boolean, _
                         ByRef bTargetCutoff As Boolean, _
                         ByRef fTickMultiplier As Single, _
                         ByRef dSelectedDate As Date, _
                         ByRef nSelectedIndividual As Integer, _
                         ByRef nClusterMethod As CBlockScoring.enuClusterMethod)
        colInputs = mcolInputs

        oStopNBar = moStopNBar
        oStopNPP = moStopNPP

        nTargetType = mnTargetType
        bRetrain = mbRetrain
        If Len(Trim(txtLongCutoff.Text)) > 0 Then fLongCutoff = CSng(txtLongCutoff.Text)
        If IsNumeric(Trim(txtShortCutoff.Text)) Then fShortCutoff = CSng(txtShortCutoff.Text)
        bShowLong = mbShowLong

        oLongNN = moLongNN
        oShortNN = moShortNN

        sSelectedSymbol = msSymbol

        If Len(Trim(txtIgnore.Text)) > 0 Then nIgnoreSamples = CInt(txtIgnore.Text)

        sVBATargetLong = msVBATargetLong
        sVBATargetShort = msVBATargetShort

        bCollect = mbCollect
        ' True only when Target (index 1) is selected in the filter type list.
        bTargetCutoff = lstFilterType.SelectedIndex = 1
        fTickMultiplier = CSng(txtTickMultiplier.Text)

        dSelectedDate = mdDate
        nSelectedIndividual = mnIndividual
        If moLongNN.Cluster Then nClusterMethod = lstClusterMethod.SelectedIndex
    End Sub

    ''' <summary>
    ''' Queries which long and short networks exist for this block, then enables Analyze only when
    ''' one of the two existence combinations holds and each list the long network's mode needs has
    ''' a selection. For example, a non-global, clustered network needs both a symbol and an
    ''' individual selected.
    ''' </summary>
    Private Sub EnablePostTrainingAnalisis()
        Dim bL As Boolean, bLF As Boolean, bLE As Boolean, bS As Boolean, bSF As Boolean, bSE As Boolean
        Dim oLNN As New NSNeuralNetworkSolver.CNeuralNetwork
        Dim oCon As CADOConnection

        oCon = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        oCon.Open()
        oLNN.CheckNetworkExistance(oCon, _
                                   msUniqueID, _
                                   bL, _
                                   bLF, _
                                   bLE, _
                                   bS, _
                                   bSF, _
                                   bSE)
        oCon.Close()
        oCon.Dispose()

        cmdAnalyze.Enabled = (((bL Or bLE) And bSF) Or ((bLF Or bS) And bSE)) And _
                             IIf(moLongNN.Global, True, Me.lstSymbol.SelectedIndex <> -1) And _
                             IIf(moLongNN.Dynamic, Me.lstDate.SelectedIndex <> -1, True) And _
                             IIf(moLongNN.Cluster, Me.lstIndividual.SelectedIndex <> -1, True)
    End Sub

    ''' <summary>
    ''' Fetches the info text for the selected symbol, date and individual for both networks and
    ''' shows it in the long and short labels.
    ''' </summary>
    Private Sub DisplayNNInfo(ByVal sSymbol As String, _
                              ByVal dDate As Date, _
                              ByVal nIndividual As Integer)
        Dim bLOverTrained, bSOverTrained As Boolean
        Dim sLInfo, sSInfo As String

        moLongNN.GetNetworkInfo(msPath, _
                                msUniqueID, _
                                sSymbol, _
                                dDate, _
                                nIndividual, _
                                bLOverTrained, _
                                bSOverTrained, _
                                sLInfo, _
                                sSInfo, _
                                moLongNN, _
                                moShortNN)

        Me.lblInformationLong.Text = sLInfo
        Me.lblInformationShort.Text = sSInfo
    End Sub

    ''' <summary>
    ''' Returns True only if every check passes; each failed check shows a message and exits,
    ''' leaving the default False. The cutoff checks run only when the long cutoff text is
    ''' non-empty.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        Dim nResult As Integer

        If Len(Trim(Me.txtLongCutoff.Text)) > 0 Then
            If Not IsNumeric(Trim(Me.txtLongCutoff.Text)) Then
                MsgBox(TL("The long filter cutoff value needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
            If Not IsNumeric(Trim(Me.txtShortCutoff.Text)) Then
                MsgBox(TL("The short filter cutoff value needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
            If (lstFilterType.SelectedIndex = 1) Then
                'target
                If mbExtraTargets Then
                    If Not IsNumeric(Trim(Me.txtTickMultiplier.Text)) Then
                        MsgBox(TL("The tick multiplier value needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                        Exit Function
                    End If
                    If CSng(Trim(Me.txtTickMultiplier.Text)) = 0 Then
                        MsgBox(TL("The tick multiplier cannot be zero!"), MsgBoxStyle.Exclamation)
                        Exit Function
                    End If
                End If
            Else
                ' Score mode converts the cutoff text to Integer, which rounds: "100.4" becomes
                ' 100 and passes, while "100.6" becomes 101 and fails.
                nResult = CType(Trim(Me.txtLongCutoff.Text), Integer)
                If nResult < 0 Or nResult > 100 Then
                    MsgBox(TL("The long score cutoff value needs to be between 0 and 100!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If

                nResult = CType(Trim(Me.txtShortCutoff.Text), Integer)
                If nResult < 0 Or nResult > 100 Then
                    MsgBox(TL("The short score cutoff value needs to be between 0 and 100!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If
            End If

        End If

        ' The ignore count must be an integer from 0 to 49 after rounding, so "49" passes and "50"
        ' fails.
        If Len(Trim(Me.txtIgnore.Text)) > 0 Then
            If Not IsNumeric(Trim(Me.txtIgnore.Text)) Then
                MsgBox(TL("The sample validation value needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
            nResult = CType(Trim(Me.txtIgnore.Text), Integer)
            If nResult < 0 Or nResult > 49 Then
                MsgBox(TL("The sample validation value needs to be between 0 and 49!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If

        ValidateInput = True
    End Function

    ''' <summary>
    ''' Loads the training, test and validation certainty curves of the selected network and draws
    ''' them. If there are no bars and no test bar, or for data-mining runs, the chart shows a
    ''' centred message instead.
    ''' </summary>
    Private Sub DisplayCurves(ByVal sSymbol As String, _
                              ByVal dDate As Date, _
                              ByVal nIndividual As Integer)
        Dim nBars, nTestBar As Integer
        Dim fTrainingCertainty(), fTestCertainty() As Single
        Dim fValidateCertainty() As Single
        Dim fValidatePnL() As Single
        Dim v As Boolean

        moLongNN.GetCertainty(msPath, _
                              msUniqueID, _
                              moLongNN.Global, _
                              sSymbol, _
                              dDate, _
                              nIndividual, _
                              nBars, _
                              fTrainingCertainty, _
                              fTestCertainty, _
                              nTestBar, _
                              fValidateCertainty, _
                              fValidatePnL)

        ' A network counts as trained when it has either training bars or a test bar.
        v = nBars > 0 OrElse nTestBar > 0

        Me.ctlCurvePlot1.CenterLabel = (Not v OrElse moLongNN.DataMining)

        Me.ctlCurvePlot1.LabelMessage = IIf(moLongNN.DataMining, "Data Mining Run Only", "Not Yet Trained")
        Dim sTitle1 As String, sTitle2 As String

        ' With validation on, the two curves are labelled training and validation; otherwise there
        ' is a single certainty title and an empty second title.
        If moLongNN.Validation Then
            sTitle1 = TL("Training Certainty")
            sTitle2 = TL("Validation Certainty")
        Else
            sTitle1 = TL("Certainty")
            sTitle2 = ""
        End If

        Me.ctlCurvePlot1.Initialize(sTitle1, _
                                    sTitle2, _
                                    TL("Epochs"), _
                                    99, _
                                    True, _
                                    nBars, _
                                    Nothing, _
                                    fTestCertainty, _
                                    fTrainingCertainty, _
                                    nTestBar, _
                                    fValidatePnL, _
                                    fValidateCertainty, _
                                    False)

        ctlCurvePlot1.Refresh()
    End Sub

    ''' <summary>
    ''' Lets the caller learn, after the dialog closes, whether any child dialog reset the long
    ''' network during this form's life.
    ''' </summary>
    Friend ReadOnly Property NNResetLong As Boolean
        Get
            NNResetLong = mbNNResetLong
        End Get
    End Property

    Friend ReadOnly Property NNResetShort As Boolean
        Get
            NNResetShort = mbNNResetShort
        End Get
    End Property
End Class
