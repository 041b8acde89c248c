Imports CallaRo
Imports CallaRo.modLocalize
Imports DaldeVex

''' <summary>
''' The GA Signals block's settings: which symbols it trades (all, a commodity group, a list of
''' symbols), the accuracy of its rules (Custom, or the Low, Medium and High presets of its
''' filters), the date whose knowledge base a dynamic GA shows, and the GA's own settings (genes,
''' data filters, target, run) edited in frmBlockGASignals. In no folder of this part: written for
''' this project from its caller (CBlockGASignals' settings UI).
''' </summary>
Friend Class frmBlockGA
    Inherits CallaRo.frmBase

    Private ReadOnly optAll As New RadioButton With {.AutoSize = True, .Checked = True}
    Private ReadOnly optGroup As New RadioButton With {.AutoSize = True}
    Private ReadOnly txtGroup As New TextBox With {.Width = 120}
    Private ReadOnly optList As New RadioButton With {.AutoSize = True}
    Private ReadOnly txtList As New TextBox With {.Width = 220}
    Private ReadOnly lblAccuracy As New Label With {.AutoSize = True}
    Private ReadOnly cmbAccuracy As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120}
    Private ReadOnly lblDate As New Label With {.AutoSize = True}
    Private ReadOnly dtpDate As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 120}
    Private ReadOnly cmdSettings As New Button With {.AutoSize = True}
    Private ReadOnly cmdOK As New Button
    Private ReadOnly cmdCancel As New Button With {.DialogResult = DialogResult.Cancel}

    Private msPath As String = ""
    Private msUniqueID As String = ""
    Private matCanned() As CGeneticAlgorithm.TypeGALookup
    Private mcolGenes As Collection
    Private mcolFilters As Collection
    Private moStopNBar As CStopBase
    Private moStopNPP As CStopBase
    Private moGA As CGeneticAlgorithm
    Private msVBARootName As String = ""
    Private msVBATargetLong As String = ""
    Private msVBATargetShort As String = ""
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Public Sub New()
        MyBase.New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Dim oLayout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
        oLayout.Controls.Add(optAll) : oLayout.Controls.Add(New Label)
        oLayout.Controls.Add(optGroup) : oLayout.Controls.Add(txtGroup)
        oLayout.Controls.Add(optList) : oLayout.Controls.Add(txtList)
        oLayout.Controls.Add(lblAccuracy) : oLayout.Controls.Add(cmbAccuracy)
        oLayout.Controls.Add(lblDate) : oLayout.Controls.Add(dtpDate)
        oLayout.Controls.Add(cmdSettings)
        Dim oButtons As New FlowLayoutPanel With {.AutoSize = True}
        oButtons.Controls.AddRange(New Control() {cmdOK, cmdCancel})
        oLayout.Controls.Add(oButtons)
        Controls.Add(oLayout)
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        AddHandler cmdSettings.Click, AddressOf cmdSettings_Click
        AddHandler cmdOK.Click, AddressOf cmdOK_Click
        AddHandler optAll.CheckedChanged, Sub() UpdateControls()
        AddHandler optGroup.CheckedChanged, Sub() UpdateControls()
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("GA Signals")
        optAll.Text = TL("All symbols")
        optGroup.Text = TL("Commodity group:")
        optList.Text = TL("Symbols (comma separated):")
        lblAccuracy.Text = TL("Accuracy:")
        lblDate.Text = TL("Knowledge base date (dynamic):")
        cmdSettings.Text = TL("GA Settings...")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        cmbAccuracy.Items.Clear()
        cmbAccuracy.Items.AddRange(New Object() {TL("Custom"), TL("Low"), TL("Medium"), TL("High")})
    End Sub

    Friend Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, ByVal nCanned As CBlockGASignals.enuCannedAccuracy, ByVal atCanned() As CGeneticAlgorithm.TypeGALookup,
                          ByVal tSymbolFilter As CBlockGASignals.TypeSymbolFilter, ByVal colGenes As Collection, ByVal colFilters As Collection,
                          ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase, ByVal oGA As CGeneticAlgorithm, ByVal sVBARootName As String,
                          ByVal sVBATargetLong As String, ByVal sVBATargetShort As String, ByVal dSelectedDate As Date,
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        msPath = sPath
        msUniqueID = sUniqueID
        matCanned = atCanned
        mcolGenes = colGenes
        mcolFilters = colFilters
        moStopNBar = oStopNBar
        moStopNPP = oStopNPP
        moGA = oGA
        msVBARootName = sVBARootName
        msVBATargetLong = sVBATargetLong
        msVBATargetShort = sVBATargetShort
        mdelAddParam = delAddParam
        If cmbAccuracy.Items.Count = 0 Then TranslateForm()
        cmbAccuracy.SelectedIndex = Math.Max(0, Math.Min(cmbAccuracy.Items.Count - 1, CInt(nCanned)))
        optAll.Checked = tSymbolFilter.nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterAll
        optGroup.Checked = tSymbolFilter.nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterCommodityGroup
        optList.Checked = tSymbolFilter.nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterSymbolList
        txtGroup.Text = tSymbolFilter.sCommodityGroup
        txtList.Text = If(tSymbolFilter.asCommodities Is Nothing, "", String.Join(", ", tSymbolFilter.asCommodities))
        dtpDate.Value = If(dSelectedDate < dtpDate.MinDate, Today, dSelectedDate)
        dtpDate.Enabled = oGA IsNot Nothing AndAlso oGA.Dynamic
        cmbAccuracy.Enabled = delAddParam Is Nothing
        UpdateControls()
    End Sub

    Friend Sub GetValues(ByRef nCanned As CBlockGASignals.enuCannedAccuracy, ByRef atCanned() As CGeneticAlgorithm.TypeGALookup,
                         ByRef tSymbolFilter As CBlockGASignals.TypeSymbolFilter, ByRef colGenes As Collection, ByRef colFilters As Collection,
                         ByRef oStopNBar As CStopBase, ByRef oStopNPP As CStopBase, ByRef oGA As CGeneticAlgorithm,
                         ByRef sVBATargetLong As String, ByRef sVBATargetShort As String, ByRef dSelectedDate As Date)
        nCanned = CType(Math.Max(0, cmbAccuracy.SelectedIndex), CBlockGASignals.enuCannedAccuracy)
        atCanned = matCanned
        tSymbolFilter.nFilter = If(optGroup.Checked, CBlockGASignals.enuSymbolFilter.enuSymbolFilterCommodityGroup,
                                   If(optList.Checked, CBlockGASignals.enuSymbolFilter.enuSymbolFilterSymbolList, CBlockGASignals.enuSymbolFilter.enuSymbolFilterAll))
        tSymbolFilter.sCommodityGroup = txtGroup.Text.Trim
        Dim asSymbols() As String = (From s In txtList.Text.Split(","c) Where s.Trim.Length > 0 Select s.Trim.ToUpper).ToArray
        Array.Sort(asSymbols)
        tSymbolFilter.asCommodities = asSymbols
        tSymbolFilter.nNumCommodities = asSymbols.Length
        colGenes = mcolGenes
        colFilters = mcolFilters
        oStopNBar = moStopNBar
        oStopNPP = moStopNPP
        oGA = moGA
        sVBATargetLong = msVBATargetLong
        sVBATargetShort = msVBATargetShort
        If dtpDate.Enabled Then dSelectedDate = dtpDate.Value.Date
    End Sub

    Private Sub UpdateControls()
        txtGroup.Enabled = optGroup.Checked
        txtList.Enabled = optList.Checked
    End Sub

    ' The GA's own settings, in the detailed form; its OK keeps them
    Private Sub cmdSettings_Click(ByVal sender As Object, ByVal e As EventArgs)
        Using oFrm As New frmBlockGASignals
            oFrm.BlockReadOnly = BlockReadOnly
            oFrm.Initialize(msPath, msUniqueID, mcolGenes, mcolFilters, moStopNBar, moStopNPP, moGA, msVBARootName, msVBATargetLong, msVBATargetShort, mdelAddParam)
            If oFrm.ShowDialog(Me) = DialogResult.OK Then
                oFrm.GetValues(mcolGenes, mcolFilters, moStopNBar, moStopNPP, moGA, msVBATargetLong, msVBATargetShort)
                dtpDate.Enabled = moGA IsNot Nothing AndAlso moGA.Dynamic
            End If
        End Using
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        If optGroup.Checked AndAlso txtGroup.Text.Trim.Length = 0 Then
            MsgBox(TL("Enter the commodity group!"), MsgBoxStyle.Exclamation)
            Return
        End If
        If optList.Checked AndAlso txtList.Text.Trim.Length = 0 Then
            MsgBox(TL("Enter the symbols!"), MsgBoxStyle.Exclamation)
            Return
        End If
        DialogResult = If(BlockReadOnly, DialogResult.Cancel, DialogResult.OK)
    End Sub

End Class
