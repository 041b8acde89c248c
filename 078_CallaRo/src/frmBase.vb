' Base Windows Form that registers itself for pointer updates with the shared mouse object goMouse
' when it loads and unregisters when it closes. Load registers first, then sets DPI scaling, then
' calls the overridable InitializeNSComponents and TranslateForm, so derived forms build and
' translate their controls in that order. Pointer updates may arrive on another thread and are
' marshalled to the form's UI thread before the cursor changes. The form also exposes its handle,
' position, size, client area and window state through IWindowInfo, and mbClosed records closing
' so callers can ask IsFormClosed.
Imports System.ComponentModel

Public Class frmBase
    Implements INSMouseCB, IWindowInfo

    ''' <summary>
    ''' Shared by all frmBase instances, so each registration key gets a distinct suffix.
    ''' </summary>
    Private Shared mnUniqueID As Integer
    Protected mnCustomWindowHandle As Integer
    Protected mnWindowID As Int16
    ''' <summary>
    ''' True only between AddNotify and RemoveNotify, so the close handler never removes a
    ''' registration that was not made.
    ''' </summary>
    Private mbAddNotify As Boolean
    Private msUniqueID As String
    Protected mbClosed As Boolean
    Protected mbBlockReadOnly As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        SetIcon()
        mbClosed = False
    End Sub

#Region "Public Sub SetIcon()"

    ''' <summary>
    ''' Loads the embedded "CallaRo.Form.ico" as the form icon. It is called from both the
    ''' constructor and Load, and any failure leaves the current icon.
    ''' </summary>
    Sub SetIcon()
        Dim recStream As System.IO.Stream
        Dim oLib As New CBaseLib
        ' InStr with Text comparison ignores case, so any command line containing "autobuilder"
        ' skips the icon.
        If InStr(Command(), "AutoBuilder", CompareMethod.Text) > 0 Then Exit Sub
        Try
            recStream = oLib.GetType.Assembly.GetManifestResourceStream("CallaRo.Form.ico")
            Icon = New Drawing.Icon(recStream)
        Catch ex As Exception
        End Try
    End Sub

#End Region 'SetIcon - ok 20040315

    Protected Overridable Sub InitializeNSComponents()

    End Sub

    Public Overridable Property BlockReadOnly As Boolean
        Get
            Return mbBlockReadOnly
        End Get
        Set(value As Boolean)
            mbBlockReadOnly = value
        End Set
    End Property

    Protected Overridable Sub TranslateForm()

    End Sub

    Public Sub TestTranslation()
        TranslateForm()

    End Sub

    Private Sub frmBase_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        SetIcon()

        ' Designer instances and runs without a mouse object are not registered, so they receive
        ' no pointer updates.
        If Not DesignMode And goMouse IsNot Nothing Then
            ' For example, the first form named "frmMain" registers as "frmMain_0" and the next
            ' form loaded registers with suffix 1.
            msUniqueID = Me.Name & "_" & mnUniqueID
            goMouse.AddNotify(Me, msUniqueID)
            mbAddNotify = True
            mnUniqueID += 1
        End If

        Me.AutoScaleMode = AutoScaleMode.Dpi
        InitializeNSComponents()

        TranslateForm()

    End Sub

    ''' <summary>
    ''' Only a form that registered clears its registration and sets mbClosed here; an unregistered
    ''' form closed this way keeps mbClosed False.
    ''' </summary>
    Private Sub frmBase_Closed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If mbAddNotify AndAlso Not DesignMode AndAlso goMouse IsNot Nothing Then
            goMouse.RemoveNotify(msUniqueID)
            mbClosed = True
            mbAddNotify = False
        End If
    End Sub

#Region "Public Sub UpdatePointer(nPointer as enuMousePointers)"

    Public Sub UpdatePointer(ByVal nPointer As enuMousePointers) Implements INSMouseCB.UpdatePointer

        ' Ignores updates until the window handle exists, because Invoke and InvokeRequired need a
        ' handle.
        If Me.IsHandleCreated = False Then Exit Sub
        If Me.InvokeRequired Then
            ' Invoke blocks the calling thread until the UI thread has set the cursor.
            Me.Invoke(New delSetMousePointer(AddressOf SetMousePointer), nPointer)
        Else
            SetMousePointer(nPointer)
        End If
    End Sub

    Private Delegate Sub delSetMousePointer(nPointer As enuMousePointers)
    Private Sub SetMousePointer(nPointer As enuMousePointers)
        Cursor = ConvertMousePointerToCursor(nPointer)
    End Sub

    ''' <summary>
    ''' Both enuCustom and any unlisted value map to Cursors.Default.
    ''' </summary>
    Public Shared Function ConvertMousePointerToCursor(nPointer As enuMousePointers) As Cursor

        Select Case nPointer
            Case enuMousePointers.enuArrow
                Return Cursors.Arrow
            Case enuMousePointers.enuArrowHourGlass
                Return Cursors.AppStarting
            Case enuMousePointers.enuArrowQuestion
                Return Cursors.Help
            Case enuMousePointers.enuCrossHair
                Return Cursors.Cross
            Case enuMousePointers.enuCustom
                Return Cursors.Default
            Case enuMousePointers.enuDefault
                Return Cursors.Default
            Case enuMousePointers.enuHourGlass
                Return Cursors.WaitCursor
            Case enuMousePointers.enuUpArrow
                Return Cursors.UpArrow
            Case enuMousePointers.enuIBeam
                Return Cursors.IBeam
            Case enuMousePointers.enuNoDrop
                Return Cursors.No
            Case enuMousePointers.enuSizeAll
                Return Cursors.SizeAll
            Case enuMousePointers.enuSizeNESW
                Return Cursors.SizeNESW
            Case enuMousePointers.enuSizeNS
                Return Cursors.SizeNS
            Case enuMousePointers.enuSizeNWSE
                Return Cursors.SizeNWSE
            Case enuMousePointers.enuSizeWE
                Return Cursors.SizeWE
            Case Else
                Return Cursors.Default
        End Select

    End Function 'ConvertMousePointerToCursor - ok 20040401

    ''' <summary>
    ''' The first matching Case wins, so Cursors.Default returns enuCustom, and any unlisted cursor
    ''' returns enuDefault; enuDefault passed through both converters comes back as enuCustom.
    ''' </summary>
    Public Shared Function ConvertCursorToMousePointer(oCursor As Cursor) As enuMousePointers

        Select Case oCursor
            Case Cursors.Arrow
                Return enuMousePointers.enuArrow
            Case Cursors.AppStarting
                Return enuMousePointers.enuArrowHourGlass
            Case Cursors.Help
                Return enuMousePointers.enuArrowQuestion
            Case Cursors.Cross
                Return enuMousePointers.enuCrossHair
            Case Cursors.Default
                Return enuMousePointers.enuCustom
            Case Cursors.Default
                Return enuMousePointers.enuDefault
            Case Cursors.WaitCursor
                Return enuMousePointers.enuHourGlass
            Case Cursors.UpArrow
                Return enuMousePointers.enuUpArrow
            Case Cursors.IBeam
                Return enuMousePointers.enuIBeam
            Case Cursors.No
                Return enuMousePointers.enuNoDrop
            Case Cursors.SizeAll
                Return enuMousePointers.enuSizeAll
            Case Cursors.SizeNESW
                Return enuMousePointers.enuSizeNESW
            Case Cursors.SizeNS
                Return enuMousePointers.enuSizeNS
            Case Cursors.SizeNWSE
                Return enuMousePointers.enuSizeNWSE
            Case Cursors.SizeWE
                Return enuMousePointers.enuSizeWE
            Case Else
                Return enuMousePointers.enuDefault
        End Select

    End Function

#End Region 'Public Sub UpdatePointer(nPointer as enuMousePointers) - ok 20040401

    ''' <summary>
    ''' Converts the native handle to a 32-bit integer for IWindowInfo callers.
    ''' </summary>
    Private ReadOnly Property IWindowInfo_Handle As Integer Implements IWindowInfo.Handle
        Get
            Return Me.Handle.ToInt32
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Left As Integer Implements IWindowInfo.Left
        Get
            Return Me.Left
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Top As Integer Implements IWindowInfo.Top
        Get
            Return Me.Top
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Width As Integer Implements IWindowInfo.Width
        Get
            Return Me.Width
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_Height As Integer Implements IWindowInfo.Height
        Get
            Return Me.Height
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_ScaleLeft As Integer Implements IWindowInfo.ScaleLeft
        Get
            Return ClientRectangle.Left
        End Get
    End Property

    ''' <summary>
    ''' Moves the top of the usable area below the main menu, e.g. client top 0 with a 24-pixel menu
    ''' gives 24.
    ''' </summary>
    Private ReadOnly Property IWindowInfo_ScaleTop As Integer Implements IWindowInfo.ScaleTop
        Get
            If MainMenuStrip Is Nothing Then
                Return ClientRectangle.Top
            Else
                Return ClientRectangle.Top + MainMenuStrip.Height
            End If
        End Get
    End Property

    Private ReadOnly Property IWindowInfo_ScaleWidth As Integer Implements IWindowInfo.ScaleWidth
        Get
            Return ClientRectangle.Width
        End Get
    End Property

    ''' <summary>
    ''' Takes the main menu's height off the client height, e.g. 400 - 24 = 376, matching the top
    ''' offset above.
    ''' </summary>
    Private ReadOnly Property IWindowInfo_ScaleHeight As Integer Implements IWindowInfo.ScaleHeight
        Get
            If MainMenuStrip Is Nothing Then
                Return ClientRectangle.Height
            Else
                Return ClientRectangle.Height - MainMenuStrip.Height
            End If
        End Get
    End Property

    ''' <summary>
    ''' Passes the FormWindowState value as a Short: 0 normal, 1 minimized, 2 maximized.
    ''' </summary>
    Private Property IWindowInfo_WindowState As Short Implements IWindowInfo.WindowState
        Get
            Return CShort(Me.WindowState)
        End Get
        Set(value As Short)
            Me.WindowState = CType(value, FormWindowState)
        End Set
    End Property

    Private Sub IWindowInfo_Refresh() Implements IWindowInfo.Refresh
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Sets the flag before closing, so IsFormClosed reads True from here on, including inside the
    ''' close events.
    ''' </summary>
    Private Sub IWindowInfo_Close() Implements IWindowInfo.Close
        mbClosed = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' Moves first and then resizes, two separate changes to the window.
    ''' </summary>
    Private Sub IWindowInfo_MoveIt(nLeft As Integer, nTop As Integer, nWidth As Integer, nHeight As Integer) Implements IWindowInfo.MoveIt
        Me.Location = New Point(nLeft, nTop)
        Me.Size = New Size(nWidth, nHeight)
    End Sub

    ''' <summary>
    ''' Stored only; the caller assigns the ID and reads it back.
    ''' </summary>
    Private Property IWindowInfo_WindowID As Short Implements IWindowInfo.WindowID
        Get
            Return mnWindowID
        End Get
        Set(value As Short)
            mnWindowID = value
        End Set
    End Property

    Private ReadOnly Property IWindowInfo_IsFormClosed As Boolean Implements IWindowInfo.IsFormClosed
        Get
            Return mbClosed
        End Get
    End Property
End Class
