' Shows six on/off tuning choices as checkboxes and passes them back to the caller. The caller
' fills the boxes through Initialize, shows the form, and reads the boxes back through GetValues.
' Initialize may also be given a delegate. When that delegate is set, releasing the mouse over any
' checkbox reports that box's parameter name through it, and the hand cursor marks the boxes as
' usable for this.
Imports CallaRo

Public Class frmBlockGATuning

    ''' <summary>
    ''' Delegate stored by Initialize. When it is Nothing, mouse-up on the checkboxes does nothing
    ''' and the cursors keep their default.
    ''' </summary>
    Dim mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Protected Overrides Sub InitializeNSComponents()
    End Sub

    Protected Overrides Sub TranslateForm()

        Me.Text = modLocalize.TL("ARM6 Tuning Settings")
        Me.cmdOK.Text = modLocalize.TL("&OK")
        Me.cmdCancel.Text = modLocalize.TL("&Cancel")

    End Sub


    ''' <summary>
    ''' Copies each flag into its matching checkbox. It keeps the delegate, whose presence alone
    ''' decides whether checkbox releases are reported.
    ''' </summary>
    Public Sub Initialize(ByVal bTuning_TunePPT As Boolean, _
                          ByVal bTuning_TuneHR As Boolean, _
                          ByVal bTuning_TuneEC As Boolean, _
                          ByVal bTuning_TuneAPR As Boolean, _
                          ByVal bTuning_TuneUniqueness As Boolean, _
                          ByVal bTuning_TuneHits As Boolean, _
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)

        mdelAddParam = delAddParam

        chkTunePPT.Checked = bTuning_TunePPT
        chkTuneHR.Checked = bTuning_TuneHR
        chkTuneEC.Checked = bTuning_TuneEC
        chkTuneAPR.Checked = bTuning_TuneAPR
        chkTuneUniqueness.Checked = bTuning_TuneUniqueness
        chkTuneHits.Checked = bTuning_TuneHits

        If mdelAddParam IsNot Nothing Then
            Me.chkTunePPT.Cursor = Cursors.Hand
            Me.chkTuneHR.Cursor = Cursors.Hand
            Me.chkTuneEC.Cursor = Cursors.Hand
            Me.chkTuneAPR.Cursor = Cursors.Hand
            Me.chkTuneUniqueness.Cursor = Cursors.Hand
            Me.chkTuneHits.Cursor = Cursors.Hand
        End If

    End Sub
    ''' <summary>
    ''' Reads the checkboxes as they are now, not the values given to Initialize. The caller must
    ''' check DialogResult to tell OK from Cancel.
    ''' </summary>
    Friend Sub GetValues(ByRef bTuning_TunePPT As Boolean, _
                         ByRef bTuning_TuneHR As Boolean, _
                         ByRef bTuning_TuneEC As Boolean, _
                         ByRef bTuning_TuneAPR As Boolean, _
                         ByRef bTuning_TuneUniqueness As Boolean, _
                         ByRef bTuning_TuneHits As Boolean)
        bTuning_TunePPT = chkTunePPT.Checked
        bTuning_TuneHR = chkTuneHR.Checked
        bTuning_TuneEC = chkTuneEC.Checked
        bTuning_TuneAPR = chkTuneAPR.Checked
        bTuning_TuneUniqueness = chkTuneUniqueness.Checked
        bTuning_TuneHits = chkTuneHits.Checked
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sErrorMsg As String = ""

        ' ValidateData returns True with an empty message as written, so OK always closes the form
        ' with DialogResult OK.
        If Not ValidateData(sErrorMsg) Then
            MsgBox(sErrorMsg, MsgBoxStyle.Exclamation, "Invalid Value")
            Exit Sub
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Function ValidateData(ByRef sErrorMsg As String) As Boolean

        sErrorMsg = ""

        Return True
    End Function

   
    ''' <summary>
    ''' Passes the parameter name to the delegate as a checkbox field, with a fixed False and three
    ''' zeros.
    ''' </summary>
    Private Sub AddStrategyWizardBoolParam(ByVal sParam As String)


        If mdelAddParam Is Nothing Then
            Exit Sub
        End If

        ' The first two slots stay Nothing; only the third carries the parameter name.
        Dim _
            vtUserData() As String = { _
                                     Nothing, Nothing, sParam}

        mdelAddParam.Invoke(vtUserData, enuFieldType.TYPE_CHECKBOX, False, 0, 0, 0)

    End Sub

    ''' <summary>
    ''' Each mouse-up handler reports one fixed name. It ignores the check state, so the same name
    ''' is sent on every release.
    ''' </summary>
    Private Sub chkTunePPT_MouseUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTunePPT.MouseUp
        AddStrategyWizardBoolParam("TunePPT")
    End Sub

    Private Sub chkTuneHR_MouseUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTuneHR.MouseUp
        AddStrategyWizardBoolParam("TuneHR")
    End Sub


    Private Sub chkTuneEC_MouseUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTuneEC.MouseUp
        AddStrategyWizardBoolParam("TuneEC")
    End Sub

    Private Sub chkTuneAPR_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkTuneAPR.MouseUp
        AddStrategyWizardBoolParam("TuneAPR")
    End Sub

    Private Sub chkTuneUniqueness_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkTuneUniqueness.MouseUp
        AddStrategyWizardBoolParam("TuneUniqueness")
    End Sub

    Private Sub chkTuneHits_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkTuneHits.MouseUp
        AddStrategyWizardBoolParam("TuneHits")
    End Sub

End Class
