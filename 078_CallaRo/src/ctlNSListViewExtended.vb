' Extends the WinForms ListView so that native scroll messages and header-control notifications
' become managed events. WndProc lets the base list view process each message first. It then maps
' WM_HSCROLL and WM_VSCROLL to ScrollClick, and maps header codes carried by WM_NOTIFY or
' reflected OCM_NOTIFY to column resize, drag and double-click events. Column index and mouse
' button are read from the notification structure in lParam, and ColumnSizeEventArgs translates
' the button code. For the cancelable events, a handler that sets Cancel makes the message result
' nonzero, which is reported back to the header control.
Option Explicit On
Imports VB6 = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
''' <summary>
''' derived from http://www.vbforums.com/showthread.php?281567-VB6-Event-Handling-with-ListView-Scroll-Events
''' Description:    ListView Extended to trap click events on
'''                 column header and scrollbars
''' </summary>
<Guid("EB9D3127-4CBE-49FF-B048-5E244A693633"), System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust"), System.Security.SecuritySafeCritical()> Public Class ctlNSListViewExtended
    Inherits System.Windows.Forms.ListView
    ''' <summary>
    ''' Used only by IsScrollbarVisible to read the window style bits.
    ''' </summary>
    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As IntPtr, ByVal nIndex As Integer) As Long
    ''' <summary>
    ''' Header notification codes count down from HDN_FIRST, so HDN_BEGINTRACKW is -300 - 26 = -326.
    ''' The A and W pairs are the ANSI and Unicode forms of one notification, and WndProc treats
    ''' both members of a pair alike.
    ''' </summary>
    Const HDN_FIRST As Integer = -300
    Const HDN_BEGINDRAG = (HDN_FIRST - 10)
    Const HDN_ENDDRAG = (HDN_FIRST - 11)
    Const HDN_BEGINTRACKA As Integer = (HDN_FIRST - 6)
    Const HDN_BEGINTRACKW As Integer = (HDN_FIRST - 26)
    Const HDN_ENDTRACKA As Integer = (HDN_FIRST - 7)
    Const HDN_ENDTRACKW As Integer = (HDN_FIRST - 27)
    Const HDN_DIVIDERDBLCLICKA As Integer = (HDN_FIRST - 5)
    Const HDN_DIVIDERDBLCLICKW As Integer = (HDN_FIRST - 25)
    Const HDN_ITEMCHANGING As Integer = (HDN_FIRST - 20)
    Const HDN_ITEMDBLCLICKA As Integer = (HDN_FIRST - 3)
    Const HDN_ITEMDBLCLICKW As Integer = (HDN_FIRST - 23)
    ''' <summary>
    ''' GWL_STYLE selects the style word, and WS_HSCROLL and WS_VSCROLL are the bits
    ''' IsScrollbarVisible tests in it.
    ''' </summary>
    Const GWL_STYLE = -16
    Const WS_HSCROLL = &H100000
    Const WS_VSCROLL = &H200000
    Private Const WM_USER As Integer = &H400
    Private Const WM_NOTIFY = &H4EI
    Const WM_HSCROLL As Integer = &H114
    Const WM_VSCROLL As Integer = &H115
    ''' <summary>
    ''' Reflected notifications arrive with id &amp;H2000 + &amp;H4E = &amp;H204E, so WndProc and
    ''' both GetNotificationHeader functions accept this id as well as WM_NOTIFY.
    ''' </summary>
    Const OCM_BASE As Integer = &H2000
    Const OCM_NOTIFY As Integer = (OCM_BASE + WM_NOTIFY)
    ''' <summary>
    ''' Written to Message.Result only when a handler cancels. It is shared, so every instance
    ''' reuses the same value of 1.
    ''' </summary>
    Shared pTRUE As IntPtr = New IntPtr(1)
    Public Event ColumnResizeBegin As ColumnSizeEventHandler
    Public Event ColumnResizing As ColumnSizeEventHandler
    Public Event ColumnResized As ColumnSizeEventHandler
    Public Event ColumnDragging As ColumnSizeEventHandler
    Public Event ColumnDragged As ColumnSizeEventHandler
    Public Shadows Event ColumnDoubleClick As System.Windows.Forms.ColumnClickEventHandler
    Public Event DividerDoubleClick As System.Windows.Forms.ColumnClickEventHandler
    Public Event ScrollClick As ScrollbarEventHandler

#Region "Managed Events"
    ''' <summary>
    ''' Each of these raises only its matching event; OnScroll raises ScrollClick. A derived class
    ''' can override them to act before the handlers run or to suppress the event.
    ''' </summary>
    Protected Overridable Sub OnColumnResizeBegin(ByVal e As ColumnSizeEventArgs)
        RaiseEvent ColumnResizeBegin(Me, e)
    End Sub
    Protected Overridable Sub OnColumnResizing(ByVal e As ColumnSizeEventArgs)
        RaiseEvent ColumnResizing(Me, e)
    End Sub
    Protected Overridable Sub OnColumnResized(ByVal e As ColumnSizeEventArgs)
        RaiseEvent ColumnResized(Me, e)
    End Sub
    Protected Overridable Sub OnColumnDragging(ByVal e As ColumnSizeEventArgs)
        RaiseEvent ColumnDragging(Me, e)
    End Sub
    Protected Overridable Sub OnColumnDragged(ByVal e As ColumnSizeEventArgs)
        RaiseEvent ColumnDragged(Me, e)
    End Sub
    Protected Overridable Sub OnColumnDoubleClick(ByVal e As ColumnClickEventArgs)
        RaiseEvent ColumnDoubleClick(Me, e)
    End Sub
    Protected Overridable Sub OnDividerDoubleClick(ByVal e As ColumnClickEventArgs)
        RaiseEvent DividerDoubleClick(Me, e)
    End Sub
    Protected Overridable Sub OnScroll(ByVal e As ScrollbarEventArgs)
        RaiseEvent ScrollClick(Me, e)
    End Sub
#End Region 'Managed Events

    ''' <summary>
    ''' The base list view handles each message first, so events fire after native processing. Any
    ''' exception from it is passed on to the caller and that message raises no event.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef oMessage As System.Windows.Forms.Message)

        Try
            MyBase.WndProc(oMessage)
        Catch
            Debug.Assert(False)
            Throw
        End Try

        ' The message id is checked only after base processing, so a Result assigned below
        ' replaces whatever the base list view wrote.
        Select Case oMessage.Msg
            Case WM_HSCROLL
                OnScroll(New ScrollbarEventArgs(ScrollDirection.Horizontal))
            Case WM_VSCROLL
                OnScroll(New ScrollbarEventArgs(ScrollDirection.Vertical))
            Case WM_NOTIFY, OCM_NOTIFY
                Dim nmhdr As NMHDR
                ' Only the NMHDR prefix is read here to get the code. The larger NMHEADER is
                ' marshalled only for the header codes handled below, and any other notification
                ' is ignored.
                nmhdr = NMHDR.GetNotificationHeader(oMessage)
                Select Case nmhdr.code
                    Case HDN_BEGINTRACKA, HDN_BEGINTRACKW
                        Dim nmhead As NMHEADER
                        nmhead = NMHEADER.GetNotificationHeader(oMessage)
                        ' iItem becomes the column index, and iButton is translated to a
                        ' MouseButtons value by the constructor.
                        Dim args As New ColumnSizeEventArgs(nmhead.iItem, nmhead.iButton)

                        OnColumnResizeBegin(args)
                        ' Cancel starts False, so Result keeps the base value unless a handler
                        ' sets it.
                        If args.Cancel Then oMessage.Result = pTRUE
                    Case HDN_ITEMCHANGING
                        Dim nmhead As NMHEADER
                        nmhead = NMHEADER.GetNotificationHeader(oMessage)
                        Dim args As New ColumnSizeEventArgs(nmhead.iItem, nmhead.iButton)

                        OnColumnResizing(args)
                        If args.Cancel Then oMessage.Result = pTRUE
                    Case HDN_ENDTRACKA, HDN_ENDTRACKW
                        Dim nmhead As NMHEADER
                        nmhead = NMHEADER.GetNotificationHeader(oMessage)
                        Dim args As New ColumnSizeEventArgs(nmhead.iItem, nmhead.iButton)

                        OnColumnResized(args)
                        If args.Cancel Then oMessage.Result = pTRUE
                    Case HDN_BEGINDRAG
                        Dim nmhead As NMHEADER
                        nmhead = NMHEADER.GetNotificationHeader(oMessage)
                        Dim args As New ColumnSizeEventArgs(nmhead.iItem, nmhead.iButton)

                        OnColumnDragging(args)
                        If args.Cancel Then oMessage.Result = pTRUE
                    Case HDN_ENDDRAG
                        Dim nmhead As NMHEADER
                        nmhead = NMHEADER.GetNotificationHeader(oMessage)
                        Dim args As New ColumnSizeEventArgs(nmhead.iItem, nmhead.iButton)

                        OnColumnDragged(args)
                        If args.Cancel Then oMessage.Result = pTRUE
                    Case HDN_ITEMDBLCLICKA, HDN_ITEMDBLCLICKW
                        Dim nmhead As NMHEADER
                        nmhead = NMHEADER.GetNotificationHeader(oMessage)
                        ' Double-click events carry only the column index and cannot be cancelled.
                        Dim args As New System.Windows.Forms.ColumnClickEventArgs(nmhead.iItem)
                        OnColumnDoubleClick(args)
                    Case HDN_DIVIDERDBLCLICKA, HDN_DIVIDERDBLCLICKW
                        Dim nmhead As NMHEADER
                        nmhead = NMHEADER.GetNotificationHeader(oMessage)
                        Dim args As New System.Windows.Forms.ColumnClickEventArgs(nmhead.iItem)
                        OnDividerDoubleClick(args)
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' The first three fields match NMHDR, so both structures can be marshalled from the same
    ''' lParam. iItem is the column index and iButton is the native mouse button code.
    ''' </summary>
    Private Structure NMHEADER
        Dim hwndFrom As IntPtr
        Dim idFrom As IntPtr
        Dim code As Integer
        Dim iItem As Integer
        Dim iButton As Integer
        Shared Function GetNotificationHeader(ByVal m As Message) As NMHEADER
            ' For any other message the result is the default structure with every field zero.
            If OCM_NOTIFY = m.Msg OrElse WM_NOTIFY = m.Msg Then
                Return CType(m.GetLParam(GetType(NMHEADER)), NMHEADER)
            Else
                Return Nothing
            End If
        End Function
    End Structure
    ''' <summary>
    ''' NMHDR is the prefix common to every notification and is used only to read the code before
    ''' choosing a case.
    ''' </summary>
    Private Structure NMHDR
        Dim hwndFrom As IntPtr
        Dim idFrom As IntPtr
        Dim code As Integer
        Shared Function GetNotificationHeader(ByVal m As Message) As NMHDR
            If OCM_NOTIFY = m.Msg OrElse WM_NOTIFY = m.Msg Then
                Return CType(m.GetLParam(GetType(NMHDR)), NMHDR)
            Else
                Return Nothing
            End If
        End Function
    End Structure


    ''' Return whether the vertical or horizontal scrollbar will be visible
    ''' True if the scrollbar is visible, else false
    Public Function IsScrollbarVisible(ByVal bVertical As Boolean) As Boolean
        ' Picks the mask for the requested bar, for example &H200000 when bVertical is True.
        Dim sb As Integer = IIf(bVertical, WS_VSCROLL, WS_HSCROLL)
        Dim res As Long = GetWindowLong(Me.Handle, GWL_STYLE)
        ' True only when the bit is set: a style of &H50200000 And &H200000 gives &H200000, so the
        ' vertical bar reports visible. The result reflects the current window style.
        Return ((res And sb) = sb)
    End Function


End Class

Public Delegate Sub ColumnSizeEventHandler(ByVal sender As Object, ByVal e As ColumnSizeEventArgs)

Public Class ColumnSizeEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Dim mnColumnIndex As Integer
    Dim moButton As MouseButtons
    ''' <summary>
    ''' Native button codes 0, 1 and 2 map to Left, Right and Middle; any other value, such as 5,
    ''' gives None.
    ''' </summary>
    Sub New(ByVal index As Integer, ByVal button As Integer)
        mnColumnIndex = index
        Select Case button
            Case 0
                moButton = System.Windows.Forms.MouseButtons.Left
            Case 1
                moButton = System.Windows.Forms.MouseButtons.Right
            Case 2
                moButton = System.Windows.Forms.MouseButtons.Middle
            Case Else
                moButton = System.Windows.Forms.MouseButtons.None
        End Select
    End Sub

    Public ReadOnly Property Column() As Integer
        Get
            Return mnColumnIndex
        End Get
    End Property

    Public ReadOnly Property Button() As MouseButtons
        Get
            Return moButton
        End Get
    End Property
End Class

Public Delegate Sub ScrollbarEventHandler(ByVal sender As Object, ByVal e As ScrollbarEventArgs)

''' <summary>
''' Carries only which scrollbar's message arrived. It does not derive from EventArgs and has no
''' Cancel, so WndProc reads nothing back from it.
''' </summary>
Public Class ScrollbarEventArgs

    Public Sub New(ByVal Direction As ScrollDirection)
        Me.Direction = Direction
    End Sub


    Private m_Direction As ScrollDirection

    Public Property Direction() As ScrollDirection
        Get
            Return m_Direction
        End Get
        Set(ByVal Value As ScrollDirection)
            m_Direction = Value
        End Set
    End Property

End Class
