Imports CallaRo.modLocalize

''' <summary>
''' The assistant of a block's track or system: its name and period, its description, the
''' parameters in use and (for systems) the back-test results, as the blocks' ClickTrack and
''' DoAssistant put them together; with bShowClass the system's class too. In no folder of this
''' part: written for this project from its callers.
''' </summary>
Public Class FrmSystemAssistant
    Inherits CallaRo.frmBase

    Private ReadOnly lblSystem As New Label With {.AutoSize = True, .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold), .Dock = DockStyle.Top, .Padding = New Padding(6)}
    Private ReadOnly txtInfo As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill,
                                                  .Font = New Font(FontFamily.GenericMonospace, 9)}
    Private ReadOnly cmdOK As New Button With {.DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}

    Public Sub New(ByVal sTitle As String, ByVal oImage As Image, ByVal sSystem As String, ByVal sPeriod As String, ByVal sDescription As String,
                   ByVal sParameters As String, ByVal sResults As String, ByVal bShowClass As Boolean, ByVal nClass As CallaRo.enuSystemClass)
        MyBase.New()
        Text = sTitle
        Size = New Size(520, 400)
        StartPosition = FormStartPosition.CenterParent
        lblSystem.Text = sSystem & If(String.IsNullOrEmpty(sPeriod), "", vbCrLf & sPeriod)
        If oImage IsNot Nothing Then
            lblSystem.Image = oImage
            lblSystem.ImageAlign = ContentAlignment.MiddleLeft
            lblSystem.Padding = New Padding(oImage.Width + 8, 6, 6, 6)
        End If
        Dim lstText As New List(Of String)
        If bShowClass Then lstText.Add(TL("Class: %1", nClass.ToString))
        For Each sPart As String In New String() {sDescription, sParameters, sResults}
            If Not String.IsNullOrEmpty(sPart) Then lstText.Add(sPart.TrimEnd())
        Next
        txtInfo.Text = String.Join(vbCrLf & vbCrLf, lstText).Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        Controls.Add(txtInfo)
        Controls.Add(lblSystem)
        Controls.Add(cmdOK)
        AcceptButton = cmdOK
        CancelButton = cmdOK
    End Sub

    Protected Overrides Sub TranslateForm()
        cmdOK.Text = TL("OK")
    End Sub

End Class
