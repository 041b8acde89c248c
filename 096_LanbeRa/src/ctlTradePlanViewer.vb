' A user control that shows a trade plan in a grid, with a row for each step followed by a row for
' each of that step's conditions, all bound to an in-memory DataTable. Initialize has to run
' before DisplayTradePlan, which rebuilds the table from an ITradePlan and then reselects a row.
' Grid events become Friend events for the host: selection changes, double-clicks, edits to Next,
' and validation queries raised while cells are styled. Indices are stored zero-based and shown
' one-based through FormatText. Terminate saves the grid layout and releases the table.
Imports PelviLix.modGlobal
Imports CallaRo.modLocalize
Imports CallaRo.DBUtils
Imports CallaRo.CBase
Imports QuariRex.CDBUtils
Imports CallaRo
Imports PelviLix
Imports CallaRo.modStringFuncs
Imports CallaRo.CNSDPBase

Partial Friend Class ctlTradePlanViewer
	Inherits CallaRo.ctlBase

	Friend Event OnAddTradeStep(ByVal nSelectedStep As Integer)
	Friend Event OnRemoveTradeStep(ByVal nStepIndex As Integer)
	Friend Event OnSelectedStepChanged(ByVal nStepIndex As Integer, ByVal bLocked As Boolean)
	Friend Event OnSelectedConditionChanged(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal bLocked As Boolean)
	Friend Event OnNextStepUpdated(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer)
	Friend Event OnGridDoubleClick(ByVal sender As Object, ByVal e As GridEventArgs)
	''' <summary>
	''' The host fills nError and sError by reference; FetchCellStyle passes a literal for sError,
	''' so any message written there is dropped.
	''' </summary>
	Friend Event OnValidateCondition(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String)

	''' <summary>
	''' Row colours in order of precedence: locked rows are grey, then unlocked step rows are
	''' aquamarine; INVALIDCOLOR is applied per cell.
	''' </summary>
	Private ReadOnly STEPCOLOR As Color = Color.Aquamarine
	Private ReadOnly LOCKED_COLOR As Color = Color.LightGray
	Private ReadOnly INVALIDCOLOR As Color = Color.Tomato
	''' <summary>
	''' Wraps tdbTradePlan; created in InitGrid, and its SelectionChanged drives the step and
	''' condition selection events.
	''' </summary>
	Private WithEvents moGridTradePlan As CGrid
	''' <summary>
	''' Each step row has ConditionNumber -1 and is followed by its condition rows; the hidden
	''' StepNumber, ConditionNumber and Locked columns identify each row. Nothing before InitData
	''' and after Terminate.
	''' </summary>
	Private mdtTradePlan As DataTable

	Friend Enum enuViewMode
		enuReadOnly = 1
		enuFullEdit = 2
	End Enum

	Private mnViewMode As enuViewMode
	''' <summary>
	''' Gates OnGridDoubleClick; it stays True until Initialize sets it.
	''' </summary>
	Private mbEdit As Boolean = True

	Friend Enum enuTradePlanSelection
		enuNone = 0
		enuTradeStep = 1
		enuTradeCondition = 2
	End Enum

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	Protected Overrides Sub TranslateForm()
		fraTradePlan.Text = TL("Trade Plan View")
		ttMain.SetToolTip(tdbTradePlan, TL("Trade Plan Display."))
	End Sub
	''' <summary>
	''' Step shows a one-based number on step rows only. Next shows on condition rows as stored
	''' value plus one, or "End" when the stored value is 0 or less; stored 2 shows "3".
	''' </summary>
	Private Sub tdbTradePlan_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbTradePlan.FormatText
		Dim nStep As Integer
		Dim nCondition As Integer
		Dim nNext As Integer

		If e.Row < 0 Then Exit Sub
		nStep = CInt(tdbTradePlan.Columns("StepNumber").CellValue(e.Row))
		nCondition = CInt(tdbTradePlan.Columns("ConditionNumber").CellValue(e.Row))
		If nCondition >= 0 Then nNext = CInt(tdbTradePlan.Columns("Next").CellValue(e.Row))
		Select Case e.Column.DataField.ToUpper
			Case "STEP"
				If nCondition >= 0 Then
					e.Value = ""
				Else
					e.Value = (nStep + 1).ToString
				End If
			Case "NEXT"
				If nCondition < 0 Then
					e.Value = ""
				Else
					If nNext > 0 Then
						e.Value = (nNext + 1).ToString
					Else
						e.Value = TL("End")
					End If
				End If
			Case Else
				'do nothing
		End Select
	End Sub

	Private Sub tdbTradePlan_FetchRowStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchRowStyleEventArgs) Handles tdbTradePlan.FetchRowStyle
		' Locked is checked first, so a locked step row is grey rather than aquamarine; condition
		' rows otherwise keep the default style.
		If CBool(tdbTradePlan.Columns("Locked").CellValue(e.Row)) Then
			e.CellStyle.BackColor = LOCKED_COLOR
		ElseIf CInt(tdbTradePlan.Columns("ConditionNumber").CellValue(e.Row)) < 0 Then
			e.CellStyle.BackColor = STEPCOLOR
		End If
	End Sub

	Private Sub tdbTradePlan_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles tdbTradePlan.FetchCellStyle
		Dim nStep As Integer = CInt(tdbTradePlan.Columns("StepNumber").CellValue(e.Row))
		Dim nCondition As Integer = CInt(tdbTradePlan.Columns("ConditionNumber").CellValue(e.Row))
		Dim nValidationError As enuValidationError
		Dim bOrders As Boolean
		Dim bNext As Boolean

		bOrders = StrComp(e.Column.DataColumn.DataField, "ORDERSSUMMARY", CompareMethod.Text) = 0
		bNext = StrComp(e.Column.DataColumn.DataField, "NEXT", CompareMethod.Text) = 0

		If nCondition >= 0 Then
			' The host fills nValidationError through the ByRef argument. Only OrdersSummary and Next have
			' FetchStyle set, and step rows are never validated.
			RaiseEvent OnValidateCondition(nStep, nCondition, nValidationError, "")
			' Each error kind colours only its own cell: an orders error marks OrdersSummary and a
			' next error marks Next.
			If (bOrders And nValidationError = enuValidationError.enuOrdersInvalid) Or (bNext And nValidationError = enuValidationError.enuNextInvalid) Then
				e.CellStyle.BackColor = INVALIDCOLOR
			End If
		End If
	End Sub

	Private Sub tdbTradePlan_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbTradePlan.DoubleClick
		Dim nSelStep As Integer = -1
		Dim nSelCondition As Integer = -1

		' With nothing selected the event carries -1 for both indices and bValidClick False; it is
		' not raised at all when mbEdit is False.
		If tdbTradePlan.SelectedRows.Count > 0 Then
			nSelStep = CInt(tdbTradePlan.Columns("StepNumber").Value)
			nSelCondition = CInt(tdbTradePlan.Columns("ConditionNumber").Value)
		End If
		If mbEdit Then RaiseEvent OnGridDoubleClick(Me, New GridEventArgs(nSelStep, nSelCondition, tdbTradePlan.SelectedRows.Count > 0))
	End Sub

	Private Sub tdbTradePlan_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbTradePlan.BeforeColUpdate
		' Bookmark is used directly as an index into mdtTradePlan, which relies on the grid rows
		' staying in table order.
		Dim nStep As Integer = CInt(mdtTradePlan.Rows(tdbTradePlan.Bookmark)("StepNumber"))
		Dim nCondition As Integer = CInt(mdtTradePlan.Rows(tdbTradePlan.Bookmark)("ConditionNumber"))
		Dim bLocked As Boolean = CBool(mdtTradePlan.Rows(tdbTradePlan.Bookmark)("Locked"))

		If nCondition >= 0 Then 'An Actual orders/next change
			If StrComp(e.Column.DataColumn.DataField, "NEXT", CompareMethod.Text) = 0 Then 'General conditions
				If bLocked Then
					Call MsgBox(TL("This condition cannot be edited due to an order being submitted for it."), MsgBoxStyle.Information, TL("Condition Locked"))
					e.Cancel = True
				Else
					' Typed one-based text is turned into the stored zero-based value: "3" stores
					' 2, while "1", "0" or non-numeric text stores 0, which FormatText shows as
					' "End".
					If IsNumeric(e.Column.DataColumn.Value) = False Then
						e.Column.DataColumn.Value = 0
					ElseIf CInt(e.Column.DataColumn.Value) > 1 Then
						e.Column.DataColumn.Value = CInt(e.Column.DataColumn.Value) - 1
					Else
						e.Column.DataColumn.Value = 0
					End If
				End If
			End If
		Else 'A step orders change, always zero
			' Any edit on a step row is forced to 0.
			e.Column.DataColumn.Value = 0
		End If
	End Sub

	Private Sub tdbTradePlan_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbTradePlan.AfterColUpdate
		Dim nIndex As Integer
		Dim nStep As Integer
		Dim nCondition As Integer

		nIndex = tdbTradePlan.Bookmark
		If nIndex >= 0 Then
			nStep = CInt(mdtTradePlan.Rows(tdbTradePlan.Bookmark)("StepNumber"))
			nCondition = CInt(mdtTradePlan.Rows(tdbTradePlan.Bookmark)("ConditionNumber"))
			' The host can read the edited value back through NextStep.
			RaiseEvent OnNextStepUpdated(nStep, nCondition)
		End If
	End Sub

	Private Sub moGridTradePlan_SelectionChanged() Handles moGridTradePlan.SelectionChanged
		Dim nStep As Integer
		Dim nCondition As Integer
		Dim lLocked As Boolean

		GetCurrentSelections(nStep, nCondition, lLocked)
		' A step row raises the step event and a condition row the condition event; with no
		' selection both indices are -1 and nothing is raised.
		If nStep > -1 And nCondition = -1 Then
			RaiseEvent OnSelectedStepChanged(nStep, lLocked)
		ElseIf nCondition > -1 Then
			RaiseEvent OnSelectedConditionChanged(nStep, nCondition, lLocked)
		End If
	End Sub

	Friend Sub Initialize(ByVal nViewMode As enuViewMode, ByVal bEdit As Boolean)
		' InitData must run before InitGrid, because InitGrid binds the grid to the table.
		InitData()
		InitGrid(nViewMode)
		mbEdit = bEdit
	End Sub

	Private Sub InitData()
		mdtTradePlan = New DataTable("TradePlanData")
		mdtTradePlan.Columns.Add("Step", GetType(Integer))
		mdtTradePlan.Columns.Add("ConditionSummary", GetType(String))
		mdtTradePlan.Columns.Add("OrdersSummary", GetType(String))
		mdtTradePlan.Columns.Add("Next", GetType(Integer))
		mdtTradePlan.Columns.Add("StepNumber", GetType(Integer))
		mdtTradePlan.Columns.Add("ConditionNumber", GetType(Integer))
		mdtTradePlan.Columns.Add("Locked", GetType(Boolean))
	End Sub

	Private Sub InitGrid(ByVal nViewMode As enuViewMode)
		Dim oIni As New CIni(BrokerageDBPath, INITableName)
		' One entry per table column, in the order InitData adds them; the three hidden
		' identifying columns get 0.
		Dim nCol() As Integer = New Integer() {30, 138, 455, 29, 0, 0, 0}

		CGrid.InitGrid(tdbTradePlan)
		CGrid.LoadGrid(oIni, tdbTradePlan, nCol)
		oIni.Dispose()

		moGridTradePlan = New CGrid(tdbTradePlan, CGrid.enuMultiSelect.None, False)

		tdbTradePlan.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
		tdbTradePlan.FetchRowStyles = True

		' This format makes the grid route the display text of Step and Next through the
		' FormatText handler.
		tdbTradePlan.Columns("Step").NumberFormat = "FormatText Event"
		tdbTradePlan.Columns("Next").NumberFormat = "FormatText Event"

		tdbTradePlan.Splits(0).DisplayColumns("OrdersSummary").FetchStyle = True
		tdbTradePlan.Splits(0).DisplayColumns("Next").FetchStyle = True

		tdbTradePlan.Splits(0).DisplayColumns("StepNumber").Visible = False
		tdbTradePlan.Splits(0).DisplayColumns("ConditionNumber").Visible = False
		tdbTradePlan.Splits(0).DisplayColumns("Locked").Visible = False
		' Only full edit allows updates, and even then Next is the only unlocked column.
		tdbTradePlan.AllowUpdate = (nViewMode = enuViewMode.enuFullEdit)
		tdbTradePlan.Splits(0).DisplayColumns("Step").Locked = True
		tdbTradePlan.Splits(0).DisplayColumns("ConditionSummary").Locked = True
		tdbTradePlan.Splits(0).DisplayColumns("OrdersSummary").Locked = True
		tdbTradePlan.Splits(0).DisplayColumns("Next").Locked = (nViewMode <> enuViewMode.enuFullEdit)
		tdbTradePlan.SetDataBinding(mdtTradePlan, "", True)
	End Sub

	Friend Sub Terminate(ByVal oIni As CIni)
		' The layout is saved before the table is released; afterwards DisplayTradePlan exits
		' early until Initialize runs again.
		CGrid.SaveGrid(oIni, tdbTradePlan)

		If Not mdtTradePlan Is Nothing Then mdtTradePlan.Dispose()
		mdtTradePlan = Nothing
		moGridTradePlan = Nothing
	End Sub

	Friend Sub DisplayTradePlan(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase, ByVal sDefaultRoute As String, ByVal nSelectStep As Integer, ByVal nSelectCondition As Integer)
		Dim oStep As ITradeStep
		Dim oCondition As ITradeCondition
		Dim bLocked As Boolean
		Dim nStepIndex As Integer
		Dim nConditionIndex As Integer
		Dim nLast As Integer
		Dim i As Integer

		' Nothing changes if there is no plan, the control is not initialized, or GetLastRec
		' returns a negative value.
		If oTradePlan Is Nothing Then Exit Sub
		If mdtTradePlan Is Nothing Then Exit Sub
		nLast = CTradePlanUtils.GetLastRec(oDP)
		If nLast < 0 Then Exit Sub

		mdtTradePlan.Clear()
		moGridTradePlan.SelectRow(-1)

		For Each oStep In oTradePlan.Steps
			' Steps before the plan's current step are locked; a CurrentStep of 2 locks steps 0
			' and 1 and all of their conditions.
			bLocked = oTradePlan.CurrentStep > nStepIndex
			If nStepIndex <= 0 Then
				AddTradePlanRow(TL("Initial Order"), "", -1, nStepIndex, -1, bLocked)
			Else
				AddTradePlanRow(oTradePlan.GetStepSummary(nStepIndex), "", -1, nStepIndex, -1, bLocked)
			End If
			For Each oCondition In oStep.Conditions
				If oCondition.ConditionType <> enuConditionType.enuNone Then
					' Conditions of type None get no row but still advance nConditionIndex, so
					' ConditionNumber stays the position within oStep.Conditions. A condition is
					' also locked once it has submitted orders.
					AddTradePlanRow(oCondition.ConditionSummary(), oCondition.OrdersSummary(True, oTradePlan.InitialQuantity, oDP, nLast, False), oCondition.NextStep, nStepIndex, nConditionIndex, If(oCondition.SubmittedOrders.Count > 0, True, bLocked))
				End If
				nConditionIndex += 1
			Next
			nStepIndex += 1
			nConditionIndex = 0
		Next

		'now select the step or condition
		For i = 0 To mdtTradePlan.Rows.Count - 1
			If CInt(mdtTradePlan.Rows(i)("StepNumber")) = nSelectStep And CInt(mdtTradePlan.Rows(i)("ConditionNumber")) = nSelectCondition Then
				moGridTradePlan.SelectRow(i)
				Exit For
			End If
		Next i
	End Sub

	Private Sub AddTradePlanRow(ByVal sConditionDesc As String, ByVal sOrderDesc As String, ByVal nNextStep As Integer, ByVal nStepNumber As Integer, ByVal nConditionNumber As Integer, ByVal bLocked As Boolean)
		Dim oDataRow As DataRow

		oDataRow = mdtTradePlan.NewRow
		' The value here is never shown; FormatText builds the Step text from StepNumber.
		oDataRow("Step") = 0
		oDataRow("ConditionSummary") = sConditionDesc
		oDataRow("OrdersSummary") = sOrderDesc
		oDataRow("Next") = nNextStep
		oDataRow("StepNumber") = nStepNumber
		oDataRow("ConditionNumber") = nConditionNumber
		oDataRow("Locked") = bLocked
		mdtTradePlan.Rows.Add(oDataRow)
	End Sub

	Friend Function CurrentStepIndex(ByRef bLocked As Boolean) As Integer
		Dim nStep As Integer

		' The function's own name is passed by reference, so it receives the step index, or -1
		' when nothing is selected.
		GetCurrentSelections(CurrentStepIndex, nStep, bLocked)
	End Function
	Friend Function CurrentConditionIndex(ByRef bLocked As Boolean) As Integer
		Dim nStep As Integer

		' The function's own name receives the condition index; a step row or an empty selection
		' gives -1.
		GetCurrentSelections(nStep, CurrentConditionIndex, bLocked)
	End Function
	Friend Sub GetCurrentSelections(ByRef nStep As Integer, ByRef nCondition As Integer, ByRef bLocked As Boolean)
		Dim nIndex As Integer

		' Only the first selected row is read; with no selection all outputs are reset to -1 and
		' False.
		If tdbTradePlan.SelectedRows.Count > 0 Then
			nIndex = tdbTradePlan.SelectedRows(0)
			nStep = CInt(tdbTradePlan.Columns("StepNumber").CellValue(nIndex))
			nCondition = CInt(tdbTradePlan.Columns("ConditionNumber").CellValue(nIndex))
			bLocked = CBool(tdbTradePlan.Columns("Locked").CellValue(nIndex))
		Else
			nStep = -1 : nCondition = -1 : bLocked = False
		End If
	End Sub

	''' <summary>
	''' Selects the header row of the step; with no match the selection is left unchanged.
	''' </summary>
	Friend Sub SetSelectedStep(ByVal nStep As Integer)
		Dim i As Integer

		For i = 0 To mdtTradePlan.Rows.Count - 1
			If CInt(mdtTradePlan.Rows(i)("StepNumber")) = nStep Then
				If CInt(mdtTradePlan.Rows(i)("ConditionNumber")) = -1 Then
					moGridTradePlan.SelectRow(i)
					Exit For
				End If
			End If
		Next i
	End Sub

	''' <summary>
	''' Only the first matching row is updated, and AcceptChanges commits it. The grid is refreshed
	''' even when nothing matched, so cell styles and validation colours are fetched again.
	''' </summary>
	Friend Sub UpdateCondition(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal sVirtualDesc As String, ByVal sOrderDesc As String, ByVal nNextStep As Integer)
		Dim oView As DataView
		oView = New DataView(mdtTradePlan)
		oView.RowFilter = "[StepNumber] = " & nStepIndex & " And [ConditionNumber] = " & nConditionIndex
		If oView.Count > 0 Then
			oView.Item(0)("ConditionSummary") = sVirtualDesc
			oView.Item(0)("OrdersSummary") = sOrderDesc
			oView.Item(0)("Next") = nNextStep
			mdtTradePlan.AcceptChanges()
		End If
		oView.Dispose()
		tdbTradePlan.Refresh()
	End Sub

	Friend ReadOnly Property CurrentSelectedType() As enuTradePlanSelection
		Get
			Dim nStep As Integer
			Dim nCondition As Integer
			Dim bLocked As Boolean

			GetCurrentSelections(nStep, nCondition, bLocked)
			' A condition takes precedence, since a condition row also carries a valid step index.
			If nCondition > -1 Then Return enuTradePlanSelection.enuTradeCondition
			If nStep > -1 Then Return enuTradePlanSelection.enuTradeStep
			Return enuTradePlanSelection.enuNone
		End Get
	End Property

	''' <summary>
	''' The default indexed property returns the stored zero-based Next. It returns 0, which also
	''' means "End", when no row matches, and -1 for a step row.
	''' </summary>
	Default Friend ReadOnly Property NextStep(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer) As Integer
		Get
			Dim oView As DataView
			oView = New DataView(mdtTradePlan)
			oView.RowFilter = "[StepNumber] = " & nStepIndex & " AND [ConditionNumber] = " & nConditionIndex
			If oView.Count > 0 Then
				NextStep = CInt(oView.Item(0)("Next"))
			End If
			oView.Dispose()
		End Get
	End Property

	''' <summary>
	''' Passed with OnGridDoubleClick; when no row is selected bValidClick is False and both indices
	''' are -1.
	''' </summary>
	Friend Structure GridEventArgs
		Public ReadOnly bValidClick As Boolean
		Public ReadOnly nStep As Integer
		Public ReadOnly nCondition As Integer

		Friend Sub New(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bValidClick As Boolean)
			Me.bValidClick = bValidClick
			Me.nStep = nStep
			Me.nCondition = nCondition
		End Sub
	End Structure
End Class
