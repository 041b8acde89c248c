' Implements a user control that draws one block of a flowchart, with an id label or checkbox, a
' description and a border frame, and re-raises mouse, click and menu actions as its own events
' with the block as sender. The constructor wires the child controls to shared handlers.
' Initialize must then fill in the text, id, level and connection offset, and mbUseCheckBox must
' be set before that call to take effect. Paint resizes the frame and picks its colour on every
' repaint.
Option Strict On
Option Explicit On

Imports System.Xml.XPath
Imports System.Math
Imports CallaRo

Friend Class ctlBlock
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' These events share names with inherited Control events and hide them, so callers holding a
    ''' ctlBlock reference get Me as sender whichever child control was actually hit.
    ''' </summary>
    Public Delegate Sub ClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event Click As ClickEventHandler

    Public Delegate Sub DoubleClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event DoubleClick As DoubleClickEventHandler

    Public Delegate Sub MouseMoveEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event [MouseMove] As MouseMoveEventHandler

    Public Delegate Sub MouseUpEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event [MouseUp] As MouseUpEventHandler

    Public Delegate Sub MouseDownEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event MouseDown As MouseDownEventHandler

    Public Delegate Sub DeleteBlockEventHandler(ByVal oBlock As ctlBlock)
    Public Event DeleteBlock As DeleteBlockEventHandler

    Public Delegate Sub CopyBlockEventHandler(ByVal oBlock As ctlBlock)
    Public Event CopyBlock As CopyBlockEventHandler

    Public Delegate Sub PasteBlockEventHandler()
    Public Event PasteBlock As PasteBlockEventHandler

    Public Delegate Sub CheckChangedEventHandler(ByVal sender As Object, e As EventArgs)
    Public Event CheckChanged As CheckChangedEventHandler

    Private mbChecked As Boolean
    Private mnFirstSignal As enuSignals
    Private mnSecondSignal As enuSignals
    ''' <summary>
    ''' Holds the button of the previous mouse press, which is what MouseDown listeners read while
    ''' the event is being raised.
    ''' </summary>
    Private mnLastButton As System.Windows.Forms.MouseButtons

    Private mnLevel As Integer
    Private mbOptimized As Boolean
    ''' <summary>
    ''' ConnectOffsetX and ConnectOffsetY come from the X and Y of the point passed to Initialize.
    ''' </summary>
    Friend ConnectOffsetX As Single
    Friend ConnectOffsetY As Single
    ''' <summary>
    ''' Read only inside Initialize, so changing it afterwards does not swap the label for the
    ''' checkbox.
    ''' </summary>
    Friend mbUseCheckBox As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Must follow InitializeComponent, because the child controls it hooks are created there.
        AddEvents()
    End Sub

    ''' <summary>
    ''' Recomputed on every paint so the layout follows resizes. For example, with a width of 120
    ''' and a description left of 5, the label width becomes 120 - (10 + 2) = 108.
    ''' </summary>
    Private Sub ctlBlock_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        fraBorder.Height = Me.Height - fraBorder.Top
        fraBorder.Width = Me.Width
        lblDescription.Width = fraBorder.Width - (lblDescription.Left * 2 + 2)
        ' Resetting to white first means the colour depends only on mbOptimized, which overrides
        ' the red set in Initialize if that flag changes.
        fraBorder.BackColor = Color.White
        If mbOptimized = True Then
            fraBorder.BackColor = Color.Red
        End If
    End Sub

    Private Sub ctlBlock_DoubleClick(ByVal sender As Object, ByVal Ev As System.EventArgs) Handles MyBase.DoubleClick
        RaiseEvent DoubleClick(Me, Ev)
    End Sub

    Private Sub HandlesDeleteMenuItemClickEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        RaiseEvent DeleteBlock(Me)
    End Sub
    Private Sub HandlesCopyBlockMenuItemClickEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCopy.Click
        RaiseEvent CopyBlock(Me)
    End Sub
    Private Sub HandlespasteBlockMenuItemClickEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPaste.Click
        RaiseEvent PasteBlock()
    End Sub
    ''' <summary>
    ''' The Edit menu raises DoubleClick, so listeners handle editing exactly as they handle a
    ''' double-click.
    ''' </summary>
    Private Sub mnuEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEdit.Click
        RaiseEvent DoubleClick(Me, e)
    End Sub

    ''' <summary>
    ''' Has no Handles clause. AddEvents attaches it to the child controls.
    ''' </summary>
    Private Sub HandlesClickEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent Click(Me, e)
    End Sub

    Private Sub HandlesMouseDownEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' On the first press the field is still None, so it takes the current button. On later
        ' presses listeners see the previous button, e.g. Left during a right press that follows a
        ' left press, and the field is updated only after the event returns.
        If mnLastButton = MouseButtons.None Then mnLastButton = e.Button
        RaiseEvent MouseDown(Me, e)
        mnLastButton = e.Button
    End Sub

    Private Sub HandlesMouseUpEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        RaiseEvent [MouseUp](Me, e)
    End Sub

    Private Sub HandlesMouseMoveEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        RaiseEvent [MouseMove](Me, e)
    End Sub

    Private Sub HandlesDoubleClickEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent DoubleClick(Me, e)
    End Sub

    Private Sub ctlBlock_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        RaiseEvent Click(Me, e)
    End Sub
    ''' <summary>
    ''' mbChecked is synced before raising, so handlers that read Checked see the new state. Setting
    ''' the Checked property from code does not go through this Click handler.
    ''' </summary>
    Private Sub chkType_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkType.Click
        mbChecked = chkType.Checked
        RaiseEvent CheckChanged(Me, e)
    End Sub


    ''' <summary>
    ''' Routes the frame and both labels to the same handlers, so a press anywhere on the block
    ''' surfaces as a block event. chkType is not hooked here.
    ''' </summary>
    Private Sub AddEvents()
        AddHandler fraBorder.Click, AddressOf HandlesClickEvent
        AddHandler fraBorder.DoubleClick, AddressOf HandlesDoubleClickEvent
        AddHandler fraBorder.MouseDown, AddressOf HandlesMouseDownEvent
        AddHandler fraBorder.MouseUp, AddressOf HandlesMouseUpEvent
        AddHandler fraBorder.MouseMove, AddressOf HandlesMouseMoveEvent

        AddHandler lblType.Click, AddressOf HandlesClickEvent
        AddHandler lblType.DoubleClick, AddressOf HandlesDoubleClickEvent
        AddHandler lblType.MouseDown, AddressOf HandlesMouseDownEvent
        AddHandler lblType.MouseUp, AddressOf HandlesMouseUpEvent
        AddHandler lblType.MouseMove, AddressOf HandlesMouseMoveEvent

        AddHandler lblDescription.Click, AddressOf HandlesClickEvent
        AddHandler lblDescription.DoubleClick, AddressOf HandlesDoubleClickEvent
        AddHandler lblDescription.MouseDown, AddressOf HandlesMouseDownEvent
        AddHandler lblDescription.MouseUp, AddressOf HandlesMouseUpEvent
        AddHandler lblDescription.MouseMove, AddressOf HandlesMouseMoveEvent

    End Sub

    Public Sub Initialize(ByVal sUniqueID As String, ByVal sDescription As String, ByVal oConnectTo As Point, ByVal nLevel As Integer, ByVal bAllowEdit As Boolean, ByVal bOptimized As Boolean)
        Me.Name = sUniqueID
        ' Without edit rights the context menu is removed, which makes delete, copy, paste and
        ' edit unreachable.
        If Not bAllowEdit Then Me.ContextMenu = Nothing
        ' Delete stays disabled unless the security check authorizes flowchart editing, even when
        ' the menu is present.
        mnuDelete.Enabled = goSecurity.AuthorizedEditFlowchart()

        lblType.Text = sUniqueID
        If mbUseCheckBox Then
            chkType.Text = sUniqueID
            lblType.Visible = False
            chkType.Visible = True
            ' The checkbox takes over the hidden label's position and size.
            chkType.Location = lblType.Location
            chkType.Size = lblType.Size
        End If
        lblDescription.Text = sDescription
        If bOptimized Then fraBorder.BackColor = Color.Red
        Me.ConnectOffsetX = oConnectTo.X
        Me.ConnectOffsetY = oConnectTo.Y
        mnLevel = nLevel
        ' Stored so that Paint keeps the red border on later repaints.
        mbOptimized = bOptimized

    End Sub

    Private ReadOnly Property Description() As String
        Get
            Description = lblDescription.Text
        End Get
    End Property

    ''' <summary>
    ''' The setter updates both the field and the checkbox.
    ''' </summary>
    Public Property Checked() As Boolean
        Get
            Return mbChecked
        End Get
        Set(value As Boolean)
            mbChecked = value
            chkType.Checked = value
        End Set
    End Property

    Friend Property FirstSignal() As enuSignals
        Get
            FirstSignal = mnFirstSignal
        End Get
        Set(ByVal Value As enuSignals)
            mnFirstSignal = Value
        End Set
    End Property

    Friend Property SecondSignal() As enuSignals
        Get
            SecondSignal = mnSecondSignal
        End Get
        Set(ByVal Value As enuSignals)
            mnSecondSignal = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the previous press's button while MouseDown is raised, and the latest button at any
    ''' other time.
    ''' </summary>
    Friend ReadOnly Property LastMouseButton() As System.Windows.Forms.MouseButtons
        Get
            LastMouseButton = mnLastButton
        End Get
    End Property

    ''' <summary>
    ''' Returns the nLevel value given to Initialize.
    ''' </summary>
    Friend ReadOnly Property Level() As Integer
        Get
            Level = mnLevel
        End Get
    End Property

End Class
