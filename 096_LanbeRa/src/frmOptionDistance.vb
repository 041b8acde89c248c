' Dialog for choosing a pair of legs and entering minimum and maximum strike and expiration
' distances for an option search. The caller fills the leg list with Initialize, shows the form,
' and after an OK result copies the entries into an IOptionSearchDistance with GetValues. Save and
' the Enter key share ValidateInput, so the form closes with OK only when every check passes;
' otherwise the translated message is shown and the form stays open.
Imports CallaRo

Friend Class frmOptionDistance

    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click

        Dim sError As String = ""

        ' ValidateInput stops at the first failing check and returns its message in sError, so the
        ' user sees one problem at a time.
        If (ValidateInput(sError) = True) Then

            DialogResult = Windows.Forms.DialogResult.OK

            Close()

        Else

            MsgBox(TL(sError), MsgBoxStyle.Information, TL("Option Distance Validation"))

        End If

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click

        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub Me_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Dim sError As String = ""

        ' Only Enter triggers validation here; other keys are ignored by this handler.
        If (e.KeyCode = Keys.Enter) Then

            If (ValidateInput(sError) = True) Then

                DialogResult = Windows.Forms.DialogResult.OK

                Close()

            Else

                MsgBox(TL(sError), MsgBoxStyle.Information, TL("Option Distance Validation"))

            End If

        End If

    End Sub

    Protected Overrides Sub TranslateForm()

        Text = TL("Option Distance")
        cmdCancel.Text = TL("&Cancel")
        cmdSave.Text = TL("&Save")
        ttMain.SetToolTip(cmdCancel, TL("Cancel the changes made to Option Distance."))
        ttMain.SetToolTip(cmdSave, TL("Save changes made to Option Distance."))
    End Sub

    ''' <summary>
    ''' Lists every unordered pair of distinct legs, with the lower leg ID written first. For three
    ''' legs this gives the pairs 0-1, 0-2 and 1-2, each as two letters from LegIDToAlpha. With one
    ''' or no legs the list stays empty, so validation can never pass.
    ''' </summary>
    Friend Sub Initialize(ByVal nLegCount As Integer)
        Dim i As Integer, j As Integer

        cmbLeg.Items.Clear()

        For i = 0 To nLegCount - 1
            For j = 0 To nLegCount - 1
                If (j > i) Then cmbLeg.Items.Add(CTradePlanUtils.LegIDToAlpha(i) & CTradePlanUtils.LegIDToAlpha(j))
            Next
        Next
    End Sub

    Friend Sub SetValues(ByVal oSettings As IOptionSearchDistance)
        'Nothing to do
    End Sub

    Friend Sub GetValues(ByVal oSettings As IOptionSearchDistance)

        ' The two Substring calls assume each entry is the two single letters built by Initialize,
        ' and the CInt calls below assume the text was already accepted by ValidateInput.
        oSettings.Leg1 = CTradePlanUtils.LegIDFromAlpha(cmbLeg.Text.Substring(0, 1))
        oSettings.Leg2 = CTradePlanUtils.LegIDFromAlpha(cmbLeg.Text.Substring(1, 1))

        oSettings.MinStrikeDistance = CInt(txtMinStrike.Text)
        oSettings.MaxStrikeDistance = CInt(txtMaxStrike.Text)

        oSettings.MinExpirationDistance = CInt(txtMinExpiration.Text)
        oSettings.MaxExpirationDistance = CInt(txtMaxExpiration.Text)

    End Sub

    Private Function ValidateInput(ByRef sError As String) As Boolean
        Dim nMin As Integer, nMax As Integer

        If (cmbLeg.SelectedIndex < 0) Then
            sError = TL("Select a leg segment.")
            Return False
        End If

        If (Integer.TryParse(txtMinStrike.Text, nMin) = False) Then
            sError = TL("The Minimum Strike Distance is incorrect.  Please re-enter.")
            Return False
        End If

        If (Integer.TryParse(txtMaxStrike.Text, nMax) = False) Then
            sError = TL("The Maximum Strike Distance is incorrect.  Please re-enter.")
            Return False
        End If

        ' Equal bounds pass, so a minimum of 5 with a maximum of 5 is accepted, while 5 with 3 is
        ' rejected.
        If (nMin > nMax) Then
            sError = TL("The Maximum Strike Distance must be greater or equal than the Minimum Strike Distance.  Please re-enter.")
            Return False
        End If

        ' nMin and nMax are reused here, so from this point on they hold the expiration values
        ' instead of the strike values.
        If (Integer.TryParse(txtMinExpiration.Text, nMin) = False) Then
            sError = TL("The Minimum Expiration Distance is incorrect.  Please re-enter.")
            Return False
        End If

        If (Integer.TryParse(txtMaxExpiration.Text, nMax) = False) Then
            sError = TL("The Maximum Expiration Distance is incorrect.  Please re-enter.")
            Return False
        End If

        If (nMin > nMax) Then
            sError = TL("The Maximum Expiration Distance must be greater or equal than the Minimum Expiration Distance.  Please re-enter.")
            Return False
        End If

        Return True
    End Function

End Class
