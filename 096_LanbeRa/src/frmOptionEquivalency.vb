' A dialog where the user defines an equivalency between two leg pairs joined by an operator. The
' caller first calls Initialize with the leg count to fill both pair lists, then shows the form.
' Save or the Return key runs ValidateInput, and the form closes with OK only when validation
' passes. After an OK result, the caller reads the choices into an IOptionSearchEquivalency
' through GetValues.
Imports CallaRo
Friend Class frmOptionEquivalency

    ' *************************************************************************************
    '  Equivalency Form
    ' *************************************************************************************

    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click

        ' *************************************************************************************
        '  Save the equivalency after the input selections have been validated
        ' *************************************************************************************

        Dim sError As String

        ' Only a passing validation sets DialogResult to OK, so the caller can treat OK as a sign
        ' that all three lists have a selection and that the two pairs differ.
        If ValidateInput(sError) Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            MsgBox(TL(sError), MsgBoxStyle.Information, TL("Option Equivalency Validation"))
        End If
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click

        ' *************************************************************************************
        '  Do not save the equivalency
        ' *************************************************************************************

        Me.DialogResult = DialogResult.Cancel
        ' A Cancel result tells the caller not to read the form fields into its settings.
        Me.Close()
    End Sub

    Private Sub Me_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' *************************************************************************************
        '  Process For User Input
        ' *************************************************************************************

        Dim sError As String

        ' Return
        If e.KeyCode = Keys.Return Then
            ' Return runs the same validation and close as the Save button.
            If ValidateInput(sError) Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                MsgBox(TL(sError), MsgBoxStyle.Information, TL("Option Finder Filter Validation"))
            End If
        End If
    End Sub

    Protected Overrides Sub TranslateForm()

        ' *************************************************************************************
        '  Translate labels using ULA
        ' *************************************************************************************

        Me.Text = TL("Equivalency")
        cmdCancel.Text = TL("&Cancel")
        cmdSave.Text = TL("&Save")

        ttMain.SetToolTip(cmdCancel, TL("Cancel the changes made to Option Equivalency."))
        ttMain.SetToolTip(cmdSave, TL("Save changes made to Option Equivalency."))
    End Sub

    Friend Sub Initialize(nLegCount As Integer)

        ' *************************************************************************************
        '  Populate the combo boxes
        ' *************************************************************************************

        Dim i As Integer
        Dim j As Integer

        cmbLegA.Items.Clear()
        cmbLegB.Items.Clear()

        ' Only pairs with j greater than i are added, so each unordered pair appears once with the
        ' lower leg first. For nLegCount 3, each list gets the index pairs (0,1), (0,2) and (1,2).
        ' For nLegCount 0 or 1, both lists stay empty, so validation can never pass.
        For i = 0 To nLegCount - 1
            For j = 0 To nLegCount - 1
                If j > i Then
                    ' Both lists are filled in the same order, which ValidateInput relies on when
                    ' it compares their selected indexes.
                    cmbLegA.Items.Add(CTradePlanUtils.LegIDToAlpha(i) & CTradePlanUtils.LegIDToAlpha(j))
                    cmbLegB.Items.Add(CTradePlanUtils.LegIDToAlpha(i) & CTradePlanUtils.LegIDToAlpha(j))
                End If
            Next
        Next
    End Sub

    Friend Sub SetValues(oSettings As IOptionSearchEquivalency)

        ' *************************************************************************************
        '  Set the form fields
        ' *************************************************************************************

    End Sub

    ''' <summary>
    ''' Each pair text is split into its first and second character, and each is turned back into a
    ''' leg ID, which assumes LegIDToAlpha gives one character per leg. With no selection, Substring
    ''' on empty text throws, so call this only after the dialog returned OK.
    ''' </summary>
    Friend Sub GetValues(oSettings As IOptionSearchEquivalency)

        ' *************************************************************************************
        '  Get the form fields
        ' *************************************************************************************

        oSettings.LegA1 = CTradePlanUtils.LegIDFromAlpha(cmbLegA.Text.Substring(0, 1))
        oSettings.LegA2 = CTradePlanUtils.LegIDFromAlpha(cmbLegA.Text.Substring(1, 1))
        ' The operator is stored as its position in cmbOperator, so reordering that list changes
        ' what the saved values mean.
        oSettings.LegOperator = cmbOperator.SelectedIndex
        oSettings.LegB1 = CTradePlanUtils.LegIDFromAlpha(cmbLegB.Text.Substring(0, 1))
        oSettings.LegB2 = CTradePlanUtils.LegIDFromAlpha(cmbLegB.Text.Substring(1, 1))
    End Sub

    Private Function ValidateInput(ByRef sError As String) As Boolean

        ' *************************************************************************************
        '  Make sure a valid combination was specified
        ' *************************************************************************************

        If cmbLegA.SelectedIndex >= 0 AndAlso cmbOperator.SelectedIndex >= 0 AndAlso cmbLegB.SelectedIndex >= 0 Then
            ' Both lists hold the same entries in the same order, so equal indexes mean the same
            ' pair was chosen on both sides. For example, index 1 on each side is pair (0,2)
            ' compared with itself.
            If cmbLegA.SelectedIndex = cmbLegB.SelectedIndex Then
                sError = TL("Specify two different legs for this equivalency.")
                Return False
            Else
                'It's ok
            End If
        Else
            ' A list left without a selection has SelectedIndex -1, which sends it to this branch.
            sError = TL("Select values to specify a valid equivalency.")
            Return False
        End If

        Return True
    End Function

End Class
