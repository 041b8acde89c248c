' Shows a progress dialog for a batch download, with a major and a minor status line, overall and
' per-file progress bars, a cancel button and an optional auto-close countdown. Worker threads
' call the public Set methods, and each one checks InvokeRequired and re-enters itself on the UI
' thread through a delegate stored by Initialize, so Initialize must run before any cross-thread
' call. In silent mode the display is left alone, and status text goes to goProcess instead. A
' cancel, from the button or from closing the form, is passed back through the delegate given to
' Initialize. ResizeForm and ResizeFormToFitStatusMinor share mnFormInitialHeight as the base
' height for layout.
Option Explicit On
Option Strict On

Imports CallaRo.modLocalize
Imports CallaRo.modMain

Friend Class frmBatchDownload
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' The argument is True when the cancel comes from the form closing and False when it comes
    ''' from the cancel button.
    ''' </summary>
    Friend Delegate Sub DelegateCancel(ByVal bFormClosed As Boolean)

    ''' <summary>
    ''' These delegates point back at this form's own Set methods, so Invoke can re-run the same
    ''' method on the UI thread. They stay Nothing until Initialize assigns them.
    ''' </summary>
    Private mdelStatusMessage As DelegateStatusMessage

    Private mdelStatusMessageMinor As DelegateStatusMessage
    Private mdelProgressOverall As DelegateProgressOverall
    Private mdelProgressFile As DelegateProgressFile
    Private mdelCancelable As DelegateCancelable
    Private mdelCancelVisible As DelegateCancelVisible
    Private mdelEnableAutoCloseTimer As DelegateEnableAutoCloseTimer
    Private Const mnMARGIN As Integer = 10

    Private mdelCancel As DelegateCancel

    Friend Delegate Sub DelegateCancelVisible(ByVal bCancelVisible As Boolean)
    Friend Delegate Sub DelegateCancelable(ByVal bCancelable As Boolean)
    Friend Delegate Sub DelegateEnableAutoCloseTimer(ByVal bEnable As Boolean)
    Friend Delegate Sub DelegateProgressFile(ByVal nProgress As Integer)
    Friend Delegate Sub DelegateProgressOverall(ByVal nProgress As Integer)
    Friend Delegate Sub DelegateStatusMessage(ByVal sStatus As String)
    Friend Delegate Sub DelegateStatusMessageMinor(ByVal sStatus As String)
    ''' <summary>
    ''' When set, all display updates are skipped, and only status text reaches goProcess.
    ''' </summary>
    Private mbSilent As Boolean
    ''' <summary>
    ''' Set by the cancel button, by Terminate or by the Closing handler, so the cancel delegate is
    ''' called once.
    ''' </summary>
    Private mbUserCancel As Boolean
    ''' <summary>
    ''' Captured in New. ResizeForm later resets it to the form height with the minor status label
    ''' at its single-row height.
    ''' </summary>
    Private mnFormInitialHeight As Integer
    Private mnStatusMinorInitialHeight As Integer
    Private mnStatus As CBatchDownload.enuTransferStatus
    ''' <summary>
    ''' ControlBox is shown only while both mbCancelable and mbCancelVisible are True.
    ''' </summary>
    Private mbCancelable As Boolean = True

    'Control visibility:
    Private mbProgressFileEnabled As Boolean = True

    Private mbCancelVisible As Boolean = True

    'Timer:
    Private mnTimeoutNumSec As Short
    ''' <summary>
    ''' Holds the value of DateAndTime.Timer, in seconds since midnight, when the countdown was last
    ''' enabled or disabled.
    ''' </summary>
    Private mfTimer As Double

    Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Store initial height...
        mnFormInitialHeight = Me.Height
        mnStatusMinorInitialHeight = lblStatusMinor.Height
    End Sub

    ''' <summary>
    ''' Stores the caller's cancel callback and binds the marshalling delegates, which every
    ''' cross-thread Set call depends on.
    ''' </summary>
    Public Sub Initialize(ByVal sTitle As String, ByVal delCancel As DelegateCancel)
        mdelCancel = delCancel
        mdelStatusMessage = AddressOf SetStatusMessage
        mdelStatusMessageMinor = AddressOf SetStatusMessageMinor
        mdelProgressOverall = AddressOf SetProgressOverall
        mdelProgressFile = AddressOf SetProgressFile
        mdelCancelable = AddressOf SetCancelable
        mdelCancelVisible = AddressOf SetCancelVisible
        mdelEnableAutoCloseTimer = AddressOf EnableAutoCloseTimer
        Me.Text = sTitle
    End Sub

    Public Sub SetTitle(ByVal sTitle As String)
        Me.Text = sTitle
        Me.Refresh()
    End Sub

    Public Sub Terminate()
        ' Setting the flag first makes the Closing handler skip the cancel delegate.
        mbUserCancel = True 'Don't ask to confirm...
        Me.Close()
        Me.Dispose()
    End Sub

    Public Property Silent() As Boolean
        Get
            Silent = mbSilent
        End Get
        Set(ByVal Value As Boolean)
            mbSilent = Value
        End Set
    End Property

    Public ReadOnly Property Cancelled() As Boolean
        Get
            Cancelled = mbUserCancel
        End Get
    End Property

    Public ReadOnly Property ProgressOverall As Integer
        Get
            ProgressOverall = pbProgressOverall.Value
        End Get
    End Property

    Public ReadOnly Property ProgressFile As Integer
        Get
            ProgressFile = pbProgressFile.Value
        End Get
    End Property

    Public Property ProgressFileEnabled As Boolean
        Get
            ProgressFileEnabled = mbProgressFileEnabled
        End Get
        Set(ByVal bEnabled As Boolean)
            mbProgressFileEnabled = bEnabled
            ' Switches the overall label's caption and then lays the form out again, since the
            ' file controls are shown or hidden.
            If bEnabled Then
                lblOverallProgress.Text = TL("Overall progress:")
            Else
                lblOverallProgress.Text = TL("Progress:")
            End If
            ResizeForm()
        End Set
    End Property

    Public Sub SetStatusMessage(ByVal sMessage As String)
        If mbSilent Then
            ' In silent mode the text is forwarded only when already on the UI thread. A call from
            ' a worker thread is dropped.
            If goProcess IsNot Nothing AndAlso Not Me.InvokeRequired Then goProcess.ProcessMajor = sMessage
        Else
            If Me.InvokeRequired Then
                Me.Invoke(mdelStatusMessage, New Object() {sMessage})
            Else
                lblStatus.Text = sMessage
                lblStatus.Refresh()
            End If
        End If
    End Sub

    Public Sub SetStatusMessageMinor(ByVal sMessage As String)
        If mbSilent Then
            ' Silent minor messages are also written to ProcessMajor, the same target as major
            ' messages.
            If goProcess IsNot Nothing AndAlso Not Me.InvokeRequired Then goProcess.ProcessMajor = sMessage
        Else
            If Me.InvokeRequired Then
                Me.Invoke(mdelStatusMessageMinor, New Object() {sMessage})
            Else
                Dim nNumRows As Integer
                ' Measures how many rows the message wraps to inside the label's current size. The
                ' form is resized before the text is set, so the label already has room for the
                ' text.
                Dim g As Graphics = Graphics.FromHwnd(lblStatusMinor.Handle)
                Dim fmt As New StringFormat
                g.MeasureString(sMessage, Me.Font, lblStatusMinor.Size, fmt, Nothing, nNumRows)
                g.Dispose()
                fmt.Dispose()

                ResizeFormToFitStatusMinor(nNumRows)

                lblStatusMinor.Text = sMessage
                lblStatusMinor.Refresh()
            End If
        End If
    End Sub

    Public Sub SetProgressOverall(ByVal nValue As Integer)

        If mbSilent Then Exit Sub
        If Me.InvokeRequired Then
            Me.Invoke(mdelProgressOverall, New Object() {nValue})
        Else
            ' Clamps to the bar's range. For example, with Maximum 100, a value of 150 becomes 100
            ' and is then compared with the current value.
            If nValue > pbProgressOverall.Maximum Then
                nValue = pbProgressOverall.Maximum
            ElseIf nValue < pbProgressOverall.Minimum Then
                nValue = pbProgressOverall.Minimum
            End If
            ' Only an actual change repaints the bar and updates goProcess.ProcessPercent.
            If pbProgressOverall.Value <> nValue Then
                pbProgressOverall.Value = nValue
                pbProgressOverall.Refresh()
                'Do not remove below: the goProcess.ProcessPercent property will be updated...
                If goProcess IsNot Nothing Then goProcess.ProcessPercent = nValue
            End If
        End If
    End Sub

    Public Sub SetProgressFile(ByVal nValue As Integer)
        If mbSilent Then Exit Sub
        If Me.InvokeRequired Then
            Me.Invoke(mdelProgressFile, New Object() {nValue})
        Else
            If nValue > pbProgressFile.Maximum Then
                nValue = pbProgressFile.Maximum
            ElseIf nValue < pbProgressFile.Minimum Then
                nValue = pbProgressFile.Minimum
            End If
            If pbProgressFile.Value <> nValue Then
                pbProgressFile.Value = nValue
                pbProgressFile.Refresh()
            End If
        End If
    End Sub

    Public Sub EnableAutoCloseTimer(ByVal bEnable As Boolean)
        If mbSilent Then Exit Sub
        If Me.InvokeRequired Then
            Me.Invoke(mdelEnableAutoCloseTimer, New Object() {bEnable})
        Else
            ' Each call restarts the countdown from now, whether it enables or disables the timer.
            mfTimer = DateAndTime.Timer
            tmrElapsed.Enabled = bEnable
            lblElapsed.Visible = bEnable
        End If

    End Sub

    Public Sub SetCancelable(ByVal bCancelable As Boolean)
        If mbSilent Then Exit Sub
        If Me.InvokeRequired Then
            Me.Invoke(mdelCancelable, New Object() {bCancelable})
        Else
            mbCancelable = bCancelable
            ' The window's close box follows the same rule as the button: it appears only when the
            ' process is cancelable and cancel is visible.
            Me.ControlBox = bCancelable And mbCancelVisible
            ResizeForm()
        End If
    End Sub

    Public Sub SetCancelVisible(ByVal bCancelVisible As Boolean)
        If mbSilent Then Exit Sub
        If Me.InvokeRequired Then
            Me.Invoke(mdelCancelVisible, New Object() {bCancelVisible})
        Else
            mbCancelVisible = bCancelVisible
            Me.ControlBox = mbCancelable And bCancelVisible
            ResizeForm()
        End If
    End Sub

    Public Property Status() As CBatchDownload.enuTransferStatus
        Get
            Status = mnStatus
        End Get
        Set(ByVal Value As CBatchDownload.enuTransferStatus)
            mnStatus = Value
        End Set
    End Property

    Private Sub tmrElapsed_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrElapsed.Tick
        Dim fElapsed As Double

        ' Ticks do nothing until a start time has been recorded.
        If mfTimer <> 0 Then
            fElapsed = DateAndTime.Timer - mfTimer
            ' DateAndTime.Timer wraps at midnight. For example, a start of 86390 and a current
            ' value of 5 give -86385, and adding 86400 gives 15 seconds.
            If fElapsed < 0 Then fElapsed += 86400
            If fElapsed > mnTimeoutNumSec Then
                Me.Close()
            Else
                ' Shows the whole seconds remaining. For example, 30 - Fix(12.7) = 18.
                lblElapsed.Text = CStr(mnTimeoutNumSec - Fix(fElapsed))
            End If
        End If
    End Sub

    Private Sub frmBatchDownload_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        TranslateForm()

        lblStatus.Text = ""
        lblStatusMinor.Text = ""

        ' The auto-close countdown lasts 30 seconds.
        mnTimeoutNumSec = 30

        ' Starts with the countdown stopped and its label hidden. Load runs on the UI thread, so
        ' this does not marshal.
        EnableAutoCloseTimer(False)

    End Sub
    Private Sub frmBatchDownload_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        'If the form is closed without a user cancel, treat it as a cancel.
        If (Not mbUserCancel And mdelCancel IsNot Nothing) Then
            If Me.InvokeRequired Then
                Me.Invoke(mdelCancel, New Object() {True})
            Else
                mdelCancel.Invoke(True)
            End If
            mbUserCancel = True
        End If

    End Sub

    Private Sub frmBatchDownload_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        Dim sz As SizeF
        Using g As Graphics = CreateGraphics()
            ' Sizes three digits so the countdown label sits flush in the bottom-right corner of
            ' the client area.
            sz = g.MeasureString("000", Me.Font)
        End Using
        lblElapsed.Left = CInt(Me.ClientRectangle.Width - sz.Width)
        lblElapsed.Top = CInt(Me.ClientRectangle.Height - sz.Height)
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Setting the flag before the callback means a Close triggered by the callback will not
        ' call it again.
        mbUserCancel = True
        Dim res As IAsyncResult
        ' Queues the cancel callback on the UI thread and pumps messages with DoEvents until it
        ' finishes, so the dialog stays responsive. It throws if the callback takes more than 60
        ' seconds.
        res = Me.BeginInvoke(mdelCancel, New Object() {False})
        Dim st As DateTime = Now
        While Not res.IsCompleted
            Application.DoEvents()
            'Wait for a max of 60 seconds (any longer and there is something wrong)...
            If (Now.Subtract(st) > TimeSpan.FromSeconds(60)) Then Throw New ApplicationException("User abort timeout.")
        End While
        ' Completes the asynchronous call once IsCompleted is True.
        MyBase.EndInvoke(res)
    End Sub

    Private Sub ResizeFormToFitStatusMinor(ByVal nRowCount As Integer)
        ' Each extra row adds one initial label height. For example, with an initial height of 13,
        ' three rows give an offset of 26: the label becomes 39 high and the form becomes its base
        ' height plus 26.
        Dim nNewHeight As Integer = (nRowCount - 1) * mnStatusMinorInitialHeight
        If (lblStatusMinor.Height <> (nNewHeight + mnStatusMinorInitialHeight)) Then
            lblStatusMinor.Height = nNewHeight + mnStatusMinorInitialHeight
            Me.Height = mnFormInitialHeight + nNewHeight
            Me.Refresh()
        End If
    End Sub

    Private Sub ResizeForm()
        'Determine the required form height and compare it with the current ClientSize.Height...
        'Based on the Designer layout, calculate what it should look like and make the form appropriately sized...
        'When a control is made invisible, shrink the form so there is no WHITE space...

        Const lMARGIN As Integer = 10

        ' Base client height: 20 plus the status label and the overall progress label. The cancel
        ' row and the file rows are added below.
        Dim lFormHeight As Integer = CInt(20 + lblStatus.Height + lblOverallProgress.Height)

        cmdCancel.Enabled = mbCancelable
        cmdCancel.Visible = mbCancelVisible
        If (mbCancelVisible) Then
            lFormHeight += cmdCancel.Height + mnMARGIN
        End If

        lblFile.Visible = mbProgressFileEnabled
        pbProgressFile.Visible = mbProgressFileEnabled
        lblStatusMinor.Visible = mbProgressFileEnabled

        'Here, set the form height more accurately for each object...
        Dim lLeft1 As Integer
        ' With file progress shown, the right-hand column starts after the overall label.
        ' Otherwise the overall label takes lblFile's width, and the column starts where lblFile
        ' ends.
        If (mbProgressFileEnabled) Then
            lLeft1 = lblOverallProgress.Left + lblOverallProgress.Width
            lFormHeight += lblFile.Height + lblStatusMinor.Height + mnMARGIN
        Else
            lblOverallProgress.Width = lblFile.Width
            lLeft1 = lblFile.Left + lblFile.Width
        End If
        ' The status label and both bars fill the remaining client width, less a margin of 10.
        Dim lNewWidth As Integer = Me.ClientSize.Width - lLeft1 - lMARGIN

        lblStatus.Left = lLeft1
        lblStatus.Width = lNewWidth

        pbProgressOverall.Left = lLeft1
        pbProgressOverall.Width = lNewWidth

        pbProgressFile.Left = lLeft1
        pbProgressFile.Width = lNewWidth

        lblStatusMinor.Left = lLeft1
        lblStatusMinor.Width = lNewWidth

        If (Me.ClientSize.Height <> lFormHeight) Then
            Me.ClientSize = New System.Drawing.Size(Me.ClientSize.Width, lFormHeight)
            ' Rebaselines the form height to match a single-row minor label, because
            ' ResizeFormToFitStatusMinor adds its row offset to this value.
            mnFormInitialHeight = Me.Height
            If mbProgressFileEnabled Then mnFormInitialHeight -= lblStatusMinor.Height - mnStatusMinorInitialHeight
        End If

        ' Lets pending layout and paint messages run, so the new size shows at once.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Replaces the designer's English captions and tooltips with TL lookups. It is called from
    ''' Load.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        'The starting form is in English and will be translated here to another language (or not)...
        cmdCancel.Text = TL("&Cancel")
        lblStatusCaption.Text = TL("Status:")
        lblOverallProgress.Text = TL("Overall progress:")
        lblFile.Text = TL("Progress:")

        'Translate the tooltips...
        ToolTip1.SetToolTip(Me.cmdCancel, TL("Cancel the process."))
        ToolTip1.SetToolTip(Me.pbProgressOverall, TL("Displays total progress made."))
        ToolTip1.SetToolTip(Me.pbProgressFile, TL("Displays individual progress made."))

    End Sub

End Class
