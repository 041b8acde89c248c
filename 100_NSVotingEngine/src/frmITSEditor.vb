' Shows the methods held by CITSManager.Instance in a grid, one row per method with Default, Name
' and Enabled columns, and lets the user add, edit, delete, enable or pick the default method.
' Initialize rebuilds a DataTable from the manager, binds a Name-sorted DataView to the grid,
' wraps the grid in a CGrid helper and selects the default row. Most actions call it again, so the
' grid is rebuilt from the manager after each change. Grid edits go straight to the manager and
' are saved at once, and MethodsChanged records for the caller that something changed.
Imports CallaRo
Imports PelviLix

Public Class frmITSEditor
    Inherits CallaRo.frmBase

#Region " Property Variables "
    ''' <summary>
    ''' Passed to every frmITSMethodEditor this form opens; it stays False unless Init is called.
    ''' </summary>
    Private mbITSEntitled As Boolean

    Private mdtMethodsITS As DataTable
    ''' <summary>
    ''' Sorted by Name, so Find(name) gives the row index in the grid's display order.
    ''' </summary>
    Private mdvMethodsITS As DataView

    ''' <summary>
    ''' Created once in InitGrids and reused on every refresh; WithEvents wires
    ''' moGridITS_SelectionChanged.
    ''' </summary>
    Private WithEvents moGridITS As PelviLix.CGrid

#End Region

    ''' <summary>
    ''' Only ever set to True here, never reset, so it reports any change made while the form was
    ''' open.
    ''' </summary>
    Public MethodsChanged As Boolean

#Region " Initialization "

    Public Sub Init(ByVal bITSEntitled As Boolean)
        mbITSEntitled = bITSEntitled
    End Sub

#End Region

#Region " Form Event Handlers "

    Private Sub frmITSEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Without globals the form restores no position and loads no data.
        If goGlobals Is Nothing Then Exit Sub

        goGlobals.goIni.RestoreFormPosition(Me, New Point(400, 200), Me.Size)
        ' The checkbox is loaded from the stored setting once, when the form loads.
        Me.chkSetPortSimTradesinFL.Checked = CITSManager.Instance.UsePortSimTradesInATColumns
        Me.Initialize()
    End Sub

    Private Sub frmITSEditor_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If goGlobals Is Nothing Then Exit Sub
        goGlobals.goIni.SaveFormPosition(Me)
        If goGlobals.goIni IsNot Nothing Then Call PelviLix.CGrid.SaveGrid(goGlobals.goIni, Me.tdbMethodsITS)

        ' Writing the setting on close means every way of closing the form keeps the checkbox
        ' state.
        CITSManager.Instance.UsePortSimTradesInATColumns = chkSetPortSimTradesinFL.Checked

    End Sub

#End Region

#Region " Event Handlers "

	''' <summary>
	''' Delete is enabled only for a single selected row whose name differs from the default method,
	''' ignoring case.
	''' </summary>
	Private Sub moGridITS_SelectionChanged() Handles moGridITS.SelectionChanged
		Me.cmdDeleteMethod.Enabled = False

		If Me.tdbMethodsITS.SelectedRows.Count = 1 Then
			Dim itsMethod As CITSMethod
			Dim iRow As Integer = Me.tdbMethodsITS.SelectedRows.Item(0)
			Dim sMethod As String

			sMethod = CStr(Me.tdbMethodsITS.Columns("Name").CellValue(iRow))

			itsMethod = CITSManager.Instance(sMethod)

			Me.cmdDeleteMethod.Enabled = (StrComp(sMethod, CITSManager.Instance.DefaultMethod, CompareMethod.Text) <> 0)
		End If


	End Sub

	''' <summary>
	''' Runs before the cell is committed. A True value here is treated as turning the method off,
	''' and e.Cancel leaves the default method enabled.
	''' </summary>
	Private Sub tdbMethodsITS_BeforeColUpdate(sender As Object, e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbMethodsITS.BeforeColUpdate
		Dim iRow As Integer
		Dim sMethod As String

		iRow = Me.tdbMethodsITS.Row
		sMethod = CStr(Me.tdbMethodsITS.Columns("Name").CellValue(iRow))
		If String.Compare(e.Column.Name, "Enabled", True) = 0 Then
			Dim bEnabled As Boolean
			bEnabled = CBool(Me.tdbMethodsITS.Columns("Enabled").CellValue(iRow))
			'turning off is OK unless it's the default method
			If bEnabled And (String.Compare(sMethod, CITSManager.Instance.DefaultMethod, True) = 0) Then
				MessageBox.Show(TL("The default method can't be disabled. Please set a different method as a default method and then you'll be able to disable it."), TL("Can't Disable the Default Methods"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				e.Cancel = True
			End If
		End If

	End Sub

	''' <summary>
	''' Runs after the commit. Clearing Default does nothing, because only a ticked Default is acted
	''' on.
	''' </summary>
	Private Sub tdbMethodsITS_AfterColUpdate(sender As Object, e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbMethodsITS.AfterColUpdate
		Dim iRow As Integer
		Dim sMethod As String

		iRow = Me.tdbMethodsITS.Row
		sMethod = CStr(Me.tdbMethodsITS.Columns("Name").CellValue(iRow))
		If String.Compare(e.Column.Name, "Default", True) = 0 Then
			Dim bDefault As Boolean
			bDefault = CBool(Me.tdbMethodsITS.Columns("Default").CellValue(iRow))
			If bDefault Then
				'set the new default
				CITSManager.Instance.DefaultMethod = sMethod
				'make sure it's enabled
				CITSManager.Instance.EnableMethod(sMethod, True)
				CITSManager.Instance.SaveSettings()
				' A full rebuild clears the tick on the old default row. For example, with rows A,
				' B, C and A as default, ticking C at row 2 rebuilds the grid and then selects row
				' 2 again.
				Me.Initialize()
				moGridITS.SelectRow(iRow)
				moGridITS.MoveSelectedRowIntoView(iRow)
				MethodsChanged = True
			End If
		ElseIf String.Compare(e.Column.Name, "Enabled", True) = 0 Then
			CITSManager.Instance.EnableMethod(sMethod, CBool(Me.tdbMethodsITS.Columns("Enabled").CellValue(iRow)))
			CITSManager.Instance.SaveSettings()
			MethodsChanged = True
		End If

	End Sub

	Private Sub tdbMethodsITS_DoubleClick(sender As Object, e As EventArgs) Handles tdbMethodsITS.DoubleClick
		cmdEditMethod_Click(sender, e)
	End Sub

	Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub

	''' <summary>
	''' The editor is created up front so both dialogs can be disposed together if the add dialog is
	''' cancelled.
	''' </summary>
	Private Sub cmdNewMethod_Click(sender As Object, e As EventArgs) Handles cmdNewMethod.Click
		Dim frmNewMethod As New frmITSAddMethod
		Dim frmEditMethod As New frmITSMethodEditor
		Dim itsMethod As CITSMethod
		Dim iRow As Integer
		Dim sName As String

		If frmNewMethod.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
			frmNewMethod.Dispose()
			frmEditMethod.Dispose()
			Exit Sub
		End If
		sName = frmNewMethod.txtName.Text.Trim
		frmNewMethod.Dispose()
		Me.Initialize()
		' The name is trimmed so it matches the view's Name key. Find returns -1 if the name is
		' not in the refreshed table.
		iRow = Me.mdvMethodsITS.Find(sName)
		moGridITS.ClearRowSelections()
		moGridITS.SelectRow(iRow)
		moGridITS.MoveSelectedRowIntoView(iRow)

		itsMethod = CITSManager.Instance(sName)
		frmEditMethod.InitMethod(itsMethod, mbITSEntitled, True)
		frmEditMethod.ShowDialog()
		frmEditMethod.Dispose()

		' Set even if the editor dialog was cancelled, because the add step alone counts as a
		' change.
		MethodsChanged = True
	End Sub

	Private Sub cmdDeleteMethod_Click(sender As Object, e As EventArgs) Handles cmdDeleteMethod.Click
		Dim iRow As Integer
		Dim sMethod As String

		If Me.tdbMethodsITS.SelectedRows.Count <> 1 Then
			'can only happen if they hit the delete key.
			Exit Sub
		End If

		iRow = CInt(Me.tdbMethodsITS.SelectedRows.Item(0))
		sMethod = CStr(Me.tdbMethodsITS.Columns("Name").CellValue(iRow))

		' Only Yes deletes; No and Cancel both leave the method in place.
		If MsgBox(TL("Do you really want to delete method '") & sMethod & "'?", MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
			CITSManager.Instance.RemoveMethod(sMethod)
			Me.Initialize()
			MethodsChanged = True
		End If
	End Sub

	Private Sub cmdEditMethod_Click(sender As Object, e As EventArgs) Handles cmdEditMethod.Click
		Dim frmEdit As New frmITSMethodEditor
		Dim itsMethod As CITSMethod
		Dim iRow As Integer
		Dim sMethod As String

		If Me.tdbMethodsITS.SelectedRows.Count <> 1 Then
			Exit Sub
		End If

		iRow = CInt(Me.tdbMethodsITS.SelectedRows.Item(0))
		sMethod = CStr(Me.tdbMethodsITS.Columns("Name").CellValue(iRow))

		itsMethod = CITSManager.Instance(sMethod)

		'initialize the form before you instantiate common utils.
		'need to make sure based on entitlement user has a right to change data in the grid.
		frmEdit.InitMethod(itsMethod, mbITSEntitled, False)
		' Or keeps an earlier True when this edit is cancelled.
		Me.MethodsChanged = Me.MethodsChanged Or (frmEdit.ShowDialog = System.Windows.Forms.DialogResult.OK)
		' A Save As adds a method under a new name, so the table is reloaded and rebound and the
		' new row is selected. InitGrids is skipped because the grid wrapper already exists.
		If frmEdit.SavedAsClicked Then
			LoadData(mdtMethodsITS)
			InitData()
			Dim itemP As Integer = Me.mdvMethodsITS.Find(frmEdit.SavedAsMethodName)
			moGridITS.ClearRowSelections()
			moGridITS.SelectRow(itemP)
			moGridITS.MoveSelectedRowIntoView(itemP)
		End If
		frmEdit.Dispose()
	End Sub

#End Region

#Region " Utility Methods "

	Protected Overrides Sub TranslateForm()
		' The %1 placeholder is filled with the manager's ProductName.
		Me.Text = TL("%1 Methods", CITSManager.Instance.ProductName)
		cmdClose.Text = TL("&Close")
		cmdDeleteMethod.Text = TL("&Delete")
		cmdEditMethod.Text = TL("&Edit")
		cmdNewMethod.Text = TL("&New")

		ToolTip1.SetToolTip(cmdClose, TL("Close the form."))
		ToolTip1.SetToolTip(cmdDeleteMethod, TL("Delete a method."))
		ToolTip1.SetToolTip(cmdEditMethod, TL("Edit a method."))
		ToolTip1.SetToolTip(cmdNewMethod, TL("Create a new method."))

	End Sub

	Public Sub Initialize()
		LoadData(mdtMethodsITS)
		' Bound first: the grid has the columns InitGrids locks only once bound (no saved layout here)
		InitData()
		InitGrids()
		' Falls back to the first row when the default name is not in the view.
		Dim iRow As Integer = Me.mdvMethodsITS.Find(CITSManager.Instance.DefaultMethod)
		If iRow < 0 Then
			iRow = 0
		End If
		moGridITS.SelectRow(iRow)
		' Called directly so the Delete button matches the new selection even if the grid raises
		' no event.
		moGridITS_SelectionChanged()

	End Sub

	''' <summary>
	''' ByRef lets the new table replace mdtMethodsITS. The Name primary key makes a duplicate name
	''' fail on Rows.Add. Rows follow the manager's order, and sorting is left to the view.
	''' </summary>
	Private Sub LoadData(ByRef dtMethodsITS As DataTable)
		dtMethodsITS = New DataTable

		dtMethodsITS.Columns.Add("Default", GetType(System.Boolean))
		dtMethodsITS.Columns.Add("Name", GetType(System.String))
		dtMethodsITS.Columns.Add("Enabled", GetType(System.Boolean))

		dtMethodsITS.PrimaryKey = New DataColumn() {dtMethodsITS.Columns("Name")}

		Dim allMethods As System.Collections.Generic.IList(Of CITSMethod) = CITSManager.Instance.Methods
		Dim bDefault As Boolean
		For i As Integer = 0 To allMethods.Count - 1
			' Case-insensitive, matching how the default is compared elsewhere in this form.
			bDefault = (StrComp(CITSManager.Instance.DefaultMethod, allMethods(i).Name, CompareMethod.Text) = 0)
			dtMethodsITS.Rows.Add(bDefault, allMethods(i).Name, allMethods(i).Enabled)
		Next

	End Sub

	''' <summary>
	''' The grid is set up on every refresh, but the CGrid wrapper is created only once.
	''' </summary>
	Private Sub InitGrids()
		PelviLix.CGrid.InitGrid(Me.tdbMethodsITS)

		If moGridITS Is Nothing Then
			moGridITS = New PelviLix.CGrid(Me.tdbMethodsITS, PelviLix.CGrid.enuMultiSelect.OneSimpleSelection, False)
		End If

		' Locking Name keeps it read-only, since rows are looked up by name.
		tdbMethodsITS.Splits(0).DisplayColumns("Name").Locked = True
	End Sub

	Private Sub InitData()
		mdvMethodsITS = New DataView(mdtMethodsITS)
		mdvMethodsITS.Sort = "Name"
		' A new view is made for each table. The final True keeps the grid's existing columns
		' across rebinds.
		tdbMethodsITS.SetDataBinding(mdvMethodsITS, "", True)
	End Sub


#End Region

End Class
