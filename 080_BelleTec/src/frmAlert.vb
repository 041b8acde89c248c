' Shows one small popup window that holds either a timed alert or a plain message. ShowAlert and
' ShowMessage fill in the translated title and text, set the mode flags, and then call Show. The
' Load handler runs when the form first loads and reads those flags to pick the form size, so the
' flags must be set before Show. When an alert has a timeout, tmrElapsed counts down on the label
' and closes the form once the time runs out.
Imports CallaRo.modLocalize

Public Class frmAlert
    Inherits CallaRo.frmBase

#Region "MODULE-LEVEL DECLARATIONS"

    Private Const MESSAGE_WIDTH As Short = 264
    Private Const SIGNAL_ALERT_FORM_HEIGHT As Short = 128
    Private Const SIGNAL_ALERT_FORM_WIDTH As Short = 292
    Private Const PRICE_ALERT_FORM_HEIGHT As Short = 146
    Private Const PRICE_ALERT_FORM_WIDTH As Short = 292
    Private Const MESSAGE_FORM_HEIGHT As Short = 250
    Private Const MESSAGE_FORM_WIDTH As Short = 340

    ''' <summary>
    ''' Mode flags read by frmAlert_Load. Signal mode takes precedence over message mode, and the
    ''' price-alert size is used when neither flag is set.
    ''' </summary>
    Dim mbMessage As Boolean
    Dim mbSignal As Boolean
    Dim mbLong As Boolean
    ''' <summary>
    ''' Start time in seconds since midnight, taken from DateAndTime.Timer when a timed alert is
    ''' shown.
    ''' </summary>
    Dim mfTimer As Single
    Dim mnTimeoutNumSec As Integer

    Private Declare Function FlashWindow Lib "user32" (ByVal hWnd As Integer, ByVal bInvert As Integer) As Integer

#End Region

    Protected Overrides Sub TranslateForm()
        cmdClose.Text = TL("&Close")
        ttMain.SetToolTip(txtMessage, TL("Message Details"))
        ttMain.SetToolTip(cmdClose, TL("Close Alert"))
    End Sub

#Region "FORM-LEVEL EVENT PROCEDURES"

    Private Sub frmAlert_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If mbSignal Then
            picLong.Visible = mbLong
            picShort.Visible = Not mbLong
            Me.Size = New Size(SIGNAL_ALERT_FORM_WIDTH, SIGNAL_ALERT_FORM_HEIGHT)
        ElseIf mbMessage Then
            txtMessage.Width = MESSAGE_WIDTH
            Me.Size = New Size(MESSAGE_FORM_WIDTH, MESSAGE_FORM_HEIGHT)
        Else
            txtMessage.Width = MESSAGE_WIDTH
            Me.Size = New Size(PRICE_ALERT_FORM_WIDTH, PRICE_ALERT_FORM_HEIGHT)
        End If

    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click

        Me.Close()

    End Sub

#End Region

#Region "CONTROL-LEVEL EVENT PROCEDURES"

    Private Sub tmrElapsed_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrElapsed.Tick

        Dim nElapsedTime As Double = DateAndTime.Timer - mfTimer
        ' Timer resets at midnight, so a negative difference means the day rolled over. For
        ' example, a start of 86390 and a current value of 5 give -86385, and adding 86400 gives
        ' 15 seconds.
        If nElapsedTime < 0 Then nElapsedTime += 86400

        If nElapsedTime > mnTimeoutNumSec Then
            Me.Close()
            Exit Sub
        End If

        ' Shows the whole seconds left. With a 30-second timeout and 12.7 seconds elapsed, Fix
        ' gives 12, so the label shows 18.
        lblElapsed.Text = mnTimeoutNumSec - Fix(nElapsedTime)

    End Sub

    Private Sub tmrFlash_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrFlash.Tick

        ' Static keeps the toggle between ticks, so each tick passes the opposite invert value to
        ' FlashWindow.
        Static mbFlip As Boolean

        mbFlip = Not mbFlip

        FlashWindow(Me.Handle.ToInt32, mbFlip)

    End Sub

#End Region

#Region "PUBLIC PROCEDURES"

    Public Sub ShowAlert(ByVal sFormTitle As String, ByVal sMessage As String, ByVal nTimeout As Integer)

        Me.Text = TL(sFormTitle)
        txtMessage.Text = TL(sMessage)
        fraAlertMessage.Text = TL("Alert Details")
        mbMessage = False
        mbSignal = False
        mbLong = False

        Me.Show()
        Me.BringToFront()

        ' A timeout of zero or less turns the countdown off and hides its label.
        If nTimeout > 0 Then
            mnTimeoutNumSec = nTimeout
            mfTimer = DateAndTime.Timer
            Me.lblElapsed.Text = mnTimeoutNumSec.ToString
            Me.lblElapsed.Visible = True
            Me.tmrElapsed.Enabled = True
        Else
            Me.tmrElapsed.Enabled = False
            Me.lblElapsed.Visible = False
        End If

    End Sub

    Public Sub ShowMessage(ByVal sFormTitle As String, ByVal sMessage As String)

        Me.Text = TL(sFormTitle)
        txtMessage.Text = TL(sMessage)
        fraAlertMessage.Text = TL("Message")
        tmrElapsed.Enabled = False
        tmrFlash.Enabled = False
        mbMessage = True
        mbSignal = False
        mbLong = False

        Me.Show()
        Me.BringToFront()

    End Sub

#End Region

End Class
