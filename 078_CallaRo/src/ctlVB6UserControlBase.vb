Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
''' <summary>
''' VB6 successor to ctlUserControlBase
''' Replaces all Win32 api with VB6 equivalent
''' </summary>
<Guid("40B9EC48-8E42-47CA-B569-D2F4BB21615E"), PermissionSet(SecurityAction.Demand, Name:="FullTrust"), System.Security.SecuritySafeCritical()> Public Class ctlVB6UserControlBase
    Inherits ctlBase
    Implements System.Collections.IComparer

    Private components As System.ComponentModel.IContainer
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Private Declare Function SetParentAPI Lib "user32" Alias "SetParent" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

    Private Const GWL_EXSTYLE As Integer = (-20)
    Private Const GWL_ID As Integer = (-12)
    Private Const GWL_HWNDPARENT As Integer = (-8)
    Private Const WS_EX_CONTROLPARENT As Integer = &H10000    'VB has no equivalent so need API 01.18.07
    Private Const WM_NEXTDLGCTL As Integer = &H28
    Private Const WM_KEYDOWN As Integer = &H100S
    Private Const WM_KEYUP As Integer = &H101
    Private Const WM_CHAR As Integer = &H102

    ''' <summary>
    ''' Upper bound -1 makes an empty array; AddTabControls grows it.
    ''' </summary>
    Private maoControls(-1) As Control

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then

            If Not (components Is Nothing) Then
                components.Dispose()
            End If

        End If

        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Overloads Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            MyBase.Visible = Value
        End Set
    End Property

    'Initialize
    '   Syntax:     object.Initialize windowhandle
    '
    Public Overloads Sub Initialize(ByVal nWndParent As IntPtr)

        Dim oCtl As Control
        Dim v As Integer


        'Iterate through all controls
        '   - if a valid TabControl, then put onto Array
        '   - if not a TabStop, check for a UserControl object (recursive)
        AddTabControls(Me.Controls)
        ' Direct children are added first, then AddControls walks each child's descendants, so the
        ' array is unsorted until the next step.
        For Each oCtl In Me.Controls
            AddControls(oCtl)
        Next

        '*****************************************************************
        'NOTE:  Arrays passed to a procedure in .NET are always passed by reference
        '       - if we pass the UDT to the sort routine, the original is re-sorted
        '       - Thus there is no need to return a value from the proc.
        '*****************************************************************
        Call System.Array.Sort(Me.maoControls, Me)

        'Enhance all of the controls in tab order
        With Me
            ' Calling Initialize again appends the same controls again and attaches these handlers
            ' a second time.
            For v = 0 To maoControls.Length - 1
                AddHandler maoControls(v).Paint, New PaintEventHandler(AddressOf PaintEvent)
                AddHandler maoControls(v).GotFocus, New EventHandler(AddressOf GotFocusEvent)
            Next

            '1.  set the parent
            If nWndParent <> IntPtr.Zero Then
                SetParent(Me.Handle, nWndParent)
                '2.  display AFTER you set the parent
            End If


        End With

        ' Show runs even when no parent handle is given.
        Me.Show()

    End Sub

    '   SetPosition
    '   Syntax: object.SetPosition nLeft, nTop, nWidth, nHeight
    '
    Public Overloads Sub SetPosition(ByVal nLeft As Integer, _
                                     ByVal nTop As Integer, _
                                     ByVal nWidth As Integer, _
                                     ByVal nHeight As Integer)

        ' Location and Size are applied as two separate moves.
        Me.Location = New Point(nLeft, nTop)
        Me.Size = New Size(nWidth, nHeight)

    End Sub

    '   DESTROY - does a VB Destroy
    '   Syntax - Object.Destroy
    '
    Public Overloads Sub Dispose()
        ' Hidden before disposal so it leaves the host window first.
        Me.Hide()
        MyBase.Dispose()
    End Sub

    '   SETFOCUS
    '   Syntax: object.SetFocus() - sets focus to the 1st tab stop control on the
    '           The application must call this after the C++ code returns from Initialize();
    '
    Public Overloads Sub SetFocus()
        Me.Focus()
    End Sub

    Private Sub SetParent(ByVal nWndChild As IntPtr, ByVal nWndParent As IntPtr)
        ' ToInt32 raises OverflowException for a handle outside the 32-bit range.
        SetParentAPI(nWndChild.ToInt32(), nWndParent.ToInt32())
    End Sub

    ''' <summary>
    ''' Only these three types get the key preview and focus repaint handling.
    ''' </summary>
    Private Function IsControlTabHandled(ByVal oCtl As Control) As Boolean
        Return TypeOf oCtl Is Button Or _
                TypeOf oCtl Is CheckBox Or _
                TypeOf oCtl Is RadioButton
    End Function

    Private Function GetFocusRect(ByVal oCtl As Control, _
         ByVal oGraph As Graphics, ByRef tRect As Rectangle) As Boolean

        If TypeOf oCtl Is Button Then
            ' Inset 3 px per side: a 75 x 23 button gets (3, 3, 69, 17).
            tRect = New Rectangle(3, 3, oCtl.Width - 6, oCtl.Height - 6)
            Return True
        ElseIf TypeOf oCtl Is CheckBox Then
            GetFocusRect(CType(oCtl, CheckBox), oGraph, tRect)
            Return True
        ElseIf TypeOf oCtl Is RadioButton Then
            GetFocusRect(CType(oCtl, RadioButton), oGraph, tRect)
            Return True
        Else
            Return False
        End If

    End Function

    Private Sub GetFocusRect(ByVal oCtl As CheckBox, ByVal oGraph As Graphics, ByRef tRect As Rectangle)
        Dim oSize As SizeF
        Dim nTop As Integer

        oSize = oGraph.MeasureString(oCtl.Text, oCtl.Font)
        nTop = CInt((oCtl.Height - oSize.Height) / 2) - 1
        tRect = New Rectangle(17, nTop, CInt(oSize.Width) + 1, CInt(oSize.Height) + 3)

    End Sub

    Private Sub GetFocusRect(ByVal oCtl As RadioButton, _
         ByVal oGraph As Graphics, ByRef tRect As Rectangle)
        Dim oSize As SizeF

        oSize = oGraph.MeasureString(oCtl.Text, oCtl.Font)
        tRect = New Rectangle(15, 1, CInt(oSize.Width) + 3, oCtl.Height - 1)

    End Sub

    'function to recursively add controls - control group is deep recursion
    Private Sub AddControls(ByVal oCtlRoot As Control)
        Dim oCtl As Control

        ' Leaf controls end the recursion.
        If oCtlRoot.Controls.Count = 0 Then Exit Sub
        AddTabControls(oCtlRoot.Controls)

        For Each oCtl In oCtlRoot.Controls
            AddControls(oCtl)
        Next

    End Sub

    Private Sub AddTabControls(ByVal oControls As System.Windows.Forms.Control.ControlCollection)
        Dim nIndex As Integer
        Dim oCtl As Control

        nIndex = maoControls.Length
        ' Grows by the whole collection, then trims to the entries actually filled. Example: 3
        ' held, 5 children of which 2 qualify: grows to 8, trims to 5.
        ReDim Preserve maoControls(nIndex + oControls.Count - 1)
        For Each oCtl In oControls
            ' Radio buttons are taken even when TabStop is False.
            If oCtl.TabStop Or TypeOf oCtl Is RadioButton Then
                maoControls(nIndex) = oCtl
                nIndex = nIndex + 1
            End If
        Next
        ReDim Preserve maoControls(nIndex - 1)

    End Sub

    Protected Overrides Sub TranslateForm()
        'translation for this form is not supported
        Exit Sub
    End Sub

    ''' <summary>
    ''' On WM_KEYDOWN, Tab always goes to ProcessDialogKey; other keys do only when the target is a
    ''' Button, CheckBox or RadioButton. All other messages go to ProcessKeyEventArgs.
    ''' </summary>
    Protected Overrides Function ProcessKeyPreview(ByRef msg As Message) As Boolean

        If msg.Msg = WM_KEYDOWN Then
            Dim oCtl As Control
            Dim key As Keys

            If msg.WParam.ToInt32 <> Keys.Tab Then
                ' FromHandle gives Nothing for a window with no control, which fails the type test
                ' and takes the ProcessKeyEventArgs path.
                oCtl = FromHandle(msg.HWnd)
                If Not IsControlTabHandled(oCtl) Then _
                    Return MyBase.ProcessKeyEventArgs(msg)
            End If

            ' The virtual key code carries no modifier bits, so the current modifier keys are
            ' added to it.
            key = CType(msg.WParam.ToInt32, Keys) Or Control.ModifierKeys

            'allow base processing to process this keystroke
            If MyBase.ProcessDialogKey(key) Then Return True

        End If

        Return MyBase.ProcessKeyEventArgs(msg)

    End Function


    Private Sub PaintEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim oCtl As Control = CType(sender, Control)
        Dim oRect As Rectangle

        ' Drawn only while the control holds focus; GotFocusEvent forces the repaint that shows
        ' it.
        If oCtl.Focused Then
            If GetFocusRect(oCtl, e.Graphics, oRect) Then
                ControlPaint.DrawFocusRectangle(e.Graphics, oRect)
            End If
        End If
    End Sub

    Private Sub GotFocusEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not IsControlTabHandled(CType(sender, Control)) Then Exit Sub
        CType(sender, Control).Refresh()
    End Sub

    ''' <summary>
    ''' Orders by TabIndex alone, which is numbered per container, so nested controls interleave
    ''' with top-level ones by raw number. A non-Control argument raises InvalidCastException.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return CType(x, Control).TabIndex.CompareTo(CType(y, Control).TabIndex)
    End Function
End Class
