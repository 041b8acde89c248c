' Edits one broker connection's settings in a dialog: the caller calls Initialize with the current
' values and lookup lists, shows the form, and after an OK result reads the edited values back
' through GetValues. Initialize picks one of two layouts from the broker name, placing OAuth
' credential fields over the host, port, client ID and timeout slots. It also stores the flags,
' forex lists and broker table that the Activated handler, ValidateInput and GetValues read later.
' The Update button and the Enter key both run ValidateInput, which stops at the first failing
' field, so OK is only set once every check passes.
Imports CallaRo.modLocalize

Friend Class frmBrokerUpdate
	Inherits CallaRo.frmBase
	Dim msBroker As String
	''' <summary>
	''' True when the broker name matched the fixed string in Initialize, ignoring case; it selects
	''' the OAuth layout and the credential branch of ValidateInput.
	''' </summary>
	Dim mbTradeKing As Boolean
	Dim msName As String
	''' <summary>
	''' mbSeperateHost decides whether host, port and client ID or user ID and password are enabled
	''' and validated. mbForexTranslation decides whether the forex frame is enabled and whether
	''' GetValues writes forex codes.
	''' </summary>
	Dim mbSeperateHost, mbForexTranslation As Boolean
	''' <summary>
	''' Combo box indexes line up with SortedList indexes because Initialize adds the items in index
	''' order, and GetValues maps a selected index back with GetKey.
	''' </summary>
	Dim mcolForexSpotCodes As SortedList
	Dim mcolForexContributors As SortedList
	''' <summary>
	''' Read only by ValidateInput's port check, so the table must have Broker, Name and Port
	''' columns.
	''' </summary>
	Dim mdtBrokers As DataTable
	
	
	''' <summary>
	''' Sets only the fixed labels, buttons and tooltips. The OAuth labels, forex frames and
	''' exchange fields keep the text they already have.
	''' </summary>
	Protected Overrides Sub TranslateForm()
        Me.Text = TL("Update Broker Account")
        lblUserID.Text = TL("User ID:")
        lblPassword.Text = TL("Password")
        lblHost.Text = TL("Host:")
        lblPort.Text = TL("Port:")
        lblClientID.Text = TL("Client ID:")
        lblTimeout.Text = TL("Timeout:")
        lblMaxLeverage.Text = TL("Max Leverage:")
        lblTimesEquity.Text = TL("Percent x Equity.")
        lblSpecialNote.Text = TL("Note: The Max Leverage setting only takes into account the allocation of open positions at the time a Trade Plan is created (automated or manual).")
        cmdCancel.Text = TL("&Cancel")
        cmdUpdate.Text = TL("&Update")
        ttMain.SetToolTip(txtUserID, TL("User ID needed to log into broker."))
        ttMain.SetToolTip(txtPassword, TL("Password needed to log into broker."))
        ttMain.SetToolTip(txtHost, TL("The IP Address of computer running the host brokerage application."))
        ttMain.SetToolTip(txtPort, TL("The port number to use to connect to host brokerage application."))
        ttMain.SetToolTip(txtClientID, TL("The Client ID to identify your connection to host brokerage application."))
        ttMain.SetToolTip(txtTimeout, TL("Connection timeout setting in seconds."))
        ttMain.SetToolTip(txtMaxLeverage, TL("Maximum percentage of cash allocated to new positions to prevent margin calls."))
        ttMain.SetToolTip(cmdCancel, TL("Cancel the setting up of a broker."))
        ttMain.SetToolTip(cmdUpdate, TL("Update the brokerage account information."))
    End Sub
	
    ''' <summary>
    ''' Runs on every activation, not only the first, so the enabled states are applied again each
    ''' time the dialog regains focus. Both flags are False until Initialize runs, which leaves user
    ''' ID and password enabled and the host fields disabled.
    ''' </summary>
    Private Sub frmBrokerUpdate_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        'enable/disable controls as appopriate:
        txtUserID.Enabled = Not mbSeperateHost
        lblUserID.Enabled = txtUserID.Enabled
        txtPassword.Enabled = Not mbSeperateHost
        lblPassword.Enabled = txtPassword.Enabled
        txtHost.Enabled = mbSeperateHost
        lblHost.Enabled = txtHost.Enabled
        txtPort.Enabled = mbSeperateHost
        lblPort.Enabled = txtPort.Enabled
        txtClientID.Enabled = mbSeperateHost
        lblClientID.Enabled = txtClientID.Enabled

        ' When the frame is disabled, Initialize has still selected index 0 in both lists, but
        ' GetValues ignores those selections.
        fraForexTranslation.Enabled = mbForexTranslation
    End Sub

    ''' <summary>
    ''' Enter follows the same path as the Update button, so a failed check keeps the dialog open.
    ''' </summary>
    Private Sub frmBrokerUpdate_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            If ValidateInput() Then DialogResult = DialogResult.OK : Me.Close()
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUpdate.Click
        If ValidateInput() Then DialogResult = DialogResult.OK : Me.Close()
    End Sub
    ''' <summary>
    ''' Only digits (48 to 57), backspace (8) and period (46) can be typed. Since a period gets
    ''' through, "80.5" can still be entered, which ValidateInput accepts as numeric and CInt then
    ''' rounds to 80.
    ''' </summary>
    Private Sub txtNumeric_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtPort.KeyPress, txtClientID.KeyPress, txtTimeout.KeyPress
        If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
            If Asc(e.KeyChar) <> 8 And Asc(e.KeyChar) <> 46 Then
                e.Handled = True
            End If
        End If
    End Sub

    Friend Sub Initialize(ByVal sBroker As String, ByVal sName As String, _
                          ByVal bSeperateHost As Boolean, ByVal bForexTranslation As Boolean, _
                          ByVal sUserID As String, ByVal sPassword As String, _
                          ByVal sHost As String, ByVal nPort As Integer, _
                          ByVal nClientID As Integer, ByVal nTimeout As Integer, _
                          ByVal sConsumerKey As String, ByVal sConsumerSecret As String, _
                          ByVal sOAuthToken As String, ByVal sOAuthTokenSecret As String, _
                          ByVal bPreviewOrders As Boolean, ByVal fMaxOpenPercent As Single, _
                          ByVal sForexSpot As String, ByVal sForexContributor As String, _
                          ByVal colForexSpotCodes As SortedList, ByVal colForexContributors As SortedList, _
                          ByVal dtBrokers As DataTable, ByVal sPrimaryExchange As String, ByVal sDefaultCurrency As String)

        ' The third argument makes the compare case-insensitive, so any casing of the name selects
        ' the OAuth layout.
        mbTradeKing = (String.Compare(sBroker, "TradeKing", True) = 0)

        'fill form with current settings:
        txtUserID.Text = sUserID
        txtPassword.Text = sPassword
        txtHost.Text = sHost
        txtPort.Text = nPort.ToString
        txtClientID.Text = nClientID.ToString
        txtTimeout.Text = nTimeout.ToString
        ' Written with the current culture's formatting, and CSng in ValidateInput and GetValues
        ' parses it back the same way.
        txtMaxLeverage.Text = fMaxOpenPercent.ToString

        ' Each OAuth label and box is moved onto the position of a host-layout control. The
        ' visibility lines below then show exactly one control per slot.
        lblConsumerKey.Top = lblHost.Top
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

        ' The preview checkbox takes the forex frame's place, and only one of the two is made
        ' visible.
        chkPreviewOrders.Top = fraForexTranslation.Top
        chkPreviewOrders.Left = fraForexTranslation.Left

        lblHost.Visible = Not mbTradeKing
        lblConsumerKey.Visible = mbTradeKing
        txtHost.Visible = Not mbTradeKing
        txtConsumerKey.Visible = mbTradeKing

        lblPort.Visible = Not mbTradeKing
        lblConsumerSecret.Visible = mbTradeKing
        txtPort.Visible = Not mbTradeKing
        txtConsumerSecret.Visible = mbTradeKing

        lblClientID.Visible = Not mbTradeKing
        lblOAuthToken.Visible = mbTradeKing
        txtClientID.Visible = Not mbTradeKing
        txtOAuthToken.Visible = mbTradeKing

        lblTimeout.Visible = Not mbTradeKing
        lblOAuthTokenSecret.Visible = mbTradeKing
        txtTimeout.Visible = Not mbTradeKing
        txtOAuthTokenSecret.Visible = mbTradeKing

        chkPreviewOrders.Visible = mbTradeKing
        fraForexTranslation.Visible = Not mbTradeKing

        ' The exchange and currency frame is enabled only for this second fixed broker name, also
        ' ignoring case. Its text boxes are filled either way, so GetValues still returns their
        ' values.
        fraExchangeCurrency.Enabled = (String.Compare(sBroker, "Interactive Brokers", True) = 0)
        txtPrimaryExchange.Text = sPrimaryExchange
        txtDefaultcurrency.Text = sDefaultCurrency

        ' Stored after the layout is set because the Activated handler, ValidateInput and
        ' GetValues read these fields after the form is shown.
        msBroker = sBroker
        msName = sName
        mbSeperateHost = bSeperateHost
        mbForexTranslation = bForexTranslation
        mcolForexSpotCodes = colForexSpotCodes
        mcolForexContributors = colForexContributors
        mdtBrokers = dtBrokers

        txtConsumerKey.Text = sConsumerKey
        txtConsumerSecret.Text = sConsumerSecret
        txtOAuthToken.Text = sOAuthToken
        txtOAuthTokenSecret.Text = sOAuthTokenSecret

        'fill forex spot codes in combobox:
        For nIndex As Integer = 0 To mcolForexSpotCodes.Count - 1
            ' Each item reads "key - value", and the item at position n is the SortedList entry at
            ' index n.
            lstForexSpotCodes.Items.Add(CStr(mcolForexSpotCodes.GetKey(nIndex)) & " - " & CStr(mcolForexSpotCodes.GetByIndex(nIndex)))
        Next nIndex


        'fill forex contributors codes in combobox:
        For nIndex As Integer = 0 To mcolForexContributors.Count - 1
            lstForexContributors.Items.Add(CStr(mcolForexContributors.GetKey(nIndex)) & " - " & CStr(mcolForexContributors.GetByIndex(nIndex)))
        Next nIndex

        ' If the saved key is found, its index is selected; otherwise index 0 is. For example, a
        ' spot code missing from the list gives IndexOfKey -1, so the first entry is chosen. Each
        ' list must hold at least one entry, because index 0 is set on both paths.
        If mbForexTranslation Then
            If mcolForexSpotCodes.IndexOfKey(sForexSpot) >= 0 Then lstForexSpotCodes.SelectedIndex = mcolForexSpotCodes.IndexOfKey(sForexSpot) Else lstForexSpotCodes.SelectedIndex = 0
            If mcolForexContributors.IndexOfKey(sForexContributor) >= 0 Then lstForexContributors.SelectedIndex = mcolForexContributors.IndexOfKey(sForexContributor) Else lstForexContributors.SelectedIndex = 0
        Else : lstForexSpotCodes.SelectedIndex = 0 : lstForexContributors.SelectedIndex = 0
        End If

    End Sub
    ''' <summary>
    ''' Checks run in a fixed order: credentials for the layout, then max leverage, then either the
    ''' host fields or user ID and password. The first failure shows a message and returns False, so
    ''' later fields go unchecked until it is corrected.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        Dim dvMain As New DataView(mdtBrokers)
        If mbTradeKing Then
            If txtConsumerKey.Text.Length = 0 OrElse txtConsumerSecret.Text.Length = 0 OrElse txtOAuthToken.Text.Length = 0 OrElse _
               txtOAuthTokenSecret.Text.Length = 0 Then
                MsgBox(TL("You must enter Consumer Key, Consumer Secret, OAuth Token and OAuth Token Secret for a TradeKing account.\nObtain these settings, or create new ones by choosing 'Create a new Application', at https://developers.tradeking.com/applications", "API Authentication"), MsgBoxStyle.Information, TL("Missing TradeKing API Authentication"))
                Return False
            End If
        Else
            If txtTimeout.Text.Length = 0 Then
                MsgBox(TL("You must enter a '%1' setting for this broker before continuing.", "Timeout"), MsgBoxStyle.Information, TL("Missing %1", "Timeout"))
                Return False
            ElseIf Not IsNumeric(txtTimeout.Text) OrElse CDbl(txtTimeout.Text) > Integer.MaxValue Then
                MsgBox(TL("You must enter a valid '%1' setting for this broker before continuing.", "Timeout"), MsgBoxStyle.Information, TL("Invalid %1", "Timeout"))
                Return False
            End If
        End If

        If txtMaxLeverage.Text.Length = 0 Then
            MsgBox(TL("You must enter a '%1' setting for open trades before continuing.", "maximum leverage"), MsgBoxStyle.Information, TL("Missing %1", "Maximum Leverage"))
            Return False
        ElseIf Not IsNumeric(txtMaxLeverage.Text) Then
            MsgBox(TL("You must enter a valid '%1' setting for open trades before continuing.", "maximum leverage"), MsgBoxStyle.Information, TL("Invalid %1", "Maximum Leverage"))
            Return False
        ElseIf CSng(txtMaxLeverage.Text) <= 0 Then
            MsgBox(TL("You must enter a '%1' setting of greater than (%2) for open trades before continuing.", "maximum leverage", 0), MsgBoxStyle.Information, TL("Invalid %1", "Maximum Leverage"))
            Return False
        End If

        If mbSeperateHost Then
            If txtPort.Text.Length = 0 Then
                MsgBox(TL("You must enter a '%1' setting for this broker before continuing.", "Port"), MsgBoxStyle.Information, TL("Missing %1", "Port"))
                Return False
            ElseIf Not IsNumeric(txtPort.Text) OrElse CInt(txtPort.Text) > 32767 Then
                MsgBox(TL("You must enter a valid '%1' setting for this broker before continuing.", "Port"), MsgBoxStyle.Information, TL("Invalid %1", "Port"))
                Return False
            End If

            'make sure port is unique:
            dvMain.RowFilter = "[Broker] = '" & PelviLix.modDBUtils.SQLFixup(msBroker) & "' AND " & _
                               "[Name] <> '" & PelviLix.modDBUtils.SQLFixup(msName) & "' AND " & _
                               "[Port] = " & CInt(txtPort.Text)
            ' The filter keeps rows for the same broker under a different name with the same port.
            ' The row being edited is excluded by its own name, so any match means another
            ' connection of this broker already uses that port.
            If dvMain.Count > 0 Then
                MsgBox(TL("You must use a unique %1 for each connection to the same broker.", "Port"), MsgBoxStyle.Information, TL("Invalid %1", "Port"))
                Return False
            End If

            If txtClientID.Text.Length = 0 Then
                MsgBox(TL("You must enter a '%1' setting for this broker before continuing.", "Client ID"), MsgBoxStyle.Information, TL("Missing %1", "Client ID"))
                Return False
            ElseIf Not IsNumeric(txtClientID.Text) OrElse CInt(txtClientID.Text) > 32767 Then
                MsgBox(TL("You must enter a valid '%1' setting for this broker before continuing.", "Client ID"), MsgBoxStyle.Information, TL("Invalid %1", "Client ID"))
                Return False
            End If
        Else
            ' Without a separate host, only the presence of user ID and password is checked, not
            ' their content.
            If txtUserID.Text.Length = 0 Then
                MsgBox(TL("You must enter a '%1' for this broker before continuing.", "User ID"), MsgBoxStyle.Information, TL("Missing %1", "User ID"))
                Return False
            ElseIf txtPassword.Text.Length = 0 Then
                MsgBox(TL("You must enter a '%1' for this broker before continuing.", "Password"), MsgBoxStyle.Information, TL("Missing %1", "Password"))
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Meant to be called after an OK result. It reads every field regardless of layout: in the
    ''' OAuth layout the hidden numeric boxes still hold the values Initialize wrote, so CInt
    ''' converts those.
    ''' </summary>
    Friend Sub GetValues(ByRef sUserID As String, ByRef sPassword As String, _
                         ByRef sHost As String, ByRef nPort As Integer, _
                         ByRef nClientID As Integer, ByRef nTimeout As Integer, _
                         ByRef sConsumerKey As String, ByRef sConsumerSecret As String, _
                         ByRef sOAuthToken As String, ByRef sOAuthTokenSecret As String, _
                         ByRef bPreviewOrders As Boolean, ByRef fMaxLeverage As Single, _
                         ByRef sForexSpotCode As String, ByRef sForexContributor As String, _
                         ByRef sPrimaryExchange As String, ByRef sDefaultCurrency As String)
        sUserID = txtUserID.Text
        sPassword = txtPassword.Text
        ' In the host layout ValidateInput has already bounded this value to Integer range.
        nTimeout = CInt(txtTimeout.Text)
        sHost = txtHost.Text
        nPort = CInt(txtPort.Text)
        nClientID = CInt(txtClientID.Text)
        fMaxLeverage = CSng(txtMaxLeverage.Text)

        sConsumerKey = txtConsumerKey.Text
        sConsumerSecret = txtConsumerSecret.Text
        sOAuthToken = txtOAuthToken.Text
        sOAuthTokenSecret = txtOAuthTokenSecret.Text

        bPreviewOrders = chkPreviewOrders.Checked

        ' With forex translation off, the two forex arguments are left as the caller passed them.
        ' With it on, each selected combo index maps to the SortedList key at that index.
        If mbForexTranslation Then
            If lstForexSpotCodes.SelectedIndex >= 0 Then sForexSpotCode = CStr(mcolForexSpotCodes.GetKey(lstForexSpotCodes.SelectedIndex))
            If lstForexContributors.SelectedIndex >= 0 Then sForexContributor = CStr(mcolForexContributors.GetKey(lstForexContributors.SelectedIndex))
        End If

        ' Returned in both layouts, even when the exchange frame was disabled and the text could
        ' not be edited.
        sPrimaryExchange = txtPrimaryExchange.Text
        sDefaultCurrency = txtDefaultcurrency.Text
    End Sub
End Class
