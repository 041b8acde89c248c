Imports CallaRo
Imports CallaRo.modLocalize
Imports PelviLix.modCommGlobal

''' <summary>
''' The brokerage settings (CBrokerSettings.EditSettings): the broker accounts of the Brokers table,
''' added with frmBrokerAdd, edited with frmBrokerUpdate or deleted, and the three brokerage
''' options. The rows are edited in the table the settings hand in; the user ID and password are
''' kept as GetBrokerInfo reads them (TripleDES, then Base64). The form was in no folder and is
''' written for this project from the calls of CBrokerSettings and the two account dialogs.
''' </summary>
Friend Class frmBrokerageSettings

    Private mcolBrokers As IBrokerClientCollection
    Private mcolForexSpotCodes As SortedList
    Private mcolForexContributors As SortedList
    Private mdtBrokers As DataTable

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Brokerage Settings")
        lblBrokers.Text = TL("Broker accounts:")
        cmdAdd.Text = TL("&Add...")
        cmdUpdate.Text = TL("&Update...")
        cmdDelete.Text = TL("&Delete")
        chkAutoEnter.Text = TL("Automatically enter trades")
        chkAutoConnect.Text = TL("Connect to the default broker on startup")
        chkIgnorePaperWarnings.Text = TL("Ignore paper broker warnings")
        cmdOK.Text = TL("OK")
        cmdCancel.Text = TL("Cancel")
    End Sub

    Friend Sub Initialize(ByVal colBrokers As IBrokerClientCollection, ByVal colForexSpotCodes As SortedList, ByVal colForexContributors As SortedList,
                          ByVal dtBrokers As DataTable, ByVal bAutoEnter As Boolean, ByVal bAutoConnect As Boolean, ByVal bIgnorePaperBrokerWarnings As Boolean)
        mcolBrokers = colBrokers
        mcolForexSpotCodes = colForexSpotCodes
        mcolForexContributors = colForexContributors
        mdtBrokers = dtBrokers
        chkAutoEnter.Checked = bAutoEnter
        chkAutoConnect.Checked = bAutoConnect
        chkIgnorePaperWarnings.Checked = bIgnorePaperBrokerWarnings
        FillList()
    End Sub

    Friend Sub GetValues(ByVal dtBrokers As DataTable, ByRef bAutoEnter As Boolean, ByRef bAutoConnect As Boolean, ByRef bIgnorePaperBrokerWarnings As Boolean)
        bAutoEnter = chkAutoEnter.Checked
        bAutoConnect = chkAutoConnect.Checked
        bIgnorePaperBrokerWarnings = chkIgnorePaperWarnings.Checked
    End Sub

    ' One line a broker account: its name and its broker
    Private Sub FillList()
        lstBrokers.Items.Clear()
        For Each oRow As DataRow In mdtBrokers.Rows
            lstBrokers.Items.Add(CStr(oRow("Name")) & " (" & CStr(oRow("Broker")) & ")")
        Next
        cmdUpdate.Enabled = mdtBrokers.Rows.Count > 0
        cmdDelete.Enabled = mdtBrokers.Rows.Count > 0
        If mdtBrokers.Rows.Count > 0 Then lstBrokers.SelectedIndex = 0
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAdd.Click
        Dim sBroker As String = "", sName As String = "", sUserID As String = "", sPassword As String = "", sHost As String = ""
        Dim nPort As Integer, nClientID As Integer, nTimeout As Integer, fMaxLeverage As Single, bPreviewOrders As Boolean
        Dim sConsumerKey As String = "", sConsumerSecret As String = "", sOAuthToken As String = "", sOAuthTokenSecret As String = ""
        Dim sForexSpotCode As String = "Default", sForexContributor As String = "Default", sPrimaryExchange As String = "", sDefaultCurrency As String = ""

        Using oDialog As New frmBrokerAdd
            oDialog.Initialize(mcolBrokers, mcolForexSpotCodes, mcolForexContributors, mdtBrokers, "", "")
            If oDialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            oDialog.GetValues(sBroker, sName, sUserID, sPassword, sHost, nPort, nClientID, nTimeout, sConsumerKey, sConsumerSecret, sOAuthToken, sOAuthTokenSecret,
                              bPreviewOrders, fMaxLeverage, sForexSpotCode, sForexContributor, sPrimaryExchange, sDefaultCurrency)
        End Using
        Dim oRow As DataRow = mdtBrokers.NewRow()
        oRow("Name") = sName
        oRow("Broker") = sBroker
        oRow("Default") = False
        SetRow(oRow, sUserID, sPassword, sHost, nPort, nClientID, nTimeout, fMaxLeverage, sForexSpotCode, sForexContributor, sPrimaryExchange, sDefaultCurrency)
        mdtBrokers.Rows.Add(oRow)
        FillList()
        lstBrokers.SelectedIndex = mdtBrokers.Rows.Count - 1
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdate.Click, lstBrokers.DoubleClick
        If lstBrokers.SelectedIndex < 0 Then Exit Sub
        Dim oRow As DataRow = mdtBrokers.Rows(lstBrokers.SelectedIndex)
        Dim sBroker As String = CStr(oRow("Broker"))
        Dim oClient As IBrokerClient = mcolBrokers(sBroker)
        Dim sUserID As String = PelviLix.DecryptTripleDES(Convert.FromBase64String(CStr(oRow("UserID"))))
        Dim sPassword As String = PelviLix.DecryptTripleDES(Convert.FromBase64String(CStr(oRow("Password"))))
        Dim sHost As String = CStr(oRow("Host")), nPort As Integer = CInt(oRow("Port")), nClientID As Integer = CInt(oRow("ClientID")), nTimeout As Integer = CInt(oRow("Timeout"))
        Dim fMaxLeverage As Single = CSng(oRow("MaxLeverage")), bPreviewOrders As Boolean
        Dim sConsumerKey As String = "", sConsumerSecret As String = "", sOAuthToken As String = "", sOAuthTokenSecret As String = ""
        Dim sForexSpotCode As String = CStr(oRow("ForexSpotCode")), sForexContributor As String = CStr(oRow("ForexContributor"))
        Dim sPrimaryExchange As String = CStr(oRow("PrimaryExchange")), sDefaultCurrency As String = CStr(oRow("DefaultCurrency"))

        Using oDialog As New frmBrokerUpdate
            oDialog.Initialize(sBroker, CStr(oRow("Name")), oClient IsNot Nothing AndAlso oClient.UsesSeperateHost, oClient IsNot Nothing AndAlso oClient.UsesForexTranslation,
                               sUserID, sPassword, sHost, nPort, nClientID, nTimeout, sConsumerKey, sConsumerSecret, sOAuthToken, sOAuthTokenSecret, bPreviewOrders,
                               fMaxLeverage, sForexSpotCode, sForexContributor, mcolForexSpotCodes, mcolForexContributors, mdtBrokers, sPrimaryExchange, sDefaultCurrency)
            If oDialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            oDialog.GetValues(sUserID, sPassword, sHost, nPort, nClientID, nTimeout, sConsumerKey, sConsumerSecret, sOAuthToken, sOAuthTokenSecret,
                              bPreviewOrders, fMaxLeverage, sForexSpotCode, sForexContributor, sPrimaryExchange, sDefaultCurrency)
        End Using
        SetRow(oRow, sUserID, sPassword, sHost, nPort, nClientID, nTimeout, fMaxLeverage, sForexSpotCode, sForexContributor, sPrimaryExchange, sDefaultCurrency)
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        If lstBrokers.SelectedIndex < 0 Then Exit Sub
        mdtBrokers.Rows.RemoveAt(lstBrokers.SelectedIndex)
        FillList()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ' The account's connection settings, its user ID and password encoded as GetBrokerInfo decodes them
    Private Shared Sub SetRow(ByVal oRow As DataRow, ByVal sUserID As String, ByVal sPassword As String, ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer,
                              ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String,
                              ByVal sPrimaryExchange As String, ByVal sDefaultCurrency As String)
        oRow("UserID") = Convert.ToBase64String(EncryptTripleDES(sUserID))
        oRow("Password") = Convert.ToBase64String(EncryptTripleDES(sPassword))
        oRow("Host") = sHost
        oRow("Port") = nPort
        oRow("ClientID") = nClientID
        oRow("Timeout") = nTimeout
        oRow("MaxLeverage") = fMaxLeverage
        oRow("ForexSpotCode") = sForexSpotCode
        oRow("ForexContributor") = sForexContributor
        oRow("PrimaryExchange") = sPrimaryExchange
        oRow("DefaultCurrency") = sDefaultCurrency
    End Sub

End Class
