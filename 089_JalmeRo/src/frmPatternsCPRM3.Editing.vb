' Handles editing on the patterns form: renaming a custom pattern when its name box loses focus,
' refreshing the stats grid when the tab changes, and opening plottable or strength dialogs. Grid
' rows reach their entries in matPatterns through the row's "Index" value. Custom names are also
' held by goPatternMgr, so a rename updates the manager first and then the array entry and the
' grid.
Imports C1.Win.C1TrueDBGrid
Imports CallaRo
Imports TorveRo
Imports NorriVo
Imports SeldaTia
Imports SeldaTiaThree


Partial Friend Class frmPatternsCPRM3
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' Runs only when exactly one custom row is selected. The trimmed text becomes the pattern's
    ''' new name, but an empty name or one the manager already holds is swapped for a generated
    ''' name.
    ''' </summary>
    Private Sub txtCustomName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCustomName.Leave
        Dim lRow As Integer
        Dim lIndex As Integer
        Dim i As Integer
        Dim sOldName As String

        If tdbCustomPatterns.SelectedRows.Count = 1 Then
            lRow = tdbCustomPatterns.SelectedRows(0)
            'Edit the existing custom pattern in the custom pattern manager and then the settings
            With matPatterns(CType(mdvCustomPatterns(lRow)("Index"), Integer)).Pattern
                'the custom name will be invalid if it already exists in the pattern manager's cache
                sOldName = .CustomName
                ' Set for now so that the pattern carries the candidate name during the duplicate
                ' check below.
                .CustomName = txtCustomName.Text.Trim

                If (txtCustomName.Text.Trim.Length = 0) OrElse goPatternMgr.ContainsCustomPattern(.ToString, matPatterns(CType(mdvCustomPatterns(lRow)("Index"), Integer)).Pattern) Then
                    ' i starts at 0, so the first pass tries "Custom " plus the pattern's Name,
                    ' then the same with " 2", " 3" and so on. For a Name of "Trend", the tries
                    ' are "Custom Trend", then "Custom Trend 2", until the manager reports no
                    ' match.
                    Do
                        i += 1
                        .CustomName = "Custom " & .Name & IIf(i = 1, "", " " & CStr(i))
                    Loop While goPatternMgr.ContainsCustomPattern(.ToString, matPatterns(CType(mdvCustomPatterns(lRow)("Index"), Integer)).Pattern)
                    txtCustomName.Text = .CustomName
                End If

                ' The manager finds its entry by the old name, and the entry may be this very pattern
                .CustomName = sOldName
            End With
            ' The manager is renamed by the old name, then the array entry gets the final name and
            ' is flagged custom.
            goPatternMgr.EditCustomName(sOldName, txtCustomName.Text.Trim)
            matPatterns(CType(mdvCustomPatterns(lRow)("Index"), Integer)).Pattern.CustomName = txtCustomName.Text.Trim
            matPatterns(CType(mdvCustomPatterns(lRow)("Index"), Integer)).bCustom = True
            mdvCustomPatterns(lRow)("Pattern") = txtCustomName.Text
            tdbCustomPatterns.Refresh()

        End If
    End Sub

    ''' <summary>
    ''' Tab 0 shows stats for the selected sub-pattern by its Pattern text, and any other tab uses
    ''' the selected custom pattern's custom name. With no single selected row, an empty string is
    ''' passed.
    ''' </summary>
    Private Sub tabPatterns_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabPatterns.SelectedIndexChanged
        Dim lRow As Integer
        Dim lIndex As Integer

        If tabPatterns.SelectedIndex = 0 Then
            If tdbSubPatterns.SelectedRows.Count = 1 Then
                lRow = tdbSubPatterns.SelectedRows(0)
                lIndex = CType(mdvPatterns(lRow)("Index"), Integer)
                ' The Pattern text is read from the sub-pattern table at the same row position as
                ' the grid selection.
                DisplayPatternStatsDataInGrid(CStr(mdtSubPatterns.Rows(lRow).Item("Pattern")))
            Else
                DisplayPatternStatsDataInGrid("")
            End If
        Else
            If tdbCustomPatterns.SelectedRows.Count = 1 Then
                lRow = tdbCustomPatterns.SelectedRows(0)
                lIndex = CType(mdvCustomPatterns(lRow)("Index"), Integer)
                DisplayPatternStatsDataInGrid(matPatterns(lIndex).Pattern.CustomName)
            Else
                DisplayPatternStatsDataInGrid("")
            End If
        End If
    End Sub

    Private Sub tdbPatterns_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbPatterns.DoubleClick
        ' The editor opens only when the double-clicked current column is named exactly "Pattern".
        If tdbPatterns.Splits(0).DisplayColumns(tdbPatterns.Col).Name.CompareTo("Pattern") = 0 Then
            EditPattern()
        End If
    End Sub

    Private Sub tdbCustomPatterns_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbCustomPatterns.DoubleClick
        If tdbCustomPatterns.Splits(0).DisplayColumns(tdbCustomPatterns.Col).Name.CompareTo("Pattern") = 0 Then
            EditCustomPattern()
        End If
    End Sub

    ''' <summary>
    ''' The values are written back into matPatterns only if Initialize succeeds and the user
    ''' confirms with OK. The dialog is disposed in every case.
    ''' </summary>
    Private Sub EditStrength()
        Dim oDlg As New frmStrengthDefinition

        If oDlg.Initialize(msSettingsPath, matPatterns, True) Then
            oDlg.ShowDialog()
            If oDlg.DialogResult = DialogResult.OK Then
                oDlg.GetValues(matPatterns)
            End If
        End If


        oDlg.Dispose()
    End Sub

    ''' <summary>
    ''' Opens the plottable dialog for the one selected row, found through its Index column, using
    ''' the global periodicity and compression. The only flag that differs from the custom-pattern
    ''' call is the fourth, which is False here.
    ''' </summary>
    Private Sub EditPattern()
        Dim lRow As Integer
        Dim lRecord As Integer
        Dim oDlg As PelviLix.frmPlottable

        If tdbPatterns.SelectedRows.Count <> 1 Then Exit Sub

        lRow = tdbPatterns.SelectedRows(0)
        lRecord = tdbPatterns.Columns("Index").CellValue(lRow)
        oDlg = New PelviLix.frmPlottable
        oDlg.Initialize(matPatterns(lRecord).oPlotInfo.Plottable, PelviLix.modUtilityMain.goGlobals.MainPeriodicity, PelviLix.modUtilityMain.goGlobals.MainCompression, False, False, True, Nothing)
        oDlg.ShowDialog()
        oDlg.Dispose()

    End Sub

    Private Sub EditCustomPattern()
        Dim lRow As Integer
        Dim lRecord As Integer
        Dim i As Integer
        Dim oDlg As PelviLix.frmPlottable

        If tdbCustomPatterns.SelectedRows.Count <> 1 Then Exit Sub

        lRow = tdbCustomPatterns.SelectedRows(0)
        lRecord = tdbCustomPatterns.Columns("Index").CellValue(lRow)
        ' The entry is found by matching the grid's Pattern text to the pattern's custom name,
        ' ignoring case, rather than by the Index column; the first custom match wins.
        For i = 0 To matPatterns.Length - 1
            If matPatterns(i).bCustom Then
                If String.Compare(CStr(tdbCustomPatterns.Columns("Pattern").CellValue(lRow)), matPatterns(i).Pattern.CustomName, True) = 0 Then
                    oDlg = New PelviLix.frmPlottable
                    oDlg.Initialize(matPatterns(i).oPlotInfo.Plottable, PelviLix.modUtilityMain.goGlobals.MainPeriodicity, PelviLix.modUtilityMain.goGlobals.MainCompression, True, False, True, Nothing)
                    oDlg.ShowDialog()
                    oDlg.Dispose()

                    Exit For
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' The right-edge box is enabled when any of the four options is checked: right edge or most
    ''' recent, for either patterns or tags.
    ''' </summary>
    Private Sub EnableRightEdge()
        txtRightEdge.Enabled = (optPatternVisibilityRightEdge.Checked Or optTagVisibilityRightEdge.Checked Or optPatternVisibilityMostRecent.Checked Or optTagVisibilityMostRecent.Checked)
    End Sub


End Class
