' Shows a modal dialog with Yes and No buttons, the system exclamation icon and a "don't ask
' again" checkbox, and returns the dialog result while passing the checkbox state back through the
' ByRef argument.
Imports CallaRo

Public Class frmNSMessageBox
    Inherits CallaRo.frmBase

    Public Overloads Shared Function Show(ByVal sMessage As String, ByVal nButtons As MessageBoxButtons, _
               ByVal nIcon As MessageBoxIcon, ByVal sTitle As String, ByRef bDontAskAgain As Boolean) As DialogResult
        Dim rRet As DialogResult
        Dim frmNSMessageBox As New frmNSMessageBox

        frmNSMessageBox.StartPosition = FormStartPosition.CenterScreen
        frmNSMessageBox.Text = sTitle
        frmNSMessageBox.lblMessage.Text = sMessage

        ' The picture box and image list are sized to the exclamation icon before it is added, so
        ' the icon is stored and shown at its own size.
        frmNSMessageBox.picMsgIcon.Width = SystemIcons.Exclamation.Width
        frmNSMessageBox.picMsgIcon.Height = SystemIcons.Exclamation.Height
        frmNSMessageBox.imgMsgIcons.ImageSize = New System.Drawing.Size(SystemIcons.Exclamation.Width, SystemIcons.Exclamation.Height)
        frmNSMessageBox.imgMsgIcons.Images.Add("!", SystemIcons.Exclamation)
        frmNSMessageBox.picMsgIcon.Image = frmNSMessageBox.imgMsgIcons.Images.Item("!")

        rRet = frmNSMessageBox.ShowDialog

        ' The checkbox is read after the dialog closes but before Dispose releases the form.
        bDontAskAgain = frmNSMessageBox.chkDontAskAgain.Checked
        frmNSMessageBox.Dispose()

        Return rRet

    End Function

    Protected Overrides Sub TranslateForm()

        btnYes.Text = TL("Yes")
        btnNo.Text = TL("No")

        chkDontAskAgain.Text = TL("Don't Ask Me Again")

    End Sub

End Class
