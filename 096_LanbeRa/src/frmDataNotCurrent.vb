' Shows a confirmation dialog saying the data is not current and lets the user submit or cancel. A
' caller can read DialogResult after the dialog closes, and can call GetValue to learn whether the
' message should still be shown next time.
Imports CallaRo.modLocalize

Public Class frmDataNotCurrent
    Inherits CallaRo.frmBase

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Data Not Current")
        lblOverview.Text = TL("Your data is not current.  Are you sure you want to proceed?")
        chkDoNotShow.Text = TL("Do not show this message again.")
        cmdCancel.Text = TL("Cancel")
        cmdSubmit.Text = TL("Submit")
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSubmit.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Public Function GetValue() As Boolean
        ' Returns the inverse of the checkbox, so True means keep showing the message; a checked
        ' "do not show" box gives False.
        GetValue = Not chkDoNotShow.Checked
    End Function
End Class
