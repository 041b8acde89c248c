Option Strict Off
Option Explicit On
''' <summary>
''' ComboBox whose Items hold only label strings, while the periods themselves live in mcolPeriods.
''' A selection is mapped back to a period by matching its text against the labels in the current
''' Short style.
''' </summary>
<ComClass("E0F6C881-4080-4F91-91B9-2B5C566076AE", "A4C12F11-CF3A-460E-A1C6-EE69FE4D6D4A", "5A6FA728-2053-458D-A7A2-45954C440953")> Public Class ctlCmbPC
    '
    ' Events..........................................................................................
    '
    Public Event EODChanging(ByRef bEOD As Boolean)
    Public Event EODChanged()
    Public Event ShortChanging(ByRef bShort As Boolean)
    Public Event ShortChanged()
    Public Event EditableChanging(ByRef bEditable As Boolean)
    Public Event EditableChanged()
    Public Event ShowAllChanging(ByRef bShowAll As Boolean)
    Public Event ShowAllChanged()
    ''' <summary>
    ''' Click and SelectedIndexChanged hide the base events of the same names. They carry the parsed
    ''' period and are raised only for a label that parses to a valid periodicity with compression
    ''' above zero.
    ''' </summary>
    Public Event Click(ByVal Sender As Object, ByVal e As ClickEventArgs)
    Public Event SelectedIndexChanged(ByVal Sender As Object, ByVal e As ClickEventArgs)
    '
    ' Collections.....................................................................................
    Private mcolPeriods As SortedList
    '
    ' Local Variables.................................................................................

    Private mbShort As Boolean             'Values: (True, False)
    Private mbShowAll As Boolean           'Values: (True, False)
    Private mbEditable As Boolean          'Values: (True, False)
    Private mbEOD As Boolean               'Values: (True, False)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The CPeriod passed in serves as the comparer. It fixes both the sort order and what
        ' counts as a duplicate for ContainsKey and Add.
        mcolPeriods = New SortedList(New PelviLix.CPeriod)
    End Sub

    Protected Overrides Sub OnDropDownStyleChanged(ByVal e As System.EventArgs)
        MyBase.OnDropDownStyleChanged(e)
        Select Case DropDownStyle
            Case ComboBoxStyle.DropDown
                Editable = True

            Case ComboBoxStyle.DropDownList
                Editable = False

            Case ComboBoxStyle.Simple
                ' Simple is coerced to DropDown. That change re-enters this override and sets
                ' Editable to True.
                DropDownStyle = ComboBoxStyle.DropDown

        End Select
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        ' A read-only control swallows every typed character.
        If Not mbEditable Then
            e.Handled = True
            Exit Sub
        End If

        ' Enter commits the typed text as a period.
        If (e.KeyChar = ControlChars.Cr) Then
            ' (to avoid the bing!)
            e.Handled = True
            Dim oPeriod As New PelviLix.CPeriod
            oPeriod.SetPCFromFuzzyDescription(Text)

            ' Text that does not parse is left in the box and nothing is added. A compression of
            ' zero passes this check, though the selection events ignore it.
            If oPeriod.Periodicity = CallaRo.enuPeriodicity.pcNone OrElse oPeriod.Compression < 0 Then Exit Sub

            ' End-of-day mode rejects intraday periods and falls back to the first item.
            If mbEOD AndAlso PelviLix.CPeriod.IsIntradayPeriodicity(oPeriod.Periodicity) Then
                MsgBox(CallaRo.modLocalize.TL("Intraday periodicities not allowed in End-of-Day profiles."), MsgBoxStyle.Exclamation)
                If Items.Count > 0 Then SelectedIndex = 0
                Exit Sub
            End If

            If PeriodExists(oPeriod) Then
                SetPeriod(oPeriod)
                Exit Sub
            End If

            ' Add must come first, because SetPeriod only selects labels already in Items and
            ' otherwise changes nothing.
            Add(oPeriod)
            SetPeriod(oPeriod)
        End If

    End Sub

    Public Property EOD() As Boolean
        Get
            Return mbEOD
        End Get
        Set(ByVal bEOD As Boolean)

            If mbEOD = bEOD Then Exit Property

            RaiseEvent EODChanging(bEOD)

            ' check again
            If mbEOD = bEOD Then Exit Property

            mbEOD = bEOD

            RaiseEvent EODChanged()
        End Set
    End Property

    Public Property [Short]() As Boolean
        ''
        ' Read access to Short
        '
        ' @param bShort
        '
        '
        Get
            [Short] = mbShort
        End Get

        ''
        ' Write access to Short
        '
        ' @param bShort
        '
        '
        Set(ByVal bShort As Boolean)
            '
            '********************************************************************************
            '*  Property......: Short
            '*  Method........: PUBLIC
            '*  Returns.......: nothing
            '*  Description...: determines wether short (v.s. normal) period descriptions are displayed
            '*  Parameters....:
            '*                : Short Array Element [M]
            '*  Creation Date.: 07/2004
            '********************************************************************************
            Dim ctlPeriod As PelviLix.CPeriod

            If mbShort = bShort Then Exit Property

            RaiseEvent ShortChanging(bShort)

            ' check again
            If mbShort = bShort Then Exit Property

            ' Read the selection before mbShort flips. GetSelectedPeriod matches SelectedItem
            ' against the labels of the current style, so afterwards it would find nothing.
            ctlPeriod = GetSelectedPeriod()

            ' property
            mbShort = bShort

            ' Rebuilds Items in the new label style and reselects the period captured above.
            ReloadPeriods(ctlPeriod)

            RaiseEvent ShortChanged()
        End Set
    End Property

    Public Property ShowAll() As Boolean
        ''
        ' Read access to ShowAll
        '
        ' @param bShowAll
        '
        '
        Get
            ShowAll = mbShowAll
        End Get

        ''
        ' Write access to ShowAll
        '
        ' @param bShowAll
        '
        '
        Set(ByVal bShowAll As Boolean)
            '
            '********************************************************************************
            '*  Property......: ShowAll
            '*  Method........: PUBLIC
            '*  Returns.......: nothing
            '*  Parameters....:
            '*                : ShowAll Array Element [M]
            '*  Creation Date.: 07/2004
            '********************************************************************************
            Dim ctlPeriod As PelviLix.CPeriod

            If mbShowAll = bShowAll Then Exit Property

            RaiseEvent ShowAllChanging(bShowAll)

            ' check again
            If mbShowAll = bShowAll Then Exit Property

            ctlPeriod = GetSelectedPeriod()

            ' property
            mbShowAll = bShowAll

            ' ReloadPeriods lists every stored period. Only Init filters on ShowAll and Analyze.
            ReloadPeriods(ctlPeriod)

            RaiseEvent ShowAllChanged()
        End Set
    End Property

    Public Property Editable() As Boolean
        ' <summary>
        '   Act like old timey ComboBox with ability to toggle editability.
        '   Note: All standard events are present. .NET prevents us from publishing new variables with Event statements.
        '   There is no way to create customizable standard events to help create code by double clicking events 
        '   in the forms designer. Also, you can't declare standard events in interfaces.
        ' </summary>
        Get
            Editable = mbEditable
        End Get
        Set(ByVal bEditable As Boolean)
            If mbEditable = bEditable Then Exit Property

            RaiseEvent EditableChanging(bEditable)

            ' check again
            If mbEditable = bEditable Then Exit Property

            ' property
            mbEditable = bEditable
            ' set the control
            If mbEditable Then
                ' Changing DropDownStyle re-enters OnDropDownStyleChanged, which assigns the same
                ' Editable value back. The first equality check stops that recursion.
                DropDownStyle = ComboBoxStyle.DropDown
            Else
                DropDownStyle = ComboBoxStyle.DropDownList
            End If

            ' event
            RaiseEvent EditableChanged()
        End Set
    End Property

    '=======================================================================
    '= Method...: Add()
    '= Parameters: oPeriod as New cPeriod
    '= Returns..: nothing
    '= Description: adds a period (and price data) to the control and updates
    ' User Interface
    '=======================================================================
    Public Overloads Sub Add(ByVal oPeriod As PelviLix.CPeriod, ByVal bAnalyze As Boolean)
        ' Analyze is set on the caller's object itself, which is then stored as both key and
        ' value. A period already stored has the flag set on its stored instance.
        oPeriod.Analyze = bAnalyze
        If PeriodExists(oPeriod) Then CType(mcolPeriods(oPeriod), PelviLix.CPeriod).Analyze = bAnalyze
        Add(oPeriod)
    End Sub

    '=======================================================================
    '= Method...: Add()
    '= Parameters: oPeriod as New cPeriod
    '= Returns..: nothing
    '= Description: adds a period (and price data) to the control and updates
    ' User Interface
    '=======================================================================
    Public Overloads Sub Add(ByVal oPeriod As PelviLix.CPeriod)

        ' SortedList.Add throws on a duplicate key, so a period the comparer already holds is
        ' skipped.
        If Not PeriodExists(oPeriod) Then mcolPeriods.Add(oPeriod, oPeriod)

        ' Take the selection before the reload, since Items.Clear drops it.
        ReloadPeriods(GetSelectedPeriod())

    End Sub

    '=======================================================================
    '= Method...: PeriodExists
    '= Parameters: oPeriod As cPeriod
    '= Returns..: None
    '= Description: Checks for the existence of a period.
    '=======================================================================
    Public Overloads Function PeriodExists(ByVal oPeriod As PelviLix.CPeriod) As Boolean

        ' Lookup goes through the comparer, so a newly built CPeriod matches a stored one that
        ' compares equal.
        If mcolPeriods.ContainsKey(oPeriod) Then
            PeriodExists = True
        Else
            PeriodExists = False
        End If

    End Function

    '=======================================================================
    '= Method...: PeriodExists
    '= Parameters: nPeriodicity As enuPeriodicity, nCompression As Integer
    '= Returns..: None
    '= Description: Checks for the existence of a period.
    '=======================================================================
    Public Overloads Function PeriodExists(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short) As Boolean
        PeriodExists = PeriodExists(New PelviLix.CPeriod(nPeriodicity, nCompression))
    End Function

    '=======================================================================
    '= Method...: Period()
    '= Parameters: None
    '= Returns..: cPeriod
    '=======================================================================
    Public ReadOnly Property Period() As PelviLix.CPeriod
        Get
            Period = GetSelectedPeriod()
        End Get
    End Property

    '=======================================================================
    '= Method...: Periodicity()
    '= Parameters: None
    '= Returns..: enuPeriodicity
    '=======================================================================
    Public ReadOnly Property Periodicity() As CallaRo.enuPeriodicity
        Get
            Dim oPeriod As PelviLix.CPeriod
            oPeriod = GetSelectedPeriod()
            ' Nothing comes back when nothing is selected or the label matches no stored period.
            If oPeriod Is Nothing Then
                Periodicity = CallaRo.enuPeriodicity.pcNone
            Else
                Periodicity = oPeriod.Periodicity
            End If
        End Get
    End Property

    '=======================================================================
    '= Method...: Compression()
    '= Parameters: None
    '= Returns..: Integer
    '=======================================================================
    Public ReadOnly Property Compression() As Short
        Get
            Dim oPeriod As PelviLix.CPeriod
            oPeriod = GetSelectedPeriod()
            If oPeriod Is Nothing Then
                Compression = 0
            Else
                Compression = oPeriod.Compression
            End If
        End Get
    End Property

    '=======================================================================
    '= Method...: SetPeriod
    '= Parameters: nPeriodicity As enuPeriodicity, nCompression As Integer
    '= Returns..: None
    '= Description: sets the active period.
    '=======================================================================
    Public Overloads Sub SetPeriod(ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                    ByVal nCompression As Short)

        SetPeriod(New PelviLix.CPeriod(nPeriodicity, nCompression))

    End Sub

    '=======================================================================
    '= Method...: SetPeriod
    '= Parameters: oPeriod As cPeriod
    '= Returns..: None
    '= Description: Sets the current period to oPeriod.
    '=======================================================================
    Public Overloads Sub SetPeriod(ByVal oPeriod As PelviLix.CPeriod)

        Dim nItem As Integer

        If [Short] Then
            ' A label missing from Items leaves the current selection unchanged.
            nItem = Items.IndexOf(oPeriod.ShortDescription)
        Else
            nItem = Items.IndexOf(oPeriod.Description)
        End If
        If nItem >= 0 Then SelectedIndex = nItem

    End Sub

    '=======================================================================
    ' = Method...: ReloadPeriods
    ' = Parameters: oPeriod As cPeriod
    ' = Returns..: None
    '=======================================================================
    Private Sub ReloadPeriods(ByVal oPeriod As PelviLix.CPeriod)

        Dim ctlPeriod As PelviLix.CPeriod

        ' Items are rebuilt in the sort order of mcolPeriods, and the selection is restored
        ' afterwards only if a period was given.
        Items.Clear()

        For Each ctlPeriod In mcolPeriods.Values
            If mbShort Then
                Items.Add(ctlPeriod.ShortDescription)
            Else
                Items.Add(ctlPeriod.Description)
            End If
        Next ctlPeriod

        If oPeriod IsNot Nothing Then SetPeriod(oPeriod)

    End Sub

    '=======================================================================
    '= Method...: GetSelectedPeriod()
    '= Parameters: None
    '= Returns..: cPeriod
    '=======================================================================
    Private Function GetSelectedPeriod() As PelviLix.CPeriod

        Dim oPeriod As PelviLix.CPeriod

        For Each oPeriod In mcolPeriods.Values
            If mbShort Then
                ' Linear search. If two periods share a label, the first in sort order is
                ' returned.
                If oPeriod.ShortDescription = CStr(SelectedItem) Then Return oPeriod
            Else
                If oPeriod.Description = CStr(SelectedItem) Then Return oPeriod
            End If
        Next oPeriod

        Return Nothing

    End Function

    Private Sub ctlCmbPC_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize

        If Width <= 0 Then Exit Sub

        Width = Width
    End Sub

    '********************************************************************************
    '*  Property......: Description()
    '*  Type..........: Read only
    '*  Returns.......: Period Description
    '********************************************************************************
    Public ReadOnly Property Description() As String
        Get
            ' Returns the label in whichever style is current, not a fixed format.
            Description = Me.SelectedItem
        End Get
    End Property

    '=======================================================================
    '= Method...: ResetCollection()
    '= Parameters: None
    '=======================================================================
    Public Sub ResetCollection()

        ' The new list keeps the same comparer. Both periods and labels are dropped, so nothing is
        ' selected afterwards.
        mcolPeriods = New SortedList(New PelviLix.CPeriod)
        Items.Clear()

    End Sub

    '=======================================================================
    '= Method...: AddPeriodicityCompression()
    '= Parameters: oPeriod As cPeriod
    '= Returns..: 
    '=======================================================================
    Public Sub AddPeriodicityCompression(ByVal oPeriod As PelviLix.CPeriod)
        ' Only the store is updated; Items are not refreshed. Periods added this way show after
        ' Init or a later reload.
        If Not PeriodExists(oPeriod) Then mcolPeriods.Add(oPeriod, oPeriod)
    End Sub

    '=======================================================================
    '= Method...: AddALLPCs()
    '= Parameters: colPeriods As SortedList
    '= Returns..: 
    '=======================================================================
    Public Sub AddALLPCs(ByVal colPeriods As SortedList)
        Dim oPeriod As PelviLix.CPeriod

        ' Only the values of the given list are used; its keys are ignored.
        For Each oPeriod In colPeriods.Values
            AddPeriodicityCompression(oPeriod)
        Next
    End Sub

    '=======================================================================
    '= Method...: AddALLPCs()
    '= Parameters: aoPeriods As cPeriod()
    '= Returns..: 
    '=======================================================================
    Public Sub AddALLPCs(ByVal aoPeriods As PelviLix.CPeriod())
        Dim oPeriod As PelviLix.CPeriod

        For Each oPeriod In aoPeriods
            AddPeriodicityCompression(oPeriod)
        Next
    End Sub

    ''' <summary>
    ''' Appends labels for periods that are analyzed, or for all when ShowAll is set, without
    ''' clearing Items. A label already present is reused by its index instead of being added twice.
    ''' </summary>
    Public Sub Init(ByVal nSelectPeriodicity As CallaRo.enuPeriodicity, ByVal nSelectCompression As Integer)
        Dim sPeriod As String
        Dim nItem As Integer
        Dim ctlPeriod As PelviLix.CPeriod

        For Each ctlPeriod In mcolPeriods.Values
            If mbShowAll Or ctlPeriod.Analyze Then
                sPeriod = IIf(mbShort, ctlPeriod.ShortDescription, ctlPeriod.Description)

                If Items.Count > 0 AndAlso Items.Contains(sPeriod) Then
                    nItem = Items.IndexOf(sPeriod)
                Else
                    nItem = Items.Add(sPeriod)
                End If

                ' If several stored periods match, the last one in sort order ends up selected.
                If ctlPeriod.Periodicity = nSelectPeriodicity AndAlso _
                   ctlPeriod.Compression = nSelectCompression Then
                    MyBase.SelectedIndex = nItem
                End If
            End If
        Next


        If Items.Count > 0 Then
            ' With no match, the first item is selected so the box is never left empty while it
            ' has items.
            If MyBase.SelectedIndex = -1 Then MyBase.SelectedIndex = 0
        End If
    End Sub

    Public Sub PeriodicityCompression(ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                      ByVal nCompression As Short)


        Dim oPeriod As New PelviLix.CPeriod(nPeriodicity, nCompression)

        ' Pairs not in the store are ignored.
        If Not mcolPeriods.ContainsKey(oPeriod) Then Exit Sub

        ' Use the stored instance, whose descriptions are the ones shown in Items.
        oPeriod = mcolPeriods(oPeriod)

        If mbShort Then
            SelectedItem = oPeriod.ShortDescription
        Else
            SelectedItem = oPeriod.Description
        End If

    End Sub

    Private Sub ctlCmbPC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        ' The period is rebuilt by parsing the selected label rather than by looking up the stored
        ' object.
        Dim oPC As New PelviLix.CPeriod

        If mbShort Then
            oPC.ShortDescription = SelectedItem
        Else
            oPC.Description = SelectedItem
        End If

        ' No event for unparseable labels or compression of zero or less.
        If oPC.Periodicity = CallaRo.enuPeriodicity.pcNone OrElse oPC.Periodicity = CallaRo.enuPeriodicity.pcInvalid OrElse oPC.Compression <= 0 Then Exit Sub

        RaiseEvent Click(Me, New ClickEventArgs(oPC.Periodicity, oPC.Compression))

    End Sub

    Private Sub ctlCmbPC_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SelectedIndexChanged
        Dim oPC As New PelviLix.CPeriod

        If mbShort Then
            oPC.ShortDescription = SelectedItem
        Else
            oPC.Description = SelectedItem
        End If

        If oPC.Periodicity = CallaRo.enuPeriodicity.pcNone OrElse oPC.Periodicity = CallaRo.enuPeriodicity.pcInvalid OrElse oPC.Compression <= 0 Then Exit Sub

        RaiseEvent SelectedIndexChanged(Me, New ClickEventArgs(oPC.Periodicity, oPC.Compression))

    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim KeyCode As Short = CShort(e.KeyCode)

        If Not mbEditable Then
            ' prevent delete key, backspace code and shift delete/insert keys (NOTE: VK_TAB key is captured by Form_KeyPress event!)
            If KeyCode = System.Windows.Forms.Keys.Delete Or KeyCode = System.Windows.Forms.Keys.Back Then
                KeyCode = 0
                e.Handled = True
            End If
        End If
        MyBase.OnKeyDown(e)
    End Sub

    Public Sub SetControlSize(ByVal oControl As System.Windows.Forms.Control)
        ' Parent is set first so this control joins the same container before taking over the
        ' other control's layout. The other control is left as it is.
        Parent = oControl.Parent
        Anchor = oControl.Anchor
        Size = oControl.Size
        Location = oControl.Location
        Dock = oControl.Dock
    End Sub

    ''' <summary>
    ''' Carries the parsed periodicity and compression as public fields; compression is always above
    ''' zero when raised from this class.
    ''' </summary>
    <Runtime.InteropServices.ProgId("ClickEventArgs_NET.ClickEventArgs")> Public NotInheritable Class ClickEventArgs : Inherits System.EventArgs

        Public nPeriodicity As CallaRo.enuPeriodicity
        Public nCompression As Short

        Public Sub New(ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short)
            Me.nPeriodicity = nPeriodicity
            Me.nCompression = nCompression
        End Sub

    End Class

End Class
