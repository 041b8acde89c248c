Imports System.Data
Imports CallaRo
Imports CallaRo.modLocalize

''' <summary>
''' The Filter block's settings: its filters (name, enabled, optimized) with each one's long and
''' short condition and parameters, how the filters combine (any, a percentage, all), the symbol
''' and timeframe they read, how higher timeframes line up, and how the optimization measures the
''' trades (ctlOptimizationMetrics). The tables are the block's copies, related by the filter's
''' Name (a rename reaches the conditions and parameters, and is raised so the block renames its
''' scripts). OK saves the conditions as the strategy's filter scripts and compiles them; Compiled
''' tells whether that went through. In no folder of this part: written for this project from its
''' caller (CBlockFilter.EditSettingsEx).
''' </summary>
Friend Class frmBlockFilter
    Inherits CallaRo.frmBase

    Public Event UpdateVBAFunctionName(ByVal sOldName As String, ByVal sNewName As String)

    Private WithEvents tdbFilters As New C1.Win.C1TrueDBGrid.C1TrueDBGrid With {.Dock = DockStyle.Fill}
    Private WithEvents tdbParameters As New C1.Win.C1TrueDBGrid.C1TrueDBGrid With {.Dock = DockStyle.Fill}
    Private ReadOnly txtLong As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical}
    Private ReadOnly txtShort As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical}
    Private ReadOnly cmdAddFilter As New Button With {.AutoSize = True}
    Private ReadOnly cmdDeleteFilter As New Button With {.AutoSize = True}
    Private ReadOnly cmdAddParameter As New Button With {.AutoSize = True}
    Private ReadOnly cmdDeleteParameter As New Button With {.AutoSize = True}
    Private ReadOnly optAny As New RadioButton With {.AutoSize = True}
    Private ReadOnly optPercent As New RadioButton With {.AutoSize = True}
    Private ReadOnly txtPercent As New TextBox With {.Width = 50}
    Private ReadOnly optAll As New RadioButton With {.AutoSize = True}
    Private ReadOnly lblSymbol As New Label With {.AutoSize = True}
    Private ReadOnly txtSymbol As New TextBox With {.Width = 90}
    Private ReadOnly lblTimeframe As New Label With {.AutoSize = True}
    Private ReadOnly cmbTimeframe As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 100}
    Private ReadOnly lblHigher As New Label With {.AutoSize = True}
    Private ReadOnly cmbHigher As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 160}
    Private ReadOnly ctlMetrics As New ctlOptimizationMetrics
    Private ReadOnly lblLong As New Label With {.AutoSize = True, .Dock = DockStyle.Top}
    Private ReadOnly lblShort As New Label With {.AutoSize = True, .Dock = DockStyle.Top}
    Private ReadOnly cmdOK As New Button
    Private ReadOnly cmdCancel As New Button With {.DialogResult = DialogResult.Cancel}

    Private ReadOnly manHigher() As enuHigherTimeframesMethod = {enuHigherTimeframesMethod.enuAlign, enuHigherTimeframesMethod.enuUsePreviousBar,
        enuHigherTimeframesMethod.enuUseCurrentBar, enuHigherTimeframesMethod.enuSecondCrossOrNoCross}
    Private msPath As String = ""
    Private msUniqueID As String = ""
    Private msNameRoot As String = ""
    Private mdtFilters As DataTable
    Private mdtParameters As DataTable
    Private mdtConditions As DataTable
    Private mdvParameters As DataView
    Private msCurrentFilter As String
    Private mbLoading As Boolean
    Private mbCompiled As Boolean
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Public Sub New()
        MyBase.New()
        Size = New Size(720, 560)
        StartPosition = FormStartPosition.CenterParent
        Dim oFilters As New Panel With {.Dock = DockStyle.Fill}
        Dim oFilterButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        oFilterButtons.Controls.AddRange(New Control() {cmdAddFilter, cmdDeleteFilter})
        oFilters.Controls.Add(tdbFilters)
        oFilters.Controls.Add(oFilterButtons)
        Dim oConditions As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 1}
        oConditions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        oConditions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
        Dim oLong As New Panel With {.Dock = DockStyle.Fill}
        oLong.Controls.Add(txtLong) : oLong.Controls.Add(lblLong)
        Dim oShort As New Panel With {.Dock = DockStyle.Fill}
        oShort.Controls.Add(txtShort) : oShort.Controls.Add(lblShort)
        oConditions.Controls.Add(oLong, 0, 0)
        oConditions.Controls.Add(oShort, 1, 0)
        Dim oParameters As New Panel With {.Dock = DockStyle.Fill}
        Dim oParameterButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        oParameterButtons.Controls.AddRange(New Control() {cmdAddParameter, cmdDeleteParameter})
        oParameters.Controls.Add(tdbParameters)
        oParameters.Controls.Add(oParameterButtons)
        Dim oGrids As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 3}
        For n As Integer = 0 To 2
            oGrids.RowStyles.Add(New RowStyle(SizeType.Percent, 33))
        Next
        oGrids.Controls.Add(oFilters, 0, 0)
        oGrids.Controls.Add(oConditions, 0, 1)
        oGrids.Controls.Add(oParameters, 0, 2)
        Dim oSettings As New FlowLayoutPanel With {.Dock = DockStyle.Right, .Width = 260, .FlowDirection = FlowDirection.TopDown, .WrapContents = False}
        Dim oPercent As New FlowLayoutPanel With {.AutoSize = True}
        oPercent.Controls.AddRange(New Control() {optPercent, txtPercent})
        oSettings.Controls.AddRange(New Control() {optAny, oPercent, optAll, lblSymbol, txtSymbol, lblTimeframe, cmbTimeframe, lblHigher, cmbHigher, ctlMetrics})
        Dim oButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        oButtons.Controls.AddRange(New Control() {cmdCancel, cmdOK})
        Controls.Add(oGrids)
        Controls.Add(oSettings)
        Controls.Add(oButtons)
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        For n As Integer = 5 To -5 Step -1
            cmbTimeframe.Items.Add(If(n = 0, "Current", "Current" & If(n > 0, "+", "") & n))
        Next
        AddHandler cmdAddFilter.Click, AddressOf cmdAddFilter_Click
        AddHandler cmdDeleteFilter.Click, AddressOf cmdDeleteFilter_Click
        AddHandler cmdAddParameter.Click, AddressOf cmdAddParameter_Click
        AddHandler cmdDeleteParameter.Click, AddressOf cmdDeleteParameter_Click
        AddHandler txtLong.TextChanged, Sub() SaveCondition(True)
        AddHandler txtShort.TextChanged, Sub() SaveCondition(False)
        AddHandler optPercent.CheckedChanged, Sub() txtPercent.Enabled = optPercent.Checked
        AddHandler cmdOK.Click, AddressOf cmdOK_Click
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Filter")
        cmdAddFilter.Text = TL("Add Filter")
        cmdDeleteFilter.Text = TL("Delete Filter")
        cmdAddParameter.Text = TL("Add Parameter")
        cmdDeleteParameter.Text = TL("Delete Parameter")
        lblLong.Text = TL("Long condition:")
        lblShort.Text = TL("Short condition:")
        optAny.Text = TL("Pass when any filter passes")
        optPercent.Text = TL("Pass when this % of the filters pass:")
        optAll.Text = TL("Pass when all filters pass")
        lblSymbol.Text = TL("Symbol (empty: the chart's):")
        lblTimeframe.Text = TL("Timeframe:")
        lblHigher.Text = TL("Higher timeframes:")
        cmbHigher.Items.Clear()
        cmbHigher.Items.AddRange(New Object() {TL("Align"), TL("Use the previous bar"), TL("Use the current bar"), TL("Second cross or no cross")})
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub

    Friend Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, ByVal dtFilters As DataTable, ByVal dtParameters As DataTable, ByVal dtConditions As DataTable,
                          ByVal nFilterMethod As CBlockFilter.enuFilterMethod, ByVal fFilterPct As Single, ByVal sSymbol As String, ByVal nTimeframe As Integer,
                          ByVal nHigherTimeframesMethod As enuHigherTimeframesMethod, ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase,
                          ByVal bReversingSignals As Boolean, ByVal nOptimizeBy As enuCalculationType, ByVal sNameRoot As String,
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        msPath = sPath
        msUniqueID = sUniqueID
        msNameRoot = sNameRoot
        mdtFilters = dtFilters
        mdtParameters = dtParameters
        mdtConditions = dtConditions
        mdelAddParam = delAddParam
        If cmbHigher.Items.Count = 0 Then TranslateForm()
        optAny.Checked = nFilterMethod = CBlockFilter.enuFilterMethod.enuAny
        optPercent.Checked = nFilterMethod = CBlockFilter.enuFilterMethod.enuPercent
        optAll.Checked = nFilterMethod = CBlockFilter.enuFilterMethod.enuAll
        txtPercent.Text = fFilterPct.ToString
        txtPercent.Enabled = optPercent.Checked
        txtSymbol.Text = sSymbol
        cmbTimeframe.SelectedIndex = Math.Max(0, Math.Min(10, 5 - nTimeframe))
        cmbHigher.SelectedIndex = Math.Max(0, Array.IndexOf(manHigher, nHigherTimeframesMethod))
        ctlMetrics.Initialize(oStopNBar, oStopNPP, bReversingSignals, nOptimizeBy, delAddParam)
        tdbFilters.SetDataBinding(New DataView(mdtFilters), "", True)
        mdvParameters = New DataView(mdtParameters)
        tdbParameters.SetDataBinding(mdvParameters, "", True)
        Dim bReadOnly As Boolean = BlockReadOnly OrElse delAddParam IsNot Nothing
        tdbFilters.ReadOnly = bReadOnly
        tdbParameters.ReadOnly = bReadOnly
        txtLong.ReadOnly = bReadOnly
        txtShort.ReadOnly = bReadOnly
        For Each cmd As Button In New Button() {cmdAddFilter, cmdDeleteFilter, cmdAddParameter, cmdDeleteParameter}
            cmd.Enabled = Not bReadOnly
        Next
        ShowFilter()
    End Sub

    Friend Sub GetValues(ByRef nFilterMethod As CBlockFilter.enuFilterMethod, ByRef fFilterPct As Single, ByRef sSymbol As String, ByRef nTimeframe As Integer,
                         ByRef oStopNBar As CStopBase, ByRef oStopNPP As CStopBase, ByRef bReversingSignals As Boolean, ByRef nOptimizeBy As enuCalculationType,
                         ByRef nHigherTimeframesMethod As enuHigherTimeframesMethod)
        nFilterMethod = If(optPercent.Checked, CBlockFilter.enuFilterMethod.enuPercent, If(optAll.Checked, CBlockFilter.enuFilterMethod.enuAll, CBlockFilter.enuFilterMethod.enuAny))
        fFilterPct = CSng(Val(txtPercent.Text))
        sSymbol = txtSymbol.Text.Trim
        nTimeframe = 5 - Math.Max(0, cmbTimeframe.SelectedIndex)
        ctlMetrics.GetValues(oStopNBar, oStopNPP, bReversingSignals, nOptimizeBy)
        nHigherTimeframesMethod = manHigher(Math.Max(0, cmbHigher.SelectedIndex))
    End Sub

    ''' <summary>True when OK saved and compiled the filters' scripts</summary>
    Friend ReadOnly Property Compiled As Boolean
        Get
            Return mbCompiled
        End Get
    End Property

#Region " Filters "

    Private Function CurrentFilter() As String
        If tdbFilters.RowCount = 0 OrElse tdbFilters.Row < 0 Then Return Nothing
        Return CStr(tdbFilters.Columns("Name").CellValue(tdbFilters.Row))
    End Function

    ' Shows the conditions and parameters of the filter in the current row
    Private Sub ShowFilter()
        mbLoading = True
        msCurrentFilter = CurrentFilter()
        Dim sFilter As String = PelviLix.modDBUtils.SQLFixup(If(msCurrentFilter, ""))
        txtLong.Text = ConditionText(msCurrentFilter, True)
        txtShort.Text = ConditionText(msCurrentFilter, False)
        mdvParameters.RowFilter = "[Name] = '" & sFilter & "'"
        txtLong.Enabled = msCurrentFilter IsNot Nothing
        txtShort.Enabled = msCurrentFilter IsNot Nothing
        mbLoading = False
    End Sub

    Private Function ConditionRow(ByVal sFilter As String, ByVal bLong As Boolean) As DataRow
        If sFilter Is Nothing Then Return Nothing
        Dim aoRows() As DataRow = mdtConditions.Select("[Name] = '" & PelviLix.modDBUtils.SQLFixup(sFilter) & "' AND [bLong] = " & If(bLong, "True", "False"))
        Return If(aoRows.Length = 0, Nothing, aoRows(0))
    End Function

    Private Function ConditionText(ByVal sFilter As String, ByVal bLong As Boolean) As String
        Dim oRow As DataRow = ConditionRow(sFilter, bLong)
        Return If(oRow Is Nothing, "", CStr(oRow("Expression")))
    End Function

    Private Sub SaveCondition(ByVal bLong As Boolean)
        If mbLoading OrElse msCurrentFilter Is Nothing Then Return
        Dim sText As String = If(bLong, txtLong.Text, txtShort.Text)
        Dim oRow As DataRow = ConditionRow(msCurrentFilter, bLong)
        If oRow Is Nothing Then
            oRow = mdtConditions.NewRow
            oRow("Name") = msCurrentFilter
            oRow("bLong") = bLong
            oRow("Expression") = sText
            mdtConditions.Rows.Add(oRow)
        ElseIf CStr(oRow("Expression")) <> sText Then
            oRow("Expression") = sText
        End If
    End Sub

    Private Sub tdbFilters_RowColChange(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles tdbFilters.RowColChange
        If CurrentFilter() <> msCurrentFilter Then ShowFilter()
    End Sub

    ' A rename: the conditions and parameters follow the name (the tables' relation), and the block renames its scripts
    Private Sub tdbFilters_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbFilters.BeforeColUpdate
        If String.Compare(e.Column.DataColumn.DataField, "Name", True) <> 0 Then Return
        Dim sNewName As String = tdbFilters.Columns("Name").Text.Trim
        If sNewName.Length = 0 OrElse mdtFilters.Select("[Name] = '" & PelviLix.modDBUtils.SQLFixup(sNewName) & "'").Length > 0 Then
            MsgBox(TL("Each filter needs a name of its own!"), MsgBoxStyle.Exclamation)
            e.Cancel = True
            Return
        End If
        RaiseEvent UpdateVBAFunctionName(CStr(e.OldValue), sNewName)
    End Sub

    Private Sub tdbFilters_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbFilters.AfterColUpdate
        ShowFilter()
    End Sub

    Private Sub cmdAddFilter_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim sName As String = Trim(InputBox(TL("Enter the name of the filter."), TL("Add Filter")))
        If sName.Length = 0 Then Return
        If mdtFilters.Select("[Name] = '" & PelviLix.modDBUtils.SQLFixup(sName) & "'").Length > 0 Then
            MsgBox(TL("There is a filter named '%1' already!", sName), MsgBoxStyle.Exclamation)
            Return
        End If
        Dim oRow As DataRow = mdtFilters.NewRow
        oRow("Name") = sName
        oRow("Enabled") = True
        oRow("Optimize") = False
        mdtFilters.Rows.Add(oRow)
        tdbFilters.Row = tdbFilters.RowCount - 1
        ShowFilter()
    End Sub

    Private Sub cmdDeleteFilter_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim sFilter As String = CurrentFilter()
        If sFilter Is Nothing Then Return
        For Each oTable As DataTable In New DataTable() {mdtConditions, mdtParameters, mdtFilters}
            For Each oRow As DataRow In oTable.Select("[Name] = '" & PelviLix.modDBUtils.SQLFixup(sFilter) & "'")
                oRow.Delete()
            Next
        Next
        ShowFilter()
    End Sub

    Private Sub cmdAddParameter_Click(ByVal sender As Object, ByVal e As EventArgs)
        If msCurrentFilter Is Nothing Then Return
        Dim sName As String = Trim(InputBox(TL("Enter the name of the parameter, as the conditions use it."), TL("Add Parameter")))
        If sName.Length = 0 Then Return
        If mdtParameters.Select("[Name] = '" & PelviLix.modDBUtils.SQLFixup(msCurrentFilter) & "' AND [ParameterName] = '" & PelviLix.modDBUtils.SQLFixup(sName) & "'").Length > 0 Then Return
        Dim oRow As DataRow = mdtParameters.NewRow
        oRow("Name") = msCurrentFilter
        oRow("ParameterName") = sName
        oRow("Optimize") = False
        oRow("MinValue") = 1
        oRow("MaxValue") = 10
        oRow("Increment") = 1
        oRow("DefaultValue") = 1
        mdtParameters.Rows.Add(oRow)
    End Sub

    Private Sub cmdDeleteParameter_Click(ByVal sender As Object, ByVal e As EventArgs)
        If tdbParameters.RowCount = 0 OrElse tdbParameters.Row < 0 Then Return
        mdvParameters(tdbParameters.Row).Delete()
    End Sub

#End Region

#Region " OK "

    Private Function ValidateInput() As Boolean
        If optPercent.Checked AndAlso (Not IsNumeric(txtPercent.Text) OrElse Val(txtPercent.Text) <= 0 OrElse Val(txtPercent.Text) > 100) Then
            MsgBox(TL("The percentage needs to be a number from 1 to 100!"), MsgBoxStyle.Exclamation)
            Return False
        End If
        For Each oRow As DataRow In mdtParameters.Rows
            If oRow.RowState = DataRowState.Deleted OrElse Not CBool(oRow("Optimize")) Then Continue For
            If Not CBlockFilter.CheckIterations(CSng(oRow("MaxValue")), CSng(oRow("MinValue")), CSng(oRow("Increment"))) Then Return False
        Next
        Return True
    End Function

    ' Each filter's conditions are saved as the strategy's filter scripts (its parameters as their
    ' header) and the strategy's scripts compiled
    Private Function SaveAndCompile() As Boolean
        Dim sStrategy As String = IO.Path.GetFileNameWithoutExtension(msPath)
        For Each oFilter As DataRow In mdtFilters.Rows
            If oFilter.RowState = DataRowState.Deleted Then Continue For
            Dim sFilter As String = CStr(oFilter("Name"))
            Dim lstParams As New List(Of CBlockFilter.FilterParameters)
            For Each oParam As DataRow In mdtParameters.Select("[Name] = '" & PelviLix.modDBUtils.SQLFixup(sFilter) & "'")
                Dim tParam As New CBlockFilter.FilterParameters(CStr(oParam("ParameterName")).Trim)
                tParam.fDefault = CSng(oParam("DefaultValue"))
                lstParams.Add(tParam)
            Next
            Dim sParamsCode As String = If(lstParams.Count = 0, "", CBlockFilter.AddParametersIntoScript(lstParams.ToArray, ""))
            For Each bLong As Boolean In New Boolean() {True, False}
                Dim sScript As String = ConditionText(sFilter, bLong)
                If sScript.Trim.Length = 0 OrElse sScript.StartsWith("'") Then Continue For
                Dim sName As String = CALMEVIA.CIDE.ScriptNameFix(msNameRoot & sFilter).Trim & If(bLong, "_Long", "_Short")
                CBlockFilter.SaveScript(sName, sScript, sParamsCode, enumVBAScriptType.enuFilter, sStrategy, True, bLong)
            Next
        Next
        Dim sErrors As String = Nothing
        Dim bOK As Boolean = CALMEVIA.CIDE.GetInstance.Compile(enuVBACompileProject.enuStrategy, sStrategy, False, False, False, False, Nothing, sErrors)
        If Not bOK OrElse (sErrors IsNot Nothing AndAlso sErrors.Length > 0) Then
            MsgBox(TL("The filters do not compile:") & vbCrLf & sErrors, MsgBoxStyle.Exclamation)
            Return False
        End If
        Return True
    End Function

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        If BlockReadOnly OrElse mdelAddParam IsNot Nothing Then
            DialogResult = DialogResult.Cancel
            Return
        End If
        tdbFilters.UpdateData()
        tdbParameters.UpdateData()
        If Not ValidateInput() OrElse Not ctlMetrics.ValidateInput() Then Return
        mbCompiled = SaveAndCompile()
        If mbCompiled Then DialogResult = DialogResult.OK
    End Sub

#End Region

End Class
