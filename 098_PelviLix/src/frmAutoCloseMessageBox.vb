' Shows a message dialog whose height is fitted to its text and, when given a positive number of
' seconds, counts down and closes itself. Initialize must run before the form is shown: it fixes
' the label width, sets the form height, and starts the stopwatch and timer. The tick handler then
' compares the stopwatch against the stored limit.
Imports System.Windows.Forms

Public Class frmAutoCloseMessageBox

#Region "Private Variables"
    Private mnAutoCloseSeconds As Int16
    Private moEllapsedTime As Stopwatch
#End Region

    Public Sub Initialize(ByVal sCaption As String, _
                            ByVal sMessage As String, _
                            ByVal nAutoCloseSeconds As Int16)

        Me.Text = sCaption

        mnAutoCloseSeconds = nAutoCloseSeconds

        ' Setting the same width for maximum and minimum fixes the label width, while a height of
        ' 0 leaves its height unlimited.
        lblMessage.MaximumSize = New Size(Me.Width - 2 * lblMessage.Left - 2 * SystemInformation.FixedFrameBorderSize.Width, 0)
        lblMessage.MinimumSize = New Size(Me.Width - 2 * SystemInformation.FixedFrameBorderSize.Width - 2 * lblMessage.Left, 0)
        lblMessage.Text = sMessage
        lblMessage.TextAlign = ContentAlignment.MiddleCenter

        ' This reads lblMessage.Height after the text is set.
        Me.Height = 3 * lblMessage.Top + lblMessage.Height + cmdOK.Height + SystemInformation.CaptionHeight + 2 * SystemInformation.FixedFrameBorderSize.Height

        ' With zero or a negative value, no countdown starts and the countdown labels are hidden.
        If nAutoCloseSeconds > 0 Then
            moEllapsedTime = Stopwatch.StartNew
            lblNumSecondsToClose.Text = nAutoCloseSeconds.ToString & " seconds"
            tmrAutoClose.Enabled = True
        Else
            lblClosingIn.Visible = False
            lblNumSecondsToClose.Visible = False
        End If

    End Sub

#Region "Events"
    Private Sub tmrAutoClose_Tick(sender As Object, e As EventArgs) Handles tmrAutoClose.Tick

        If moEllapsedTime.Elapsed.TotalSeconds >= mnAutoCloseSeconds Then
            Me.Close()
        Else
            ' CInt rounds to the nearest whole number. For example, with a 10 second limit and 2.6
            ' seconds elapsed, the label shows 7.
            lblNumSecondsToClose.Text = (mnAutoCloseSeconds - CInt(moEllapsedTime.Elapsed.TotalSeconds)).ToString & " seconds"
        End If

    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        tmrAutoClose.Enabled = False

        Me.Close()

    End Sub

#End Region

End Class
