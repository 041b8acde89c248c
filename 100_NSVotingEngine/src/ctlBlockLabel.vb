' A user control that shows a block name in a label inside a border label. It re-raises mouse
' down, up and move as its own events, whether they come from the control itself or from either
' child label. The constructor builds the child labels first, then wires their mouse events, and
' Text reads and writes the name label directly.
#Region " Imports "

Imports System
Imports System.Windows.Forms
Imports NSNeuralNetworkSolver.CNeuralNetwork
Imports CallaRo
Imports Microsoft.VisualBasic

#End Region

Partial Friend Class ctlBlockLabel
    Inherits ctlBase


#Region " Events "

    ''' <summary>
    ''' Shadows hides the inherited mouse events, so code subscribed through a ctlBlockLabel
    ''' reference always gets the control itself as sender, never a child label.
    ''' </summary>
    Public Shadows Event MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Shadows Event MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Shadows Event MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

#End Region

#Region " Locals "

#Region " User Defined "


#End Region

#End Region

#Region " Methods "

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AddEvents()

    End Sub

#End Region

#Region " Overrides "

    Protected Overrides Sub TranslateForm()
        ' Not required on this control
    End Sub

    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text() As String
        Get
            ' The text lives only in lblBlockName; the base control's own Text is never set here.
            Return lblBlockName.Text
        End Get
        Set(ByVal Value As String)
            lblBlockName.Text = Value
        End Set
    End Property


#End Region

#Region " Implementation "

    ''' <summary>
    ''' Must run after InitializeComponent, because that is where lblBorder and lblBlockName are
    ''' created.
    ''' </summary>
    Private Sub AddEvents()
        '
        ' Forward events from label to UserControl
        '
        AddHandler lblBorder.MouseDown, AddressOf HandlesMouseDownEvent
        AddHandler lblBorder.MouseUp, AddressOf HandlesMouseUpEvent
        AddHandler lblBorder.MouseMove, AddressOf HandlesMouseMoveEvent

        AddHandler lblBlockName.MouseDown, AddressOf HandlesMouseDownEvent
        AddHandler lblBlockName.MouseUp, AddressOf HandlesMouseUpEvent
        AddHandler lblBlockName.MouseMove, AddressOf HandlesMouseMoveEvent
    End Sub

    ''' <summary>
    ''' The MouseEventArgs is passed on unchanged, so X and Y are relative to whichever control got
    ''' the event, label or control surface.
    ''' </summary>
    Private Sub HandlesMouseDownEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        RaiseEvent MouseDown(Me, e)
    End Sub

    Private Sub HandlesMouseUpEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        RaiseEvent MouseUp(Me, e)
    End Sub

    Private Sub HandlesMouseMoveEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        RaiseEvent MouseMove(Me, e)
    End Sub

#End Region

End Class
