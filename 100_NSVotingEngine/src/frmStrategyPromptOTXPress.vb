' Modal notice for a feature disabled in OT Express. DisplayForm may replace the label text, then
' blocks in ShowDialog until the user closes it; the link passes JumpToWebEx an INI path under the
' user app folder, a section, a key and a fallback address, and TranslateForm sets caption and
' button text through TL.
Imports NSVotingEngine
Imports CallaRo
Imports PelviLix

Namespace Global.NSVotingEngine
<ComClass("CAA88B06-A4C4-47C1-A4BD-7CB56105BA41", "F57F8B7B-A63E-469A-9461-1CAE26EA5AD6", "1670DF96-4BC6-4364-9EF3-88E650C296AB")> _
Public Class frmStrategyPromptOTXPress
    Inherits CallaRo.frmBase

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub linkOTFullVersion_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkOTFullVersion.LinkClicked
        CUtility.JumpToWebEx(String.Empty, modAppUtils.UserAppPath & "\Database\OTWeb.INI", "URLs", "OTFullVersionInfo", "https:\\www.product-info.example")

    End Sub

    Public Sub DisplayForm(sMessage As String)
        'sMessage is an Override Parameter if you want something other than the Standard MessageBox label

        If sMessage <> vbNullString Then lblMessage.Text = sMessage
        Me.ShowDialog()

    End Sub
    Protected Overrides Sub TranslateForm()

        Me.Text = TL("Feature Disabled in OT Express")
        cmdClose.Text = TL("Close")

    End Sub
End Class
End Namespace
