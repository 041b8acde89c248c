Imports CallaRo
Imports CallaRo.modLocalize
Imports NSConsensusMatrixSolver

''' <summary>
''' The Consensus block's settings: its inputs (ctlAIEditor), what a signal's trade is measured by
''' (ctlAITarget, with the matrix's target types), the long and short matrices' settings
''' (065's ctlMatrixSettings), the long and short cutoffs (on the score, or on the predicted target),
''' the symbol whose matrix is shown, and whether it retrains and collects samples. Reset (065's
''' frmMatrixReset) asks which trained matrices to drop; ResetLong and ResetShort tell the block.
''' In no folder of this part: written for this project from its caller
''' (CBlockConsensus.EditSettingsEx), as frmBlockScore is for the NN Score block.
''' </summary>
Friend Class frmBlockConsensus
    Inherits CallaRo.frmBase

    Private ReadOnly tabPages As New TabControl With {.Dock = DockStyle.Fill}
    Private ReadOnly tabInputs As New TabPage
    Private ReadOnly tabTarget As New TabPage
    Private ReadOnly tabMatrix As New TabPage
    Private ReadOnly tabSides As New TabControl With {.Dock = DockStyle.Fill}
    Private ReadOnly ctlAIEditor1 As New ctlAIEditor With {.Dock = DockStyle.Fill}
    Private ReadOnly ctlAITarget1 As New ctlAITarget With {.Dock = DockStyle.Fill}
    Private ReadOnly ctlLongMatrix As New ctlMatrixSettings With {.Dock = DockStyle.Fill}
    Private ReadOnly ctlShortMatrix As New ctlMatrixSettings With {.Dock = DockStyle.Fill}
    Private ReadOnly lblLongCutoff As New Label With {.AutoSize = True}
    Private ReadOnly txtLongCutoff As New TextBox With {.Width = 60}
    Private ReadOnly lblShortCutoff As New Label With {.AutoSize = True}
    Private ReadOnly txtShortCutoff As New TextBox With {.Width = 60}
    Private ReadOnly chkTargetCutoff As New CheckBox With {.AutoSize = True}
    Private ReadOnly lblSymbol As New Label With {.AutoSize = True}
    Private ReadOnly txtSymbol As New TextBox With {.Width = 90}
    Private ReadOnly chkRetrain As New CheckBox With {.AutoSize = True}
    Private ReadOnly chkCollect As New CheckBox With {.AutoSize = True}
    Private ReadOnly chkLogScore As New CheckBox With {.AutoSize = True, .Enabled = False}
    Private ReadOnly cmdReset As New Button With {.AutoSize = True}
    Private ReadOnly cmdOK As New Button
    Private ReadOnly cmdCancel As New Button With {.DialogResult = DialogResult.Cancel}

    Private moLongMatrix As CMatrix
    Private moShortMatrix As CMatrix
    Private moStopNBar As CStopBase
    Private moStopNPP As CStopBase
    Private mbResetLong As Boolean
    Private mbResetShort As Boolean
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Public Sub New()
        MyBase.New()
        Size = New Size(640, 560)
        StartPosition = FormStartPosition.CenterParent
        tabInputs.Controls.Add(ctlAIEditor1)
        tabTarget.Controls.Add(ctlAITarget1)
        Dim tabLong As New TabPage With {.Text = "Long"}
        Dim tabShort As New TabPage With {.Text = "Short"}
        tabLong.Controls.Add(ctlLongMatrix)
        tabShort.Controls.Add(ctlShortMatrix)
        tabSides.TabPages.AddRange(New TabPage() {tabLong, tabShort})
        tabMatrix.Controls.Add(tabSides)
        tabPages.TabPages.AddRange(New TabPage() {tabInputs, tabTarget, tabMatrix})
        Dim oSettings As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        oSettings.Controls.AddRange(New Control() {lblLongCutoff, txtLongCutoff, lblShortCutoff, txtShortCutoff, chkTargetCutoff, lblSymbol, txtSymbol,
                                                   chkRetrain, chkCollect, chkLogScore})
        Dim oButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        oButtons.Controls.AddRange(New Control() {cmdCancel, cmdOK, cmdReset})
        Controls.Add(tabPages)
        Controls.Add(oSettings)
        Controls.Add(oButtons)
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        AddHandler cmdOK.Click, AddressOf cmdOK_Click
        AddHandler cmdReset.Click, AddressOf cmdReset_Click
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Consensus")
        tabInputs.Text = TL("Inputs")
        tabTarget.Text = TL("Target")
        tabMatrix.Text = TL("Matrix")
        tabSides.TabPages(0).Text = TL("Long")
        tabSides.TabPages(1).Text = TL("Short")
        lblLongCutoff.Text = TL("Long cutoff:")
        lblShortCutoff.Text = TL("Short cutoff:")
        chkTargetCutoff.Text = TL("Cut off on the predicted target (not the score)")
        lblSymbol.Text = TL("Symbol shown:")
        chkRetrain.Text = TL("Retrain")
        chkCollect.Text = TL("Collect samples")
        chkLogScore.Text = TL("Log scores")
        cmdReset.Text = TL("&Reset...")
        cmdOK.Text = TL(If(mdelAddParam Is Nothing, "&OK", "&Close"))
        cmdCancel.Text = TL("&Cancel")
    End Sub

    Friend Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, ByVal colInputs As Collection, ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase,
                          ByVal nTargetType As CMatrix.enuTargetType, ByVal bRetrain As Boolean, ByVal fLongCutoff As Single, ByVal fShortCutoff As Single,
                          ByVal oLongMatrix As CMatrix, ByVal oShortMatrix As CMatrix, ByVal sVBARootName As String, ByVal sSelectedSymbol As String,
                          ByVal bLogScore As Boolean, ByVal fTargetParameter As Single, ByVal sVBATargetLong As String, ByVal sVBATargetShort As String,
                          ByVal bTargetCutoff As Boolean, ByVal bResearch As Boolean, ByVal bCollect As Boolean,
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        mdelAddParam = delAddParam
        moLongMatrix = oLongMatrix
        moShortMatrix = oShortMatrix
        moStopNBar = oStopNBar
        moStopNPP = oStopNPP
        Dim sProject As String = IO.Path.GetFileNameWithoutExtension(sPath)
        Dim bEditable As Boolean = Not BlockReadOnly AndAlso delAddParam Is Nothing
        ctlAIEditor1.Initialize(colInputs, sProject, sVBARootName & "Input", Not bEditable, enuAIType.enuAIConsensus, False, False, True, False, False, Nothing, delAddParam)
        ctlAITarget1.Initialize(sProject, sVBARootName & "Target", oStopNBar, oStopNPP, nTargetType, False, bResearch, fTargetParameter, sVBATargetLong, sVBATargetShort,
                                0, False, 0, False, 0, delAddParam)
        ctlLongMatrix.Initialize(oLongMatrix, bEditable, bResearch, delAddParam)
        ctlShortMatrix.Initialize(oShortMatrix, bEditable, bResearch, delAddParam)
        txtLongCutoff.Text = fLongCutoff.ToString
        txtShortCutoff.Text = fShortCutoff.ToString
        chkTargetCutoff.Checked = bTargetCutoff
        txtSymbol.Text = sSelectedSymbol
        chkRetrain.Checked = bRetrain
        chkCollect.Checked = bCollect
        chkLogScore.Checked = bLogScore
        cmdReset.Enabled = bEditable
        TranslateForm()
    End Sub

    Friend Sub GetValues(ByRef colInputs As Collection, ByRef oStopNBar As CStopBase, ByRef oStopNPP As CStopBase, ByRef nTargetType As CMatrix.enuTargetType,
                         ByRef bRetrain As Boolean, ByRef fLongCutoff As Single, ByRef fShortCutoff As Single, ByRef oLongMatrix As CMatrix, ByRef oShortMatrix As CMatrix,
                         ByRef sSelectedSymbol As String, ByRef sVBATargetLong As String, ByRef sVBATargetShort As String, ByRef bTargetCutoff As Boolean,
                         ByRef bCollect As Boolean)
        Dim nTarget As Integer, fParameter As Single, nWindow As Integer
        ctlAIEditor1.GetValues(colInputs)
        oStopNBar = moStopNBar
        oStopNPP = moStopNPP
        ctlAITarget1.GetValues(oStopNBar, oStopNPP, nTarget, fParameter, sVBATargetLong, sVBATargetShort, nWindow, False, 0, False, 0)
        nTargetType = CType(nTarget, CMatrix.enuTargetType)
        oLongMatrix = moLongMatrix
        oShortMatrix = moShortMatrix
        ctlLongMatrix.GetValues(oLongMatrix)
        ctlShortMatrix.GetValues(oShortMatrix)
        bRetrain = chkRetrain.Checked
        fLongCutoff = CSng(Val(txtLongCutoff.Text))
        fShortCutoff = CSng(Val(txtShortCutoff.Text))
        sSelectedSymbol = txtSymbol.Text.Trim
        bTargetCutoff = chkTargetCutoff.Checked
        bCollect = chkCollect.Checked
    End Sub

    ''' <summary>Whether Reset asked to drop the trained long (or short) matrix</summary>
    Friend ReadOnly Property ResetLong As Boolean
        Get
            Return mbResetLong
        End Get
    End Property

    Friend ReadOnly Property ResetShort As Boolean
        Get
            Return mbResetShort
        End Get
    End Property

    Private Sub cmdReset_Click(ByVal sender As Object, ByVal e As EventArgs)
        Using oFrm As New frmMatrixReset
            oFrm.Initialize(True, moLongMatrix IsNot Nothing AndAlso moLongMatrix.DataMining, True)
            If oFrm.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim bMatrix, bMining, bSamples As Boolean
            oFrm.GetValues(bMatrix, bMining, bSamples)
            mbResetLong = mbResetLong Or bMatrix
            mbResetShort = mbResetShort Or bMatrix
            If bSamples Then chkCollect.Checked = True
        End Using
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        If BlockReadOnly OrElse mdelAddParam IsNot Nothing Then
            DialogResult = DialogResult.Cancel
            Return
        End If
        If Not IsNumeric(txtLongCutoff.Text) OrElse Not IsNumeric(txtShortCutoff.Text) Then
            MsgBox(TL("The cutoffs need to be numbers!"), MsgBoxStyle.Exclamation)
            Return
        End If
        If Not ctlAITarget1.ValidateInput() OrElse Not ctlLongMatrix.ValidateInput(True) OrElse Not ctlShortMatrix.ValidateInput(True) Then Return
        ' A change the samples depend on (the target, or the matrices' sampling) asks for new samples
        If ctlAITarget1.NeedSamples OrElse ctlLongMatrix.NeedSamples OrElse ctlShortMatrix.NeedSamples Then chkCollect.Checked = True
        DialogResult = DialogResult.OK
    End Sub

End Class
