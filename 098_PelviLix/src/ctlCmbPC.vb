' A combo box control that lists CPeriod entries and maps the chosen text back to a period. The
' full set lives in mcolPeriods, sorted by CPeriod's comparer, and Items is only a text view of
' it, holding either short or long descriptions as Short decides. With ShowAll off, the view also
' leaves out entries whose Analyze is false. When Short or ShowAll changes, or a period is added
' through Add, the current selection is read as a CPeriod, the view is rebuilt and that period is
' reselected. AddPeriodicityCompression and AddALLPCs fill only the collection, so Init must run
' afterwards to show those entries. The Enter key parses typed text into a new period.
Imports CallaRo

<ComClass("FC1F6BBD-64BA-4DB8-9969-9090B421C4BF", "B5AEF45F-0487-4942-9ACC-F2A3CB9B8692", "D0D76CB7-62E9-4ABD-9626-9CACFFC743CE")>
Partial Public Class ctlCmbPC

#Region "ClassEvents"
    ''' <summary>
    ''' Each Changing event passes the proposed value ByRef. The setter compares it again after
    ''' raising the event, so a handler that sets it back to the current value cancels the change,
    ''' and the Changed event is not raised.
    ''' </summary>
    Public Event EODChanging(ByRef bEOD As Boolean)
    Public Event EODChanged()

    Public Event ShortChanging(ByRef bShort As Boolean)
    Public Event ShortChanged()

    Public Event EditableChanging(ByRef bEditable As Boolean)
    Public Event EditableChanged()

    Public Event ShowAllChanging(ByRef bShowAll As Boolean)
    Public Event ShowAllChanged()

    ''' <summary>
    ''' Carries the periodicity and compression of the selected entry to Click and
    ''' SelectedIndexChanged handlers.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("ClickEventArgs_NET.ClickEventArgs")>
    Public NotInheritable Class ClickEventArgs
        Inherits EventArgs
        Public nPeriodicity As CallaRo.enuPeriodicity
        Public nCompression As Short

        Public Sub New(nPeriodicity As CallaRo.enuPeriodicity, nCompression As Short)
            MyBase.New()
            Me.nPeriodicity = nPeriodicity
            Me.nCompression = nCompression
        End Sub
    End Class

    Public Delegate Sub ClickEventHandler(ByVal Sender As Object, ByVal e As ClickEventArgs)
    ''' <summary>
    ''' Shadows the base Click, which is still handled below and raised again through this event
    ''' with period data.
    ''' </summary>
    Public Shadows Event Click As ClickEventHandler

    Public Shadows Event SelectedIndexChanged(ByVal Sender As Object, ByVal e As ClickEventArgs)
#End Region 'ClassEvents

#Region "Private Variables"
    ''' <summary>
    ''' Keys and values are the same CPeriod instance, and ContainsKey uses the CPeriod comparer to
    ''' decide what counts as a duplicate.
    ''' </summary>
    Private mcolPeriods As SortedList
    Private mbShort As Boolean
    Private mbShowAll As Boolean
    Private mbEditable As Boolean
    Private mbEOD As Boolean

#End Region 'Private Variables

#Region "Constructor/Destructor"
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        mcolPeriods = New SortedList(New CPeriod) 'Default compare function compares 2 CPeriods
    End Sub

    ''' <summary>
    ''' Sets the selected text on the description property that matches mbShort, then reads
    ''' Periodicity and Compression back from the new CPeriod instead of searching mcolPeriods.
    ''' </summary>
    Private Sub ctlCmbPC_Click(sender As Object, e As EventArgs) Handles MyBase.Click
        Dim oPeriod As New CPeriod

        If mbShort Then
            oPeriod.ShortDescription = Me.SelectedItem
        Else
            oPeriod.Description = Me.SelectedItem
        End If

        ' The event is not raised when the periodicity is Unassigned or 255, or when the
        ' compression is zero or less.
        If oPeriod.Periodicity <> enuPeriodicity.Unassigned _
           AndAlso oPeriod.Periodicity <> 255 _
           AndAlso oPeriod.Compression > 0 _
        Then RaiseEvent Click(Me, New ClickEventArgs(oPeriod.Periodicity, oPeriod.Compression))
    End Sub

    ''' <summary>
    ''' Uses the same text-to-period logic as the Click handler, but raises SelectedIndexChanged.
    ''' </summary>
    Private Sub ctlCmbPC_SelectedIndexChanged(sender As Object, e As EventArgs) Handles MyBase.SelectedIndexChanged

        Dim oPeriod As New CPeriod

        If mbShort Then
            oPeriod.ShortDescription = Me.SelectedItem
        Else
            oPeriod.Description = Me.SelectedItem
        End If

        If oPeriod.Periodicity <> enuPeriodicity.Unassigned _
           AndAlso oPeriod.Periodicity <> 255 _
           AndAlso oPeriod.Compression > 0 _
        Then RaiseEvent SelectedIndexChanged(Me, New ClickEventArgs(oPeriod.Periodicity, oPeriod.Compression))
    End Sub
#End Region 'Constructor/Destructor

#Region "OCX Properties"
    Public Property EOD As Boolean
        Get
            Return mbEOD
        End Get
        Set(ByVal Value As Boolean)
            ' The outer check keeps a set that changes nothing from raising any event.
            If mbEOD <> Value Then
                RaiseEvent EODChanging(Value)
                If mbEOD <> Value Then
                    ' value not changed during event
                    mbEOD = Value
                    RaiseEvent EODChanged()
                End If
            End If
        End Set
    End Property

    Public Property [Short] As Boolean
        Get
            Return mbShort
        End Get
        Set(ByVal Value As Boolean)
            If mbShort <> Value Then
                Dim oPeriod As CPeriod
                RaiseEvent ShortChanging(Value)
                ' If a handler reverted Value, nothing happens, including the reload.
                If mbShort <> Value Then
                    ' value not changed during event
                    oPeriod = GetSelectedPeriod()
                    ' GetSelectedPeriod matches SelectedItem against the text form chosen by
                    ' mbShort, so the selection must be read before the flag flips. ReloadPeriods
                    ' then lists the periods in the new form and reselects it.
                    mbShort = Value
                    ReloadPeriods(oPeriod)
                    RaiseEvent ShortChanged()
                End If
            End If
        End Set
    End Property

    Public Property ShowAll As Boolean
        Get
            Return mbShowAll
        End Get
        Set(ByVal Value As Boolean)
            If mbShowAll <> Value Then
                Dim oPeriod As CPeriod
                RaiseEvent ShowAllChanging(Value)
                If mbShowAll <> Value Then
                    ' value not changed during event
                    oPeriod = GetSelectedPeriod()
                    mbShowAll = Value
                    ReloadPeriods(oPeriod)
                    RaiseEvent ShowAllChanged()
                End If
            End If
        End Set
    End Property

    Public Property Editable As Boolean
        Get
            Return mbEditable
        End Get
        Set(ByVal Value As Boolean)
            If mbEditable <> Value Then
                RaiseEvent EditableChanging(Value)
                If mbEditable <> Value Then
                    ' value not changed during event
                    mbEditable = Value
                    If mbEditable Then
                        MyBase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
                    Else
                        MyBase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
                    End If
                    RaiseEvent EditableChanged()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' With bAnalyze True, the entry is listed even when ShowAll is off.
    ''' </summary>
    Public Sub Add(oPeriod As CPeriod, bAnalyze As Boolean)
        oPeriod.Analyze = bAnalyze
        Add(oPeriod)
    End Sub

    ''' <summary>
    ''' A duplicate under the comparer is not added, but the list is rebuilt and the current
    ''' selection restored either way.
    ''' </summary>
    Public Sub Add(oPeriod As CPeriod)
        If Not PeriodExists(oPeriod) Then
            mcolPeriods.Add(oPeriod, oPeriod)
        End If
        ' The argument is evaluated before ReloadPeriods runs Items.Clear, so the old selection is
        ' read while it still exists.
        ReloadPeriods(GetSelectedPeriod())          'Sort according to property settings
    End Sub

    Public Function PeriodExists(oPeriod As CPeriod) As Boolean
        PeriodExists = (mcolPeriods.ContainsKey(oPeriod))
    End Function

    Public Function PeriodExists(nPeriodicity As enuPeriodicity, nCompression As Short) As Boolean
        PeriodExists = (PeriodExists(New CPeriod(nPeriodicity, nCompression)))
    End Function

    Public ReadOnly Property Period As CPeriod
        Get
            Period = GetSelectedPeriod()
        End Get
    End Property

    ''' <summary>
    ''' Returns Unassigned when the selected text matches no stored period, such as an empty
    ''' selection.
    ''' </summary>
    Public ReadOnly Property Periodicity As enuPeriodicity
        Get
            Dim oPeriod As CPeriod = GetSelectedPeriod()
            If oPeriod Is Nothing Then
                Return enuPeriodicity.Unassigned
            Else
                Return oPeriod.Periodicity
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 under the same condition as Periodicity.
    ''' </summary>
    Public ReadOnly Property Compression As Short
        Get
            Dim oPeriod As CPeriod = GetSelectedPeriod()
            If oPeriod Is Nothing Then
                Return 0
            Else
                Return oPeriod.Compression
            End If
        End Get
    End Property

    Public Sub SetPeriod(nPeriodicity As enuPeriodicity, nCompression As Short)
        SetPeriod(New CPeriod(nPeriodicity, nCompression))
    End Sub

    ''' <summary>
    ''' Looks up the period's text in the form the list uses now. If the text is absent, because it
    ''' was filtered out or never added, the selection stays as it was.
    ''' </summary>
    Public Sub SetPeriod(oPeriod As CPeriod)

        Dim nIndex As Integer

        If [Short] Then
            nIndex = Me.Items.IndexOf(oPeriod.ShortDescription)
        Else
            nIndex = Me.Items.IndexOf(oPeriod.Description)
        End If
        If nIndex >= 0 Then Me.SelectedIndex = nIndex
    End Sub

    ''' <summary>
    ''' Rebuilds Items from mcolPeriods in sorted order and then reselects oPeriod when one is
    ''' given.
    ''' </summary>
    Private Sub ReloadPeriods(oPeriod As CPeriod)
        Dim oMember As CPeriod
        Items.Clear()
        For Each oMember In mcolPeriods.Values
            ' An entry is skipped only when ShowAll is False and the entry's Analyze is also
            ' False.
            If Not (mbShowAll Or oMember.Analyze) Then Continue For
            If mbShort Then
                Items.Add(oMember.ShortDescription)
            Else
                Items.Add(oMember.Description)
            End If
        Next
        If oPeriod IsNot Nothing Then SetPeriod(oPeriod)
    End Sub

    ''' <summary>
    ''' A linear scan that returns the first entry whose text equals SelectedItem in the current
    ''' form. It returns Nothing when nothing matches, for example typed text that was never added.
    ''' </summary>
    Private Function GetSelectedPeriod() As CPeriod
        Dim oMember As CPeriod

        For Each oMember In mcolPeriods.Values
            If mbShort Then
                If oMember.ShortDescription = CStr(Me.SelectedItem) Then Return oMember
            Else
                If oMember.Description = CStr(Me.SelectedItem) Then Return oMember
            End If
        Next oMember

        Return Nothing
    End Function

    ''' <summary>
    ''' Gives the raw selected text without looking up a period, and Nothing when nothing is
    ''' selected.
    ''' </summary>
    Public ReadOnly Property Description As String
        Get
            Return Me.SelectedItem
        End Get
    End Property
#End Region 'OCX Properties

#Region "OCX Methods"

    ''' <summary>
    ''' Starts a new empty sorted list with the same comparer and empties the view, so the selection
    ''' is lost.
    ''' </summary>
    Public Sub ResetCollection()
        mcolPeriods = New SortedList(New CPeriod)
        Items.Clear()
    End Sub

    ''' <summary>
    ''' Changes only mcolPeriods, so Items stays stale until Init or a reload runs.
    ''' </summary>
    Public Sub AddPeriodicityCompression(oPeriod As CPeriod)
        If Not PeriodExists(oPeriod) Then
            mcolPeriods.Add(oPeriod, oPeriod)
        End If
    End Sub

    ''' <summary>
    ''' Each value goes through AddPeriodicityCompression, so duplicates are skipped and the view is
    ''' not refreshed.
    ''' </summary>
    Public Sub AddALLPCs(colPeriods As SortedList)
        Dim oPeriod As CPeriod

        For Each oPeriod In colPeriods.Values
            AddPeriodicityCompression(oPeriod)
        Next
    End Sub

    Public Sub AddALLPCs(aoPeriods() As CPeriod)
        Dim oPeriod As CPeriod
        For Each oPeriod In aoPeriods
            AddPeriodicityCompression(oPeriod)
        Next
    End Sub

    ''' <summary>
    ''' Appends to Items without clearing it, and reuses the index of text that is already present,
    ''' so repeated calls add no duplicates. Example: Items is empty, three Analyze periods exist
    ''' and the second matches the requested pair, so the items get indexes 0, 1 and 2 and
    ''' SelectedIndex ends as 1.
    ''' </summary>
    Public Sub Init(nSelectPeriodicity As enuPeriodicity, nSelectCompression As Integer)
        Dim oPeriod As CPeriod
        Dim nIndex As Integer
        Dim sPC As String
        For Each oPeriod In mcolPeriods.Values
            If (mbShowAll Or oPeriod.Analyze) Then
                ' IIf evaluates both descriptions before choosing one.
                sPC = IIf(mbShort, oPeriod.ShortDescription, oPeriod.Description)
                If Me.Items.Count > 0 AndAlso Items.Contains(sPC) Then
                    nIndex = Items.IndexOf(sPC)
                Else
                    nIndex = Items.Add(sPC)
                End If
                If oPeriod.Periodicity = nSelectPeriodicity AndAlso
                   oPeriod.Compression = nSelectCompression Then Me.SelectedIndex = nIndex
            End If
        Next
        ' Falls back to the first item when no entry matched the requested pair.
        If Me.Items.Count > 0 AndAlso Me.SelectedIndex = -1 Then Me.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Selects through the stored instance, so the text comes from the entry in mcolPeriods. A pair
    ''' that is not stored is ignored.
    ''' </summary>
    Public Sub PeriodicityCompression(nPeriodicity As enuPeriodicity, nCompression As Short)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)

        If Not mcolPeriods.ContainsKey(oPeriod) Then Exit Sub
        oPeriod = mcolPeriods(oPeriod)

        If mbShort Then
            Me.SelectedItem = oPeriod.ShortDescription
        Else
            Me.SelectedItem = oPeriod.Description
        End If

    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim oPeriod As CPeriod

        ' The base handler runs first. When not editable, every character is then marked handled,
        ' so no typing gets through.
        MyBase.OnKeyPress(e)

        If Not mbEditable Then
            e.Handled = True
            Exit Sub
        End If

        If e.KeyChar() = ControlChars.Cr Then
            e.Handled = True
            'Try to create a period from the description
            oPeriod = New CPeriod()
            ' Only Enter triggers parsing of the typed text into a period.
            oPeriod.SetPCFromFuzzyDescription(Me.Text)
            ' Text that yields an Unassigned periodicity or a negative compression is left as
            ' typed, with nothing added.
            If oPeriod.Periodicity = enuPeriodicity.Unassigned OrElse oPeriod.Compression < 0 Then Exit Sub
            ' When EOD is set, intraday periods are refused with a message and the selection
            ' resets to the first item.
            If mbEOD AndAlso CPeriod.IsIntradayPeriodicity(oPeriod.Periodicity) Then
                MsgBox(TL("Intraday periodicities not allowed in End-of-Day profiles."), MsgBoxStyle.Exclamation)
                If Me.Items.Count > 0 Then MyBase.SelectedIndex = 0
                Exit Sub
            End If
            'Add new period to combobox
            If PeriodExists(oPeriod) Then
                ' An existing period is only selected, not added again.
                SetPeriod(oPeriod)
            Else
                ' Add reloads the list and restores the old selection, so the new period is
                ' selected afterwards. It is marked Analyze so that the list shows it with ShowAll
                ' off too.
                Add(oPeriod, True)
                SetPeriod(oPeriod)
            End If
        End If

    End Sub

    Protected Overrides Sub OnDropDownStyleChanged(ByVal e As System.EventArgs)
        MyBase.OnDropDownStyleChanged(e)
        ' Keeps Editable in step when DropDownStyle is set directly. Simple is turned into
        ' DropDown, which runs this method again and sets Editable to True.
        Select Case MyBase.DropDownStyle
            Case System.Windows.Forms.ComboBoxStyle.DropDown
                Editable = True
            Case System.Windows.Forms.ComboBoxStyle.DropDownList
                Editable = False
            Case System.Windows.Forms.ComboBoxStyle.Simple
                MyBase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        End Select
    End Sub


    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim KeyCode As Short = e.KeyCode
        If Not mbEditable Then
            ' Delete and Backspace raise no KeyPress, so they are blocked here instead.
            If KeyCode = 46 Or KeyCode = 8 Then e.Handled = True 'Backspace and Delete
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Private Sub ctlCmbPC_Resize(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Resize
        If Me.Width > 0 Then Me.Width = Me.Width
    End Sub

    ''' <summary>
    ''' Takes the parent, anchor, size, location and dock of another control so this one sits in
    ''' that control's place.
    ''' </summary>
    Public Sub SetControlSize(oControl As Control)
        Me.Parent = oControl.Parent
        Me.Anchor = oControl.Anchor
        Me.Size = oControl.Size
        Me.Location = oControl.Location
        Me.Dock = oControl.Dock
    End Sub

#End Region 'OCX Methods

End Class
