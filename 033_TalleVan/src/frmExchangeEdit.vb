' A form that lists exchanges and lets the user choose the default exchange, the symbols database
' country, and add, edit or delete exchanges. Rows are read from ExchangeInfo into an in-memory
' DataTable, which reaches the grid through a DataView sorted by IndexOfTradeSession, so grid row
' numbers are positions in that view. Initialize must be called first, because it stores the trade
' period manager and builds, fills and binds the table before anything else touches it. Add and
' Edit hand the work to frmEditExchange, then reload everything through LoadData and reselect the
' row by Country and Exchange. Delete runs SQL against three tables and removes rows from the view
' directly, and each change path sets mbDirty, which Close only uses to show a restart notice.
Imports System.Data.OleDb
Imports CallaRo.modBaseErrorNumbers
Imports CallaRo
Imports PelviLix
Imports PelviLix.modPelviLix
Imports CallaRo.modFinanceUtils

Friend Class frmExchangeEdit
    Inherits System.Windows.Forms.Form
    ''**********************************************************************
    ''   Purpose:    Modify exchange information
    ''   Entry Conditions: tblExchangeInfo
    ''   Exit Conditions: tblExchangeInfo
    ''**********************************************************************

    'Used to display the default exchange
    Private WithEvents moGridExchanges As CGrid
    ''' <summary>
    ''' Holds one row per exchange, keyed on Country plus Exchange. It is cleared and refilled by
    ''' LoadData and disposed when the form closes.
    ''' </summary>
    Private mdtExchanges As DataTable
    ''' <summary>
    ''' The grid's data source. Bookmark, SelectedRows and CellValue indexes all refer to positions
    ''' in this sorted view.
    ''' </summary>
    Private mdvExchanges As DataView
    ''' <summary>
    ''' Set by every change path and read only in cmdClose_Click.
    ''' </summary>
    Private mbDirty As Boolean
    Private moTPMgr As CTradePeriodMgr
    '*******************************************************************
    ' Purpose: Initialize form
    '*******************************************************************
    Public Sub Initialize(oTPMgr As CTradePeriodMgr, bEditCountryDB As Boolean)

        moTPMgr = oTPMgr
        ' The table and view must exist before LoadData fills them, and the grid must be bound
        ' before row 0 is selected.
        InitializeDataObjects()
        LoadData()
        InitializeGrid(modTradePeriodUtils.goIni)
        tdbExchanges.SelectedRows.Add(0)

        ' This temporarily filters the view down to the default exchange, doubling any apostrophe
        ' so the filter expression stays valid. Because the key is Country plus Exchange, the same
        ' exchange name under two countries gives Count = 2, which falls into the "No valid
        ' exchange found!" branch.
        mdvExchanges.RowFilter = "Exchange='" & Replace(moTPMgr.DefaultExchange, "'", "''") & "'"
        If mdvExchanges.Count = 1 Then
            lblCountry.Text = mdvExchanges(0)("Country")
            lblExchangeName.Text = moTPMgr.DefaultExchange
        Else
            lblCountry.Text = "N/A"
            lblExchangeName.Text = "No valid exchange found!"
        End If
        ' Clearing the filter restores the full list, which the grid still shows through the same
        ' view.
        mdvExchanges.RowFilter = ""

        If bEditCountryDB Then
            lblCountryDB.Text = moTPMgr.SymbolsDBCountry
        Else
            'hide country database label/browse button
            lblSymbolsDBCountry.Visible = False
            lblCountryDB.Visible = False
            cmdEditSymbolsDBCountry.Visible = False
            'adjust controls
            frmCountryExchange.Height = frmCountryExchange.Height - cmdEditSymbolsDBCountry.Height
            tdbExchanges.Top = tdbExchanges.Top - cmdEditSymbolsDBCountry.Height
            tdbExchanges.Height = tdbExchanges.Height + cmdEditSymbolsDBCountry.Height

        End If

    End Sub

    Private Sub frmExchangeEdit_Closed(eventSender As Object, eventArgs As EventArgs) Handles MyBase.Closed
        mdvExchanges.Dispose()
        mdtExchanges.Dispose()
    End Sub

    '*******************************************************************
    ' Purpose: Call database dialog and store selected database
    '*******************************************************************
    Private Sub cmdEditSymbolsDBCountry_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdEditSymbolsDBCountry.Click

        Dim frmSelectSymbolDB As frmSelectCountryDB
        Dim sCountry As String

        frmSelectSymbolDB = New frmSelectCountryDB

        sCountry = moTPMgr.SymbolsDBCountry
        frmSelectSymbolDB.SelectCountry(sCountry)
        ' The new country is stored, shown and marked dirty only when sCountry differs from the
        ' manager's value after the dialog call.
        If sCountry <> moTPMgr.SymbolsDBCountry Then
            moTPMgr.SymbolsDBCountry = sCountry
            lblCountryDB.Text = sCountry
            mbDirty = True
        End If
        frmSelectSymbolDB.Dispose()

    End Sub

    '**************************************************************************************
    'Purpose: Set the exchange(s) as the default exchange in times calculations
    '**************************************************************************************
    Private Sub cmdSetExchange_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdSetExchange.Click

        Dim sCountry As String
        Dim sExchange As String
        Dim oTPRef As INSTradePeriodPC

        ' Exactly one selected row is required, because only one exchange can be the default.
        If tdbExchanges.SelectedRows.Count <> 1 Then
            MsgBox("Please select one exchange before setting the default exchange.", MsgBoxStyle.Exclamation, "Select 1 exchange")
            Return
        End If

        sCountry = mdvExchanges(tdbExchanges.Bookmark)("Country")
        sExchange = mdvExchanges(tdbExchanges.Bookmark)("Exchange")

        ' GetReference is used here as a check. A non-Nothing result means session data exists for
        ' this country and exchange with the fixed weekly, 1 and GMT arguments, and only then does
        ' the selection become the default.
        oTPRef = moTPMgr.GetReference(Nothing, sCountry, sExchange, enuPeriodicity.Weekly_, 1, enuNSTimeZone.NSTZ_GMT, Nothing)
        If Not oTPRef Is Nothing Then
            lblCountry.Text = sCountry
            lblExchangeName.Text = sExchange
            moTPMgr.DefaultCountry = sCountry
            moTPMgr.DefaultExchange = sExchange
            mbDirty = True
        Else
            MsgBox("An invalid exchange has been selected. No session information is available!", MsgBoxStyle.OkOnly, "Invalid exchange")
        End If


    End Sub

    '*******************************************************************
    ' Purpose: Close form
    '*******************************************************************
    Private Sub cmdClose_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdClose.Click

        ' Changes are not applied while the program runs, so the only effect of mbDirty is this
        ' notice.
        If mbDirty Then
            MsgBox("Changes in the exchange sessions become effective after restarting!", MsgBoxStyle.Information, "Exchange Manager")
        End If

        Me.Close()

    End Sub

    '*******************************************************************
    ' Purpose: Delete selected exchange(s)
    '*******************************************************************
    Private Sub cmdDelete_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdDelete.Click

        Dim sDeleteSQL As String
        Dim iRow As Integer
        Dim sCountry As String
        Dim sExchange As String
        Dim eRes As MsgBoxResult
        Dim sPrevCountry As String
        Dim sPrevExchange As String

        If tdbExchanges.SelectedRows.Count <= 0 Then
            Return
        End If

        eRes = MsgBox("Are you sure you want to delete the selected exchange(s)?", MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel, "Delete Exchanges")

        If eRes = MsgBoxResult.Yes Then
            'Find the best exchange to show as selected after delete
            iRow = tdbExchanges.SelectedRows(tdbExchanges.SelectedRows.Count - 1) + 1
            If iRow > mdtExchanges.Rows.Count - 1 Then iRow = tdbExchanges.SelectedRows(0) - 1
            If iRow >= 0 Then
                sPrevCountry = tdbExchanges.Columns("Country").CellValue(iRow)
                sPrevExchange = tdbExchanges.Columns("Exchange").CellValue(iRow)
            Else
                sPrevCountry = ""
                sPrevExchange = ""
            End If

            'Delete all rows from grid and table
            Dim aiRows(tdbExchanges.SelectedRows.Count - 1) As Integer
            For iRow = 0 To aiRows.Length - 1
                aiRows(iRow) = tdbExchanges.SelectedRows(iRow)
            Next
            Array.Sort(aiRows)
            For iRow = aiRows.Length - 1 To 0 Step -1
                sCountry = tdbExchanges.Columns("Country").CellValue(aiRows(iRow))
                sExchange = tdbExchanges.Columns("Exchange").CellValue(aiRows(iRow))
                ' The default exchange is matched case-insensitively and skipped. It then becomes
                ' the row reselected after the loop.
                If String.Compare(sCountry, moTPMgr.DefaultCountry, True) = 0 And String.Compare(sExchange, moTPMgr.DefaultExchange, True) = 0 Then
                    sPrevCountry = sCountry
                    sPrevExchange = sExchange
                    MsgBox("The default exchange cannot be deleted." & vbCrLf & "Please change the default exchange and try again.", MsgBoxStyle.Exclamation, "Exchange Manager")
                Else
                    'Delete exchange - holidays may contain floating holidays, so delete them each loop (in case iRow < tdbExchanges.SelectedRows(0))
                    sDeleteSQL = String.Format("DELETE FROM [ExchangeInfo] WHERE [Country]='{0}' AND [Name]='{1}'",
                                               SQLFixup(sCountry), SQLFixup(sExchange))
                    ' Rows are deleted from ExchangeInfo, Exchanges and Holidays with the same
                    ' Country and name values, each passed through SQLFixup before being embedded
                    ' in the statement.
                    gdbExchanges.ExecuteNonQuery(sDeleteSQL)
                    sDeleteSQL = String.Format("DELETE FROM [Exchanges] WHERE [Country]='{0}' AND [Name]='{1}'",
                                               SQLFixup(sCountry), SQLFixup(sExchange))
                    gdbExchanges.ExecuteNonQuery(sDeleteSQL)
                    sDeleteSQL = String.Format("DELETE FROM [Holidays] WHERE [Country]='{0}' AND [Exchange]='{1}'",
                                               SQLFixup(sCountry), SQLFixup(sExchange))
                    gdbExchanges.ExecuteNonQuery(sDeleteSQL)
                    ' Removing the row by its view position keeps the grid in step without a
                    ' reload. This works only because the loop runs in descending order.
                    mdvExchanges.Delete(aiRows(iRow))
                End If
            Next

            'Reselect
            If sPrevCountry.Length <> 0 Then
                ' False keeps the grid from scrolling to the reselected row.
                SelectRow(sPrevCountry, sPrevExchange, False)
            Else
                'No exchange selectable - reselect default
                tdbExchanges.SelectedRows.Add(0)
            End If

            ' This is set whenever the user answered Yes, even if the only selected row was the
            ' default and nothing was removed.
            mbDirty = True
        End If

    End Sub

    '*******************************************************************
    ' Purpose: Add a new exchange
    '*******************************************************************
    Private Sub cmdAdd_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdAdd.Click

        Dim frm As New frmEditExchange

        ' Blank country and exchange values are what this form passes when adding.
        frm.Initialize(moTPMgr, "", "")

        If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            'Add to grid
            LoadData()
            SelectRow(frm.Exchange.Country, frm.Exchange.Name, True)
            mbDirty = True
        End If
        frm.Dispose()

    End Sub

    '*******************************************************************
    ' Purpose: Edit selected exchange
    '*******************************************************************
    Private Sub cmdEdit_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdEdit.Click

        Dim frm As frmEditExchange
        Dim sCountry As String
        Dim sExchange As String
        Dim iFirstRow As Integer

        If tdbExchanges.SelectedRows.Count > 0 Then

            frm = New frmEditExchange

            ' Only the first selected row is edited when several are selected. Its keys are
            ' captured before the dialog opens, so if the edit renames the exchange, SelectRow
            ' finds no match and nothing is left selected.
            sCountry = CType(tdbExchanges.Columns("Country").CellValue(tdbExchanges.SelectedRows(0)), String)
            sExchange = CType(tdbExchanges.Columns("Exchange").CellValue(tdbExchanges.SelectedRows(0)), String)
            ' The scroll position is saved because LoadData refills the bound table. It is
            ' restored before SelectRow, which is called with False so the view does not jump.
            iFirstRow = tdbExchanges.FirstRow

            frm.Initialize(moTPMgr, tdbExchanges.Columns("Country").CellValue(tdbExchanges.SelectedRows(0)), tdbExchanges.Columns("Exchange").CellValue(tdbExchanges.SelectedRows(0)))
            If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                'Modify grid row
                LoadData()
                tdbExchanges.FirstRow = iFirstRow
                SelectRow(sCountry, sExchange, False)
                mbDirty = True
            End If
            frm.Dispose()

        End If

    End Sub

    '*******************************************************************
    ' Purpose: Update selected exchange count in form
    '*******************************************************************
    Private Sub moGridExchanges_SelectionChanged() Handles moGridExchanges.SelectionChanged
        ' All three handlers apply the same rule: Edit and Delete are enabled only while at least
        ' one row is selected.
        cmdEdit.Enabled = (tdbExchanges.SelectedRows.Count <> 0)
        cmdDelete.Enabled = (tdbExchanges.SelectedRows.Count <> 0)
    End Sub

    Private Sub tdbExchanges_SelChange(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.CancelEventArgs) Handles tdbExchanges.SelChange
        cmdEdit.Enabled = (tdbExchanges.SelectedRows.Count <> 0)
        cmdDelete.Enabled = (tdbExchanges.SelectedRows.Count <> 0)
    End Sub

    Private Sub tdbExchanges_RowColChange(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles tdbExchanges.RowColChange
        cmdEdit.Enabled = (tdbExchanges.SelectedRows.Count <> 0)
        cmdDelete.Enabled = (tdbExchanges.SelectedRows.Count <> 0)
    End Sub

    Private Sub InitializeDataObjects()
        Dim dcTmp(1) As DataColumn

        'Create underlying table and its view with columns in the correct order
        mdtExchanges = New DataTable("Exchanges")
        ' The order of these columns is the order the grid shows. IndexOfTradeSession only drives
        ' sorting and is hidden in InitializeGrid.
        mdtExchanges.Columns.Add("IndexOfTradeSession", System.Type.GetType("System.Int16"))
        mdtExchanges.Columns.Add("Country", System.Type.GetType("System.String"))
        mdtExchanges.Columns.Add("Exchange", System.Type.GetType("System.String"))
        mdtExchanges.Columns.Add("Description", System.Type.GetType("System.String"))
        mdtExchanges.Columns.Add("Type", System.Type.GetType("System.String"))
        mdtExchanges.Columns.Add("Items Traded", System.Type.GetType("System.String"))
        mdtExchanges.Columns.Add("# Sessions", System.Type.GetType("System.Int16"))

        dcTmp(0) = mdtExchanges.Columns("Country")
        dcTmp(1) = mdtExchanges.Columns("Exchange")
        ' With this composite key, Rows.Add in LoadData throws if the database returns two rows
        ' with the same Country and Name.
        mdtExchanges.PrimaryKey = dcTmp

        mdvExchanges = New DataView(mdtExchanges)
        ' The view sorts ascending even though LoadData's query orders descending, and it is the
        ' view's sort that decides the grid order.
        mdvExchanges.Sort = "[IndexOfTradeSession] ASC"

    End Sub

    '*******************************************************************
    ' Purpose: Initialize grid
    '*******************************************************************
    Private Sub InitializeGrid(oINI As CIni)

        ' The array has seven entries, one for each of the seven table columns.
        Dim aiCustomColWidths(6) As Integer

        aiCustomColWidths(0) = 50
        aiCustomColWidths(1) = 85
        aiCustomColWidths(2) = 165
        aiCustomColWidths(3) = 55
        aiCustomColWidths(4) = 150
        aiCustomColWidths(5) = 65
        aiCustomColWidths(6) = 0

        CGrid.InitGrid(tdbExchanges)
        ' Non-contiguous multi-select is what lets Delete receive scattered, unsorted row indexes.
        moGridExchanges = New CGrid(tdbExchanges, CGrid.enuMultiSelect.NonContiguous, True)

        moGridExchanges.PageOneRow = True
        tdbExchanges.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbExchanges.AllowColSelect = False
        tdbExchanges.FetchRowStyles = False
        tdbExchanges.AllowSort = True

        tdbExchanges.SetDataBinding(mdvExchanges, "", False)

        CGrid.LoadGrid(oINI, tdbExchanges, aiCustomColWidths)

        'Hide the index column
        tdbExchanges.Splits(0).DisplayColumns("IndexOfTradeSession").Visible = False

    End Sub

    '*******************************************************************
    ' Purpose: Load/Reload grid data
    '*******************************************************************
    Private Sub LoadData()

        Dim dr As OleDbDataReader
        Dim sSQL As String
        Dim drNew As DataRow

        sSQL = "SELECT * FROM [ExchangeInfo] ORDER BY [IndexOfTradeSession] DESC"
        dr = gdbExchanges.GetDataReaderEx(sSQL)
        Try

        ' Clearing the table first makes LoadData safe to call again after an add or edit.
        ' GetDataReaderEx runs before the Try, so a failure there never reaches the Finally block.
        mdtExchanges.Clear()

        ' A fresh row is prepared before the loop and again after each add. The last prepared row
        ' is never added, so an empty result leaves the table empty.
        drNew = mdtExchanges.NewRow
        Do While dr.Read = True
            ' GetString and GetInt16 throw if a field is DBNull. The reader is closed in the
            ' Finally block either way.
            drNew("Country") = dr.GetString(dr.GetOrdinal("Country"))
            ' The database column Name feeds the grid's Exchange column, which is why the DELETE
            ' statements filter on Name.
            drNew("Exchange") = dr.GetString(dr.GetOrdinal("Name"))
            drNew("Description") = dr.GetString(dr.GetOrdinal("Description"))
            drNew("Type") = dr.GetString(dr.GetOrdinal("Type"))
            drNew("Items Traded") = dr.GetString(dr.GetOrdinal("Items Traded"))
            drNew("# Sessions") = dr.GetInt16(dr.GetOrdinal("NumberOfSessions"))
            drNew("IndexOfTradeSession") = dr.GetInt16(dr.GetOrdinal("IndexOfTradeSession"))
            mdtExchanges.Rows.Add(drNew)
            drNew = mdtExchanges.NewRow
        Loop

        Finally
            dr.Close()
        End Try

    End Sub

    ''' <summary>
    ''' This clears the selection, then scans the grid rows and selects the first one whose Country
    ''' and Exchange match exactly; String.Compare without the ignore-case flag is case-sensitive,
    ''' unlike the default check in delete. If nothing matches, no row is selected. When
    ''' bMakeVisible is True, the match is scrolled to the top.
    ''' </summary>
    Private Sub SelectRow(sCountry As String, sExchange As String, bMakeVisible As Boolean)
        Dim iRow As Integer

        tdbExchanges.SelectedRows.Clear()
        For iRow = 0 To mdtExchanges.Rows.Count - 1
            If String.Compare(sCountry, tdbExchanges.Columns("Country").CellValue(iRow)) = 0 _
                AndAlso String.Compare(sExchange, tdbExchanges.Columns("Exchange").CellValue(iRow)) = 0 _
                Then
                If bMakeVisible Then tdbExchanges.FirstRow = iRow
                tdbExchanges.SelectedRows.Add(iRow)
                Exit For
            End If
        Next

    End Sub

End Class
