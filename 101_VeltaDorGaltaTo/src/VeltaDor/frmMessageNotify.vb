' The message-centre notice: how many new messages of each kind wait for the user, with a link
' to the message centre. Written for this project from its caller (CWebComm.CheckForNewMessages),
' which shows it at the bottom right corner of the main window when any count is above zero.
Namespace Global.VeltaDor
Public Class frmMessageNotify
    Inherits System.Windows.Forms.Form

    Private ReadOnly lblCounts As New Label With {.AutoSize = True, .Location = New Point(12, 12)}
    Private WithEvents lnkMessages As New LinkLabel With {.AutoSize = True, .Text = TL("Open the message center")}
    Private WithEvents btnClose As New Button With {.Text = TL("Close"), .Size = New Size(75, 23)}
    Private msMessageURL As String

    Public Sub New()
        Text = TL("New Messages")
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.Manual
        ShowInTaskbar = False
        TopMost = True
        Controls.AddRange(New Control() {lblCounts, lnkMessages, btnClose})
    End Sub

    ''' <summary>
    ''' Shows the counts with the form's bottom right corner at (nRight, nBottom).
    ''' </summary>
    Public Sub ShowNotification(ByVal nBottom As Integer, ByVal nRight As Integer, ByVal nNumSubscriptions As Integer,
                                ByVal nNumAdministrative As Integer, ByVal nNumEducation As Integer, ByVal nNumOffers As Integer,
                                ByVal sMessageURL As String)
        msMessageURL = sMessageURL
        lblCounts.Text = TL("You have new messages:") & vbNewLine &
            TL("Subscriptions: %1", nNumSubscriptions) & vbNewLine &
            TL("Administrative: %1", nNumAdministrative) & vbNewLine &
            TL("Education: %1", nNumEducation) & vbNewLine &
            TL("Offers: %1", nNumOffers)
        lnkMessages.Location = New Point(12, lblCounts.Bottom + 8)
        btnClose.Location = New Point(12, lnkMessages.Bottom + 8)
        ClientSize = New Size(Math.Max(lblCounts.Right, lnkMessages.Right) + 12, btnClose.Bottom + 12)
        Location = New Point(nRight - Width, nBottom - Height)
        Show()
    End Sub

    Private Sub lnkMessages_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lnkMessages.LinkClicked
        Process.Start(msMessageURL)
        Close()
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

End Class
End Namespace
