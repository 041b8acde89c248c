' Lets the user edit one trade condition, identified by a step number and a condition number, as
' either a grid of stop parameters or a script editor, depending on the condition's virtual type.
' Initialize must run first. It stores the condition and the callback, builds the parameter table
' and its view, and binds the grid. It then either creates the text editor or fills one row per
' shown parameter. Grid edits are written back into the condition's stop and reported through the
' delegate, while script text is kept only once ApplyVBA compiles it.
Imports CallaRo
Imports PelviLix
Imports QuariRex

Public Class frmEditCondition
  Inherits CallaRo.frmBase

#Region "Private Member Variables"
  ''' <summary>
  ''' The condition being edited; grid and editor events change its Stop and VBARule directly.
  ''' </summary>
  Private moCondition As ITradeCondition
  ''' <summary>
  ''' Called after each grid column update with the step and condition numbers; when Nothing, no
  ''' notification is sent.
  ''' </summary>
  Private mdelConditionUpdated As delConditionUpdated
  ''' <summary>
  ''' One row per shown stop parameter; ParameterNumber keeps the index into the stop's parameter
  ''' arrays, since filtered-out parameters leave gaps.
  ''' </summary>
  Private mdtStopParams As DataTable
  Private mdvStopParams As DataView
  Private moGridStopParams As CGrid
  ''' <summary>
  ''' Created only in Initialize for script conditions; every method that uses it assumes it exists.
  ''' </summary>
  Private WithEvents moTextEditorControl As Editor.TextEditorControl
  Private mnStep As Integer
  Private mnCondition As Integer
  ''' <summary>
  ''' Last script text that compiled, starting as the condition's original rule; ApplyVBA restores
  ''' it into the condition when a compile fails.
  ''' </summary>
  Private msVBARule As String
#End Region

#Region "Overrides"
  Protected Overrides Sub TranslateForm()
    cmdFormulaBuilder.Text = TL("&Formula Builder")
    cmdApplyVBA.Text = TL("&Apply")
    cmdClose.Text = TL("&Close")
    ttMain.SetToolTip(cmdFormulaBuilder, TL("Click this to bring up the formula builder."))
    ttMain.SetToolTip(cmdApplyVBA, TL("Click this to apply script to condition."))

  End Sub
#End Region

#Region "Form Events"
  Private Sub frmEditCondition_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    Dim oIni As CIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
    ' Saves the grid layout to the same INI table that InitStopParamsGrid loads from, so the
    ' layout carries over to the next opening.
    CGrid.SaveGrid(oIni, tdbEditStopParams)
    oIni.Dispose()
  End Sub

  Private Sub tdbEditStopParams_BeforeColUpdate(sender As Object, e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbEditStopParams.BeforeColUpdate
    Dim oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid = TryCast(sender, C1.Win.C1TrueDBGrid.C1TrueDBGrid)
    If oGrid Is Nothing Then Return

    ' When the grid's bookmark is before the first row and no rows are selected, the edit
    ' skips validation.
    If oGrid.Bookmark < 0 AndAlso oGrid.SelectedRows.Count = 0 Then Return

    ' When the validator rejects the text as a Single, the cell is put back to its value before
    ' the edit.
    If Not CGrid.ValidateGridData(e, Type.GetType("System.Single"), oGrid.Columns(e.ColIndex).Text) Then
      oGrid.Columns(e.ColIndex).Text = CStr(e.OldValue)
    End If
  End Sub

  Private Sub tdbEditStopParams_AfterColUpdate(sender As Object, e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbEditStopParams.AfterColUpdate
    Dim oStopLoss As CallaRo.CStopBase
    Dim nLoop As Integer

    If moCondition Is Nothing Then Return

    ' Copies every row in the view back into the stop by its ParameterNumber, then assigns the
    ' stop back to the condition. For example, a row with ParameterNumber 2 and value 1.5 sets
    ' ParameterValue(2) to 1.5.
    oStopLoss = moCondition.Stop

    Dim nMax As Integer = mdvStopParams.Count - 1
    For nLoop = 0 To nMax
      Dim nParameterNumber As Integer = CInt(mdvStopParams(nLoop).Item("ParameterNumber"))
      oStopLoss.ParameterValue(nParameterNumber) = CSng(mdvStopParams(nLoop).Item("ParameterValue"))
    Next nLoop

    moCondition.Stop = oStopLoss

    If Not mdelConditionUpdated Is Nothing Then
      mdelConditionUpdated(mnStep, mnCondition)
    End If
  End Sub

  Private Sub cmdFormulaBuilder_Click(sender As Object, e As EventArgs) Handles cmdFormulaBuilder.Click
    ' The builder is modal; its handlers are attached in InitializeFormulaBuilder and removed
    ' again after ShowDialog returns.
    Dim ofrmFormulaBuilder As New CALMEVIA.frmFormulaBuilder
    InitializeFormulaBuilder(ofrmFormulaBuilder)
    ofrmFormulaBuilder.ShowSymbolButton = False
    ofrmFormulaBuilder.ShowDialog()
    RemoveHandler ofrmFormulaBuilder.ApplyButtonClick, AddressOf Me.frmFormulaBuilder_ApplyButtonClicked
    RemoveHandler ofrmFormulaBuilder.CancelButtonClick, AddressOf Me.frmFormulaBuilder_CancelButtonClicked
    RemoveHandler ofrmFormulaBuilder.OKButtonClick, AddressOf Me.frmFormulaBuilder_OKButtonClicked
    ofrmFormulaBuilder.Dispose()
    ofrmFormulaBuilder = Nothing
  End Sub

  Private Sub cmdApplyVBA_Click(sender As Object, e As EventArgs) Handles cmdApplyVBA.Click
    ApplyVBA()
  End Sub

  Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
    Close()
  End Sub

  Private Sub moTextEditorControl_DocumentChanged(sender As Object, e As Editor.Document.DocumentEventArgs) Handles moTextEditorControl.DocumentChanged
    ' Each edit pushes the trimmed text into the condition at once; a failed ApplyVBA later
    ' reverts it to msVBARule.
    moCondition.VBARule = e.Document.TextContent.Trim
  End Sub
#End Region

#Region "Public Methods"
  Public Sub Initialize(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal oCondition As ITradeCondition, ByVal delConditionUpdated As delConditionUpdated)
    Dim oIni As CIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

    mnStep = nStep
    mnCondition = nCondition
    moCondition = oCondition
    ' Snapshot used by ApplyVBA as the fallback rule when a compile fails.
    msVBARule = oCondition.VBARule
    mdelConditionUpdated = delConditionUpdated

    ' The table and view must exist before InitStopParamsGrid binds the grid to the view.
    InitStopParamsData()
    InitStopParamsGrid(oIni)
    oIni.Dispose()

    ' Script conditions get no parameter rows, so the grid stays empty.
    If oCondition.VirtualType = ITradeCondition.enuVirtualType.VBAScript Then
      moTextEditorControl = New Editor.TextEditorControl(True, modAppUtils.AppPath, msLanguageDll)
      moTextEditorControl.ShowLineNumbers = False
      moTextEditorControl.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
      ctlBase.SetControlSize(moTextEditorControl, lblVBAEditor)
      lblVBAEditor.SendToBack()
      moTextEditorControl.Text = oCondition.VBARule
      moTextEditorControl.Refresh()
    Else
      Dim oParameterRow As System.Data.DataRow

      ' For price-based stops, only price-based parameters are shown; otherwise every parameter is
      ' shown except one named "ATR Periods", compared case-insensitively.
      For nLoop As Integer = 0 To oCondition.StopInfo.nNumParams - 1
        Dim bOK As Boolean
        If oCondition.Stop.PriceBased Then
          bOK = oCondition.Stop.ParameterType(nLoop) = CallaRo.enuParamType.PriceBasedParam
        Else
          bOK = StrComp("ATR Periods", oCondition.Stop.ParameterName(nLoop), CompareMethod.Text) <> 0
        End If

        If bOK Then
          oParameterRow = mdtStopParams.NewRow
          oParameterRow.Item("ParameterNumber") = nLoop
          If oCondition.Stop.ParameterType(nLoop) = CallaRo.enuParamType.PriceBasedParam Then
            ' The label gets a unit suffix; for example, a parameter named Stop with ATR units
            ' shows "Stop (ATR):", while Currency uses the bare name.
            Select Case oCondition.Stop.Unit
              Case enuPriceUnit.ATR
                oParameterRow.Item("ParameterName") = String.Format("{0} (ATR):", oCondition.StopInfo.asParamNames(nLoop))
              Case enuPriceUnit.Percent
                oParameterRow.Item("ParameterName") = String.Format("{0} (Percent):", oCondition.StopInfo.asParamNames(nLoop))
              Case enuPriceUnit.Pts
                oParameterRow.Item("ParameterName") = String.Format("{0} (Points):", oCondition.StopInfo.asParamNames(nLoop))
              Case enuPriceUnit.Currency
                oParameterRow.Item("ParameterName") = oCondition.StopInfo.asParamNames(nLoop)
            End Select
          Else
            oParameterRow.Item("ParameterName") = oCondition.StopInfo.asParamNames(nLoop)
          End If
          ' Price parameters go through FormatPrice; all others use plain ToString.
          If oCondition.Stop.ParameterType(nLoop) = CallaRo.enuParamType.PriceBasedParam Then
            oParameterRow.Item("ParameterValue") = CUtility.FormatPrice(oCondition.StopInfo.afParamValues(nLoop))
          Else
            oParameterRow.Item("ParameterValue") = oCondition.StopInfo.afParamValues(nLoop).ToString
          End If
          mdtStopParams.Rows.Add(oParameterRow)
        End If

      Next nLoop
    End If

    ' The parameter frame shows only for virtual type None, so a non-script type other than None
    ' fills rows but shows neither frame.
    fraStopParameters.Visible = (oCondition.VirtualType = ITradeCondition.enuVirtualType.None)
    fraVBAEditor.Visible = (oCondition.VirtualType = ITradeCondition.enuVirtualType.VBAScript)
  End Sub

  ''' <summary>
  ''' Reverse of AfterColUpdate: reads each row's current value back out of the stop by
  ''' ParameterNumber.
  ''' </summary>
  Public Sub RefreshData()
    For Each oNewRow As System.Data.DataRow In mdtStopParams.Rows
      Dim nParameterNumber As Integer = CInt(oNewRow.Item("ParameterNumber"))
      oNewRow.Item("ParameterValue") = moCondition.Stop.ParameterValue(nParameterNumber)
    Next
  End Sub
#End Region

#Region "Properties"
  Public ReadOnly Property [Step] As Integer
    Get
      Return mnStep
    End Get
  End Property

  Public ReadOnly Property Condition As Integer
    Get
      Return mnCondition
    End Get
  End Property
#End Region

#Region "Utility Procedures"
  Private Sub InitStopParamsData()
    mdtStopParams = New System.Data.DataTable("StopParameters")
    mdtStopParams.Columns.Add("ParameterNumber", GetType(Integer))
    mdtStopParams.Columns.Add("ParameterName", GetType(String))
    mdtStopParams.Columns.Add("ParameterValue", GetType(Single))
    mdvStopParams = New System.Data.DataView(mdtStopParams)
  End Sub

  Private Sub InitStopParamsGrid(ByVal oIni As CIni)
    Dim anWidths() As Integer = New Integer() {192, 30}

    CGrid.InitGrid(tdbEditStopParams)
    CGrid.LoadGrid(oIni, tdbEditStopParams, anWidths)
    moGridStopParams = New CGrid(tdbEditStopParams, CGrid.enuMultiSelect.Simple, False)
    tdbEditStopParams.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
    ' Locks the name column so only values can be edited; the caption must match the grid's
    ' display column.
    tdbEditStopParams.Splits(0).DisplayColumns("Parameter Name").Locked = True
    ' Binds to the view rather than the table, and AfterColUpdate reads values back from that same
    ' view.
    tdbEditStopParams.SetDataBinding(mdvStopParams, "", True)

  End Sub

  ''' <summary>
  ''' Apply compiles at once and leaves the builder open.
  ''' </summary>
  Public Sub frmFormulaBuilder_ApplyButtonClicked(sender As Object, e As CALMEVIA.FormulaBuilderEventArgs)
    moTextEditorControl.Text = e.FormulaText
    ApplyVBA()
  End Sub

  Public Sub frmFormulaBuilder_CancelButtonClicked(sender As Object, e As CALMEVIA.FormulaBuilderEventArgs)
    TerminateFormulaBuilder(DirectCast(sender, CALMEVIA.frmFormulaBuilder))
  End Sub

  ''' <summary>
  ''' OK copies the text into the editor without compiling it.
  ''' </summary>
  Public Sub frmFormulaBuilder_OKButtonClicked(sender As Object, e As CALMEVIA.FormulaBuilderEventArgs)
    moTextEditorControl.Text = e.FormulaText
    TerminateFormulaBuilder(DirectCast(sender, CALMEVIA.frmFormulaBuilder))
  End Sub

  Private Sub InitializeFormulaBuilder(ByVal oFrm As CALMEVIA.frmFormulaBuilder)
    oFrm.Initialize(TL("Edit"), Editor.Enums.UserType.TRADEPLAN)
    oFrm.ShowSaveToLibraryButton = False
    oFrm.FormulaText = moTextEditorControl.Text
    AddHandler oFrm.ApplyButtonClick, AddressOf Me.frmFormulaBuilder_ApplyButtonClicked
    AddHandler oFrm.CancelButtonClick, AddressOf Me.frmFormulaBuilder_CancelButtonClicked
    AddHandler oFrm.OKButtonClick, AddressOf Me.frmFormulaBuilder_OKButtonClicked
  End Sub

  ''' <summary>
  ''' Detaches this form's handlers before closing the builder, then refreshes the editor so it
  ''' shows the new text.
  ''' </summary>
  Private Sub TerminateFormulaBuilder(ByVal oFrm As CALMEVIA.frmFormulaBuilder)
    RemoveHandler oFrm.ApplyButtonClick, AddressOf Me.frmFormulaBuilder_ApplyButtonClicked
    RemoveHandler oFrm.CancelButtonClick, AddressOf Me.frmFormulaBuilder_CancelButtonClicked
    RemoveHandler oFrm.OKButtonClick, AddressOf Me.frmFormulaBuilder_OKButtonClicked
    oFrm.Close()
    moTextEditorControl.Refresh()
  End Sub

  Private Sub ApplyVBA()
    Dim sScriptText As String = moTextEditorControl.Text.Trim
    Dim sErrorText As String = Nothing
    Dim bCompileSuccessful As Boolean

    ' On failure VBARule goes back to its previous value and the compiler's error text is shown.
    bCompileSuccessful = CVBAUtils.CompileScript(mnStep, mnCondition, sScriptText, sErrorText)

    If Not bCompileSuccessful Then
      moCondition.VBARule = msVBARule
      MsgBox(TL("A compiler error was encountered with your VBA Script: '%1'", sErrorText), MsgBoxStyle.Information, TL("VBA Compiler Error"))
    Else
      moCondition.VBARule = sScriptText
      msVBARule = sScriptText
    End If

  End Sub
#End Region

#Region "Public Types"
  ''' <summary>
  ''' Signature of the callback passed to Initialize and called after grid edits.
  ''' </summary>
  Public Delegate Sub delConditionUpdated(ByVal nStep As Integer, ByVal nCondition As Integer)
#End Region

End Class
