' A settings form for a shared strategy. On load it shows the internal-only checkbox only to
' authorized users, sets the type and direction combos to their first entries and fills the
' symbol-list combo. Initialize sets the strategy name and code lists from the caller's sets.
' GetSelectedSymbolList returns the chosen list's caption and whether it counts as custom.
Imports PelviLix

Public Class frmShareStrategySettings

    Private msPrevServerSystemName As String

    Private Sub frmShareStrategySettings_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

        Dim dtFromDate As Date = Date.Now.AddYears(-1)

        chkInternalOnly.Visible = goSecurity.AuthorizedDalrizaInternal()
        ' The form widens by the checkbox width less 10 only when the checkbox is shown.
        If goSecurity.AuthorizedDalrizaInternal() Then Me.Width += (chkInternalOnly.Width - 10)

        cmbSystemType.SelectedIndex = 0
        cmbSystemDirection.SelectedIndex = 0
        ' This keeps whatever name the box holds at load time, such as the one Initialize set if
        ' it ran first.
        msPrevServerSystemName = txtServerStrategyName.Text
        Me.InitializeSymbolLists()

    End Sub

    Public Sub Initialize(ByVal sSystemName As String, ByVal colIndicatorsUsed As HashSet(Of String), ByVal colSystemsUsed As HashSet(Of String), ByVal colStopsUsed As HashSet(Of String))
        txtServerStrategyName.Text = sSystemName
        ' The fourth code list always gets a new empty set.
        ctlOmniLanguageCode.PopulateVBACodeLists(colIndicatorsUsed, colSystemsUsed, colStopsUsed, New HashSet(Of String), True)
    End Sub

    Public Sub GetSelectedSymbolList(ByRef sListDesc As String, ByRef bCustomList As Boolean)
        Dim oItem As ListItem
        oItem = cmbSymbolList.Items(cmbSymbolList.SelectedIndex)
        sListDesc = oItem.sCaption
        ' Items tagged -1 (Custom List, Futures, Forex, Non-US) count as custom, and the index
        ' lists tagged 0 do not.
        bCustomList = CInt(oItem.oData) < 0
    End Sub

    Private Sub InitializeSymbolLists()
        cmbSymbolList.Items.Clear()
        cmbSymbolList.Items.Add(New ListItem(-1, "Custom List"))
        cmbSymbolList.Items.Add(New ListItem(0, "SP100"))
        cmbSymbolList.Items.Add(New ListItem(0, "SP500"))
        cmbSymbolList.Items.Add(New ListItem(0, "SP400"))
        cmbSymbolList.Items.Add(New ListItem(0, "SP600"))
        cmbSymbolList.Items.Add(New ListItem(0, "All Optionable US Stocks"))
        cmbSymbolList.Items.Add(New ListItem(0, "US Stocks With Weekly Options"))
        cmbSymbolList.Items.Add(New ListItem(0, "NASDAQ 100"))
        cmbSymbolList.Items.Add(New ListItem(0, "Russell 1000"))
        cmbSymbolList.Items.Add(New ListItem(0, "Russell 2000"))
        cmbSymbolList.Items.Add(New ListItem(0, "Russell 3000"))
        cmbSymbolList.Items.Add(New ListItem(0, "Dow 30"))
        cmbSymbolList.Items.Add(New ListItem(-1, "Futures"))
        cmbSymbolList.Items.Add(New ListItem(-1, "Forex"))
        cmbSymbolList.Items.Add(New ListItem(-1, "Non-US"))
        cmbSymbolList.SelectedIndex = 0
    End Sub

End Class
