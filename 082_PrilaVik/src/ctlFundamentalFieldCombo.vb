''' <summary>
''' A list control that shows numeric fundamental fields from goFundamentalScans, one item per
''' name-plus-scale label, and keeps each field in mcolFields under that same label. Initialize
''' loads the fields and subscribes to FundamentalFieldsChanged so the list is rebuilt whenever the
''' source changes; the Disposed handler removes that subscription. Programmatic changes set
''' mbSuspendFieldChangeEvent so SelectedIndexChanged does not raise FundamentalFieldChanged;
''' callers of ChangeSelectedIndex and SetSelectedField choose whether it fires once. The multiplier
''' and precision of the selection are recomputed by GetScale on every read.
''' </summary>
Public Class ctlFundamentalFieldCombo
    Private mcolFields As SortedList = New SortedList(150)
    Private mbSuspendFieldChangeEvent As Boolean
    Private mnSelectedFieldMultiplier As Integer
    Private mnSelectedFieldPrecision As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Event Declarations - FundamentalFieldChanged"
    Public Event FundamentalFieldChanged(sender As Object, e As EventArgs)
#End Region
#Region "Public Interface"
    ''' <summary>
    ''' With nothing selected, SelectedIndex is -1 and SortedList.GetByIndex throws
    ''' ArgumentOutOfRangeException; SelectedFieldMultiplier and SelectedFieldPrecision then throw
    ''' the same way.
    ''' </summary>
    Public ReadOnly Property SelectedField() As TypeOmniField
        Get
            Return CType(mcolFields.GetByIndex(SelectedIndex), TypeOmniField)

        End Get
    End Property
    Public ReadOnly Property SelectedFieldMultiplier() As Integer
        Get
            SetFieldProperties()
            Return mnSelectedFieldMultiplier
        End Get
    End Property

    Public ReadOnly Property SelectedFieldPrecision() As Integer
        Get
            SetFieldProperties()
            Return mnSelectedFieldPrecision
        End Get
    End Property

    Public Sub Initialize()
        LoadFundamentalFields()
        ' Removing the handler before adding it stops a repeated Initialize from subscribing twice
        ' and reloading twice per change.
        RemoveHandler goFundamentalScans.FundamentalFieldsChanged, AddressOf LoadFundamentalFields
        AddHandler goFundamentalScans.FundamentalFieldsChanged, AddressOf LoadFundamentalFields
    End Sub
    Private Sub LoadFundamentalFields()
        mbSuspendFieldChangeEvent = True
        Dim f As TypeOmniField
        Dim udtFields() As TypeOmniField
        Dim sScale As String
        Dim nMultiplier As Integer
        Dim nPrecision As Integer

        ' When no fields are returned, the previous list is left as it was. SelectedIndex = 0
        ' is set only when at least one field passes the filter.
        If goFundamentalScans.GetFields(udtFields) > 0 Then
            mcolFields.Clear()
            Items.Clear()
            For Each f In udtFields
                ' The label is the field name plus the scale suffix. A second field with the same
                ' label is skipped, since SortedList.Add throws on a duplicate key.
                If f.IsNumeric AndAlso f.nDisplayType <> TypeOmniField.enuFieldDisplayType.enuNone AndAlso Not mcolFields.ContainsKey(f.sName & GetScale(nMultiplier, nPrecision, f.decMin, f.decMax)) Then
                    sScale = GetScale(nMultiplier, nPrecision, f.decMin, f.decMax)
                    Items.Add(f.sName & sScale)

                    mcolFields.Add(f.sName & sScale, f)
                End If
            Next

            If Items.Count > 0 Then SelectedIndex = 0
        End If
        mbSuspendFieldChangeEvent = False
    End Sub
    ''' <summary>
    ''' Precision starts at 3 and the multiplier at 1, and only decMaxValue chooses the case. A
    ''' maximum of 5,000,000 gives multiplier 1,000,000 and " (millions)". A maximum of 2.5 gives
    ''' precision 4 and no suffix. Anything from 5 up to 1,000,000 keeps precision 3, multiplier 1
    ''' and no suffix.
    ''' </summary>
    Private Function GetScale(ByRef nMultiplier As Integer, ByRef nPrecision As Integer, ByVal decMinValue As Decimal, ByVal decMaxValue As Decimal) As String
        ' get the precision and value multiplier based on the value's size
        ' put the scaling factor into the column header
        nPrecision = 3
        nMultiplier = 1
        Dim nValue As Decimal

        nValue = decMaxValue
        If nValue > 1000000 Then
            nMultiplier = 1000000
            If decMinValue < 1000000 Then
                nPrecision = 3
            End If
            GetScale = " (millions)"
        ElseIf nValue < 5 Then
            nPrecision = 4
            GetScale = ""
        ElseIf nValue < 1000 Then
            nPrecision = 3
            GetScale = ""
        Else
            GetScale = ""
        End If
    End Function


    ''' <summary>
    ''' Selects the field in the combo based on is fieldname abbreviation.
    ''' Returns bool indicating of successful.
    ''' </summary>
    ''' <param name="sFieldAbbreviation"></param>
    ''' <param name="bFireChangedEvent"></param>
    ''' <returns></returns>

    Public Function SetSelectedField(ByVal sFieldAbbreviation As String, ByVal bFireChangedEvent As Boolean) As Boolean
        ' Stays False unless a field's abbreviation equals the argument; the first match is
        ' selected and the loop ends.
        Dim bReturnValue As Boolean
        Dim i As Integer = 0

        For i = 0 To mcolFields.Count - 1
            If CType(mcolFields.GetByIndex(i), TypeOmniField).sAbbreviation = sFieldAbbreviation Then
                ChangeSelectedIndex(i, bFireChangedEvent)
                bReturnValue = True
                Exit For
            End If
        Next i

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Index values at or beyond Items.Count are ignored without raising the event. The built-in
    ''' change event is suppressed while SelectedIndex is set, so FundamentalFieldChanged fires at
    ''' most once, and only when bFireChangedEvent is True.
    ''' </summary>
    Public Sub ChangeSelectedIndex(index As Integer, bFireChangedEvent As Boolean)
        If index < Items.Count Then
            mbSuspendFieldChangeEvent = True
            SelectedIndex = index
            mbSuspendFieldChangeEvent = False
            If bFireChangedEvent Then RaiseEvent FundamentalFieldChanged(Me, New EventArgs())
        End If
    End Sub

#End Region

    Private Sub ctlFundamentalFieldCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Me.SelectedIndexChanged
        If Not mbSuspendFieldChangeEvent Then RaiseEvent FundamentalFieldChanged(sender, e)
    End Sub
    Private Sub SetFieldProperties()
        GetScale(mnSelectedFieldMultiplier, mnSelectedFieldPrecision, SelectedField.decMin, SelectedField.decMax)
    End Sub
    ''' <summary>
    ''' Detaches from goFundamentalScans so the disposed control is not reloaded on later field
    ''' changes.
    ''' </summary>
    Private Sub ctlFundamentalFieldCombo_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If goFundamentalScans IsNot Nothing Then RemoveHandler goFundamentalScans.FundamentalFieldsChanged, AddressOf LoadFundamentalFields
    End Sub

End Class
