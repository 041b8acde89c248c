Imports C1.Win.C1TrueDBGrid
Imports CallaRo

''' <summary>
''' Written for this project: the method editor's handlers that were in no file, from their names and
''' the form's other pages (the method's options, the selected market state's allocation method and
''' parameters, its strategies and symbols, the market states' menu). Each writes the control's value
''' into the method or the selected market state, as the page's filter and ranker handlers do.
''' </summary>
Partial Public Class frmITSMethodEditor

    ' The market state of the selected row, or Nothing
    Private Function SelectedMarketState() As CITSMarketState
        Return moMethod.GetMarketState(CStr(tdbMarketState.Columns("MarketState").CellValue(tdbMarketState.Row)))
    End Function

    ' Whether a control's change is the user's (not the form or the selected state being filled)
    Private Function UserChange() As Boolean
        Return Not mbUIInitilization AndAlso Not mbMarketStateSelectionChanging AndAlso SelectedMarketState() IsNot Nothing
    End Function

    Private Sub chkAutomatic_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkAutomatic.CheckedChanged
        If Not mbUIInitilization Then moMethod.AutomaticATS = chkAutomatic.Checked
    End Sub

    Private Sub chkConcurrentMarketStates_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkConcurrentMarketStates.CheckedChanged
        If mbUIInitilization Then Exit Sub
        moMethod.UseConcurrentMarketStates = chkConcurrentMarketStates.Checked
        tdbMarketState.Splits(0).DisplayColumns("CMS").Visible = moMethod.UseConcurrentMarketStates
    End Sub

    ' The method's settings (the put protection and hedging)
    Private Sub cmdSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSettings.Click
        Using oFrm As New frmITSPutProtection
            oFrm.Initialize(moMethod)
            oFrm.ShowDialog(Me)
        End Using
    End Sub

    Private Sub chkOptimizeStrategiesSelection_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkOptimizeStrategiesSelection.CheckedChanged
        If UserChange() Then SelectedMarketState().OptimizeStrategies = chkOptimizeStrategiesSelection.Checked
    End Sub

    Private Sub chkScaleIndicatorValues_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkScaleIndicatorValues.CheckedChanged
        If UserChange() AndAlso SelectedMarketState().UsedRanker IsNot Nothing Then SelectedMarketState().UsedRanker.ScaleIndicatorValues = chkScaleIndicatorValues.Checked
    End Sub

    ''' <summary>
    ''' The allocation method chosen for the selected market state (a copy of the listed method with
    ''' its default parameters), and its parameters shown in their grid.
    ''' </summary>
    Private Sub cmbAllocationMethods_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbAllocationMethods.SelectedIndexChanged
        Dim oMarketState As CITSMarketState = SelectedMarketState()
        If oMarketState Is Nothing OrElse cmbAllocationMethods.SelectedIndex < 0 Then Exit Sub
        If Not mbUIInitilization AndAlso Not mbMarketStateSelectionChanging AndAlso
           String.Compare(oMarketState.AllocationMethod.Name, CStr(cmbAllocationMethods.SelectedItem), True) <> 0 Then
            oMarketState.AllocationMethod = CITSManager.Instance.AllocationMethods(cmbAllocationMethods.SelectedIndex).Clone(True)
            oMarketState.RebuildParametersList()
        End If
        mdtSimMethodParameters = LoadSimMethodParameterData(oMarketState.AllocationMethod)
        mdvSimMethodParameters = New DataView(mdtSimMethodParameters)
        tdbSimMethodParameters.SetDataBinding(mdvSimMethodParameters, "")
    End Sub

    Private Sub moGridSimMethodParameters_SelectionChanged() Handles moGridSimMethodParameters.SelectionChanged
    End Sub

    ' A row of the allocation method's parameters (rows in the method's parameter order)
    Private Sub tdbSimMethodParameters_AfterColUpdate(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbSimMethodParameters.AfterColUpdate
        Dim oMarketState As CITSMarketState = SelectedMarketState()
        Dim nRow As Integer = tdbSimMethodParameters.Row
        With oMarketState.AllocationMethod
            .SetParameterOptimized(nRow, CBool(tdbSimMethodParameters.Columns("Optimize").CellValue(nRow)))
            .SetParameterMinValue(nRow, CSng(tdbSimMethodParameters.Columns("Min").CellValue(nRow)))
            .SetParameterMaxValue(nRow, CSng(tdbSimMethodParameters.Columns("Max").CellValue(nRow)))
            .SetParameterIncrementValue(nRow, CSng(tdbSimMethodParameters.Columns("Increment").CellValue(nRow)))
            .SetParameterFixedValue(nRow, CSng(tdbSimMethodParameters.Columns("Default").CellValue(nRow)))
        End With
        ' The market state's list takes the method's values back (it hands them on when saved)
        oMarketState.RebuildParametersList()
    End Sub

    ' A row of the allocation ratios (the view is unsorted: the row is the parameter's index)
    Private Sub tdbAllocationParameters_AfterColUpdate(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbAllocationParameters.AfterColUpdate
        Dim oMarketState As CITSMarketState = SelectedMarketState()
        Dim nRow As Integer = tdbAllocationParameters.Row
        oMarketState.SetParameterOptimize(nRow, CBool(tdbAllocationParameters.Columns("Optimize").CellValue(nRow)))
        oMarketState.SetParameterMinValue(nRow, CSng(tdbAllocationParameters.Columns("Min").CellValue(nRow)))
        oMarketState.SetParameterMaxValue(nRow, CSng(tdbAllocationParameters.Columns("Max").CellValue(nRow)))
        oMarketState.SetParameterIncValue(nRow, CSng(tdbAllocationParameters.Columns("Increment").CellValue(nRow)))
        oMarketState.SetParameterFixedValue(nRow, CSng(tdbAllocationParameters.Columns("Default").CellValue(nRow)))
    End Sub

    ' A market state's symbol or concurrency edited in its row
    Private Sub tdbMarketState_AfterColUpdate(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbMarketState.AfterColUpdate
        Dim oMarketState As CITSMarketState = SelectedMarketState()
        If oMarketState Is Nothing Then Exit Sub
        oMarketState.Concurrent = CBool(tdbMarketState.Columns("CMS").CellValue(tdbMarketState.Row))
        oMarketState.Symbol = CStr(tdbMarketState.Columns("Symbol").CellValue(tdbMarketState.Row))
        txtMarketStateSymbol.Text = oMarketState.Symbol
    End Sub

    ' Which strategies the market state trades: the portfolio simulation's, all of the profile's, or its own choice
    Private Sub optStrategiesMethod_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optUsePortSimStrategiesSetting.CheckedChanged, optUseAllProfileStrategies.CheckedChanged, optSelectMarketStateStrategies.CheckedChanged
        tdbStrategies.Enabled = optSelectMarketStateStrategies.Checked
        If Not CType(sender, RadioButton).Checked OrElse Not UserChange() Then Exit Sub
        SelectedMarketState().StrategiesMethod = If(optUsePortSimStrategiesSetting.Checked, CITSMarketState.enuITSStrategiesMethod.enuPortSimSettings,
                                                    If(optUseAllProfileStrategies.Checked, CITSMarketState.enuITSStrategiesMethod.enuAllStrategies, CITSMarketState.enuITSStrategiesMethod.enuUserSelection))
    End Sub

    ' Which symbols: the portfolio simulation's, or the market state's own
    Private Sub optSymbolsMethod_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optUsePortSimSymbolsSetting.CheckedChanged, optSelectMarketStateSymbols.CheckedChanged
        tdbSymbols.Enabled = optSelectMarketStateSymbols.Checked
        cmdAddSymbols.Enabled = optSelectMarketStateSymbols.Checked
        cmdDeleteSymbols.Enabled = optSelectMarketStateSymbols.Checked
        If Not CType(sender, RadioButton).Checked OrElse Not UserChange() Then Exit Sub
        SelectedMarketState().SymbolsMethod = If(optUsePortSimSymbolsSetting.Checked, CITSMarketState.enuITSSymbolsMethod.enuPortSimSettings, CITSMarketState.enuITSSymbolsMethod.enuUserSelection)
    End Sub

    ' A strategy missing from the profile cannot be switched on
    Private Sub tdbStrategies_BeforeColUpdate(ByVal sender As Object, ByVal e As BeforeColUpdateEventArgs) Handles tdbStrategies.BeforeColUpdate
        e.Cancel = Not CBool(tdbStrategies.Columns("InProfile").CellValue(tdbStrategies.Row))
    End Sub

    Private Sub tdbStrategies_AfterColUpdate(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbStrategies.AfterColUpdate
        Dim oMarketState As CITSMarketState = SelectedMarketState()
        Dim sStrategy As String = CStr(tdbStrategies.Columns("Strategy").CellValue(tdbStrategies.Row))
        Dim bUse As Boolean = CBool(tdbStrategies.Columns("Use").CellValue(tdbStrategies.Row))
        Dim oRecord As CITSMarketState.CStrategyRecord = oMarketState.Strategies.FirstOrDefault(Function(o) String.Compare(o.Name, sStrategy, True) = 0)
        If oRecord Is Nothing Then
            oMarketState.Strategies.Add(New CITSMarketState.CStrategyRecord(sStrategy, bUse, True))
        Else
            oRecord.Enabled = bUse
        End If
    End Sub

    ' A symbol traded only by this market state (Exclusive)
    Private Sub tdbSymbols_AfterColUpdate(ByVal sender As Object, ByVal e As ColEventArgs) Handles tdbSymbols.AfterColUpdate
        Dim sSymbol As String = CStr(tdbSymbols.Columns("Symbol").CellValue(tdbSymbols.Row))
        SelectedMarketState().UserSymbols(sSymbol).Exclusive = CBool(tdbSymbols.Columns("Exclusive").CellValue(tdbSymbols.Row))
    End Sub

    Private Sub cmdAddSymbols_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddSymbols.Click
        Dim oMarketState As CITSMarketState = SelectedMarketState()
        Using oFrm As New CALMEVIA.frmSymbolsInput("")
            If oFrm.ShowDialog(Me) <> DialogResult.OK OrElse String.IsNullOrEmpty(oFrm.Symbol) Then Exit Sub
            If Not oMarketState.UserSymbols.ContainsKey(oFrm.Symbol) Then oMarketState.UserSymbols.Add(oFrm.Symbol, New CITSMarketState.CUserSymbol(oFrm.Symbol, False))
        End Using
        ReloadSymbols(oMarketState)
    End Sub

    Private Sub cmdDeleteSymbols_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDeleteSymbols.Click
        Dim oMarketState As CITSMarketState = SelectedMarketState()
        Dim asSymbols As New List(Of String)
        For n As Integer = 0 To tdbSymbols.SelectedRows.Count - 1
            asSymbols.Add(CStr(tdbSymbols.Columns("Symbol").CellValue(tdbSymbols.SelectedRows(n))))
        Next
        For Each sSymbol As String In asSymbols
            oMarketState.UserSymbols.Remove(sSymbol)
        Next
        ReloadSymbols(oMarketState)
    End Sub

    Private Sub ReloadSymbols(ByVal oMarketState As CITSMarketState)
        mdtSymbols = LoadSymbolsData(oMarketState)
        mdvSymbols = New DataView(mdtSymbols)
        tdbSymbols.SetDataBinding(mdvSymbols, "")
    End Sub

    ' The market states' menu: rename the selected state, or add a copy of it under a new name
    Private Sub mnuRenameMarketState_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRenameMarketState.Click
        Dim oMarketState As CITSMarketState = SelectedMarketState()
        Dim sName As String = NewMarketStateName(oMarketState.Name)
        If sName Is Nothing Then Exit Sub
        moMethod.RenameMarketState(oMarketState.Name, sName)
        Call Initialize(tdbMarketState.Row)
    End Sub

    Private Sub mnuDuplicateMarketState_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDuplicateMarketState.Click
        Dim oMarketState As CITSMarketState = SelectedMarketState()
        Dim sName As String = NewMarketStateName(oMarketState.Name & "_Copy")
        Dim oText As New IO.StringWriter
        Dim oDoc As New Xml.XmlDocument
        If sName Is Nothing Then Exit Sub
        Using oXML As New Xml.XmlTextWriter(oText)
            oXML.WriteStartElement("MarketState")
            oMarketState.Save(oXML, True)
            oXML.WriteEndElement()
        End Using
        oDoc.LoadXml(oText.ToString())
        Dim oCopy As New CITSMarketState(sName, moMethod, oMarketState.AllocationMethod.Clone(False))
        oCopy.Load(oDoc.DocumentElement)
        oCopy.Name = sName
        moMethod.AddMarketState(oCopy)
        Call Initialize(moMethod.MarketStates.Count - 1)
    End Sub

    ' A name the user gives, valid and not taken (Nothing when cancelled or refused), as a new state's is checked
    Private Function NewMarketStateName(ByVal sDefault As String) As String
        Dim sName As String = Trim(InputBox(TL("Enter the name for the market state."), TL("Market State"), sDefault))
        If sName.Length = 0 Then Return Nothing
        If Not CALMEVIA.CIDE.IsValidNETName(sName) AndAlso CType(IIf(sName.StartsWith("_"), Not CALMEVIA.CIDE.IsValidNETName(sName.Substring(1)), True), Boolean) Then
            MessageBox.Show("'" & sName & "' is not a valid MarketState name. The name should start with a letter or '_',  and only letters, digits and '_' are allowed.")
            Return Nothing
        End If
        If moMethod.GetMarketState(sName) IsNot Nothing Then
            MsgBox("MarketState '" & sName & "' already exists!",,)
            Return Nothing
        End If
        Return sName
    End Function

End Class
