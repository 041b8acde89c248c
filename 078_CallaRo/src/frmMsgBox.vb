' Shows a timed message window that closes itself when its countdown runs out, keeping one box on
' screen through the shared goExistingErrorMsg reference. When no box is open, Activate on a fresh
' instance shows it modally. When a box is already open, the fresh instance disposes itself.
' Before that, it leaves the open box as it is if the title and text match without regard to case,
' and otherwise retitles it and restarts its countdown. The timer tick counts down the remaining
' seconds and closes the box at zero.
Option Strict On
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Drawing.SystemColors
Imports System.Drawing.Color
Imports System.Drawing
Imports System.Diagnostics.Stopwatch
''' <summary>
''' The three GUIDs are the COM class, interface and event identifiers.
''' </summary>
<ComClass("9AC7C05E-51DE-40FB-9038-2739AF487CEA", "E3FFC466-2149-4EE6-BF36-5E44F3313860", "064B1FE5-BC02-4B04-AB81-4ADA4FCF60BE")>
Public Class frmMsgBox

    Dim mnTimeoutNumSec As Short
    Dim moStopWatch As New Stopwatch

    Public Sub New()
        Try
            InitializeComponent()
        Catch ex As Exception
            CallaRo.modOTError.LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub

#Region "Methods"

    Public Sub Activate(ByVal sTitle As String, ByVal sCaption As String, ByVal nTimeout As Short)

        Try
            If goExistingErrorMsg IsNot Nothing Then
                If String.Compare(goExistingErrorMsg.Text, sTitle, True) = 0 AndAlso String.Compare(goExistingErrorMsg.lblMessage.Text, sCaption, True) = 0 Then
                    ' The already-open box keeps its countdown; only this unshown instance is
                    ' disposed.
                    MyBase.Dispose()
                    Exit Sub
                End If
            End If

            If goExistingErrorMsg Is Nothing Then
                Me.Text = sTitle

                lblMessage.Text = sCaption
                ' Sizes the form around the label with equal side margins: a label Left of 12 and
                ' Width of 300 give a form width of 324.
                Width = 2 * lblMessage.Left + lblMessage.Width
                Height = SystemInformation.CaptionHeight + 4 * lblMessage.Top + lblMessage.Height + cmdOK.Height
                mnTimeoutNumSec = nTimeout
                moStopWatch.Restart()
                tmrElapsed.Enabled = True
                TopMost = True
                ' Published before ShowDialog, which blocks until the box closes, so any Activate
                ' call made meanwhile reuses this box. It is cleared afterwards so the next call
                ' shows a new one.
                goExistingErrorMsg = Me
                Me.ShowDialog()
                goExistingErrorMsg = Nothing


            Else
                With (goExistingErrorMsg)
                    .mnTimeoutNumSec = nTimeout
                    .moStopWatch.Restart()

                    .Text = sTitle
                    .lblMessage.Text = sCaption
                    .Width = 2 * .lblMessage.Left + .lblMessage.Width
                    .Height = SystemInformation.CaptionHeight + 4 * .lblMessage.Top + .lblMessage.Height + .cmdOK.Height
                    .TopMost = True
                End With
                MyBase.Dispose()
            End If
        Catch ex As Exception
            CallaRo.modOTError.LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub

    Private Sub frmMsgBox_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        cmdOK.Location = New System.Drawing.Point((Me.Width - cmdOK.Width) \ 2, lblElapsed.Location.Y - 5)
    End Sub
#End Region

#Region "Control Events"

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Try
            Close()
        Catch ex As Exception
            CallaRo.modOTError.LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub

    Dim mbTicking As Boolean
    Private Sub tmrElapsed_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrElapsed.Tick
        ' Skips a tick that arrives while an earlier one is still running.
        If mbTicking Then
            Exit Sub
        Else
            mbTicking = True
            Try
                If mnTimeoutNumSec - moStopWatch.Elapsed.TotalSeconds <= 0 Then

                    Close()

                Else
                    ' With a timeout of 10 and 3.6 s elapsed, the check sees 6.4 and the label
                    ' shows 10 − 4 = 6, because CInt rounds to the nearest whole number.
                    lblElapsed.Text = CStr(mnTimeoutNumSec - CInt(moStopWatch.Elapsed.TotalSeconds))
                End If
            Catch ex As Exception
                CallaRo.modOTError.LogError(ex, Err.Number, Err.Description, True)
            Finally
                mbTicking = False
            End Try
        End If
    End Sub
#End Region

End Class
