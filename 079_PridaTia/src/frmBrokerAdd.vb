' Modal dialog that collects the settings for a new broker account. The caller passes the broker
' clients, a table of existing accounts and the exchange and currency values to Initialize, then
' shows the form. Choosing a broker in the list changes which inputs are enabled or visible. Add
' or Enter run ValidateInput and close with OK only when it returns True; Cancel closes with
' Cancel. After an OK result the caller reads the entries back through GetValues, which relies on
' that validation having already run.
Imports CallaRo
Imports CallaRo.modLocalize
Imports PelviLix.modUtilityMain
Imports PelviLix.modDBUtils
Friend Class frmBrokerAdd
    Inherits frmBase
    ''' <summary>
    ''' Broker clients supplied by Initialize; looked up by broker name to get the UsesSeperateHost
    ''' and UsesForexTranslation flags.
    ''' </summary>
    Dim mcolBrokers As IBrokerClientCollection
    Dim mcolForexSpotCodes As SortedList
    Dim mcolForexContributors As SortedList
    ''' <summary>
    ''' Existing broker accounts; ValidateInput filters it to reject a duplicate Name, or a
    ''' duplicate Port for the same broker.
    ''' </summary>
    Dim mdtBrokers As DataTable

    ''' <summary>
    ''' Sets every caption and tooltip through TL so the dialog shows in the current language; TL
    ''' also fills %1/%2 placeholders in the validation messages below.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        Me.Text = TL("Add Broker Account")
        Me.lblBroker.Text = TL("Broker:")
        Me.lblUserID.Text = TL("User ID:")
        Me.lblPassword.Text = TL("Password:")
        Me.lblHost.Text = TL("Host:")
        Me.lblPort.Text = TL("Port:")
        Me.lblClientID.Text = TL("Client ID:")
        Me.lblTimeout.Text = TL("Timeout:")
        Me.lblMaxLeverage.Text = TL("Max Leverage:")
        Me.lblTimesEquity.Text = TL("Percent x Equity.")
        Me.lblSpecialNote.Text = TL("Note: The Max Leverage setting only takes into account the allocation of open positions at the time a Trade Plan is created (automated or manual).")
        Me.cmdCancel.Text = TL("&Cancel")
        Me.cmdAdd.Text = TL("&Add")
        Me.ttMain.SetToolTip(Me.lstBrokers, TL("Available brokers to choose from."))
        Me.ttMain.SetToolTip(Me.txtName, TL("Broker account identifier (i.e. Account Number)"))
        Me.ttMain.SetToolTip(Me.txtUserID, TL("User ID needed to log into broker."))
        Me.ttMain.SetToolTip(Me.txtPassword, TL("Password needed to log into broker."))
        Me.ttMain.SetToolTip(Me.txtHost, TL("The IP Address of computer running the host brokerage application."))
        Me.ttMain.SetToolTip(Me.txtPort, TL("The port number to use to connect to host brokerage application."))
        Me.ttMain.SetToolTip(Me.txtClientID, TL("The Client ID to identify your connection to host brokerage application."))
        Me.ttMain.SetToolTip(Me.txtTimeout, TL("Connection timeout setting in seconds."))
        Me.ttMain.SetToolTip(Me.txtMaxLeverage, TL("Maximum percentage of cash allocated to new positions to prevent margin calls."))
        Me.ttMain.SetToolTip(Me.cmdCancel, TL("Cancel the setting up of a broker."))
        Me.ttMain.SetToolTip(Me.cmdAdd, TL("Add the setting up of a broker."))

    End Sub

    Private Sub frmBrokerAdd_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' Re-applies the layout for the current selection each time the form is activated. This
        ' can overwrite the exchange and currency values set in Initialize: they are cleared for
        ' brokers other than the matching one, and filled with defaults when empty.
        lstBrokers_SelectedIndexChanged(Nothing, Nothing)

    End Sub

    Private Sub frmBrokerAdd_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' if we get Enter/Return key hit
        If e.KeyCode = Keys.Return Then
            ' close out this dialog as if OK was hit by user
            If ValidateInput() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    ''' <summary>
    ''' Closes with OK only after ValidateInput passes; on failure the message has already been
    ''' shown and the dialog stays open.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click

        If ValidateInput() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Shapes the form for the selected broker. A broker that uses a separate host gets Host, Port
    ''' and Client ID enabled and User ID and Password disabled; other brokers get the reverse. The
    ''' broker matched by the name literal shows its four credential boxes in place of Host, Port,
    ''' Client ID and Timeout.
    ''' </summary>
    Private Sub lstBrokers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstBrokers.SelectedIndexChanged

        Dim sBroker As String
        Dim bSeperateHost As Boolean
        Dim bIsTradeKing As Boolean

        sBroker = CStr(lstBrokers.Items(lstBrokers.SelectedIndex))

        ' The name shown in the list is used as the key into the client collection, so list text
        ' and client names must match.
        bSeperateHost = mcolBrokers.Client(sBroker).UsesSeperateHost
        bIsTradeKing = (String.Compare(sBroker, "TradeKing", True) = 0)

        ' The preview checkbox sits where the forex frame is (placed there by Initialize), so
        ' exactly one of the two is visible.
        chkPreviewOrders.Visible = bIsTradeKing

        fraForexTranslation.Visible = bIsTradeKing = False
        txtUserID.Enabled = bSeperateHost = False
        lblUserID.Enabled = txtUserID.Enabled
        txtPassword.Enabled = bSeperateHost = False
        lblPassword.Enabled = txtPassword.Enabled
        txtHost.Enabled = bSeperateHost
        lblHost.Enabled = txtHost.Enabled
        txtPort.Enabled = bSeperateHost
        lblPort.Enabled = txtPort.Enabled
        txtClientID.Enabled = bSeperateHost
        lblClientID.Enabled = txtClientID.Enabled

        ' The four label/text pairs below swap in pairs: each alternate credential control is
        ' visible exactly when the original it overlays is hidden.
        lblHost.Visible = bIsTradeKing = False
        lblConsumerKey.Visible = bIsTradeKing
        txtHost.Visible = bIsTradeKing = False
        txtConsumerKey.Visible = bIsTradeKing

        lblPort.Visible = bIsTradeKing = False
        lblConsumerSecret.Visible = bIsTradeKing
        txtPort.Visible = bIsTradeKing = False
        txtConsumerSecret.Visible = bIsTradeKing

        lblClientID.Visible = bIsTradeKing = False
        lblOAuthToken.Visible = bIsTradeKing
        txtClientID.Visible = bIsTradeKing = False
        txtOAuthToken.Visible = bIsTradeKing

        lblTimeout.Visible = bIsTradeKing = False
        lblOAuthTokenSecret.Visible = bIsTradeKing
        txtTimeout.Visible = bIsTradeKing = False
        txtOAuthTokenSecret.Visible = bIsTradeKing

        fraForexTranslation.Enabled = mcolBrokers.Client(sBroker).UsesForexTranslation

        ' Exchange and currency apply only to the broker matched by this literal; for any other
        ' broker both boxes are emptied so GetValues returns empty strings.
        fraExchangeCurrency.Enabled = (String.Compare(sBroker, "Interactive Brokers", True) = 0) ' only used by IB
        If fraExchangeCurrency.Enabled = False Then
            txtPrimaryExchange.Text = String.Empty
            txtDefaultcurrency.Text = String.Empty
        Else
            ' Defaults are filled only into empty boxes, so a value the user typed or Initialize
            ' supplied is kept. Countries other than US and AU get no default.
            If goTradePeriodMgr.DefaultCountry = "US" Then
                If txtPrimaryExchange.Text = String.Empty Then
                    txtPrimaryExchange.Text = "ISLAND"
                End If
                If txtDefaultcurrency.Text = String.Empty Then
                    txtDefaultcurrency.Text = "USD"
                End If
            ElseIf goTradePeriodMgr.DefaultCountry = "AU" Then
                If txtPrimaryExchange.Text = String.Empty Then
                    txtPrimaryExchange.Text = "ASX"
                End If
                If txtDefaultcurrency.Text = String.Empty Then
                    txtDefaultcurrency.Text = "AUD"
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shared key filter for the numeric boxes. Digits pass, as do backspace (8) and '.' (46). Any
    ''' other typed key is marked handled and suppressed, e.g. 'a' or '-'.
    ''' </summary>
    Private Sub txtNumeric_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtClientID.KeyPress, txtPort.KeyPress, txtTimeout.KeyPress

        If Asc(e.KeyChar) < Asc("0"c) Or Asc(e.KeyChar) > Asc("9"c) Then
            If Asc(e.KeyChar) <> 8 And Asc(e.KeyChar) <> 46 Then
                e.Handled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Must run before the form is shown, because the selection handler and ValidateInput use the
    ''' stored collections and table.
    ''' </summary>
    Friend Sub Initialize(ByVal colBrokers As IBrokerClientCollection, ByVal colForexSpotCodes As SortedList, ByVal colForexContributors As SortedList, ByVal dtBrokers As DataTable, ByVal sPrimaryExchange As String, sDefaultCurrency As String)
        '**************************************************************************************************
        '   Initialize
        '   Description:    Set up the dialog with the passed in brokers and settings.
        '   Parameters:     Broker collection object, collection that has the forex spot codes
        '                   and a collection that has mapping between your key value pair collection.
        '                   Datatable of brokers to check if name if taken for this broker.
        '                   Primary exchange and default currency.
        '   Returns:        None
        '**************************************************************************************************
        Dim i As Integer

        mcolBrokers = colBrokers
        mcolForexSpotCodes = colForexSpotCodes
        mcolForexContributors = colForexContributors
        mdtBrokers = dtBrokers

        ' set up controls as after first showing dialog, they may be relocated (not resized) to resize the form programmatically

        lblConsumerKey.Top = lblHost.Top
        ' Each alternate control takes the exact position of the control it replaces. The
        ' selection handler then only toggles visibility, with no layout work.
        lblConsumerKey.Left = lblHost.Left
        txtConsumerKey.Top = txtHost.Top
        txtConsumerKey.Left = txtHost.Left

        lblConsumerSecret.Top = lblPort.Top
        lblConsumerSecret.Left = lblPort.Left
        txtConsumerSecret.Top = txtPort.Top
        txtConsumerSecret.Left = txtPort.Left

        lblOAuthToken.Top = lblClientID.Top
        lblOAuthToken.Left = lblClientID.Left
        txtOAuthToken.Top = txtClientID.Top
        txtOAuthToken.Left = txtClientID.Left

        lblOAuthTokenSecret.Top = lblTimeout.Top
        lblOAuthTokenSecret.Left = lblTimeout.Left
        txtOAuthTokenSecret.Top = txtTimeout.Top
        txtOAuthTokenSecret.Left = txtTimeout.Left

        chkPreviewOrders.Top = fraForexTranslation.Top
        chkPreviewOrders.Left = fraForexTranslation.Left

        For i = 0 To mcolBrokers.NumClients - 1
            ' Paper-based clients are left out of the list, so only real broker accounts can be
            ' added here.
            If Not mcolBrokers.Clients(i).PaperBased Then
                lstBrokers.Items.Add(mcolBrokers.Clients(i).Broker)
            End If
        Next i

        ' Setting the index fires the selection handler, which sets up the controls for the first
        ' broker before the passed values are written.
        lstBrokers.SelectedIndex = 0

        ' Written after the selection handler has run, so these caller values replace any defaults
        ' it filled in.
        txtPrimaryExchange.Text = sPrimaryExchange
        txtDefaultcurrency.Text = sDefaultCurrency
    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure. Each failure shows a message and leaves
    ''' through Exit Function, which returns the default False; only reaching the end returns True.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        '********************************************************************************************************************
        '   Name:       ValidateInput
        '   Purpose:    Validate the Data entered on the form
        '   Inputs:     <None>
        '   Returns:    <True/False>
        '********************************************************************************************************************
        Dim sBroker As String
        Dim dvData As DataView
        Dim bIsTradeKing As Boolean

        ' One view is reused for two lookups; each RowFilter assignment replaces the previous
        ' filter.
        dvData = New DataView(mdtBrokers)

        ' 1. More than one account can be added for each broker.

        ' 2. Has a broker been chosen?
        If lstBrokers.SelectedIndex < 0 Then
            MsgBox(TL("Please select a broker to use from the list of brokers supported."), MsgBoxStyle.Information, TL("No Broker Selected"))
            Exit Function
        Else
            sBroker = CStr(lstBrokers.Items(lstBrokers.SelectedIndex))
            bIsTradeKing = (String.Compare(sBroker, "TradeKing", True) = 0)
        End If

        ' 3. Has Name been entered
        If txtName.Text.Length = 0 Then
            MsgBox(TL("You must enter a '%1' for this broker account before continuing.", "Name"), MsgBoxStyle.Information, TL("Missing %1", "Name"))
            ' These names are reserved, and the comparison ignores case, so "paper" is rejected as
            ' well as "Paper".
            Exit Function
        ElseIf StrComp(txtName.Text, "Paper", CompareMethod.Text) = 0 OrElse StrComp(txtName.Text, "Paper-LabMode", CompareMethod.Text) = 0 OrElse StrComp(txtName.Text, "Paper-GameMode", CompareMethod.Text) = 0 _
            OrElse StrComp(txtName.Text, "GXTrader", CompareMethod.Text) = 0 Then
            MsgBox(TL("You cannot use the name entered as it is reserved."), MsgBoxStyle.Information, TL("Name Reserved"))
            Exit Function
        End If

        ' The entered name goes through SQLFixup before it is placed inside the quoted filter
        ' expression. Any row that matches means the name is already taken.
        dvData.RowFilter = "[Name] = '" & SQLFixup(txtName.Text) & "'"
        If dvData.Count > 0 Then
            MsgBox(TL("You already have a broker setup with the name '%1', plese choose a unique name.", txtName.Text), MsgBoxStyle.Information, TL("Name Already Taken"))
            Exit Function
        End If


        ' Is Timeout set and numeric

        If bIsTradeKing Then
            ' validate necessary credentials for TradeKing account
            If txtConsumerKey.Text.Length = 0 OrElse txtConsumerSecret.Text.Length = 0 OrElse txtOAuthToken.Text.Length = 0 OrElse txtOAuthTokenSecret.Text.Length = 0 Then
                MsgBox(TL("You must enter Consumer Key, Consumer Secret, OAuth Token and OAuth Token Secret for a TradeKing account.\nObtain these settings, or create new ones by choosing 'Create a new Application', at https://developers.tradeking.com/applications", "API Authentication"), MsgBoxStyle.Information, TL("Missing TradeKing API Authentication"))
                Exit Function
            End If
        Else
            If txtTimeout.Text.Length = 0 Then
                MsgBox(TL("You must enter a '%1' setting for this broker before continuing.", "Timeout"), MsgBoxStyle.Information, TL("Missing %1", "Timeout"))
                Exit Function
            ElseIf IsNumeric(txtTimeout.Text) = False OrElse CDbl(txtTimeout.Text) > Integer.MaxValue Then
                MsgBox(TL("You must enter a valid '%1' setting for this broker before continuing.", "Timeout"), MsgBoxStyle.Information, TL("Invalid %1", "Timeout"))
                Exit Function
            End If
        End If

        ' Is MaxLeverage set and numeric.
        If txtMaxLeverage.Text.Length = 0 Then
            MsgBox(TL("You must enter a '%1' setting for open trades before continuing.", "maximum leverage"), MsgBoxStyle.Information, TL("Missing %1", "Maximum Leverage"))
            Exit Function
        ElseIf IsNumeric(txtMaxLeverage.Text) = False Then
            MsgBox(TL("You must enter a valid '%1' setting for open trades before continuing.", "maximum leverage"), MsgBoxStyle.Information, TL("Invalid %1", "Maximum Leverage"))
            Exit Function
        ElseIf CSng(txtMaxLeverage.Text) <= 0 Then
            MsgBox(TL("You must enter a '%1' setting of greater than (%2) for open trades before continuing.", "maximum leverage", 0), MsgBoxStyle.Information, TL("Invalid %1", "Maximum Leverage"))
            Exit Function
        End If

        If mcolBrokers.Client(sBroker).UsesSeperateHost Then
            ' Is Port set and numeric
            If txtPort.Text.Length = 0 Then
                MsgBox(TL("You must enter a '%1' setting for this broker before continuing.", "Port"), MsgBoxStyle.Information, TL("Missing %1", "Port"))
                Exit Function
            ElseIf IsNumeric(txtPort.Text) = False OrElse CInt(txtPort.Text) > System.Int16.MaxValue Then
                MsgBox(TL("You must enter a valid '%1' setting for this broker before continuing.", "Port"), MsgBoxStyle.Information, TL("Invalid %1", "Port"))
                Exit Function
            End If

            ' Rejects the port when an existing account for the same broker already uses it. For
            ' example, adding a second account for that broker with the same port fails, while the
            ' same port for a different broker passes.
            dvData.RowFilter = "[Broker] = '" & SQLFixup(sBroker) & "' AND [Port] = " & CInt(txtPort.Text)
            If dvData.Count > 0 Then
                MsgBox(TL("You must use a unique %1 for each connection to the same broker.", "Port"), MsgBoxStyle.Information, TL("Invalid %1", "Port"))
                Exit Function
            End If


            ' Check ClientID
            If txtClientID.Text.Length = 0 Then
                MsgBox(TL("You must enter a '%1' setting for this broker before continuing.", "Client ID"), MsgBoxStyle.Information, TL("Missing %1", "Client ID"))
                Exit Function
            ElseIf IsNumeric(txtClientID.Text) = False OrElse CInt(txtClientID.Text) > System.Int16.MaxValue Then
                MsgBox(TL("You must enter a valid '%1' setting for this broker before continuing.", "Client ID"), MsgBoxStyle.Information, TL("Invalid %1", "Client ID"))
                Exit Function
            End If
        Else
            ' Check for UserID
            If txtUserID.Text.Length = 0 Then
                MsgBox(TL("You must enter a '%1' for this broker before continuing.", "User ID"), MsgBoxStyle.Information, TL("Missing %1", "User ID"))
                Exit Function
            End If
            ' Check for Password
            If txtPassword.Text.Length = 0 Then
                MsgBox(TL("You must enter a '%1' for this broker before continuing.", "Password"), MsgBoxStyle.Information, TL("Missing %1", "Password"))
                Exit Function
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Call only after the dialog closed with OK, because the conversions assume ValidateInput has
    ''' passed. All results come back through the ByRef parameters.
    ''' </summary>
    Friend Sub GetValues(ByRef sBroker As String, ByRef sName As String, ByRef sUserID As String, ByRef sPassword As String, ByRef sHost As String, ByRef nPort As Integer, ByRef nClientID As Integer, ByRef nTimeout As Integer, ByRef sConsumerKey As String, ByRef sConsumerSecret As String, ByRef sOAuthToken As String, ByRef sOAuthTokenSecret As String, ByRef bPreviewOrders As Boolean, ByRef fMaxLeverage As Single, ByRef sForexSpotCode As String, ByRef sForexContributor As String, ByRef sPrimaryExchange As String, ByRef sDefaultCurrency As String)
        sBroker = CStr(lstBrokers.Items(lstBrokers.SelectedIndex))
        sName = txtName.Text
        sUserID = txtUserID.Text
        sPassword = txtPassword.Text
        nTimeout = CInt(txtTimeout.Text)

        ' Host, port and client ID come from the form only for brokers that use a separate host;
        ' otherwise the fixed values below are returned.
        If mcolBrokers.Client(sBroker).UsesSeperateHost Then
            sHost = txtHost.Text
            nPort = CInt(txtPort.Text)
            nClientID = CInt(txtClientID.Text)
        Else
            sHost = "127.0.0.1"
            nPort = 7496
            nClientID = 2000
        End If
        sConsumerKey = txtConsumerKey.Text
        sConsumerSecret = txtConsumerSecret.Text
        sOAuthToken = txtOAuthToken.Text
        sOAuthTokenSecret = txtOAuthTokenSecret.Text
        bPreviewOrders = chkPreviewOrders.Checked
        ' Conversion is safe to assume here because ValidateInput already checked that the text is
        ' numeric and greater than zero.
        fMaxLeverage = CSng(txtMaxLeverage.Text)

        ' These are empty for brokers other than the one matched in the selection handler, since
        ' that handler clears both boxes.
        sDefaultCurrency = Me.txtDefaultcurrency.Text
        sPrimaryExchange = Me.txtPrimaryExchange.Text
    End Sub

End Class
