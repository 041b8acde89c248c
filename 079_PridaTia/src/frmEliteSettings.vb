' Lists each account of the default broker with its Elite Trader strategy, its send flag and a
' hidden TradeView flag, lets the user edit them in a grid, and stores the result. DisplayForm
' builds a DataTable from the stored settings, keeps a copy as a load-time snapshot, binds a view
' of the table to the grid and shows the form modally. It returns True only when the dialog closes
' with OK. cmdOK_Click first runs ValidateOK, which compares rows with the snapshot and may ask
' for confirmation, and then saves rows whose strategy name is on the server list. The strategy ID
' and name arrays are kept in fields so that a chosen name can be mapped back to its ID by index.
Option Explicit On
Option Strict On

Imports CallaRo
Imports PelviLix
Imports QuariRex

Friend Class frmEliteSettings
    Inherits frmBase

    Private moGrid As CGrid
    ''' <summary>
    ''' Snapshot of the rows as loaded. ValidateOK reads it by row position to find accounts that
    ''' were sending and have changed.
    ''' </summary>
    Private mdtDataCopy As DataTable
    ''' <summary>
    ''' Parallel to masStrategyNames: the same index gives the ID and the name of one strategy.
    ''' </summary>
    Private manStrategyIDs() As Integer
    Private masStrategyNames() As String

    Friend Function DisplayForm(ByVal nStrategyCount As Integer, ByVal anStrategyIDs() As Integer, ByVal asStrategyNames() As String) As Boolean
        'size and display the form
        Dim dt As New DataTable
        Dim bSendTrades As Boolean
        Dim bTradeView As Boolean
        Dim sStrategyName As String
        Dim nStrategy As Integer
        ' One width for each column, in the order the columns are added below.
        Dim lDefaultWidths() As Integer = {0, 200, 200, 40, 0}

        manStrategyIDs = anStrategyIDs
        masStrategyNames = asStrategyNames
        If nStrategyCount = 0 Then
            MsgBox("No strategies found on the server for customer #" & goSecurity.CustomerNumber, MsgBoxStyle.Information, TL("Elite Trader"))
            Return False
        End If

        'create datatable that will be the source of the grid
        dt.Columns.Add("Broker", GetType(String))
        dt.Columns.Add("Account", GetType(String))
        dt.Columns.Add("ET Strategy", GetType(String))
        dt.Columns.Add("Send", GetType(Boolean))
        dt.Columns.Add("TradeView", GetType(Boolean))
        Dim myBrokerClient = goBrokerManager.DefaultBroker

        For Each oAccount As IAccount In myBrokerClient.AccountCollection.Accounts
            ' If the stored strategy ID is not a server ID, the row falls back to the first server
            ' strategy with sending off, so a stale strategy is never shown as active.
            bSendTrades = goBrokerManager.OTUtility.GetSendTradesToElite(myBrokerClient.Broker, oAccount.AccountName, sStrategyName, nStrategy, bTradeView)
            If Not anStrategyIDs.Contains(nStrategy) Then
                sStrategyName = asStrategyNames(0)
                bSendTrades = False
            End If
            dt.Rows.Add(New Object() {myBrokerClient.Broker, oAccount.AccountName, sStrategyName, bSendTrades, bTradeView})
        Next
        ' Taken before binding, so later edits in the grid do not change the snapshot.
        mdtDataCopy = dt.Copy
        Dim dv As New DataView(dt)
        moGrid = New CGrid(tdbSendTrades, CGrid.enuMultiSelect.None, False)
        moGrid.InitGrid(tdbSendTrades)
        tdbSendTrades.SetDataBinding(dv, String.Empty)

        'load previous settings
        Using oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            ' The saved layout is applied first, then the strategy dropdown and the column locks
            ' below are set on top of it.
            moGrid.LoadGrid(oIni, tdbSendTrades, lDefaultWidths)
            oIni.RestoreFormPosition(Me, Location, Size)
        End Using

        'add more info to the grid
        Dim oValue As C1.Win.C1TrueDBGrid.ValueItem
        tdbSendTrades.Columns("ET Strategy").ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox
        ' Reuses nStrategy as the loop counter. Display text and value are the same name, so the
        ' cell holds the name, which cmdOK_Click maps back to an ID.
        For nStrategy = 0 To nStrategyCount - 1
            oValue = New C1.Win.C1TrueDBGrid.ValueItem
            oValue.DisplayValue = asStrategyNames(nStrategy)
            oValue.Value = asStrategyNames(nStrategy)
            tdbSendTrades.Columns("ET Strategy").ValueItems.Values.Add(oValue)
        Next
        tdbSendTrades.Splits(0).DisplayColumns("ET Strategy").Button = True
        tdbSendTrades.Splits(0).DisplayColumns("Broker").Locked = True
        ' Every row comes from the default broker, so the column would repeat one value.
        tdbSendTrades.Splits(0).DisplayColumns("Broker").Visible = False
        tdbSendTrades.Splits(0).DisplayColumns("Account").Locked = True
        ' Hidden because tdbSendTrades_AfterColEdit sets it from the chosen strategy name.
        tdbSendTrades.Splits(0).DisplayColumns("TradeView").Visible = False

        'set the caption for the selected broker
        fraAccounts.Text = TL("Account Selection: %1", myBrokerClient.Name)

        'show the screen
        If ShowDialog() = Windows.Forms.DialogResult.OK Then
            Return True
        End If
    End Function

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        Dim dv As New DataView
        Dim nRowNo As Integer
        Dim dr As DataRowView
        Dim sBroker As String
        Dim sAccount As String
        Dim sStrategyName As String
        Dim nStrategyID As Integer
        Dim bSendTrades As Boolean
        Dim bTradeView As Boolean
        Dim oIni As CIni

        ' If validation fails, DialogResult is left unset and the dialog stays open for more
        ' edits.
        If Not ValidateOK() Then
            Exit Sub
        End If

        dv = CType(tdbSendTrades.DataSource, DataView)
        For nRowNo = 0 To dv.Count - 1
            dr = dv(nRowNo)
            'put data into objects
            sBroker = CType(dr("Broker"), String)
            sAccount = CType(dr("Account"), String)
            sStrategyName = CType(dr("ET Strategy"), String)
            bSendTrades = CType(dr("Send"), Boolean)
            bTradeView = CType(dr("TradeView"), Boolean)
            'only save stuff for strategies on the server so that the OT doesn't get mixed up
            If masStrategyNames.Contains(sStrategyName) Then
                nStrategyID = manStrategyIDs(Array.IndexOf(masStrategyNames, sStrategyName))
                goBrokerManager.OTUtility.SetSendTradesToElite(sBroker, sAccount, sStrategyName, nStrategyID, bSendTrades, bTradeView)
            End If
        Next

        'save screen position, etc
        oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        oIni.SaveFormPosition(Me, Name)
        CGrid.SaveGrid(oIni, tdbSendTrades)
        oIni.Dispose()

        'let the form know to save by returning OK
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Function ValidateOK() As Boolean
        'check if the form has sufficient info to be saved

        Dim dv As New DataView


        dv = CType(tdbSendTrades.DataSource, DataView)
        Dim dr As DataRowView
        Dim sBroker As String
        Dim sAccount As String
        Dim sStrategyName As String
        Dim bSendTrades As Boolean

        For nRowNo = 0 To dv.Count - 1
            dr = dv(nRowNo)
            'put data into objects
            sBroker = CType(dr("Broker"), String)
            sAccount = CType(dr("Account"), String)
            sStrategyName = CType(dr("ET Strategy"), String)
            bSendTrades = CType(dr("Send"), Boolean)
            ' Rows are matched against the snapshot from load by their position in the table, so
            ' sorting the view does not change which snapshot row is used.
            If CType(mdtDataCopy.Rows(dv.Table.Rows.IndexOf(dr.Row))("Send"), Boolean) Then
                ' Turning Send off or choosing a different strategy both count as a change. The
                ' names are compared ignoring case.
                If Not bSendTrades OrElse String.Compare(sStrategyName, CType(mdtDataCopy.Rows(dv.Table.Rows.IndexOf(dr.Row))("ET Strategy"), String), True) <> 0 Then
                    'changing the strategy with open positions will cause them to be closed on the ET server when we reconnect
                    'see if we have open positions. if we do ask to disconnect
                    Dim oBrokerClient = goBrokerManager.BrokerClients.Client(sBroker)
                    If oBrokerClient IsNot Nothing Then
                        Dim oPositions = oBrokerClient.OpenPositionCollection.PositionsByAccount(sAccount)
                        If oPositions IsNot Nothing AndAlso oPositions.Count > 0 Then
                            ' The first changed account with open positions decides the result.
                            ' Yes accepts without checking the remaining rows, and No blocks the
                            ' save.
                            If CFormUtils.TopMostMessageBox(TL("Any changes to your open positions will cause the positions to be closed in Elite Trader upon reconnection. \nAre you sure you want to disconnect from Elite Trader now?"), TL("Disconnect from Elite Trader"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                                Return True
                            Else
                                Return False
                            End If
                        End If
                    End If
                End If
            End If

        Next
        ' Reached when no changed account has open positions or its broker client is not found.
        Return True
    End Function

    ''' <summary>
    ''' Sets the button captions and tooltips through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        ToolTip1.SetToolTip(tdbSendTrades, TL("Select the accounts to send trades to Elite Trader."))
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel the changes."))
    End Sub

    Private Sub tdbSendTrades_AfterColEdit(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbSendTrades.AfterColEdit

        If e.Column.Name = "ET Strategy" Then
            ' Example: choosing "TradeView Alpha" sets the flag to True, and any name not starting
            ' with "TradeView" (case-sensitive) sets it to False.
            tdbSendTrades.Item(tdbSendTrades.Row, "TradeView") = CStr(tdbSendTrades.Item(tdbSendTrades.Row, e.ColIndex)).StartsWith("TradeView")
        End If

    End Sub
End Class
