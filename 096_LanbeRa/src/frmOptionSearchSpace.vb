''' <summary>
''' Dialog that edits one option search settings object. Initialize must run first, to fill the
''' objective combo and record the leg count; SetValues then copies an existing settings object into
''' the controls and into two private rule lists. After an OK result, GetValues writes the controls
''' and lists back. The New and Delete buttons edit those lists through child dialogs and then
''' rebuild the matching list box, so each list box position equals the list position. Save and
''' Enter both run ValidateInput before closing with OK, and GetValues relies on that because it
''' converts the offset boxes with CInt.
''' </summary>
Friend Class frmOptionSearchSpace
    Inherits CallaRo.frmBase
    Private mnLegCount As Integer                       'Number of legs to trade
    ''' <summary>
    ''' Working copy of the equivalency rules; its order matches lstEquivalencies because
    ''' LoadEquivalencies rebuilds the list box in list order, which the delete handler depends on.
    ''' </summary>
    Private mlistEquivalencies As New List(Of CallaRo.IOptionSearchEquivalency)
    Private mlistDistances As New List(Of CallaRo.IOptionSearchDistance)
    Private Sub cmdNewEquivalency_Click(sender As Object, e As EventArgs) Handles cmdNewEquivalency.Click
        Dim oEquivalencyForm As New frmOptionEquivalency
        ' A fresh rule object is created each time and added only when the child dialog returns
        ' OK; on cancel it is dropped.
        Dim oEq As CallaRo.IOptionSearchEquivalency = New COptionSearchEquivalency
        Dim eDialogResult As DialogResult
        'Eq form handles translating number of legs to number of equivalencies for op finder.
        oEquivalencyForm.Initialize(mnLegCount)
        oEquivalencyForm.SetValues(Nothing)
        eDialogResult = oEquivalencyForm.ShowDialog(Me)
        If eDialogResult = DialogResult.OK Then
            oEquivalencyForm.GetValues(oEq)
            mlistEquivalencies.Add(oEq)
            LoadEquivalencies()
        End If
        ' Runs on both the OK and cancel paths, since a form shown with ShowDialog is not disposed
        ' when it closes.
        oEquivalencyForm.Dispose()
    End Sub
    Private Sub cmdNewDistance_Click(sender As Object, e As EventArgs) Handles cmdNewDistance.Click
        Dim oDistanceForm As New frmOptionDistance
        Dim oDist As CallaRo.IOptionSearchDistance = New COptionSearchDistance
        Dim eDialogResult As DialogResult
        ' Same flow as the equivalency handler, with the leg count handed to the child dialog.
        oDistanceForm.Initialize(mnLegCount)
        oDistanceForm.SetValues(Nothing)
        eDialogResult = oDistanceForm.ShowDialog(Me)
        If eDialogResult = DialogResult.OK Then
            oDistanceForm.GetValues(oDist)
            mlistDistances.Add(oDist)
            LoadDistances()
        End If
        oDistanceForm.Dispose()
    End Sub
    Private Sub cmdDeleteEquivalency_Click(sender As Object, e As EventArgs) Handles cmdDeleteEquivalency.Click
        If lstEquivalencies.SelectedIndex >= 0 Then
            ' SelectedIndex maps straight to the list index because both hold the same order; it
            ' is -1 when nothing is selected, which the Else branch handles.
            mlistEquivalencies.RemoveAt(lstEquivalencies.SelectedIndex)
            LoadEquivalencies()
        Else
            MsgBox(CallaRo.modLocalize.TL("Select an equivalency to delete."), MsgBoxStyle.Information, CallaRo.modLocalize.TL("Option Finder Search Space"))
        End If
    End Sub
    Private Sub cmdDeleteDistance_Click(sender As Object, e As EventArgs) Handles cmdDeleteDistance.Click
        If lstDistances.SelectedIndex >= 0 Then
            mlistDistances.RemoveAt(lstDistances.SelectedIndex)
            LoadDistances()
        Else
            MsgBox(CallaRo.modLocalize.TL("Select a distance to delete."), MsgBoxStyle.Information, CallaRo.modLocalize.TL("Option Finder Search Space"))
        End If
    End Sub
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        Dim sError As String
        ' ValidateInput fills sError only when it returns False, so the message is read only on
        ' that path.
        If ValidateInput(sError) Then
            ' Setting DialogResult on a modal form already ends the dialog with that result.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MsgBox(CallaRo.modLocalize.TL(sError), MsgBoxStyle.Information, CallaRo.modLocalize.TL("Option Finder Search Space Validation"))
        End If
    End Sub
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub frmOptionSearchSpace_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Dim sError As String
        ' Enter performs the same validate-and-close sequence as the Save button.
        If e.KeyCode = Keys.Enter Then
            If ValidateInput(sError) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MsgBox(CallaRo.modLocalize.TL(sError), MsgBoxStyle.Information, CallaRo.modLocalize.TL("Option Finder Filter Validation"))
            End If
        End If
    End Sub
    Protected Overrides Sub TranslateForm()
        MyBase.Text = CallaRo.modLocalize.TL("Option Search Space Settings")
        fraSearchSettings.Text = CallaRo.modLocalize.TL("Search Settings")
        chkAllowExpiration.Text = CallaRo.modLocalize.TL("Allow Expiration within Target Range")
        chkAllowWeeklyOptions.Text = CallaRo.modLocalize.TL("Allow Use of Weekly Options")

        cmdCancel.Text = CallaRo.modLocalize.TL("&Cancel")
        cmdSave.Text = CallaRo.modLocalize.TL("&Save")
        ttMain.SetToolTip(cmdCancel, CallaRo.modLocalize.TL("Cancel the changes made to Option Search Space Settings."))
        ttMain.SetToolTip(cmdSave, CallaRo.modLocalize.TL("Save changes made to Option Search Space Settings."))
    End Sub
    ''' <summary>
    ''' Must be called before SetValues, because SetValues sets cmbSearchObjective.SelectedIndex,
    ''' which needs the combo items to exist.
    ''' </summary>
    Friend Sub Initialize(nLegCount As Integer)
        'Translate search objective combo box
        For nObj As CallaRo.IOptionSearchSettings.enuOptionSearchObjective = 0 To 5
            cmbSearchObjective.Items.Add(COptionFinder.RankByToShortString(nObj))
        Next
        cmbSearchObjective.SelectedIndex = 0
        mnLegCount = nLegCount
        ' Equivalencies need at least 3 legs and distances at least 2; for example, a leg count of
        ' 2 enables only distances, and 1 leg disables both frames.
        Me.fraEquivalencies.Enabled = (mnLegCount > 2)
        Me.fraDistances.Enabled = (mnLegCount > 1)
    End Sub
    Friend Sub SetValues(ByVal oSettings As CallaRo.IOptionSearchSettings)
        ' oSettings is dereferenced at once, so it must not be Nothing.
        cmbSearchObjective.SelectedIndex = oSettings.SearchObjective
        optHighest.Checked = oSettings.Highest
        ' The two option buttons are set as opposites, so exactly one shows as checked.
        optLowest.Checked = Not oSettings.Highest
        chkAllowCrossATM.Checked = oSettings.AllowCrossATM
        chkAllowExpiration.Checked = oSettings.AllowExpiration
        txtExpMaxOffset.Text = oSettings.ExpMaxOffset.ToString()
        txtExpMinOffset.Text = oSettings.ExpMinOffset.ToString()
        txtStrikeMaxOffset.Text = oSettings.StrikeMaxOffset.ToString
        txtStrikeMinOffset.Text = oSettings.StrikeMinOffset.toString
        chkAllowWeeklyOptions.Checked = oSettings.AllowWeeklyOptions

        ' Appends the stored rules to the working lists, which start empty on a new form.
        mlistEquivalencies.AddRange(oSettings.Equivalencies)
        mlistDistances.AddRange(oSettings.Distances)
        LoadEquivalencies()
        LoadDistances()
    End Sub
    Friend Sub GetValues(ByVal oSettings As CallaRo.IOptionSearchSettings)
        With oSettings
            ' Stores the combo index as the objective, relying on the index-to-enum match set up
            ' in Initialize.
            oSettings.SearchObjective = cmbSearchObjective.SelectedIndex
            oSettings.Highest = optHighest.Checked

            .AllowCrossATM = chkAllowCrossATM.Checked
            .AllowExpiration = chkAllowExpiration.Checked
            ' CInt throws on non-integer text, so this assumes ValidateInput has already passed.
            .ExpMaxOffset = CInt(txtExpMaxOffset.Text)
            .ExpMinOffset = CInt(txtExpMinOffset.Text)
            .StrikeMaxOffset = CInt(txtStrikeMaxOffset.Text)
            .StrikeMinOffset = CInt(txtStrikeMinOffset.Text)
            .AllowWeeklyOptions = chkAllowWeeklyOptions.Checked

            ' Whole working lists are passed to the settings object rather than copying the rules
            ' one at a time.
            .UpdateEquivalencies(mlistEquivalencies)
            .UpdateDistances(mlistDistances)
        End With
    End Sub
    Private Sub LoadEquivalencies()
        Dim oEq As CallaRo.IOptionSearchEquivalency
        Dim sOp As String

        lstEquivalencies.Items.Clear()

        For Each oEq In mlistEquivalencies
            With oEq
                ' LegOperator codes 0 to 4 map to <, <=, =, >=, >; for example, code 3 displays as
                ' ">=".
                Select Case .LegOperator
                    Case 0
                        sOp = "<"
                    Case 1
                        sOp = "<="
                    Case 2
                        sOp = "="
                    Case 3
                        sOp = ">="
                    Case 4
                        sOp = ">"
                End Select
                ' Each side joins two leg labels from LegIDToAlpha, so an item reads as pair,
                ' operator, pair.
                lstEquivalencies.Items.Add(CTradePlanUtils.LegIDToAlpha(.LegA1) & CTradePlanUtils.LegIDToAlpha(.LegA2) & " " & sOp & " " & CTradePlanUtils.LegIDToAlpha(.LegB1) & CTradePlanUtils.LegIDToAlpha(.LegB2))
            End With
        Next
    End Sub
    Private Sub LoadDistances()
        Dim oDist As CallaRo.IOptionSearchDistance
        lstDistances.Items.Clear()
        For Each oDist In mlistDistances
            With oDist
                ' Shows the leg pair, then the strike range and the expiration range; for example,
                ' strike min 1 and max 3 shows as "1<= Strike Dif <= 3".
                lstDistances.Items.Add(CTradePlanUtils.LegIDToAlpha(.Leg1) & CTradePlanUtils.LegIDToAlpha(.Leg2) & ": " & .MinStrikeDistance & "<= Strike Dif <= " & .MaxStrikeDistance & "; " & .MinExpirationDistance & "<= Exp Dif <= " & .MaxExpirationDistance)
            End With
        Next
    End Sub
    ''' <summary>
    ''' Checks the four offset boxes in a fixed order and stops at the first one that does not parse
    ''' as Int32, returning its message; only parseability is tested, and the parsed value is
    ''' discarded.
    ''' </summary>
    Private Function ValidateInput(ByRef sError As String) As Boolean
        Dim nTheIntegerHolder As Integer                        'receives converted values to see if they are integers

        If Not Int32.TryParse(txtExpMaxOffset.Text, nTheIntegerHolder) Then
            sError = CallaRo.modLocalize.TL("The Expiration Offset Maximum Value is incorrect.  Please re-enter.")
            Return False
        End If
        If Not Int32.TryParse(txtExpMinOffset.Text, nTheIntegerHolder) Then
            sError = CallaRo.modLocalize.TL("The Expiration Offset Minimum Value is incorrect.  Please re-enter.")
            Return False
        End If
        If Not Int32.TryParse(txtStrikeMaxOffset.Text, nTheIntegerHolder) Then
            sError = CallaRo.modLocalize.TL("The Strike Offset Maximum Value is incorrect.  Please re-enter.")
            Return False
        End If
        If Not Int32.TryParse(txtStrikeMinOffset.Text, nTheIntegerHolder) Then
            sError = CallaRo.modLocalize.TL("The Strike Offset Minimum Value is incorrect.  Please re-enter.")
            Return False
        End If

        Return True     'all values passed...
    End Function
End Class
