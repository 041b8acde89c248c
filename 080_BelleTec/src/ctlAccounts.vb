#Region "Imports"
Imports CallaRo

Imports PelviLix
#End Region

''' <summary>
''' Panel showing the selected account: its name, number, type and balances. Written for this
''' project from frmBrokerManager's calls and Handles clauses (no folder holds it), as its siblings
''' are built. Adding, editing, removing and importing accounts are raised as events; the host
''' changes the accounts and reports back through UpdateAccount.
''' </summary>
Partial Friend Class ctlAccounts
    Inherits CallaRo.ctlBase

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Event OnAccountAdd()
    Friend Event OnAccountEdit(ByVal sAccountName As String)
    Friend Event OnAccountRemove(ByVal sAccountName As String)
    Friend Event OnAccountImport(ByVal sAccountName As String)

    Private mdtAccount As DataTable
    Private msAccountName As String

    Protected Overrides Sub TranslateForm()
        cmdAddAccount.Text = TL("&Add Account")
        cmdEditAccount.Text = TL("&Edit Account")
        cmdDeleteAccount.Text = TL("&Delete Account")
        cmdImportAccount.Text = TL("&Import")
        ttMain.SetToolTip(Me.tdbAccount, TL("Account"))
    End Sub

    ''' <summary>The name of the account shown.</summary>
    Friend ReadOnly Property AccountName() As String
        Get
            Return msAccountName
        End Get
    End Property

    Private Sub cmdAddAccount_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddAccount.Click
        RaiseEvent OnAccountAdd()
    End Sub

    Private Sub cmdEditAccount_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditAccount.Click
        If msAccountName Is Nothing Then Exit Sub
        RaiseEvent OnAccountEdit(msAccountName)
    End Sub

    Private Sub cmdDeleteAccount_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeleteAccount.Click
        If msAccountName Is Nothing Then Exit Sub
        RaiseEvent OnAccountRemove(msAccountName)
    End Sub

    Private Sub cmdImportAccount_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdImportAccount.Click
        If msAccountName Is Nothing Then Exit Sub
        RaiseEvent OnAccountImport(msAccountName)
    End Sub

    ''' <summary>
    ''' Accounts of a virtual broker or of a live broker (Transcend, GX/IB, TradeKing) are the
    ''' broker's own: they are shown and edited here, not added, removed or imported.
    ''' </summary>
    Friend Sub Initialize(ByVal bVirtualBroker As Boolean, ByVal bTranscend As Boolean, ByVal bGXIB As Boolean, ByVal bTradeKing As Boolean)
        Dim bOwnAccounts As Boolean = Not (bVirtualBroker Or bTranscend Or bGXIB Or bTradeKing)

        mdtAccount = New DataTable("Account")
        mdtAccount.Columns.Add("Item", GetType(String))
        mdtAccount.Columns.Add("Value", GetType(String))

        PelviLix.CGrid.InitGrid(tdbAccount)
        tdbAccount.SetDataBinding(mdtAccount, "", True)
        tdbAccount.Splits(0).DisplayColumns("Item").Width = 160

        cmdAddAccount.Visible = bOwnAccounts
        cmdDeleteAccount.Visible = bOwnAccounts
        cmdImportAccount.Visible = bOwnAccounts
    End Sub

    Friend Sub EnableDelete(ByVal bEnable As Boolean)
        cmdDeleteAccount.Enabled = bEnable
    End Sub

    Friend Sub ChangeAccount(ByVal oAccount As IAccount)
        msAccountName = oAccount.AccountName
        UpdateAccount(oAccount)
    End Sub

    ''' <summary>
    ''' Shows the account's details and balances as it holds them now.
    ''' </summary>
    Friend Sub UpdateAccount(ByVal oAccount As IAccount)
        mdtAccount.Rows.Clear()
        mdtAccount.Rows.Add(TL("Name"), oAccount.AccountName)
        mdtAccount.Rows.Add(TL("Number"), oAccount.AccountNumber)
        mdtAccount.Rows.Add(TL("Type"), CStr(IIf(oAccount.AccountType = IAccount.enuAccountType.enuCash, TL("Cash"), IIf(oAccount.AccountType = IAccount.enuAccountType.enuMargin, TL("Margin"), TL("Simulation")))))
        mdtAccount.Rows.Add(TL("Default Account"), CStr(IIf(oAccount.DefaultAccount, TL("Yes"), TL("No"))))
        mdtAccount.Rows.Add(TL("Opening Balance"), Format(oAccount.OpeningBalance, "$#,##0.00"))
        mdtAccount.Rows.Add(TL("Cash"), Format(oAccount.CurrentCash, "$#,##0.00"))
        mdtAccount.Rows.Add(TL("Buying Power"), Format(oAccount.CurrentBP, "$#,##0.00"))
        mdtAccount.Rows.Add(TL("Equity"), Format(oAccount.CurrentEquity, "$#,##0.00"))
        mdtAccount.Rows.Add(TL("Margin"), Format(oAccount.Margin, "$#,##0.00"))
        mdtAccount.Rows.Add(TL("Long Positions"), Format(oAccount.LongPositionsValue, "$#,##0.00"))
        mdtAccount.Rows.Add(TL("Short Positions"), Format(oAccount.ShortPositionsValue, "$#,##0.00"))
        mdtAccount.Rows.Add(TL("Realized P/L"), Format(oAccount.RealizedPL, "$#,##0.00"))
        mdtAccount.Rows.Add(TL("Unrealized P/L"), Format(oAccount.UnrealizedPL, "$#,##0.00"))
    End Sub

End Class
