''' <summary>
''' The settings of a new custom group (in no folder; written for this project from its caller
''' CCustomGroupManager.CreateGroup/DuplicateGroup): the group's symbol and name. OK is taken only
''' for a symbol that no group of the manager has yet.
''' </summary>
Public Class frmCustomGroupSettings
    Inherits System.Windows.Forms.Form

    Private ReadOnly txtSymbol As New TextBox With {.Location = New Point(90, 12), .Width = 180}
    Private ReadOnly txtName As New TextBox With {.Location = New Point(90, 40), .Width = 180}
    Private WithEvents cmdOK As New Button With {.Text = TL("OK"), .Location = New Point(114, 72)}
    Private ReadOnly cmdCancel As New Button With {.Text = TL("Cancel"), .Location = New Point(195, 72), .DialogResult = DialogResult.Cancel}
    Private moManager As CCustomGroupManager

    Public Sub New()
        Text = TL("Custom Group Settings")
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Size(284, 106)
        Controls.AddRange(New Control() {New Label With {.Text = TL("Symbol:"), .Location = New Point(8, 15), .AutoSize = True}, txtSymbol,
                                         New Label With {.Text = TL("Name:"), .Location = New Point(8, 43), .AutoSize = True}, txtName, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    Public Sub Initialize(ByVal oManager As CCustomGroupManager)
        moManager = oManager
    End Sub

    Public ReadOnly Property GroupSymbol() As String
        Get
            Return txtSymbol.Text.Trim().ToUpper()
        End Get
    End Property

    Public ReadOnly Property GroupName() As String
        Get
            Return txtName.Text.Trim()
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If GroupSymbol = "" Then
            MsgBox(TL("Please enter the group's symbol."), MsgBoxStyle.Exclamation)
        ElseIf moManager IsNot Nothing AndAlso moManager.GroupExists(GroupSymbol) Then
            MsgBox(TL("A group with the symbol %1 already exists.", GroupSymbol), MsgBoxStyle.Exclamation)
        Else
            DialogResult = DialogResult.OK
        End If
    End Sub

End Class
