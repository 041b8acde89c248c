' Caches, per broker and per account, EliteAccount settings kept in a settings table of the
' brokerage database, reading and writing them through CIni. Each method first prefixes the broker
' name with "EliteTrader_" to form the cache key, and the settings section adds a further
' "TradeProcessor_" prefix. The default property loads an account on its first read and writes
' through on assignment. CheckSendTrades and IsTradeViewAccount consult only the cache, so they
' report False for any account the default property has not yet read or set.
Imports COTUtility
Imports PelviLix
Imports QuariRex

Friend Class CEliteAccountManager

#Region "Member Variables"

    ''' <summary>
    ''' Outer key is the prefixed broker name and inner key the account name; both lists ignore case
    ''' under the current culture, so "b1" and "B1" share one entry.
    ''' </summary>
    Private mcolSend As SortedList(Of String, SortedList(Of String, EliteAccount))

#End Region

    Public Sub New()
        MyBase.New()

        mcolSend = New SortedList(Of String, SortedList(Of String, EliteAccount))(StringComparer.CurrentCultureIgnoreCase)
    End Sub
    Friend Function CheckSendTrades(ByVal sBroker As String, ByVal sAccountName As String) As Boolean
        ' The prefix must match the one the default property adds, or the cache lookup misses and
        ' False is returned.
        sBroker = "EliteTrader_" & sBroker
        If Not mcolSend.ContainsKey(sBroker) Then Return False
        Dim rBrokerList As SortedList(Of String, EliteAccount) = mcolSend.Item(sBroker)
        Dim rEliteAcct As EliteAccount
        If Not rBrokerList.TryGetValue(sAccountName, rEliteAcct) Then Return False
        Return rEliteAcct.bSendTrades
    End Function
    Friend Function IsTradeViewAccount(ByVal sBroker As String, ByVal sAccountName As String) As Boolean
        sBroker = "EliteTrader_" & sBroker
        If Not mcolSend.ContainsKey(sBroker) Then Return False
        Dim rBrokerList As SortedList(Of String, EliteAccount) = mcolSend.Item(sBroker)
        Dim rEliteAcct As EliteAccount
        If Not rBrokerList.TryGetValue(sAccountName, rEliteAcct) Then Return False
        Return rEliteAcct.bTradeView
    End Function
    Default Friend Property SendTrades(ByVal sBroker As String, ByVal sAccountName As String) As EliteAccount
        Get
            Dim oIni As CIni
            Dim rEliteAcct As EliteAccount

            ' Example: broker "B1" and account "A1" give cache key "EliteTrader_B1", section
            ' "TradeProcessor_EliteTrader_B1" and settings keys "A1", "A1_EliteAccount",
            ' "A1_EliteAccountID" and "A1_TradeView".
            sBroker = "EliteTrader_" & sBroker
            If Not mcolSend.ContainsKey(sBroker) Then
                mcolSend.Add(sBroker, New SortedList(Of String, EliteAccount)(StringComparer.CurrentCultureIgnoreCase))
            End If
            Dim rBrokerList As SortedList(Of String, EliteAccount) = mcolSend.Item(sBroker)
            If Not rBrokerList.ContainsKey(sAccountName) Then
                oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
                Try
                ' Missing settings fall back to False for sending trades, "" for the account text
                ' and -1 for the account ID.
                rEliteAcct = Nothing
                rEliteAcct.bSendTrades = oIni.LoadData("TradeProcessor_" & sBroker, sAccountName, False)
                rEliteAcct.sEliteAccount = oIni.LoadData("TradeProcessor_" & sBroker, sAccountName & "_EliteAccount", "")
                rEliteAcct.nAccountID = oIni.LoadData("TradeProcessor_" & sBroker, sAccountName & "_EliteAccountID", -1)
                ' Must follow the line above, because the TradeView default is True only when the
                ' loaded account text starts with "TradeView_".
                rEliteAcct.bTradeView = oIni.LoadData("TradeProcessor_" & sBroker, sAccountName & "_TradeView", rEliteAcct.sEliteAccount.StartsWith("TradeView_"))
                ' The entry is cached only after all four reads succeed; if a read throws, nothing
                ' is cached and the Finally still disposes the CIni.
                rBrokerList.Add(sAccountName, rEliteAcct)
                Finally
                oIni.Dispose()
                End Try
            End If
            Return rBrokerList.Item(sAccountName)
        End Get
        Set(ByVal value As EliteAccount)
            Dim oIni As CIni
            sBroker = "EliteTrader_" & sBroker
            ' The store is written before the cache, so a failing save leaves the cached entry
            ' unchanged while the exception propagates.
            oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            Try
            oIni.SaveData("TradeProcessor_" & sBroker, sAccountName & "_TradeView", value.bTradeView)
            oIni.SaveData("TradeProcessor_" & sBroker, sAccountName, value.bSendTrades)
            oIni.SaveData("TradeProcessor_" & sBroker, sAccountName & "_EliteAccount", value.sEliteAccount)
            oIni.SaveData("TradeProcessor_" & sBroker, sAccountName & "_EliteAccountID", value.nAccountID)
            Finally
            oIni.Dispose()
            End Try
            If Not mcolSend.ContainsKey(sBroker) Then
                mcolSend.Add(sBroker, New SortedList(Of String, EliteAccount)(StringComparer.CurrentCultureIgnoreCase))
            End If
            Dim rBrokerList As SortedList(Of String, EliteAccount) = mcolSend.Item(sBroker)
            ' Indexer assignment adds the account or replaces its cached value.
            rBrokerList(sAccountName) = value
        End Set
    End Property

End Class
