' Lists shared strategies from a DataTable supplied by the caller and lets the user delete the
' selected one. Initialize must be called first: it stores the admin flag, binds the table through
' a DataView, sets up the grid from the INI layout and selects the first row. The Delete button is
' enabled only when the selected row's CustNum equals the current customer number or the user is
' an admin. That check runs again on every selection change and after each delete, and the column
' layout is saved when the form closes.
Imports System.ComponentModel
Imports CallaRo
Imports PelviLix

Public Class frmUserSharedStrategies

#Region " Windows Form Designer generated code "

    Private WithEvents moGridStrategies As CGrid
    'Our datatable and dataview
    Private mdtStrategies As DataTable
    Private mdvStrategies As DataView
    Private mbAdmin As Boolean
    Private mbInitializing As Boolean

#End Region

    ''' <summary>
    ''' The admin flag is stored before loading because LoadStrategiesGridData uses it to set the
    ''' Delete button.
    ''' </summary>
    Public Sub Initialize(dtStrategies As DataTable, bAdmin As Boolean)
        mbAdmin = bAdmin
        LoadStrategiesGridData(dtStrategies)
    End Sub

    ''' <summary>
    ''' Reads the current row's CustNum column, which is hidden from view but still bound to the
    ''' data.
    ''' </summary>
    Public Function SelectedCustNum() As Integer
        SelectedCustNum = tdbStrategies(tdbStrategies.Row, "CustNum")
    End Function

    Public Function SelectedStrategy() As String
        SelectedStrategy = tdbStrategies(tdbStrategies.Row, "Name")
    End Function

    Private Sub InitializeStrategiesGrid(ByVal oINI As CIni)

        'dim the column widths array
        Dim aiCols() As Integer = {0, 0, 80, 90, 65, 50, 50, 30, 50, 50, 40, 40, 40, 40, 40, 45, 40, 40, 40, 40, 45, 55, 55, 55, 200, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50, 50}

        CGrid.InitGrid(tdbStrategies)
        'load the grid
        CGrid.LoadGrid(oINI, tdbStrategies, aiCols)

        moGridStrategies = New CGrid(tdbStrategies, CGrid.enuMultiSelect.miSimple_MS, True)
        moGridStrategies.PageOneRow = True

        tdbStrategies.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbStrategies.AllowColSelect = False
        tdbStrategies.AllowUpdate = False
        tdbStrategies.FetchRowStyles = False
        tdbStrategies.CellTips = C1.Win.C1TrueDBGrid.CellTipEnum.Floating

        ' These hidden columns still feed SelectedCustNum and the delete call, so they must stay
        ' in the data source.
        tdbStrategies.Splits(0).DisplayColumns("CustNum").Visible = False
        tdbStrategies.Splits(0).DisplayColumns("StrategyId").Visible = False

    End Sub

    Private Sub LoadStrategiesGridData(dtStrategies As DataTable)
        mdtStrategies = dtStrategies
        mdvStrategies = New DataView(mdtStrategies)
        tdbStrategies.DataSource = mdvStrategies

        InitializeStrategiesGrid(modUtilityMain.goGlobals.goIni)

        ' Selecting row 0 gives SelectedCustNum a current row for the button check that follows.
        tdbStrategies.Row = 0
        tdbStrategies.SelectedRows.Add(0)
        cmdDelete.Enabled = goSecurity.CustomerNumber = SelectedCustNum() OrElse mbAdmin
    End Sub

    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click

        ' Entitlement is checked again here, not just through the button's enabled state.
        If goSecurity.CustomerNumber <> SelectedCustNum() AndAlso Not mbAdmin Then
            MessageBox.Show(TL("Not entitled to delete a strategy."), "Delete Strategy Denied", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If MessageBox.Show(TL("Are you sure you want to delete %1 strategy?", tdbStrategies(tdbStrategies.Row, "Name")), "Delete Strategy?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Exit Sub
        ' The grid row is removed only when the delete call returns True, so a failed delete
        ' leaves the list as it was.
        If Not goStrategyRunnerManager.DeleteUserSharedStrategy(tdbStrategies(tdbStrategies.Row, "StrategyId")) Then Exit Sub

        tdbStrategies.Delete()
        If tdbStrategies.RowCount > 0 Then
            ' Moves to the row above, so deleting row 3 selects row 2, and deleting row 0 keeps
            ' row 0.
            tdbStrategies.Row = If(tdbStrategies.Row > 0, tdbStrategies.Row - 1, 0)
            tdbStrategies.SelectedRows.Add(tdbStrategies.Row)
            cmdDelete.Enabled = goSecurity.CustomerNumber = SelectedCustNum() OrElse mbAdmin
        Else
            ' With no rows left there is no current row to check, so the button is disabled.
            cmdDelete.Enabled = False
        End If
    End Sub

    Protected Overrides Sub TranslateForm()

        Text = TL("Shared Strategies")

    End Sub

    Private Sub tdbStrategies_SelChange(sender As Object, e As C1.Win.C1TrueDBGrid.CancelEventArgs) Handles tdbStrategies.SelChange
        cmdDelete.Enabled = goSecurity.CustomerNumber = SelectedCustNum() OrElse mbAdmin
    End Sub

    Private Sub frmUserSharedStrategies_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        'save grid columns
        If goGlobals.goIni IsNot Nothing Then CGrid.SaveGrid(goGlobals.goIni, tdbStrategies)
    End Sub

    Private Sub tdbStrategies_FetchCellTips(sender As Object, e As C1.Win.C1TrueDBGrid.FetchCellTipsEventArgs) Handles tdbStrategies.FetchCellTips
        ' Any column whose name contains NOTES, in any case, shows its full cell text as a
        ' floating tip.
        If e.Column.Name.ToUpper.Contains("NOTES") Then e.CellTip = tdbStrategies(e.Row, e.ColIndex)
    End Sub

End Class
