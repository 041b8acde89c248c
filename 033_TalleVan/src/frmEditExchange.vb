' Edits one exchange record through a CExchange held for the life of the form. Initialize creates
' that object on gdbExchanges, either loading an existing exchange by country and name or starting
' a new one, then calls PopulateData while mbInitialized is False. Once the flag is set, each text
' and combo handler writes its control's value straight into the exchange. Sessions live in the
' exchange. LoadData copies them into a DataTable shown through a sorted DataView, and the Add,
' Edit and Delete buttons change the exchange and then reload that table. Cancel calls
' PurgeChanges before closing.
#Region "IMPORTS"

Option Strict Off
Option Explicit On

Imports C1.Win.C1TrueDBGrid

#End Region

Friend Class frmEditExchange
	Inherits System.Windows.Forms.Form

#Region "ENUMERATIONS"

	''' <summary>
	''' The exchange being edited. A new instance is made on every Initialize call, and every
	''' handler reads or writes this one object.
	''' </summary>
	Private moExchange As CExchange
    ''' <summary>
    ''' Stays False while Initialize fills the controls, so the change events raised by that filling
    ''' do not write back into the exchange.
    ''' </summary>
    Private mbInitialized As Boolean

#End Region

#Region "VARIABLES"

	''' <summary>
	''' Declared WithEvents so its SelectionChanged event can enable or disable the Edit and Delete
	''' buttons.
	''' </summary>
	Private WithEvents moGridSessions As PelviLix.CGrid
	''' <summary>
	''' Holds one row per session, where the "#" column is the 1-based session index. Grid row order
	''' follows the sorted view rather than that index.
	''' </summary>
	Private mdtSessions As DataTable
	Private mdvSessions As DataView

#End Region

    ''' <summary>
    ''' Lets the caller read the edited exchange after the form closes.
    ''' </summary>
    Public ReadOnly Property Exchange() As CExchange
        Get
            Return (moExchange)
        End Get
    End Property

    ''' <summary>
    ''' Opens the session dialog on the same exchange with 0 and True, where Edit passes the
    ''' selected index and False. The count label and grid are refreshed however the dialog was
    ''' closed.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click

        Dim oDialog As New frmSessionEdit

		oDialog.Initialize(moExchange, 0, True)
		oDialog.ShowDialog()

		oDialog.Dispose()

        lblNumSessions.Text = moExchange.SessionCount.ToString()
        LoadData()

    End Sub

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Discards pending changes to the exchange before the form closes, so Cancel leaves
        ' nothing applied.
        moExchange.PurgeChanges()

        Close()
    End Sub

    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click

		Dim lIndex As Integer

		If tdbSessions.SelectedRows.Count = 0 Then Exit Sub

        '   Cache the first index of the selected rows so selection can be added after
        'sessions are deleted.
		Dim iPos As Integer = tdbSessions.SelectedRows(0)

		Dim lSessions As New List(Of Integer)

		' Session indexes are gathered before anything is removed and deleted from the highest
		' down, so no removal shifts one still to be deleted; LoadData then rebuilds the view.
		For lIndex = tdbSessions.SelectedRows.Count - 1 To 0 Step - 1
			' Column 0 is "#", so the exchange index is the cell value minus 1. For example, a row
			' showing 3 gives index 2.
			lSessions.Add(CInt((tdbSessions(tdbSessions.SelectedRows(lIndex), 0))) - 1)
		Next lIndex
		' Selection order follows the sorted grid rather than session index, so sorting is needed
		' for the high-to-low deletion. Selected "#" values 5 and 3 become [2, 4], and index 4 is
		' deleted before index 2.
		lSessions.Sort()
		For lIndex = lSessions.Count - 1 To 0 Step - 1
			moExchange.DeleteSession(lSessions(lIndex))
		Next lIndex
		LoadData()

        '   Add selection for next available row after deleting a row.
        'If the cached index is not the last row, select the row with the cached index.
        'Otherwise let selection be set to the last row in the list by the grid.
		If iPos < (mdtSessions.Rows.Count - 1) Then
			tdbSessions.SelectedRows.Add(iPos)
		End If

        lblNumSessions.Text = moExchange.SessionCount.ToString()

    End Sub

	Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEdit.Click

		If tdbSessions.SelectedRows.Count <= 0 Then Exit Sub

		Dim oDialog As New frmSessionEdit

		' The session index comes from the "#" cell of the grid's current row, minus 1, since the
		' grid's order can differ from the exchange's.
		oDialog.Initialize(moExchange, Integer.Parse(tdbSessions.Columns(0).Text) - 1, False)
        oDialog.ShowDialog(Me)
        oDialog.Dispose()
        LoadData()

	End Sub

    ''' <summary>
    ''' With both country and exchange given, the existing exchange is loaded and its name and
    ''' country are locked. If either is empty, AddExchange starts a new record with both fields
    ''' editable.
    ''' </summary>
    Public Sub Initialize(ByVal oTPMgr As CTradePeriodMgr, ByVal sCountry As String, ByVal sExchange As String)

        mbInitialized = False
        moTPMgr = oTPMgr
		moExchange = New CExchange
		moExchange.Initialize(gdbExchanges)

        If sCountry <> "" And sExchange <> "" Then
            txtName.ReadOnly = True
            txtName.Enabled = False
            cmbCountry.Enabled = False
            moExchange.Country = sCountry
            moExchange.Name = sExchange
            moExchange.SetNewExchange()
        Else
            txtName.ReadOnly = False
            txtName.Enabled = True
            cmbCountry.Enabled = True
            moExchange.AddExchange()
        End If

        PopulateData()
        mbInitialized = True
    End Sub

	Private Sub txtDescription_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDescription.TextChanged

		If Not mbInitialized Then Exit Sub

		moExchange.Description = txtDescription.Text

    End Sub

	Private Sub txtItemsTraded_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtItemsTraded.TextChanged

		If Not mbInitialized Then Exit Sub

		moExchange.ItemsTraded = txtItemsTraded.Text

    End Sub

    Private Sub txtTickSize_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtTickSize.TextChanged

        If Not mbInitialized Then Exit Sub

        ' Text that is not numeric, or is negative, is ignored silently, and the previous TickSize
        ' stays in the exchange.
        If Not IsNumeric(txtTickSize.Text) Then Exit Sub
        If CDbl(txtTickSize.Text) < 0 Then Exit Sub

        moExchange.TickSize = CDbl(txtTickSize.Text)

    End Sub

    ''' <summary>
    ''' Setting e.Cancel keeps focus in the box, and selecting the text lets the user retype it. The
    ''' value reaches the exchange only once it is numeric and IsValidPriceModifier accepts it.
    ''' </summary>
    Private Sub txtPriceModifier_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPriceModifier.Validating

        'Do not allow change until it is initialized.
        If Not mbInitialized Then
            Beep()
            e.Cancel = True
            Exit Sub
        End If

        If Not IsNumeric(txtPriceModifier.Text) Then
            Beep()
            e.Cancel = True
            txtPriceModifier.Select(0, txtPriceModifier.Text.Length)
            Exit Sub
        End If

        'Validate loaded value.
        If moExchange Is Nothing OrElse Not moExchange.IsValidPriceModifier(CDbl(txtPriceModifier.Text)) Then
            Beep()
            e.Cancel = True
            txtPriceModifier.Select(0, txtPriceModifier.Text.Length)
            Exit Sub
        End If

        moExchange.PriceModifier = CDbl(txtPriceModifier.Text)

    End Sub

    Private Sub txtName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtName.TextChanged

        If Not mbInitialized Then Exit Sub

        moExchange.Name = txtName.Text

    End Sub

    Private Sub txtSymbolSuffix_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSymbolSuffix.TextChanged

        If Not mbInitialized Then Exit Sub

        moExchange.SymbolSuffix = txtSymbolSuffix.Text

    End Sub

    Private Sub cmbCountry_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbCountry.TextChanged

        If Not mbInitialized Then Exit Sub

        ' Only the first two characters of the selected combo entry are stored as the country.
        moExchange.Country = DirectCast(cmbCountry.Items.Item(cmbCountry.SelectedIndex), String).Substring(0, 2)

    End Sub

    Private Sub txtType_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtType.TextChanged

        If Not mbInitialized Then Exit Sub

        moExchange.ExchangeType = txtType.Text

    End Sub

    ''' <summary>
    ''' Start Day plus Start Time form the primary key, so two sessions with the same start make
    ''' LoadData's Rows.Add raise a constraint error.
    ''' </summary>
    Private Sub InitializeDataObjects()

        Dim oPrimaryKeys(1) As DataColumn

		mdtSessions = New DataTable("Sessions")

		mdtSessions.Columns.Add("#", Type.GetType("System.Int32"))
		mdtSessions.Columns.Add("Start Day", Type.GetType("System.Int16"))
		mdtSessions.Columns.Add("Start Time", Type.GetType("System.DateTime"))
		mdtSessions.Columns.Add("End Day", Type.GetType("System.Int16"))
		mdtSessions.Columns.Add("End Time", Type.GetType("System.DateTime"))

		'Set the primary keys
		oPrimaryKeys(0) = mdtSessions.Columns("Start Day")
		oPrimaryKeys(1) = mdtSessions.Columns("Start Time")
		mdtSessions.PrimaryKey = oPrimaryKeys

		mdvSessions = New DataView(mdtSessions)
		' Sorting the view by start day, then start time, is what makes grid order differ from
		' session index.
		mdvSessions.Sort = "[Start Day] ASC, [Start Time] ASC"

	End Sub

	''' <summary>
	''' iColWidth gives one width per table column, in order: #, Start Day, Start Time, End Day, End
	''' Time.
	''' </summary>
	Private Sub InitializeGrid(ByVal oINI As PelviLix.CIni)

		Dim iColWidth() As Integer = {15, 70, 55, 70, 55}

        PelviLix.CGrid.InitGrid(tdbSessions)
		moGridSessions = New PelviLix.CGrid(tdbSessions, PelviLix.CGrid.enuMultiSelect.Extended, True)
		moGridSessions.PageOneRow = True
		tdbSessions.MarqueeStyle = MarqueeEnum.NoMarquee
		tdbSessions.AllowColSelect = False
		tdbSessions.FetchRowStyles = False
		tdbSessions.AllowSort = True

		' Binding to the view rather than the table makes the grid show sessions in the view's
		' sort order.
		tdbSessions.SetDataBinding(mdvSessions, "", False)
		SetColumnDayOfWeek(tdbSessions.Columns("Start Day"))
		tdbSessions.Splits(0).DisplayColumns("Start Time").DataColumn.NumberFormat = "Short Time"
		SetColumnDayOfWeek(tdbSessions.Columns("End Day"))
		tdbSessions.Splits(0).DisplayColumns("End Time").DataColumn.NumberFormat = "Short Time"

		PelviLix.CGrid.LoadGrid(oINI, tdbSessions, iColWidth)

	End Sub

	''' <summary>
	''' Clears the table and rebuilds it from the exchange, so every caller sees the exchange's
	''' current sessions, numbered from 1 in "#".
	''' </summary>
	Private Sub LoadData()

		Dim oNewRow As DataRow
		Dim lIndex As Integer

		mdtSessions.Clear()

		For lIndex = 0 To moExchange.SessionCount - 1
			oNewRow = mdtSessions.NewRow

			oNewRow("#") = lIndex + 1
			oNewRow("Start Day") = moExchange.GetSessionStartWDay(lIndex)
			oNewRow("Start Time") = moExchange.GetSessionStartTime(lIndex)
			oNewRow("End Day") = moExchange.GetSessionEndWDay(lIndex)
			oNewRow("End Time") = moExchange.GetSessionEndTime(lIndex)

			mdtSessions.Rows.Add(oNewRow)
		Next lIndex

	End Sub

    ''' <summary>
    ''' With Translate on, the stored day numbers 1 to 7 display as names, with 1 shown as Sunday
    ''' and 7 as Saturday.
    ''' </summary>
    Private Sub SetColumnDayOfWeek(ByVal oColumn As C1DataColumn)

        oColumn.ValueItems.Translate = True
		oColumn.ValueItems.Values.Add(New ValueItem("1", "Sunday"))
		oColumn.ValueItems.Values.Add(New ValueItem("2", "Monday"))
		oColumn.ValueItems.Values.Add(New ValueItem("3", "Tuesday"))
		oColumn.ValueItems.Values.Add(New ValueItem("4", "Wednesday"))
		oColumn.ValueItems.Values.Add(New ValueItem("5", "Thursday"))
		oColumn.ValueItems.Values.Add(New ValueItem("6", "Friday"))
		oColumn.ValueItems.Values.Add(New ValueItem("7", "Saturday"))

	End Sub

	''' <summary>
	''' This handler and the two grid handlers below share one rule: Edit and Delete are enabled
	''' only while at least one row is selected.
	''' </summary>
	Private Sub moGridSessions_SelectionChanged() Handles moGridSessions.SelectionChanged

		cmdEdit.Enabled = (tdbSessions.SelectedRows.Count <> 0)
		cmdDelete.Enabled = (tdbSessions.SelectedRows.Count <> 0)

	End Sub

    Private Sub tdbSessions_SelChange(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.CancelEventArgs) Handles tdbSessions.SelChange

        cmdEdit.Enabled = (tdbSessions.SelectedRows.Count <> 0)
        cmdDelete.Enabled = (tdbSessions.SelectedRows.Count <> 0)

    End Sub

    Private Sub tdbSessions_RowColChange(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles tdbSessions.RowColChange

        cmdEdit.Enabled = (tdbSessions.SelectedRows.Count <> 0)
        cmdDelete.Enabled = (tdbSessions.SelectedRows.Count <> 0)

    End Sub

End Class
