''' <summary>
''' A modal message box whose Show hides the base Show, sizes the form around the wrapped message
''' and returns the checkbox state through bDoNotShowAgain once the dialog closes.
''' </summary>
Public Class frmMessageBoxDoNotShowAgain

    Public Sub Show(sCaption As String, sMessage As String, ByRef bDoNotShowAgain As Boolean)

        Me.Text = sCaption
        lblMessage.MaximumSize = New Size(Me.Width - 2 * lblMessage.Left - 2 * SystemInformation.FixedFrameBorderSize.Width, 0)
        lblMessage.MinimumSize = New Size(Me.Width - 2 * SystemInformation.FixedFrameBorderSize.Width - 2 * lblMessage.Left, 0)
        lblMessage.Text = sMessage
        lblMessage.TextAlign = ContentAlignment.TopLeft
        ' Height is the label's top margin counted three times, plus label and button heights,
        ' caption and frame borders.
        Me.Height = 3 * lblMessage.Top + lblMessage.Height + cmdOK.Height + SystemInformation.CaptionHeight + 2 * SystemInformation.FixedFrameBorderSize.Height

        ShowDialog()

        bDoNotShowAgain = chkDoNotShowAgain.Checked

    End Sub

End Class
