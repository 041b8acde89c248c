' A progress window whose owner calls Initialize before showing it, because the Load handler
' parents and centres the form on the handle stored there. The owner then moves the bar with
' UpdateProgress, sets the text through Message, and learns of a cancel either from the OnCancel
' event or by polling ProcessCanceled. The cancel flag is set by the button and nothing here
' clears it, so one instance serves one run.
Imports CallaRo.modLocalize

Public Class frmProgress
    Inherits CallaRo.frmBase

    Public Event OnCancel(frmProgress As frmProgress)

    Private mnParentHandle As IntPtr
    Private mbProcessCanceled As Boolean

    Protected Overrides Sub TranslateForm()
        cmdCancel.Text = TL("&Cancel")
    End Sub

    Private Sub frmProgress_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        SetParent(Me.Handle, mnParentHandle)
        CenterWindow(Me.Handle, mnParentHandle, True)
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        mbProcessCanceled = True
        RaiseEvent OnCancel(Me)
    End Sub

    Public Sub Initialize(nMinValue As Integer, nMaxValue As Integer, nParentHandle As IntPtr, sTitle As String, bShowCancel As Boolean)
        pbMainProgress.Minimum = nMinValue
        pbMainProgress.Maximum = nMaxValue
        mnParentHandle = nParentHandle
        Me.Text = sTitle
        cmdCancel.Visible = bShowCancel
    End Sub

    Public Sub UpdateProgress(nStep As Integer)
        ' The value must lie between the Minimum and Maximum given to Initialize, or the progress
        ' bar throws ArgumentOutOfRangeException.
        pbMainProgress.Value = nStep
    End Sub

    Public Property Message As String
        Get
            Message = lblMessage.Text
        End Get
        Set(value As String)
            lblMessage.Text = value
        End Set
    End Property

    Public ReadOnly Property ProcessCanceled As Boolean
        Get
            ProcessCanceled = mbProcessCanceled
        End Get
    End Property

    Public ReadOnly Property CurrentProgress As Integer
        Get
            CurrentProgress = pbMainProgress.Value
        End Get
    End Property

End Class
