Option Strict On
Option Explicit On

''' <summary>
''' A button with a drop-down arrow beside it: a click on the button raises Click, a click on the
''' arrow DropdownClick, where the owner fills the control's ContextMenu and calls ShowContextMenu
''' to drop it below the button. Written for this project from its callers (100's method editor,
''' 082), in no folder.
''' </summary>
Public Class ctlDropDownButton
    Inherits UserControl

    Private WithEvents cmdButton As New Button
    Private WithEvents cmdArrow As New Button

    Public Event DropdownClick As EventHandler

    Public Sub New()
        cmdArrow.Text = ChrW(&H25BC)
        cmdArrow.Width = 18
        cmdArrow.Dock = DockStyle.Right
        cmdButton.Dock = DockStyle.Fill
        Controls.Add(cmdButton)
        Controls.Add(cmdArrow)
        Size = New Size(90, 23)
    End Sub

    Public Property ButtonText() As String
        Get
            Return cmdButton.Text
        End Get
        Set(ByVal value As String)
            cmdButton.Text = value
        End Set
    End Property

    Public Property TextAlign() As ContentAlignment
        Get
            Return cmdButton.TextAlign
        End Get
        Set(ByVal value As ContentAlignment)
            cmdButton.TextAlign = value
        End Set
    End Property

    ''' <summary>Drops the control's ContextMenu down below the button</summary>
    Public Sub ShowContextMenu()
        If ContextMenu IsNot Nothing Then ContextMenu.Show(Me, New Point(0, Height))
    End Sub

    Private Sub cmdButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdButton.Click
        OnClick(e)
    End Sub

    Private Sub cmdArrow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdArrow.Click
        RaiseEvent DropdownClick(Me, e)
    End Sub

End Class
