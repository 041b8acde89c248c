' Keeps a stack of mouse-pointer states for nested busy/done pairs. Each change goes to an
' attached form and to registered callback objects. The class also relays progress-status calls to
' a separate IOTProcessStatus object, moving each call onto the thread of gfrmThreadSynch when
' needed. HourGlass, Pointer and MouseIcon push an entry, done pops one, and UpdateMouse applies
' whatever entry is on top; Dragging and DropSupported build on that push and pop to show a drag
' cursor or a no-drop pointer. The status members follow one pattern: do nothing without
' moProcess, re-enter through gfrmThreadSynch when InvokeRequired, otherwise forward to moProcess.
' A small clipboard class at the end reads and writes plain text and comma-separated text.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports System.IO
Imports System.Windows.Forms


''' <Summary>modBusy.bas - Common Mouse pointer setting
'''
''' Example usage:
'''     Mouse.HourGlass
'''         'Long asynchronous activity.
'''     Mouse.Done
''' </Summary>
<Microsoft.VisualBasic.ComClass("9E629609-9882-492D-B35B-23DED35505BE", "636BADD4-3316-48EC-83E3-BAA251A772CB")>
Public Class CBusy
    Implements INSMouse, IOTProcessStatus

    'Time in milliseconds to wait for the calling thread to timeout
    Const TIMEOUT As Integer = 30000
    ''' <summary>
    ''' Highest stack index; maMouse is declared with bound MAX_DEPTH, so it has 501 entries, with
    ''' index 0 holding the default pointer and 1 to 500 holding nested pushes.
    ''' </summary>
    Const MAX_DEPTH As Integer = 500

    ''' <summary>
    ''' Form whose MousePointer is driven by UpdateMouse and Reset; while it is Nothing, only the
    ''' registered callbacks see pointer changes.
    ''' </summary>
    Private mfrmMouseForm As INSMouseForm
    ''' <summary>
    ''' Index of the top of the pointer stack; 0 means nothing is pushed, which is what IsBusy
    ''' reports.
    ''' </summary>
    Private mnIndex As Integer
    ''' <summary>
    ''' Pointer stack; entries above mnIndex are stale and get overwritten by the next push, and
    ''' done clears only the icon of the entry it pops.
    ''' </summary>
    Private maMouse(MAX_DEPTH) As MouseType
    ''' <summary>
    ''' Whether a drag is in progress; DropSupported changes touch the stack only while this is
    ''' True.
    ''' </summary>
    Private mbDragging As Boolean
    Private mbDropSupported As Boolean
    ''' <summary>
    ''' When True, the push and pop members and UpdateMouse return at once, leaving the stack and
    ''' the shown pointer frozen.
    ''' </summary>
    Private mbLocked As Boolean
    ''' <summary>
    ''' Callbacks keyed by a caller-chosen string; each is told the top pointer on every
    ''' UpdateMouse.
    ''' </summary>
    Private mcolCBObjects As SortedList(Of String, CallaRo.INSMouseCB)
    ''' <summary>
    ''' Symbol masked out of ProcessMajor text in InstantAudit mode; while it is empty no masking
    ''' happens.
    ''' </summary>
    Private msGameSymbol As String = ""
    ''' <summary>
    ''' Cursor built from the drag resource; ReleaseDragCursor disposes it once it is no longer the
    ''' icon on top of the stack.
    ''' </summary>
    Private moDragCursor As Cursor

    ''' <summary>
    ''' Status target every IOTProcessStatus member forwards to; while it is Nothing those members
    ''' do nothing and getters return their defaults.
    ''' </summary>
    Private moProcess As IOTProcessStatus
    ''' <summary>
    ''' When True, ProcessMajor writes are dropped, both in the interface setter and in
    ''' ProcessMajorSet.
    ''' </summary>
    Private mbProcessMajorLocked As Boolean

    ''' <summary>
    ''' One stack entry: the pointer shape, plus the cursor meant for the nsCustom shape.
    ''' </summary>
    Private Structure MouseType
        Dim nMousePointer As CallaRo.enuMousePointers
        Dim icMouseIcon As Cursor
    End Structure


    ''' <summary>
    ''' Starts with only the base entry set to the default pointer; no form is touched until
    ''' MouseForm is set and a change occurs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        mcolCBObjects = New SortedList(Of String, INSMouseCB)

        mnIndex = 0
        maMouse(0).nMousePointer = enuMousePointers.nsDefault
    End Sub


    ''' <summary>
    ''' Applies the top stack entry to the form, then hands the same pointer to every registered
    ''' callback in the SortedList's key order.
    ''' </summary>
    Private Sub UpdateMouse()
        If mbLocked = True Then Exit Sub
        With maMouse(mnIndex)
            If (mfrmMouseForm Is Nothing) = False Then
                If mfrmMouseForm.MousePointer <> .nMousePointer Then mfrmMouseForm.MousePointer = .nMousePointer
                If .nMousePointer = enuMousePointers.nsCustom Then '99
                End If
            End If

            'Continue to trigger it all the way back to the default
            If mnIndex = 0 Then
                ' At the base level the form is set again from entry 0 without the change check,
                ' so popping the last busy level always re-applies the default.
                If (mfrmMouseForm Is Nothing) = False Then mfrmMouseForm.MousePointer = maMouse(0).nMousePointer
            End If

            Dim CB_Object As INSMouseCB
            ' Callbacks hear the top pointer even when no form is attached, but not while locked,
            ' since the method has already returned by then.
            For Each CB_Object In mcolCBObjects.Values
                CB_Object.UpdatePointer(maMouse(mnIndex).nMousePointer)
            Next
        End With
    End Sub

    Private Sub ReleaseDragCursor()
        ' Callers pop with done first, so the comparison is against the level below the drag
        ' entry. Example: at index 3 with the drag cursor on top, done clears entry 3 and drops to
        ' 2, entry 2 does not hold the cursor, so it is disposed and the field cleared. If done
        ' did not pop, as while locked, the cursor is still on top and is kept.
        If (moDragCursor Is Nothing) = False AndAlso (moDragCursor Is maMouse(mnIndex).icMouseIcon) = False Then
            moDragCursor.Dispose()
            moDragCursor = Nothing
        End If
    End Sub

    ''' <Summary>Default mouse pointer for Busy/Done nesting.
    ''' </Summary>
    Property DefaultMousePointer() As enuMousePointers
        Get
            ' Entry 0 is the pointer shown once every busy level has been popped.
            Return maMouse(0).nMousePointer
        End Get

        Set(ByVal nPointer As enuMousePointers)
            maMouse(0).nMousePointer = nPointer
            ' The change shows at once only when nothing is pushed; otherwise it appears when the
            ' stack unwinds back to 0.
            If mnIndex = 0 Then UpdateMouse()
        End Set
    End Property

    ''' <Summary>Resets the busy stack.
    ''' </Summary>
    Sub Reset()
        ' Drops all nesting in one step; entries above 0 keep their old values until later pushes
        ' overwrite them.
        mnIndex = 0
        ' The base entry is also restored, discarding any earlier DefaultMousePointer setting.
        maMouse(0).nMousePointer = enuMousePointers.nsDefault
        ' Sets the form directly instead of calling UpdateMouse, so registered callbacks are not
        ' told of the reset and mbLocked is not checked.
        If (mfrmMouseForm Is Nothing) = False Then mfrmMouseForm.MousePointer = enuMousePointers.nsDefault
    End Sub

    ''' <Summary>Marks the end of an asynchronous operation and resets
    '''             the mouse cursor to default.
    ''' </Summary>
    Sub done()
        If mbLocked Then Exit Sub
        ' At index 0 nothing is popped, but UpdateMouse still runs and re-applies the default
        ' pointer.
        If mnIndex > 0 Then
            ' Clearing the icon means the stack no longer refers to that cursor, which lets
            ' ReleaseDragCursor dispose it.
            maMouse(mnIndex).icMouseIcon = Nothing
            mnIndex = mnIndex - 1
        End If
        UpdateMouse()
    End Sub

    ''' <Summary>Mark the start of an asynchronous operation and toggles
    '''             cursor to show an HourGlass.
    ''' </Summary>
    Sub Busy()
        If mbLocked Then Exit Sub
        HourGlass()
    End Sub

    ReadOnly Property IsBusy() As Boolean
        Get
            ' True whenever any push is outstanding, whatever pointer that push set.
            Return mnIndex > 0
        End Get
    End Property

    Sub HourGlass()
        If mbLocked Then Exit Sub
        ' At depth 500 the push is ignored and the pointer stays as it was.
        If mnIndex < MAX_DEPTH Then
            mnIndex = mnIndex + 1
            maMouse(mnIndex).nMousePointer = enuMousePointers.nsHourglass
            UpdateMouse()
        End If
    End Sub

    ''' <Summary>Nests the Busy-Done pairs and sets the mouse to
    '''             the given pointer shape.
    ''' </Summary>
    Property Pointer() As enuMousePointers
        Get
            ' Reading returns the top shape, but writing pushes a new level rather than replacing
            ' it, so every set needs a matching done.
            Return maMouse(mnIndex).nMousePointer
        End Get
        Set(ByVal nMousePointer As enuMousePointers)
            If mbLocked Then Exit Property
            If mnIndex < MAX_DEPTH Then
                mnIndex = mnIndex + 1
                maMouse(mnIndex).nMousePointer = nMousePointer
                UpdateMouse()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set the current mouse icon.
    ''' </summary>
    ''' <param name="oIcon">Cursor</param>
    Property MouseIcon() As Cursor
        Get
            Return maMouse(mnIndex).icMouseIcon
        End Get
        Set(ByVal oIcon As Cursor)
            If mbLocked Then Exit Property
            If mnIndex < MAX_DEPTH Then
                mnIndex = mnIndex + 1
                ' nsCustom marks this entry as using icMouseIcon; the cursor object itself is
                ' held, so it must stay alive until the matching done.
                maMouse(mnIndex).nMousePointer = enuMousePointers.nsCustom '99
                maMouse(mnIndex).icMouseIcon = oIcon
                UpdateMouse()
            End If
        End Set
    End Property

    ''' <Summary>
    ''' Set and change the mouse icon based on if you are dragging or not.
    ''' </Summary>
    ''' <value>Boolean</value>
    Property Dragging() As Boolean
        Get
            Return mbDragging
        End Get
        Set(ByVal bDragging As Boolean)
            ' Only a real change acts, so setting the same value twice does not push or pop an
            ' extra level.
            If mbDragging <> bDragging Then
                If bDragging Then
                    ' Starting a drag pushes exactly one level: the resource cursor when a drop is
                    ' possible, nsNoDrop otherwise.
                    If mbDropSupported Then
                        Dim oBinSymbol As New MemoryStream(My.Resources.FL_DragSymbolCursor)
                        moDragCursor = New Cursor(oBinSymbol)
                        MouseIcon = moDragCursor
                        oBinSymbol.Dispose()
                    Else
                        Pointer = enuMousePointers.nsNoDrop '12
                    End If
                Else
                    ' Ending a drag pops that one level before releasing the cursor, because
                    ' ReleaseDragCursor checks the new top entry.
                    done()
                    ReleaseDragCursor()
                End If
                mbDragging = bDragging
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indicates if the mouse is over a location that can accept a drop.
    ''' </summary>
    Property DropSupported() As Boolean
        Get
            Return mbDropSupported
        End Get
        Set(ByVal bDropSupported As Boolean)
            ' Only while dragging does a change swap the pointer: the current drag level is popped
            ' and a new one pushed, so the stack depth stays the same. Outside a drag only the
            ' flag is stored, and it takes effect at the next drag start.
            If mbDragging = True And mbDropSupported <> bDropSupported Then
                done()
                ReleaseDragCursor()
                If bDropSupported Then
                    Dim oBinSymbol As New MemoryStream(My.Resources.FL_DragSymbolCursor)
                    moDragCursor = New Cursor(oBinSymbol)
                    MouseIcon = moDragCursor
                    oBinSymbol.Dispose()
                Else
                    Pointer = enuMousePointers.nsNoDrop
                End If
            End If
            mbDropSupported = bDropSupported
        End Set
    End Property

    ''' <Summary>Sets the form that's being affected by the arrow-cursor-settings
    '''             in Busy-Done pairs.
    ''' </Summary>
    Property MouseForm() As INSMouseForm
        Get
            Return mfrmMouseForm
        End Get
        Set(ByVal frmForm As INSMouseForm)
            mfrmMouseForm = frmForm
        End Set
    End Property


    Sub AddNotify(ByVal oMouseCB As INSMouseCB, ByVal sKey As String)
        ' A duplicate key keeps the existing callback and drops the new one without an error; a
        ' new callback hears nothing until the next UpdateMouse.
        If mcolCBObjects.ContainsKey(sKey) Then
            'ERROR
        Else
            mcolCBObjects.Add(sKey, oMouseCB)
        End If
    End Sub

    Sub RemoveNotify(ByVal sKey As String)
        ' An unknown key is ignored.
        If mcolCBObjects.ContainsKey(sKey) Then
            mcolCBObjects.Remove(sKey)
        Else
            'No Key; so no item
        End If
    End Sub


    ''' <summary>
    ''' The status object the IOTProcessStatus members forward to; it is set and read without any
    ''' thread marshaling.
    ''' </summary>
    Property UIProcessStatus() As IOTProcessStatus
        Get
            Return moProcess
        End Get

        Set(ByVal oUIProcessStatus As IOTProcessStatus)
            moProcess = oUIProcessStatus
        End Set
    End Property

    ' ProcessMajor
    '   [IOTProcessStatus.ProcessMajor]
    '   [WARNING!  Multi-thread safe]
    Property ProcessMajor() As String
        Get
            Return ProcessMajorGet()
        End Get
        Set(ByVal sProcessMajor As String)
            ProcessMajorSet(sProcessMajor)
        End Set
    End Property

    Private Function ProcessMajorGet() As String
        If (moProcess Is Nothing) = False Then
            ' Off the synch thread it calls itself again through InvokeSafe with TIMEOUT and an
            ' empty string as the default result; on the synch thread it reads moProcess directly.
            If gfrmThreadSynch.InvokeRequired Then
                Return CStr(gfrmThreadSynch.InvokeSafe(New modDelegates.DelegateGetString(AddressOf ProcessMajorGet), New Object() {}, TIMEOUT, ""))
            Else
                Return moProcess.ProcessMajor
            End If
        Else
            Return ""
        End If
    End Function

    Private Sub ProcessMajorSet(ByVal sProcessMajor As String)
        If (moProcess Is Nothing) = False AndAlso mbProcessMajorLocked = False Then
            ' Writes are posted with BeginInvoke, so the caller does not wait and an immediate
            ' read may still see the old text. The lock is checked on the calling thread and again
            ' when the posted call runs.
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.BeginInvoke(New modDelegates.DelegateThreadSynchSubString(AddressOf ProcessMajorSet), New Object() {sProcessMajor})
            Else
                If goGlobals.Mode = enuMode.InstantAudit Then
                    If msGameSymbol.Length > 0 Then
                        ' Example with msGameSymbol ABC: 'Reading ABC file' becomes 'Reading Game
                        ' Symbol file' and 'ABC: 12 rows' becomes 'Game Symbol: 12 rows'. 'ABC
                        ' file' at the very start stays unchanged, because the first pattern needs
                        ' a space on each side.
                        sProcessMajor = Replace(sProcessMajor, " " & msGameSymbol & " ", " Game Symbol ")
                        sProcessMajor = Replace(sProcessMajor, msGameSymbol & ": ", "Game Symbol: ")
                    End If
                End If

                ' Assigns only when the text differs, so repeated identical updates do not reach
                ' the status object.
                If moProcess.ProcessMajor <> sProcessMajor Then moProcess.ProcessMajor = sProcessMajor
            End If
        End If
    End Sub

    ' ProcessMajorPercent
    '   [IOTProcessStatus.ProcessPercent]
    '   [WARNING!  Multi-thread safe]
    Property ProcessMajorPercent() As Single
        Get
            Return ProcessMajorPercentGet()
        End Get
        Set(ByVal fProcessMajorPercent As Single)
            ProcessMajorPercentSet(fProcessMajorPercent)
        End Set
    End Property

    Private Function ProcessMajorPercentGet() As Single
        If (moProcess Is Nothing) = False Then
            ' Same pattern as ProcessMajorGet, with 0 as the default result when the call is
            ' marshaled.
            If gfrmThreadSynch.InvokeRequired Then
                Return CSng(gfrmThreadSynch.InvokeSafe(New modDelegates.DelegateGetSingle(AddressOf ProcessMajorPercentGet), New Object() {}, TIMEOUT, CSng(0)))
            Else
                Return moProcess.ProcessPercent
            End If
        Else
            Return 0
        End If
    End Function

    Private Sub ProcessMajorPercentSet(ByVal fProcessMajorPercent As Single)
        If (moProcess Is Nothing) = False Then
            ' Posted without waiting; unlike ProcessMajorSet, no masking or lock applies to
            ' percentages.
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.BeginInvoke(New modDelegates.DelegateThreadSynchSubSingle(AddressOf ProcessMajorPercentSet), New Object() {fProcessMajorPercent})
            Else
                moProcess.ProcessPercent = fProcessMajorPercent
            End If
        End If
    End Sub

    ''' <summary>
    ''' The private members from here map INSMouse onto the public members above, so interface
    ''' callers get the same lock and stack rules.
    ''' </summary>
    Private Sub BusyInterface() Implements INSMouse.Busy
        Busy()
    End Sub

    Private Sub DoneInterface() Implements INSMouse.Done
        done()
    End Sub

    Private Property MouseIconInterface() As Cursor Implements INSMouse.MouseIcon
        Get
            Return MouseIcon
        End Get
        Set(ByVal Value As Cursor)
            MouseIcon = Value
        End Set
    End Property

    Private Sub ResetInterface() Implements INSMouse.Reset
        Reset()
    End Sub

    Private Sub HourGlassInterface() Implements INSMouse.HourGlass
        HourGlass()
    End Sub

    Private Property DefaultMousePointerInterface() As enuMousePointers Implements INSMouse.DefaultMousePointer
        Get
            Return DefaultMousePointer
        End Get
        Set(ByVal Value As enuMousePointers)
            DefaultMousePointer = Value
        End Set
    End Property

    Private Property PointerInterface() As enuMousePointers Implements INSMouse.Pointer
        Get
            Return Pointer
        End Get
        Set(ByVal Value As enuMousePointers)
            Pointer = Value
        End Set
    End Property

    Private Property DraggingInterface() As Boolean Implements INSMouse.Dragging
        Get
            Return Dragging
        End Get
        Set(ByVal Value As Boolean)
            Dragging = Value
        End Set
    End Property

    Private Property DropSupportedInterface() As Boolean Implements INSMouse.DropSupported
        Get
            Return DropSupported
        End Get
        Set(ByVal value As Boolean)
            DropSupported = value
        End Set
    End Property

    Private Sub AddNotifyInterface(ByVal oMouseCB As INSMouseCB, ByVal sKey As String) Implements INSMouse.AddNotify
        AddNotify(oMouseCB, sKey)
    End Sub

    Private Sub RemoveNotifyInterface(ByVal sKey As String) Implements INSMouse.RemoveNotify
        RemoveNotify(sKey)
    End Sub


    ' Locked
    '   security flag; when enabled, HourGlass and Done ignore their calls.
    Private Property Locked() As Boolean Implements INSMouse.Locked
        Get
            Return mbLocked
        End Get
        Set(ByVal bLocked As Boolean)
            ' Besides HourGlass and done, the flag also stops Busy, the Pointer and MouseIcon
            ' setters and UpdateMouse; Reset and the entry-0 write in DefaultMousePointer still
            ' run.
            mbLocked = bLocked
        End Set
    End Property

    Private Sub IOTProcessStatus_AnalyzeTime(ByVal nNumMiliSeconds As Integer) Implements IOTProcessStatus.AnalyzeTime
        If (moProcess Is Nothing) = False Then
            ' Posted without waiting; the time is passed through unchanged.
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.BeginInvoke(New modDelegates.DelegateThreadSynchSubInteger(AddressOf IOTProcessStatus_AnalyzeTime), New Object() {nNumMiliSeconds})
            Else
                moProcess.AnalyzeTime(nNumMiliSeconds)
            End If
        End If
    End Sub

    Private Sub IOTProcessStatus_PatternsTime(ByVal nNumMiliSeconds As Integer) Implements IOTProcessStatus.PatternsTime
        If (moProcess Is Nothing) = False Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.BeginInvoke(New modDelegates.DelegateThreadSynchSubInteger(AddressOf IOTProcessStatus_PatternsTime), New Object() {nNumMiliSeconds})
            Else
                moProcess.PatternsTime(nNumMiliSeconds)
            End If
        End If
    End Sub

    ' CancelProcess
    '   [IOTProcessStatus.CancelProcess]
    '   [WARNING!  Multi-thread safe]
    Private Sub IOTProcessStatus_CancelProcess() Implements IOTProcessStatus.CancelProcess
        If (moProcess Is Nothing) = False Then
            ' Cancel goes through InvokeSafe with TIMEOUT rather than BeginInvoke, unlike the time
            ' and text notifications.
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.InvokeSafe(New modDelegates.DelegateThreadSynchSub(AddressOf IOTProcessStatus_CancelProcess), New Object() {}, TIMEOUT, Nothing)
            Else
                moProcess.CancelProcess()
            End If
        End If
    End Sub

    ' DebugStats
    '   [IOTProcessStatus.DebugStats]
    '   [WARNING!  Multi-thread safe]
    Private Sub IOTProcessStatus_DebugStats(ByVal sStats As String) Implements IOTProcessStatus.DebugStats
        If (moProcess Is Nothing) = False Then
            If gfrmThreadSynch.InvokeRequired Then
                ' Posted without waiting, like the other text notifications.
                gfrmThreadSynch.BeginInvoke(New modDelegates.DelegateThreadSynchSubString(AddressOf IOTProcessStatus_DebugStats), New Object() {sStats})
            Else
                moProcess.DebugStats(sStats)
            End If
        End If
    End Sub

    ' ProcessError
    '   [IOTProcessStatus.ProcessError]
    '   [WARNING!  Multi-thread safe]
    Private Sub IOTProcessStatus_ProcessError(ByVal sErrorMessage As String) Implements IOTProcessStatus.ProcessError
        If (moProcess Is Nothing) = False Then
            If gfrmThreadSynch.InvokeRequired Then
                ' Posted without waiting, so the error reaches moProcess only after the synch
                ' thread processes it.
                gfrmThreadSynch.BeginInvoke(New modDelegates.DelegateThreadSynchSubString(AddressOf IOTProcessStatus_ProcessError), New Object() {sErrorMessage})
            Else
                moProcess.ProcessError(sErrorMessage)
            End If
        End If
    End Sub

    ' ProcessIsCancelable
    '   [IOTProcessStatus.ProcessIsCancelable]
    '   [WARNING!  Multi-thread safe]
    Private Property ProcessIsCancelable() As Boolean Implements IOTProcessStatus.ProcessIsCancelable
        Get
            Return ProcessIsCancelableGet()
        End Get
        Set(ByVal bCancelable As Boolean)
            ProcessIsCancelableSet(bCancelable)
        End Set
    End Property

    Private Function ProcessIsCancelableGet() As Boolean
        Dim bIsCancelable As Boolean

        If (moProcess Is Nothing) = False Then
            ' With no status object, the function exits early and returns False, the Boolean
            ' default.
            If gfrmThreadSynch.InvokeRequired Then
                bIsCancelable = CBool(gfrmThreadSynch.InvokeSafe(New modDelegates.DelegateGetBoolean(AddressOf ProcessIsCancelableGet), New Object() {}, TIMEOUT, False))
            Else
                bIsCancelable = moProcess.ProcessIsCancelable
            End If
        Else
            Exit Function
        End If
        Return bIsCancelable
    End Function

    Private Sub ProcessIsCancelableSet(ByVal bCancelable As Boolean)
        If (moProcess Is Nothing) = False Then
            If gfrmThreadSynch.InvokeRequired Then
                ' The cancelable and canceled setters go through InvokeSafe with TIMEOUT instead
                ' of BeginInvoke.
                gfrmThreadSynch.InvokeSafe(New modDelegates.DelegateThreadSynchSubBoolean(AddressOf ProcessIsCancelableSet), New Object() {bCancelable}, TIMEOUT, False)
            Else
                moProcess.ProcessIsCancelable = bCancelable
            End If
        End If
    End Sub

    ' ProcessIsCanceled
    '   [IOTProcessStatus.ProcessIsCanceled]
    '   [WARNING!  Multi-thread safe]
    Private Property ProcessIsCanceled() As Boolean Implements IOTProcessStatus.ProcessIsCanceled
        Get
            Return ProcessIsCanceledGet()
        End Get
        Set(ByVal bCancelled As Boolean)
            ProcessIsCanceledSet(bCancelled)
        End Set
    End Property

    Private Function ProcessIsCanceledGet() As Boolean
        If (moProcess Is Nothing) = False Then
            If gfrmThreadSynch.InvokeRequired Then
                Return CBool(gfrmThreadSynch.InvokeSafe(New modDelegates.DelegateGetBoolean(AddressOf ProcessIsCanceledGet), New Object() {}, TIMEOUT, False))
            Else
                Return moProcess.ProcessIsCanceled
            End If
        Else
            ' Exit Function here returns False, the Boolean default.
            Exit Function
        End If
    End Function

    Private Sub ProcessIsCanceledSet(ByVal bCancelled As Boolean)
        If (moProcess Is Nothing) = False Then
            If gfrmThreadSynch.InvokeRequired Then
                gfrmThreadSynch.InvokeSafe(New modDelegates.DelegateThreadSynchSubBoolean(AddressOf ProcessIsCanceledSet), New Object() {bCancelled}, TIMEOUT, Nothing)
            Else
                moProcess.ProcessIsCanceled = bCancelled
            End If
        End If
    End Sub

    ' ProcessIsDone
    '   [IOTProcessStatus.ProcessIsDone]
    '   [WARNING!  Multi-thread safe]
    Private Property ProcessIsDone() As Boolean Implements IOTProcessStatus.ProcessIsDone
        Get
            Return ProcessIsDoneGet()
        End Get
        Set(ByVal bDone As Boolean)
            ProcessIsDoneSet(bDone)
        End Set
    End Property

    Private Function ProcessIsDoneGet() As Boolean
        If (moProcess Is Nothing) = False Then
            If gfrmThreadSynch.InvokeRequired Then
                Return CBool(gfrmThreadSynch.InvokeSafe(New modDelegates.DelegateGetBoolean(AddressOf ProcessIsDoneGet), New Object() {}, TIMEOUT, False))
            Else
                Return moProcess.ProcessIsDone
            End If
        Else
            ' Exit Function here returns False, the Boolean default.
            Exit Function
        End If
    End Function

    Private Sub ProcessIsDoneSet(ByVal bDone As Boolean)
        If (moProcess Is Nothing) = False Then
            If gfrmThreadSynch.InvokeRequired Then
                ' Unlike the cancel flags, ProcessIsDone writes are posted without waiting.
                gfrmThreadSynch.BeginInvoke(New modDelegates.DelegateThreadSynchSubBoolean(AddressOf ProcessIsDoneSet), New Object() {bDone})
            Else
                moProcess.ProcessIsDone = bDone
            End If
        End If
    End Sub

    Private Property ProcessMajorInterface() As String Implements IOTProcessStatus.ProcessMajor
        Get
            Return ProcessMajor
        End Get
        Set(ByVal value As String)
            ' The lock is tested here and again in ProcessMajorSet, so a locked write does nothing
            ' on either path.
            If mbProcessMajorLocked = False Then
                ProcessMajor = value
            End If
        End Set
    End Property

    Private Property LockProcessMajor() As Boolean Implements IOTProcessStatus.LockProcessMajor
        Get
            Return mbProcessMajorLocked
        End Get
        Set(ByVal value As Boolean)
            ' Only the interface sets this lock, but it also blocks the public ProcessMajor
            ' setter, since that also goes through ProcessMajorSet.
            mbProcessMajorLocked = value
        End Set
    End Property

    Private Property ProcessMinorPercentInterface() As Single Implements IOTProcessStatus.ProcessMinorPercent
        Get
            Return ProcessMinorPercentGet()
        End Get
        Set(ByVal fPercent As Single)
            ProcessMinorPercentSet(fPercent)
        End Set
    End Property

    Private Function ProcessMinorPercentGet() As Single
        If (moProcess Is Nothing) = False Then
            If gfrmThreadSynch.InvokeRequired Then
                Return CSng(gfrmThreadSynch.InvokeSafe(New modDelegates.DelegateGetSingle(AddressOf ProcessMinorPercentGet), New Object() {}, TIMEOUT, CSng(0)))
            Else
                Return moProcess.ProcessMinorPercent
            End If
        Else
            ' Exit Function here returns 0, the Single default.
            Exit Function
        End If
    End Function

    Private Sub ProcessMinorPercentSet(ByVal fPercent As Single)
        If (moProcess Is Nothing) = False Then
            If gfrmThreadSynch.InvokeRequired Then
                ' Posted without waiting, like the major percentage.
                gfrmThreadSynch.BeginInvoke(New modDelegates.DelegateThreadSynchSubSingle(AddressOf ProcessMinorPercentSet), New Object() {fPercent})
            Else
                moProcess.ProcessMinorPercent = fPercent
            End If
        End If
    End Sub

    Private Property ProcessPercentInterface() As Single Implements IOTProcessStatus.ProcessPercent
        Get
            ' ProcessPercent on the interface maps to ProcessMajorPercent, while
            ' ProcessMinorPercent has its own get and set pair.
            Return ProcessMajorPercent
        End Get
        Set(ByVal value As Single)
            ProcessMajorPercent = value
        End Set
    End Property

    Private Sub IOTProcessStatus_RTTimeSinceLastUpdate(ByVal nNumSecond As Integer) Implements IOTProcessStatus.RTTimeSinceLastUpdate
        If (moProcess Is Nothing) = False Then
            If gfrmThreadSynch.InvokeRequired Then
                ' Posted without waiting; the seconds are passed through unchanged.
                gfrmThreadSynch.BeginInvoke(New modDelegates.DelegateThreadSynchSubInteger(AddressOf IOTProcessStatus_RTTimeSinceLastUpdate), New Object() {nNumSecond})
            Else
                moProcess.RTTimeSinceLastUpdate(nNumSecond)
            End If
        End If
    End Sub

    Private Sub IOTProcessStatus_PauseQueue(ByVal bPause As Boolean) Implements IOTProcessStatus.PauseQueue
        If (moProcess Is Nothing) = False Then
            If gfrmThreadSynch.InvokeRequired Then
                ' Pausing the queue goes through InvokeSafe with TIMEOUT rather than BeginInvoke.
                gfrmThreadSynch.InvokeSafe(New modDelegates.DelegateThreadSynchSubBoolean(AddressOf IOTProcessStatus_PauseQueue), New Object() {bPause}, TIMEOUT, Nothing)
            Else
                moProcess.PauseQueue(bPause)
            End If
        End If
    End Sub

    Private Sub IOTProcessStatus_DoEvents(ByVal bPauseQueue As Boolean) Implements IOTProcessStatus.DoEvents
        ' Off the synch thread nothing is pumped. On it, Application.DoEvents processes pending
        ' window messages, which can run other event handlers before this returns.
        If gfrmThreadSynch.InvokeRequired Then
            'We don't want to Do Event because it indicates we are 
            'in the ThisThread calls which does a DoEvents
        Else
            Application.DoEvents()
        End If
    End Sub

    Private Sub IOTProcessStatus_PauseDataServer(ByVal bPause As Boolean) Implements IOTProcessStatus.PauseDataServer
        If (moProcess Is Nothing) = False Then
            If gfrmThreadSynch.InvokeRequired Then
                ' Like PauseQueue, this goes through InvokeSafe with TIMEOUT.
                gfrmThreadSynch.InvokeSafe(New modDelegates.DelegateThreadSynchSubBoolean(AddressOf IOTProcessStatus_PauseDataServer), New Object() {bPause}, TIMEOUT, Nothing)
            Else
                moProcess.PauseDataServer(bPause)
            End If
        End If
    End Sub

    Private Property GameSymbol() As String Implements IOTProcessStatus.GameSymbol
        Get
            Return msGameSymbol
        End Get
        Set(ByVal value As String)
            ' Stored only; ProcessMajorSet reads it when masking text.
            msGameSymbol = value
        End Set
    End Property
End Class


''' <summary>
''' Gives COM callers plain-text and comma-separated clipboard access; the Obsolete attribute flags
''' any use from .NET code.
''' </summary>
<Microsoft.VisualBasic.ComClass("32F51A74-FC79-4BEA-A39E-D7A067972FB9", "E4B925FC-4909-491A-A7AC-57772D196FE4")>
<Obsolete("Only to be used from VB6")>
Public Class CClipBoard

    Public Sub SetText(ByVal sText As String)
        ' Clipboard access needs a single-threaded apartment thread, and Clipboard.SetText rejects
        ' a null or empty string with an exception.
        Clipboard.SetText(sText, TextDataFormat.Text)
    End Sub

    Public Function GetText() As String
        ' Checks the format first, so a clipboard holding no plain text yields an empty string.
        If Clipboard.ContainsText(TextDataFormat.Text) Then
            Return Clipboard.GetText(TextDataFormat.Text)
        Else
            Return ""
        End If
    End Function

    Public Sub SetCommaSeparatedValues(ByVal sText As String)
        Clipboard.SetText(sText, TextDataFormat.CommaSeparatedValue)
    End Sub

    Public Function GetCommaSeparatedValues() As String
        ' Same check for the comma-separated format; text stored only as plain text does not count
        ' here.
        If Clipboard.ContainsText(TextDataFormat.CommaSeparatedValue) Then
            Return Clipboard.GetText(TextDataFormat.CommaSeparatedValue)
        Else
            Return ""
        End If
    End Function
End Class
