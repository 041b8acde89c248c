Imports C1.Win.C1TrueDBGrid
Imports CallaRo
Imports PelviLix
Imports TorveRo
Imports SeldaTiaThree

''' <summary>
''' The settings form's grids and the handlers of its controls, which its files call or name and
''' hold nowhere: written for this project from those calls, the controls' names and tooltips, and
''' frmResults (the same statistics, grids and check boxes over the selected rows). The patterns
''' grid lists the built-in patterns that the user's edition runs (CPRM3 ones with the CPRM3
''' licence, the others without it), the sub-patterns grid the codes of the selected pattern with
''' their flags, which the check boxes set on the selected sub-patterns (and on a pattern that is not
''' CPRM3, whose sub-patterns the engine does not filter, as the pattern's own); every change is made
''' in the settings (matPatterns) that GetDisplaySettings hands back.
''' </summary>
Partial Friend Class frmPatternsCPRM3
    Inherits CallaRo.frmBase

    Private Shared ReadOnly masTermColumns() As String = {"Short", "Medium", "Long"}
    Private Shared ReadOnly manTermFlags() As CPatternPlotManager.enuPatternTerm = {CPatternPlotManager.enuPatternTerm.enuPatternTermShort, CPatternPlotManager.enuPatternTerm.enuPatternTermMedium, CPatternPlotManager.enuPatternTerm.enuPatternTermLong}

#Region "Grids"
    ' A table of the given columns: name, type, name, type ...
    Private Shared Function NewTable(ByVal ParamArray aoColumns() As Object) As DataTable
        Dim dt As New DataTable
        For n As Integer = 0 To aoColumns.Length - 1 Step 2
            dt.Columns.Add(CStr(aoColumns(n)), CType(aoColumns(n + 1), Type))
        Next
        Return dt
    End Function

    Private Sub InitPatternsGrid(ByVal oINI As CIni)
        mdtPatterns = NewTable("Pattern", GetType(String), "Index", GetType(Integer))
        mdtSubPatterns = NewTable("Pattern", GetType(String), "Enabled", GetType(Boolean), "Short", GetType(Boolean), "Medium", GetType(Boolean), "Long", GetType(Boolean), "FL", GetType(Boolean), "Code", GetType(String))
        mdtCustomPatterns = NewTable("Pattern", GetType(String), "Index", GetType(Integer))
        mdtStatistics = NewTable("Term", GetType(String), "#", GetType(Integer), "PPT", GetType(Single), "HR", GetType(Single), "APR", GetType(Single), "ADD", GetType(Single))
        mdvPatterns = New DataView(mdtPatterns)
        mdvSubPatterns = New DataView(mdtSubPatterns)
        mdvCustomPatterns = New DataView(mdtCustomPatterns)
        mdvStatistics = New DataView(mdtStatistics)

        moGridPatterns = BindGrid(tdbPatterns, mdvPatterns, oINI)
        moGridSubPatterns = BindGrid(tdbSubPatterns, mdvSubPatterns, oINI)
        moGridCustomPatterns = BindGrid(tdbCustomPatterns, mdvCustomPatterns, oINI)
        BindGrid(tdbStatistics, mdvStatistics, oINI)
        tdbPatterns.Splits(0).DisplayColumns("Index").Visible = False
        tdbCustomPatterns.Splits(0).DisplayColumns("Index").Visible = False
        tdbSubPatterns.Splits(0).DisplayColumns("Code").Visible = False
    End Sub

    ' Binds the grid to the view, every column locked (the flags change through the check boxes)
    Private Function BindGrid(ByVal oGrid As C1TrueDBGrid, ByVal dvData As DataView, ByVal oINI As CIni) As CGrid
        CGrid.InitGrid(oGrid)
        oGrid.SetDataBinding(dvData, "", True)
        For Each oCol As C1DisplayColumn In oGrid.Splits(0).DisplayColumns
            oCol.Locked = True
        Next
        CGrid.LoadGrid(oINI, oGrid, 60)
        Return New CGrid(oGrid, CGrid.enuMultiSelect.enuMultiSelectExtended, True)
    End Function

    Private Sub DisplayPatternsDataInGrid()
        mdtPatterns.Rows.Clear()
        mdtCustomPatterns.Rows.Clear()
        For nPattern As Integer = 0 To matPatterns.Length - 1
            If matPatterns(nPattern).bCustom Then
                mdtCustomPatterns.Rows.Add(matPatterns(nPattern).Pattern.CustomName, nPattern)
            ElseIf matPatterns(nPattern).bCPRM3 = goSecurity.AuthorizedCPRM3() Then
                mdtPatterns.Rows.Add(matPatterns(nPattern).Pattern.Name, nPattern)
            End If
        Next
        moGridPatterns.SelectRow(0)
        DisplaySubPatterns()
    End Sub

    ' The settings index of the selected pattern, or -1
    Private Function SelectedPattern() As Integer
        If mdvPatterns Is Nothing OrElse tdbPatterns.SelectedRows.Count <> 1 Then Return -1
        Return CInt(mdvPatterns(tdbPatterns.SelectedRows(0))("Index"))
    End Function

    ' The sub-patterns of the selected pattern, with their flags
    Private Sub DisplaySubPatterns()
        Dim nPattern As Integer = SelectedPattern()

        mdtSubPatterns.Rows.Clear()
        If nPattern < 0 Then Exit Sub
        For Each oSub As CSubPatternSettings In matPatterns(nPattern).colSubPatterns.Values
            mdtSubPatterns.Rows.Add(oSub.Name, oSub.Enabled, (oSub.PatternTerm And manTermFlags(0)) <> 0, (oSub.PatternTerm And manTermFlags(1)) <> 0, (oSub.PatternTerm And manTermFlags(2)) <> 0, oSub.DisplayInFL, oSub.PatternCode)
        Next
        moGridSubPatterns.SelectRow(0)
        moGridSubPatterns_SelectionChanged()
    End Sub

    Private Sub DisplayPatternStatsDataInGrid(ByVal sPattern As String)
        If mdtStatistics Is Nothing Then Exit Sub
        mdtStatistics.Rows.Clear()
        If mcolPatternStatResults Is Nothing OrElse Not mcolPatternStatResults.ContainsKey(sPattern) Then Exit Sub
        ' Slot 0 holds all terms, slots 1 to 3 the short, medium and long ones
        For Each t As CPatternResults.TypePatternStatResults In mcolPatternStatResults(sPattern)
            If t.mtStats.mnNumPatterns > 0 Then
                mdtStatistics.Rows.Add(IIf(t.mnTerm = enuTerm.enuTermNone, "All", CPatternResults.TermToString(t.mnTerm)), t.mtStats.mnNumPatterns, Math.Round(t.mtStats.mfPPT, 2), Math.Round(t.mtStats.mfHR, 2), Math.Round(t.mtStats.mfAPR, 2), Math.Round(t.mtStats.mfWDD, 2))
            End If
        Next
    End Sub

    Private Sub moGridPatterns_SelectionChanged() Handles moGridPatterns.SelectionChanged
        DisplaySubPatterns()
    End Sub

    ' The check boxes show the first selected sub-pattern, the statistics grid its statistics
    Private Sub moGridSubPatterns_SelectionChanged() Handles moGridSubPatterns.SelectionChanged
        If tdbSubPatterns.SelectedRows.Count < 1 Then Exit Sub
        Dim oRow As DataRowView = mdvSubPatterns(tdbSubPatterns.SelectedRows(0))
        chkEnabled.Checked = CBool(oRow("Enabled"))
        chkShort.Checked = CBool(oRow("Short"))
        chkMedium.Checked = CBool(oRow("Medium"))
        chkLong.Checked = CBool(oRow("Long"))
        chkFL.Checked = CBool(oRow("FL"))
        DisplayPatternStatsDataInGrid(CStr(oRow("Pattern")))
    End Sub

    ' Sets a flag (a column of the sub-patterns grid) of each selected sub-pattern in the settings
    Private Sub SetSubPatternFlag(ByVal sColumn As String, ByVal bValue As Boolean)
        Dim nPattern As Integer = SelectedPattern()
        Dim nTerm As Integer = Array.IndexOf(masTermColumns, sColumn)

        If nPattern < 0 Then Exit Sub
        For n As Integer = 0 To tdbSubPatterns.SelectedRows.Count - 1
            Dim oRow As DataRowView = mdvSubPatterns(tdbSubPatterns.SelectedRows(n))
            Dim oSub As CSubPatternSettings = matPatterns(nPattern).colSubPatterns(CStr(oRow("Code")))
            If sColumn = "Enabled" Then
                oSub.Enabled = bValue
            ElseIf sColumn = "FL" Then
                oSub.DisplayInFL = bValue
            ElseIf bValue Then
                oSub.PatternTerm = oSub.PatternTerm Or manTermFlags(nTerm)
            Else
                oSub.PatternTerm = oSub.PatternTerm And Not manTermFlags(nTerm)
            End If
            ' A pattern whose sub-patterns the engine does not filter (not CPRM3) takes them as its own
            If Not matPatterns(nPattern).bCPRM3 Then
                If sColumn = "Enabled" Then
                    matPatterns(nPattern).bEnabled = bValue
                ElseIf sColumn = "FL" Then
                    matPatterns(nPattern).bDisplayInFL = bValue
                Else
                    matPatterns(nPattern).nPatternTerm = oSub.PatternTerm
                End If
            End If
            oRow(sColumn) = bValue
        Next
        DisplayPatternStatistics()
    End Sub

    Private Sub chkEnabled_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkEnabled.Click
        SetSubPatternFlag("Enabled", chkEnabled.Checked)
    End Sub

    Private Sub chkShort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkShort.Click
        SetSubPatternFlag("Short", chkShort.Checked)
    End Sub

    Private Sub chkMedium_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkMedium.Click
        SetSubPatternFlag("Medium", chkMedium.Checked)
    End Sub

    Private Sub chkLong_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkLong.Click
        SetSubPatternFlag("Long", chkLong.Checked)
    End Sub

    Private Sub chkFL_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkFL.Click
        SetSubPatternFlag("FL", chkFL.Checked)
    End Sub
#End Region

#Region "Buttons"
    Private Sub cmdEditPattern_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEditPattern.Click
        EditPattern()
    End Sub

    Private Sub cmdEditCustom_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEditCustom.Click
        EditCustomPattern()
    End Sub

    Private Sub cmdStrength_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStrength.Click
        EditStrength()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Close()
    End Sub

    Private Sub cmdChangeTextColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdChangeTextColor.Click
        dlgColor.Color = lblAssistantTextColor.BackColor
        If dlgColor.ShowDialog(Me) = DialogResult.OK Then lblAssistantTextColor.BackColor = dlgColor.Color
    End Sub

    Private Sub optVisibility_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optPatternVisibilityAll.CheckedChanged, optPatternVisibilityRightEdge.CheckedChanged, optPatternVisibilityMostRecent.CheckedChanged, optPatternVisibilityNone.CheckedChanged, optTagVisibilityAll.CheckedChanged, optTagVisibilityRightEdge.CheckedChanged, optTagVisibilityMostRecent.CheckedChanged, optTagVisibilityNone.CheckedChanged
        EnableRightEdge()
    End Sub

    ' Every sub-pattern of the listed patterns enabled in every term
    Private Sub cmdEnableAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEnableAll.Click
        For Each oRow As DataRow In mdtPatterns.Rows
            For Each oSub As CSubPatternSettings In matPatterns(CInt(oRow("Index"))).colSubPatterns.Values
                oSub.Enabled = True
                oSub.PatternTerm = CPatternPlotManager.enuPatternTerm.enuPatternTermSML
            Next
        Next
        DisplaySubPatterns()
        DisplayPatternStatistics()
    End Sub

    ' The enabled flags, focus-list flags and terms as Initialize found them
    Private Sub cmdRestore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRestore.Click
        For nPattern As Integer = 0 To matPatternsCopy.Length - 1
            If matPatterns(nPattern).bCPRM3 Then
                matPatterns(nPattern).bEnabled = matPatternsCopy(nPattern).bEnabled
                matPatterns(nPattern).bDisplayInFL = matPatternsCopy(nPattern).bDisplayInFL
                For Each oSub As CSubPatternSettings In matPatterns(nPattern).colSubPatterns.Values
                    With matPatternsCopy(nPattern).colSubPatterns(oSub.PatternCode)
                        oSub.Enabled = .Enabled
                        oSub.DisplayInFL = .DisplayInFL
                        oSub.PatternTerm = .PatternTerm
                    End With
                Next
            End If
        Next
        DisplaySubPatterns()
        DisplayPatternStatistics()
    End Sub

    ' The statistics filter: a term of a sub-pattern whose statistics miss a minimum (or pass the
    ' maximum drawdown) is turned off, a pattern without terms disabled; with "filter all" also
    ' those that have no statistics
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApply.Click
        Dim nMin As Integer = 0, fPPT As Single = 0, fHR As Single = 0, fAPR As Single = 0, fADD As Single = 10, bAll As Boolean = False
        Dim atStats() As CPatternResults.TypePatternStatResults

        GetDisplaySettings(Nothing, Nothing, 0, 0, Nothing, False, 0, False, False, False, nMin, fPPT, fHR, fAPR, fADD, bAll, Nothing)
        For Each oRow As DataRow In mdtPatterns.Rows
            Dim oPattern As CPatternSettings = matPatterns(CInt(oRow("Index")))
            For Each oSub As CSubPatternSettings In oPattern.colSubPatterns.Values
                atStats = Nothing
                If mcolPatternStatResults.ContainsKey(oSub.Name) Then atStats = mcolPatternStatResults(oSub.Name)
                If Not oPattern.Pattern.UsesTerm Then
                    If Passes(atStats, 0, nMin, fPPT, fHR, fAPR, fADD, bAll) = False Then oSub.Enabled = False
                Else
                    For nTerm As Integer = 0 To 2
                        If Passes(atStats, nTerm + 1, nMin, fPPT, fHR, fAPR, fADD, bAll) = False Then oSub.PatternTerm = oSub.PatternTerm And Not manTermFlags(nTerm)
                    Next
                End If
            Next
        Next
        DisplaySubPatterns()
        DisplayPatternStatistics()
    End Sub

    ' False where a slot's statistics fail the filter, Nothing where there are none to judge
    Private Shared Function Passes(ByVal atStats() As CPatternResults.TypePatternStatResults, ByVal nSlot As Integer, ByVal nMin As Integer, ByVal fPPT As Single, ByVal fHR As Single, ByVal fAPR As Single, ByVal fADD As Single, ByVal bAll As Boolean) As Boolean?
        If atStats Is Nothing OrElse atStats(nSlot).mtStats.mnNumPatterns = 0 Then Return If(bAll, False, CType(Nothing, Boolean?))
        With atStats(nSlot).mtStats
            Return .mnNumPatterns >= nMin AndAlso .mfPPT >= fPPT AndAlso .mfHR >= fHR AndAlso .mfAPR >= fAPR AndAlso .mfWDD <= fADD
        End With
    End Function

    ' With CPRM5 every pattern's statistics in frmResults, whose ticks are taken back; else the report
    Private Sub cmdReport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReport.Click
        If goSecurity.AuthorizedCPRM5() Then
            Using oDlg As New frmResults
                oDlg.Initialize(msSettingsPath, matPatterns, mcolPatternStatResults)
                If oDlg.ShowDialog(Me) = DialogResult.OK Then oDlg.GetValues(matPatterns)
            End Using
            DisplaySubPatterns()
            DisplayPatternStatistics()
        Else
            CPatternResults.GenerateReport(matPatterns, mcolPatternStatResults)
        End If
    End Sub

    ' Grid layouts and the form's place, in the settings file
    Private Sub frmPatternsCPRM3_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If msSettingsPath Is Nothing Then Exit Sub
        Dim oIni As New CIni(msSettingsPath, "Ini")
        For Each oGrid As C1TrueDBGrid In {tdbPatterns, tdbSubPatterns, tdbCustomPatterns, tdbStatistics}
            CGrid.SaveGrid(oIni, oGrid)
        Next
        oIni.SaveFormPosition(Me)
        oIni.Dispose()
    End Sub
#End Region

#Region "Custom patterns"
    ' The settings index of the selected custom pattern, or -1
    Private Function SelectedCustomPattern() As Integer
        If mdvCustomPatterns Is Nothing OrElse tdbCustomPatterns.SelectedRows.Count <> 1 Then Return -1
        Return CInt(mdvCustomPatterns(tdbCustomPatterns.SelectedRows(0))("Index"))
    End Function

    ' Its name, type and parameters to edit, and its statistics
    Private Sub moGridCustomPatterns_SelectionChanged() Handles moGridCustomPatterns.SelectionChanged
        Dim nPattern As Integer = SelectedCustomPattern()

        If nPattern < 0 Then Exit Sub
        txtCustomName.Text = matPatterns(nPattern).Pattern.CustomName
        lblPatternType.Text = TL("Type:") & " " & matPatterns(nPattern).Pattern.Name
        ctlPlottableSettings1.Initialize(matPatterns(nPattern).Pattern, modUtilityMain.goGlobals.MainPeriodicity, modUtilityMain.goGlobals.MainCompression, True, False, False, Nothing)
        If Not panParameters.Controls.Contains(ctlPlottableSettings1) Then panParameters.Controls.Add(ctlPlottableSettings1)
        DisplayPatternStatsDataInGrid(matPatterns(nPattern).Pattern.CustomName)
    End Sub

    ' Adds a custom pattern of the class under a name that the pattern manager does not hold yet
    ' (as txtCustomName_Leave makes one) to the manager and to these settings
    Private Sub AddCustom(ByVal sPatternClass As String, ByVal oPattern As CPatternBase)
        Dim i As Integer
        Dim atInfo() As CPatternSettings

        oPattern.SystemRun = True
        oPattern.Custom = True
        Do
            i += 1
            oPattern.CustomName = "Custom " & oPattern.Name & IIf(i = 1, "", " " & CStr(i))
        Loop While goPatternMgr.ContainsCustomPattern(sPatternClass, oPattern)
        goPatternMgr.AddCustomPattern(sPatternClass, oPattern)
        atInfo = goPatternMgr.GetPatternInfo()
        ReDim Preserve matPatterns(matPatterns.Length)
        matPatterns(matPatterns.Length - 1) = atInfo(atInfo.Length - 1)
        mdtCustomPatterns.Rows.Add(oPattern.CustomName, matPatterns.Length - 1)
        moGridCustomPatterns.SelectRow(mdvCustomPatterns.Count - 1)
    End Sub

    ' Removes the selected custom pattern from the pattern manager and these settings
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        Dim nPattern As Integer = SelectedCustomPattern()
        Dim lstPatterns As List(Of CPatternSettings)

        If nPattern < 0 Then Exit Sub
        goPatternMgr.DeleteCustomPattern(matPatterns(nPattern).Pattern)
        lstPatterns = matPatterns.ToList()
        lstPatterns.RemoveAt(nPattern)
        matPatterns = lstPatterns.ToArray()
        DisplayPatternsDataInGrid()
    End Sub

    ' The selected custom pattern's parameters and lines as a new pattern of its class has them
    Private Sub cmdDefaultParams_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDefaultParams.Click
        Dim nPattern As Integer = SelectedCustomPattern()

        If nPattern < 0 Then Exit Sub
        ctlPlottableSettings1.RestoreDefaultValues(CType(Activator.CreateInstance(matPatterns(nPattern).Pattern.GetType()), CPlottableBase))
    End Sub

    Private Sub mnuChannels_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuChannels.Click
        AddCustom("TorveRo.CPatternChannels", New CPatternChannels())
    End Sub

    Private Sub mnuConsolidations_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuConsolidations.Click
        AddCustom("SeldaTiaThree.CPatternConsolidations3", New CPatternConsolidations3())
    End Sub

    Private Sub mnuCupHandle_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCupHandle.Click
        AddCustom("TorveRo.CPatternCupHandle", New CPatternCupHandle())
    End Sub

    Private Sub mnuFibonacci_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFibonacci.Click
        AddCustom("SeldaTiaThree.CPatternFibonacci3", New CPatternFibonacci3())
    End Sub

    Private Sub mnuGaps_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuGaps.Click
        AddCustom("SeldaTiaThree.CPatternGap3", New CPatternGap3())
    End Sub

    Private Sub mnuHeadShoulders_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuHeadShoulders.Click
        AddCustom("TorveRo.CPatternHeadShoulders", New CPatternHeadShoulders())
    End Sub

    Private Sub mnuRanges_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRanges.Click
        AddCustom("TorveRo.CPatternRanges", New CPatternRanges())
    End Sub

    Private Sub mnuSaucers_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSaucers.Click
        AddCustom("SeldaTiaThree.CPatternSaucer3", New CPatternSaucer3())
    End Sub

    Private Sub mnuScallops_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuScallops.Click
        AddCustom("TorveRo.CPatternScallops", New CPatternScallops())
    End Sub

    Private Sub mnuSupportResistance_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSupportResistance.Click
        AddCustom("SeldaTiaThree.CPatternSupportResistance3", New CPatternSupportResistance3())
    End Sub

    Private Sub mnuTopsBottoms_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuTopsBottoms.Click
        AddCustom("TorveRo.CPatternTopBottom", New CPatternTopBottom())
    End Sub

    Private Sub mnuTrendlines_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuTrendlines.Click
        AddCustom("SeldaTiaThree.CPatternTrendlines3", New CPatternTrendlines3())
    End Sub

    Private Sub mnuVolume_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuVolume.Click
        AddCustom("SeldaTiaThree.CPatternVolume3", New CPatternVolume3())
    End Sub
#End Region

End Class
