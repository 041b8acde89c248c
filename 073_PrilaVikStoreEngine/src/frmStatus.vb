''' <summary>
''' Runs as a tray-icon status window. Closing the form only hides it, unless the exit menu or a
''' Windows end-session message sets mbClosing first; then the close goes ahead and the tray icon is
''' removed. Double-clicking the tray icon or using the show/hide menu item brings the window back.
''' The menu item's caption is kept in step with whether the window is showing.
''' </summary>
Public Class frmStatus
    Private mbClosing As Boolean

    ''' <summary>
    ''' The main entry point for the application.
    ''' </summary>
    <STAThread()> _
    Shared Sub Main()
        ' Passing the form's type name relies on Visual Basic's default form instance.
        Application.Run(frmStatus)
    End Sub

    Private Sub frmStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = PROJECT_NAMESPACE
        Me.NotifyIcon.Text = Me.Text
        Me.NotifyIcon.ContextMenu = Me.ContextMenuPopup
        TimerStatus.Enabled = True
    End Sub

    Private Sub frmStatus_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If mbClosing Then
            NotifyIcon.Visible = False
            NotifyIcon.Dispose()
        Else
            ' Cancelling the close keeps the process running with only the tray icon visible.
            e.Cancel = True
            Me.Hide()
            Me.mnuShow.Text = "Show"
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' The flag is set before Close so that the Closing handler lets the window close during
        ' logoff or shutdown.
        If m.Msg = &H16 Then 'WM_ENDSESSION
            mbClosing = True
            Me.Close()
        End If
        MyBase.WndProc(m)
    End Sub

    Private Sub frmStatus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    End Sub

    Private Sub TimerStatus_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerStatus.Tick
    End Sub

    Private Sub NotifyIcon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon.DoubleClick
        Me.WindowState = FormWindowState.Normal
        Me.CenterToScreen()
        Me.Show()
        Me.Activate()
        Me.mnuShow.Text = "Hide"
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        ' Without this flag the Closing handler would cancel the close and only hide the window.
        mbClosing = True
        Me.Close()
    End Sub

    Private Sub mnuShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShow.Click
        ' A minimized or hidden window is shown; a shown one is minimized.
        If Me.WindowState = FormWindowState.Minimized OrElse Not Me.Visible Then
            Me.WindowState = FormWindowState.Normal
            Me.Activate()
            Me.CenterToScreen()
            Me.Show()
            Me.mnuShow.Text = "Hide"
        Else
            Me.WindowState = FormWindowState.Minimized
            Me.mnuShow.Text = "Show"
        End If
    End Sub
End Class
