' Shows pattern statistics in a grid where the user can tick an Enabled box per row, then writes
' those ticks back into copies of the pattern settings. Initialize copies the caller's settings,
' then InitializeGrid and SetupData build a DataTable with one row per custom pattern and one per
' subpattern term that has results, and bind it to the grid. chkEnable_Click and the selection
' handler keep the checkbox and the Enabled column in step. GetValues turns the Enabled column
' back into term flags or enabled flags and returns the copies, so it is meant to run after
' Initialize. Closing saves the grid layout and form position to the settings file.
Imports System.Collections.Generic
Imports CallaRo
Imports PelviLix


Friend Class frmResults
    Inherits frmBase

    Private mbInit As Boolean
    ''' <summary>
    ''' Path of the settings file that CIni opens to load and save the grid layout and form
    ''' position.
    ''' </summary>
    Private msSettingsPath As String

    ''' <summary>
    ''' SetupData appends rows in order with Index 0, 1, 2…, so a row's Index equals its position in
    ''' this table; chkEnable_Click relies on this.
    ''' </summary>
    Private mdtStatistics As New DataTable     'Hold Table of Patterns & Statistics
    Private mdvStatistics As DataView          'Hold View of Patterns & Statistics
    ''' <summary>
    ''' Created in InitializeGrid; declared WithEvents so moGridStatistics_SelectionChanged receives
    ''' its SelectionChanged event.
    ''' </summary>
    Private WithEvents moGridStatistics As CGrid

    ''' <summary>
    ''' Working copies of the caller's settings; the caller's own objects are changed only if it
    ''' takes the array returned by GetValues.
    ''' </summary>
    Private matPatternInfo() As CPatternSettings
    ''' <summary>
    ''' Keyed by a custom pattern's CustomName or by a subpattern's name; for custom patterns
    ''' SetupData reads only the first element, otherwise one element per term.
    ''' </summary>
    Private mcolPatternStatResults As SortedList(Of String, CPatternResults.TypePatternStatResults())

	Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub cmdReport_Click(sender As Object, e As EventArgs) Handles cmdReport.Click
        ' Passes the working copies, which hold grid edits only once GetValues has run.
        CPatternResults.GenerateReport(matPatternInfo, mcolPatternStatResults)
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' Setting DialogResult lets the caller tell OK from Cancel; Cancel just closes, so the
        ' copies are dropped and the caller's settings stay as they were.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every close, OK or Cancel, so the layout and position are saved either way.
    ''' </summary>
    Private Sub frmPatterns_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim oIni As CIni

        oIni = New CIni(msSettingsPath, "Ini")
        CGrid.SaveGrid(oIni, Me.tdbStatistics)
        oIni.SaveFormPosition(Me)
        oIni.Dispose()
    End Sub

    ''' <summary>
    ''' PURPOSE: Initialize the form with the pattern settings and their statistics
    ''' </summary>
    Friend Sub Initialize(sSettingsPath As String, atPatternInfo() As CPatternSettings, colPatternStatResults As SortedList(Of String, CPatternResults.TypePatternStatResults()))
        Dim nCount As Integer

        msSettingsPath = sSettingsPath
        mcolPatternStatResults = colPatternStatResults

        ' Cloning the array and then each element means the grid edits applied by GetValues land
        ' on the copies, not on the caller's objects.
        matPatternInfo = DirectCast(atPatternInfo.Clone, CPatternSettings())
        For nCount = 0 To matPatternInfo.Length - 1
            matPatternInfo(nCount) = DirectCast(matPatternInfo(nCount).Clone, CPatternSettings)
            matPatternInfo(nCount).Pattern.Custom = atPatternInfo(nCount).Pattern.Custom
        Next

        ' With no patterns or no results, the grid is neither initialised nor bound, and
        ' mdtStatistics stays empty.
        If matPatternInfo Is Nothing OrElse matPatternInfo.Length = 0 Then
            Exit Sub
        End If

        If mcolPatternStatResults Is Nothing OrElse mcolPatternStatResults.Count = 0 Then
            Exit Sub
        End If

        'Initialize the grid
        InitializeGrid()

        'Setup the data
        SetupData()
    End Sub

    ''' <summary>
    ''' Rebuilds each subpattern's settings from the Enabled column, matching rows by the same
    ''' "Pattern" text that SetupData wrote.
    ''' </summary>
    Public Sub GetValues(ByRef atPatternInfo() As CPatternSettings)
        Dim t As CPatternSettings
        Dim nRecords As Integer
        Dim sPattern As String
        Dim et As CPatternPlotManager.enuPatternTerm
        Dim bShortEnabled As Boolean = False
        Dim bMedEnabled As Boolean = False
        Dim bLongEnabled As Boolean = False
        Dim c As CSubPatternSettings

        ' mdtStatistics has rows only if Initialize got as far as SetupData; without them every
        ' pattern keeps its settings. Patterns left out of the grid because they are disabled keep
        ' their settings, since no row matches them.
        For Each t In matPatternInfo
            With t

                For Each c In .colSubPatterns.Values
                    'Changing patternterm
                    If .Pattern.UsesTerm Then
                        'Remember the current terms and start over
                        et = c.PatternTerm
                        c.PatternTerm = CPatternPlotManager.enuPatternTerm.enuPatternTermOff
                        ' These flags record that a row for the term was found, whether or not it
                        ' was ticked.
                        bShortEnabled = False
                        bMedEnabled = False
                        bLongEnabled = False
                    End If

                    ' Term rows do not leave the loop, so all of a subpattern's Short, Medium and
                    ' Long rows are visited; other matches stop at the first row.
                    For nRecords = 0 To mdtStatistics.Rows.Count - 1
                        'Find the first row that matches the Pattern
                        sPattern = CStr(IIf(.bCustom, .Pattern.CustomName, t.Pattern.Name & " - " & c.Name))
                        ' A row counts only when the pattern's bCPRM3 flag is set; otherwise
                        ' nothing is found and term-based subpatterns fall back to the restore
                        ' step below.
                        If String.Compare(mdtStatistics.Rows(nRecords)("Pattern").ToString(), sPattern, False) = 0 AndAlso .bCPRM3 Then
                            If t.Pattern.UsesTerm AndAlso Not .bCustom Then
                                Dim str As String = mdtStatistics.Rows(nRecords)("Term").ToString()
                                Select Case str
                                    Case "Short"
                                        ' Short, Medium and Long add 1, 2 and 4, so the ticked
                                        ' terms combine into one value.
                                        If CBool(mdtStatistics.Rows(nRecords)("Enabled")) Then c.PatternTerm += 1
                                        bShortEnabled = True

                                    Case "Medium"
                                        If CBool(mdtStatistics.Rows(nRecords)("Enabled")) Then c.PatternTerm += 2
                                        bMedEnabled = True

                                    Case "Long"
                                        If CBool(mdtStatistics.Rows(nRecords)("Enabled")) Then c.PatternTerm += 4
                                        bLongEnabled = True
                                End Select

                                'Short, Medium, and Long are the only ones that match the pattern/custom pattern
                            Else
                                ' Custom patterns toggle the whole pattern and its display flag;
                                ' ordinary subpatterns toggle only that subpattern.
                                If .bCustom Then
                                    .bEnabled = CBool(mdtStatistics.Rows(nRecords)("Enabled"))
                                    .bDisplayInFL = .bEnabled
                                Else
                                    c.Enabled = CBool(mdtStatistics.Rows(nRecords)("Enabled"))
                                    c.DisplayInFL = c.Enabled
                                End If
                                Exit For
                            End If
                        End If
                    Next

                    'Terms without statistics keep their previous state
                    If .Pattern.UsesTerm Then
                        ' A term with no row keeps its bit when the old value was not one of the
                        ' listed combinations lacking it; e.g. old Short Or Long with only a Short
                        ' row present: Short follows its tick, Medium is skipped, and Long gets 4
                        ' back.
                        If Not bShortEnabled AndAlso (et <> CPatternPlotManager.enuPatternTerm.enuPatternTermOff And et <> CPatternPlotManager.enuPatternTerm.enuPatternTermMedium AndAlso et <> CPatternPlotManager.enuPatternTerm.enuPatternTermLong AndAlso et <> (CPatternPlotManager.enuPatternTerm.enuPatternTermMedium Or CPatternPlotManager.enuPatternTerm.enuPatternTermLong)) Then
                            c.PatternTerm += 1
                        End If
                        If Not bMedEnabled AndAlso (et <> CPatternPlotManager.enuPatternTerm.enuPatternTermOff And et <> CPatternPlotManager.enuPatternTerm.enuPatternTermShort AndAlso et <> CPatternPlotManager.enuPatternTerm.enuPatternTermLong AndAlso et <> (CPatternPlotManager.enuPatternTerm.enuPatternTermShort Or CPatternPlotManager.enuPatternTerm.enuPatternTermLong)) Then
                            c.PatternTerm += 2
                        End If
                        If Not bLongEnabled AndAlso (et <> CPatternPlotManager.enuPatternTerm.enuPatternTermOff And et <> CPatternPlotManager.enuPatternTerm.enuPatternTermShort AndAlso et <> CPatternPlotManager.enuPatternTerm.enuPatternTermMedium AndAlso et <> (CPatternPlotManager.enuPatternTerm.enuPatternTermShort Or CPatternPlotManager.enuPatternTerm.enuPatternTermMedium)) Then
                            c.PatternTerm += 4
                        End If

                    End If

                Next
            End With
        Next

        'Return values
        atPatternInfo = matPatternInfo
    End Sub

    ''' <summary>
    ''' PURPOSE: Setup datatables to be used by the grid
    ''' </summary>
    Private Sub SetupData()
        Dim row As DataRow
        Dim nIStat As Integer
        Dim st As CPatternResults.TypePatternStatResults()
        Dim bApplied As Boolean
        Dim sPattern As String
        Dim u As CPatternSettings
        Dim c As CSubPatternSettings
        Dim nIndex As Integer

        'Setup columns
        mdtStatistics = New DataTable
        mdtStatistics.Columns.Add("Enabled", Type.GetType("System.Boolean"))
        mdtStatistics.Columns.Add("Pattern", Type.GetType("System.String"))
        mdtStatistics.Columns.Add("Term", Type.GetType("System.String"))
        mdtStatistics.Columns.Add("#", Type.GetType("System.Int32"))
        mdtStatistics.Columns.Add("PPT", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("HR", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("APR", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("ADD", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Index", Type.GetType("System.Int32"))

        For Each u In matPatternInfo
            With u
                ' Disabled patterns get no rows, so GetValues leaves them unchanged.
                If .bEnabled Then
                    If .bCustom Then
                        sPattern = .Pattern.CustomName
                        bApplied = .bEnabled

                        'Add a row for the custom pattern
                        If mcolPatternStatResults.ContainsKey(sPattern) Then
                            st = mcolPatternStatResults(sPattern)
                            If st Is Nothing Then
                                ' A missing result array skips straight to the next pattern.
                                GoTo NextRecord_Custom
                            End If
                            With st(0)
                                If .mtStats.mnNumPatterns > 0 Then
                                    row = mdtStatistics.NewRow
                                    row("Enabled") = bApplied
                                    row("Pattern") = sPattern
                                    row("Term") = "Custom"
                                    row("#") = .mtStats.mnNumPatterns
                                    row("PPT") = Math.Round(.mtStats.mfPPT, 2)
                                    row("HR") = Math.Round(.mtStats.mfHR, 2)
                                    row("APR") = Math.Round(.mtStats.mfAPR, 2)
                                    row("ADD") = Math.Round(.mtStats.mfWDD, 2)
                                    row("Index") = nIndex
                                    nIndex += 1
                                    mdtStatistics.Rows.Add(row)
                                End If
                            End With
                        End If
                    Else

                        'Loop for each subpattern with results either enabled or disabled
                        For Each c In .colSubPatterns.Values

                            'Add a row for each term with results
                            If mcolPatternStatResults.ContainsKey(c.Name) Then

                                st = mcolPatternStatResults(c.Name)

                                sPattern = u.Pattern.Name & " - " & c.Name
                                For nIStat = 0 To st.Length - 1
                                    With st(nIStat)
                                        ' Results with no term and results with zero occurrences
                                        ' produce no row.
                                        If .mnTerm = enuTerm.None Then GoTo NextTerm
                                        If .mtStats.mnNumPatterns > 0 Then
                                            row = mdtStatistics.NewRow

                                            If u.Pattern.UsesTerm Then
                                                'If PatternTerm has been enabled, check for different terms
                                                bApplied = c.PatternTerm = CPatternPlotManager.enuPatternTerm.enuPatternTermSML
                                                If Not bApplied Then
                                                    Select Case .mnTerm
                                                        Case enuTerm.Short
                                                            bApplied = (c.PatternTerm <> CPatternPlotManager.enuPatternTerm.enuPatternTermMedium) AndAlso (c.PatternTerm <> CPatternPlotManager.enuPatternTerm.enuPatternTermLong) AndAlso (c.PatternTerm <> (CPatternPlotManager.enuPatternTerm.enuPatternTermMedium Or CPatternPlotManager.enuPatternTerm.enuPatternTermLong))
                                                        Case enuTerm.Medium
                                                            bApplied = (c.PatternTerm <> CPatternPlotManager.enuPatternTerm.enuPatternTermShort) AndAlso (c.PatternTerm <> CPatternPlotManager.enuPatternTerm.enuPatternTermLong) AndAlso (c.PatternTerm <> (CPatternPlotManager.enuPatternTerm.enuPatternTermShort Or CPatternPlotManager.enuPatternTerm.enuPatternTermLong))
                                                        Case enuTerm.Long
                                                            bApplied = (c.PatternTerm <> CPatternPlotManager.enuPatternTerm.enuPatternTermShort) AndAlso (c.PatternTerm <> CPatternPlotManager.enuPatternTerm.enuPatternTermMedium) AndAlso (c.PatternTerm <> (CPatternPlotManager.enuPatternTerm.enuPatternTermShort Or CPatternPlotManager.enuPatternTerm.enuPatternTermMedium))
                                                    End Select
                                                End If
                                            Else
                                                ' Patterns without terms show the subpattern's own
                                                ' Enabled flag.
                                                bApplied = c.Enabled
                                            End If

                                            row("Enabled") = bApplied
                                            row("Pattern") = sPattern
                                            row("Term") = CPatternResults.TermToString(.mnTerm)
                                            row("#") = .mtStats.mnNumPatterns
                                            row("PPT") = Math.Round(.mtStats.mfPPT, 2)
                                            row("HR") = Math.Round(.mtStats.mfHR, 2)
                                            row("APR") = Math.Round(.mtStats.mfAPR, 2)
                                            row("ADD") = Math.Round(.mtStats.mfWDD, 2)
                                            row("Index") = nIndex
                                            nIndex += 1
                                            mdtStatistics.Rows.Add(row)
                                        End If
NextTerm:                           End With
                                Next nIStat
                            End If
                        Next c

                    End If

                End If
NextRecord_Custom: End With 'End u
        Next u

        mdvStatistics = New DataView(mdtStatistics)

        'Bind data to the Grid
        tdbStatistics.SetDataBinding(mdtStatistics, "", True)

    End Sub

    ''' <summary>
    ''' PURPOSE: Initialize the grid
    ''' </summary>
    Private Sub InitializeGrid()
        Dim oIni As CIni

        oIni = New CIni(msSettingsPath, "Ini")

        ' Every column but Enabled is locked, so the checkbox is the only editable cell; Index
        ' stays hidden but remains readable for chkEnable_Click.
        CGrid.InitGrid(tdbStatistics)
        tdbStatistics.Splits(0).DisplayColumns("Pattern").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Term").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("#").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("HR").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("PPT").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("APR").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("ADD").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Index").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Index").Visible = False
        tdbStatistics.Splits(0).AllowRowSelect = True

        ' Nine default widths, one per column in the order SetupData adds them, used where the
        ' settings file has none.
        CGrid.LoadGrid(oIni, Me.tdbStatistics, New Integer() {50, 150, 50, 50, 50, 50, 50, 50, 10})
        moGridStatistics = New CGrid(Me.tdbStatistics, CGrid.enuMultiSelect.Custom, True)

    End Sub

    Protected Overrides Sub TranslateForm()
        ' Captions and tooltips go through modLocalize.TL, so the shown text depends on the active
        ' translation.
        Me.Text = modLocalize.TL("Pattern Results")
        cmdCancel.Text = modLocalize.TL("&Cancel")
        cmdOK.Text = modLocalize.TL("&OK")

        ToolTip1.SetToolTip(tdbStatistics, modLocalize.TL("Pattern Results."))
        ToolTip1.SetToolTip(cmdOK, modLocalize.TL("Close form and save changes."))
        ToolTip1.SetToolTip(cmdCancel, modLocalize.TL("Close form and cancel changes."))
    End Sub

    Private Sub chkEnable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnable.Click
        Dim nIRow, nIndex As Integer

        ' Does nothing when there is no table to update.
        If mdtStatistics Is Nothing Then Exit Sub

        'Sets the appropriate cell to the same state as the checkbox
        For nIRow = 0 To tdbStatistics.SelectedRows.Count - 1
            ' The hidden Index value is used rather than the grid row number, so the right table
            ' row is updated whatever order the grid shows.
            nIndex = CInt(tdbStatistics.Columns("Index").CellValue(tdbStatistics.SelectedRows(nIRow)))
            mdtStatistics.Rows(nIndex)("Enabled") = chkEnable.Checked
        Next
    End Sub

    Private Sub moGridStatistics_SelectionChanged() Handles moGridStatistics.SelectionChanged
        Dim nIndex As Integer

        If tdbStatistics.SelectedRows.Count < 1 Then
            Exit Sub
        End If

        ' Only the first selection sets the checkbox, using its grid row number directly as the
        ' table position, hence the range check below.
        nIndex = tdbStatistics.SelectedRows(0)

        'If the selected row is out of range, just exit
        If nIndex < 0 OrElse nIndex >= mdtStatistics.Rows.Count Then
            Exit Sub
        End If

        chkEnable.Checked = CBool(mdtStatistics.Rows(nIndex)("Enabled"))
    End Sub

End Class
