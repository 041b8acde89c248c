#Region "Imports"
Imports CallaRo

Imports PelviLix
Imports QuariRex
#End Region

''' <summary>
''' Panel listing the cash transactions (deposits, withdrawals, fees, interest) of one account at
''' a time. Written for this project from frmBrokerManager's calls and Handles clauses (no folder
''' holds it), as its siblings are built. A transaction is known by its number, its index in the
''' account's transactions (0 is the opening balance). Adding, editing and deleting are raised as
''' events; the host changes the account and hands it back through UpdateAccount.
''' </summary>
Partial Friend Class ctlCashTransactions
    Inherits CallaRo.ctlBase

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Event OnTransactionAdd(ByVal sAccountName As String)
    Friend Event OnTransactionEdit(ByVal sAccountName As String, ByVal nTransactionNumber As Integer)
    Friend Event OnTransactionDelete(ByVal sAccountName As String, ByVal nTransactionNumber As Integer)

    Private WithEvents moGridTransactions As PelviLix.CGrid

    Private mdtTransactions As DataTable
    Private mdvTransactions As DataView

    Private msAccountName As String
    Private mbVirtualBroker As Boolean

    Protected Overrides Sub TranslateForm()
        cmdAddTransaction.Text = TL("&Add")
        cmdEditTransaction.Text = TL("&Edit")
        cmdDeleteTransaction.Text = TL("&Delete")
        ttMain.SetToolTip(Me.tdbCashTransactions, TL("Cash Transactions"))
    End Sub

    Private Sub cmdAddTransaction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddTransaction.Click
        RaiseEvent OnTransactionAdd(msAccountName)
    End Sub

    Private Sub cmdEditTransaction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditTransaction.Click, tdbCashTransactions.DoubleClick
        Dim nTransactionNumber As Integer = SelectedTransaction()

        If nTransactionNumber >= 0 Then
            RaiseEvent OnTransactionEdit(msAccountName, nTransactionNumber)
        Else
            MsgBox(TL("Select a transaction to edit."), MsgBoxStyle.Information, TL("Edit Transaction"))
        End If
    End Sub

    Private Sub cmdDeleteTransaction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeleteTransaction.Click
        Dim nTransactionNumber As Integer = SelectedTransaction()

        If nTransactionNumber >= 0 Then
            RaiseEvent OnTransactionDelete(msAccountName, nTransactionNumber)
        Else
            MsgBox(TL("Select a transaction to delete."), MsgBoxStyle.Information, TL("Delete Transaction"))
        End If
    End Sub

    Private Sub moGridTransactions_SelectionChanged() Handles moGridTransactions.SelectionChanged
        cmdEditTransaction.Enabled = (tdbCashTransactions.SelectedRows.Count <> 0) And Not mbVirtualBroker
        cmdDeleteTransaction.Enabled = (tdbCashTransactions.SelectedRows.Count <> 0) And Not mbVirtualBroker
    End Sub

    Private Sub tdbCashTransactions_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles tdbCashTransactions.FormatText
        If e.Row < 0 Or e.Row >= mdvTransactions.Count Then Exit Sub

        If StrComp(e.Column.DataField, "Type", CompareMethod.Text) = 0 Then
            e.Value = CAccountUtils.TransactionTypeToString(CType(CInt(mdvTransactions(e.Row)("Type")), CallaRo.IAccount.enuTransactionType))
        End If
    End Sub

    ''' <summary>The number of the selected transaction, or -1.</summary>
    Private Function SelectedTransaction() As Integer
        If tdbCashTransactions.SelectedRows.Count <= 0 Then Return -1

        Dim nRow As Integer = tdbCashTransactions.SelectedRows(0)
        If nRow < 0 Or nRow >= mdvTransactions.Count Then Return -1

        Return CInt(mdvTransactions(nRow)("Transaction Number"))
    End Function

    ''' <summary>
    ''' Must run before any other member: it creates the table and view and binds the grid.
    ''' </summary>
    Friend Sub Initialize(ByVal oINI As PelviLix.CIni, ByVal bVirtualBroker As Boolean)
        Dim anWidths() As Integer = {0, 0, 130, 100, 100, 200}

        mbVirtualBroker = bVirtualBroker

        mdtTransactions = New DataTable("CashTransactions")
        mdtTransactions.Columns.Add("Account Name", GetType(String))
        mdtTransactions.Columns.Add("Transaction Number", GetType(Integer))
        mdtTransactions.Columns.Add("Date", GetType(Date))
        mdtTransactions.Columns.Add("Type", GetType(Short))
        mdtTransactions.Columns.Add("Amount", GetType(Double))
        mdtTransactions.Columns.Add("Memo", GetType(String))
        mdtTransactions.PrimaryKey = New DataColumn() {mdtTransactions.Columns("Account Name"), mdtTransactions.Columns("Transaction Number")}

        mdvTransactions = New DataView(mdtTransactions)
        mdvTransactions.Sort = "[Transaction Number] Asc"

        PelviLix.CGrid.InitGrid(tdbCashTransactions)
        PelviLix.CGrid.LoadGrid(oINI, tdbCashTransactions, anWidths)
        moGridTransactions = New PelviLix.CGrid(tdbCashTransactions, PelviLix.CGrid.enuMultiSelect.SingleRowOnly, True)
        moGridTransactions.PageOneRow = True

        tdbCashTransactions.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.NoMarquee
        tdbCashTransactions.AllowSort = False
        tdbCashTransactions.SetDataBinding(mdvTransactions, "", True)
        tdbCashTransactions.Splits(0).DisplayColumns("Account Name").Visible = False
        tdbCashTransactions.Splits(0).DisplayColumns("Transaction Number").Visible = False
        tdbCashTransactions.Splits(0).DisplayColumns("Type").DataColumn.NumberFormat = "FormatText Event"
        tdbCashTransactions.Splits(0).DisplayColumns("Amount").DataColumn.NumberFormat = "Currency"

        cmdAddTransaction.Enabled = Not mbVirtualBroker
        cmdEditTransaction.Enabled = False
        cmdDeleteTransaction.Enabled = False
    End Sub

    Friend Sub Terminate(ByVal oINI As PelviLix.CIni)
        PelviLix.CGrid.SaveGrid(oINI, tdbCashTransactions)

        mdtTransactions.Dispose()
        mdvTransactions.Dispose()
        mdtTransactions = Nothing
        mdvTransactions = Nothing
        moGridTransactions = Nothing
    End Sub

    ''' <summary>
    ''' Shows the account's transactions, read afresh from the account.
    ''' </summary>
    Friend Sub ChangeAccount(ByVal oAccount As CallaRo.IAccount)
        msAccountName = oAccount.AccountName
        UpdateAccount(oAccount)
        mdvTransactions.RowFilter = "[Account Name] = '" & SQLFixup(msAccountName) & "'"
        moGridTransactions.SelectRow(-1)
    End Sub

    ''' <summary>
    ''' Replaces the rows of the account's transactions with those it holds now.
    ''' </summary>
    Friend Sub UpdateAccount(ByVal oAccount As CallaRo.IAccount)
        RemoveByAccount(oAccount.AccountName)

        For nTransaction As Integer = 0 To oAccount.NumTransactions - 1
            Dim tTransaction As CallaRo.IAccount.TypeAccountTransaction = oAccount.Transaction(nTransaction)
            Dim drTransaction As DataRow = mdtTransactions.NewRow
            drTransaction("Account Name") = oAccount.AccountName
            drTransaction("Transaction Number") = nTransaction
            drTransaction("Date") = tTransaction.dTransDate
            drTransaction("Type") = tTransaction.nTransType
            drTransaction("Amount") = tTransaction.dAmount
            drTransaction("Memo") = tTransaction.sMemo
            mdtTransactions.Rows.Add(drTransaction)
        Next
    End Sub

    Friend Sub RemoveByAccount(ByVal sAccountName As String)
        Dim dvTransactions As New DataView(mdtTransactions)

        dvTransactions.RowFilter = "[Account Name] = '" & SQLFixup(sAccountName) & "'"
        While dvTransactions.Count > 0
            dvTransactions.Delete(0)
        End While
        mdtTransactions.AcceptChanges()
    End Sub

End Class
