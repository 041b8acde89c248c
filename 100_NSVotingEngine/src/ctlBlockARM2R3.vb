''' <summary>
''' Lists the ARM2 networks available for stocks, futures and funds on three tabs, and remembers
''' which tab was last shown. Initialize must run first: it stores the ini path and unique ID,
''' restores the saved tab index, and fills each list with its networks, a "no networks" line, or a
''' not-authorized line with that tab disabled. Terminate writes the current tab index back to the
''' same ini section and key. GetValues does nothing, and ValidateInput accepts any state.
''' </summary>
Friend Class ctlBlockARM2R3
	Inherits CallaRo.ctlBase

    ''' <summary>
    ''' Set by Initialize and read by Terminate to reopen the same ini file.
    ''' </summary>
    Private msPath As String
    Private msUniqueID As String

    Public Sub New()
        InitializeComponent()
    End Sub

    '**********************************************************************
    '* Method: TranslateForm
    '*
    '* This method performs control language translations
    '*
    '**********************************************************************
    Protected Overrides Sub TranslateForm()

        lblStocks.Text = CallaRo.TL("Available Networks")
        lblFunds.Text = CallaRo.TL("Available Networks")
        lblFutures.Text = CallaRo.TL("Available Networks")
        tabStocks.Text = CallaRo.TL("Stocks")
        TabFutures.Text = CallaRo.TL("Futures")
        TabFunds.Text = CallaRo.TL("Funds")
        ToolTip1.SetToolTip(lstNetworksStocks, CallaRo.TL("List of available stocks networks."))
        ToolTip1.SetToolTip(lstNetworksFutures, CallaRo.TL("List of available futures networks."))
        ToolTip1.SetToolTip(lstNetworksFunds, CallaRo.TL("List of available funds networks."))

    End Sub

    '**********************************************************************
    '* Method: Terminate
    '*
    '* This method saves the tab to show for each ini file
    '*
    '**********************************************************************
    Friend Sub Terminate()
        Dim cINI As PelviLix.CIni

        ' Both values stay Nothing until Initialize runs, and Len of Nothing is 0, so calling
        ' Terminate earlier saves nothing.
        If Len(msPath) > 0 And Len(msUniqueID) > 0 Then

            'Save info to ini file 
            cINI = New PelviLix.CIni(msPath, msUniqueID)
            cINI.SaveData("General", "LastARM2TabDisplayed", tabSymbolType.SelectedIndex)

            'Clean up
            cINI.Dispose()
        End If

    End Sub

	'**********************************************************************
	'* Method: Initialize
	'*
	'* This method initializes control data
	'*
	'**********************************************************************
	Friend Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, ByVal colStocks As ArrayList, ByVal colFutures As ArrayList, ByVal colFunds As ArrayList)
		Dim cINI As PelviLix.CIni

        msPath = sPath
        msUniqueID = sUniqueID

		cINI = New PelviLix.CIni(sPath, sUniqueID)

        ' The first tab, index 0, is passed as the fallback index, and the tab is restored before
        ' the authorization checks below may disable some tabs.
        tabSymbolType.SelectedIndex = cINI.LoadData("General", "LastARM2TabDisplayed", 0)


		'Clean up
		cINI.Dispose()

        'Setup stocks networks
        lstNetworksStocks.Items.Clear()
        ' Count is read only on the authorized path, so each collection must be non-null when its
        ' asset class is authorized; unauthorized lists get only the message line.
        If goSecurity.AuthorizedARM2Stocks Then
            If colStocks.Count = 0 Then
                lstNetworksStocks.Items.Add(CallaRo.TL("No networks found!"))
            Else
                ' ToArray copies the ArrayList contents into an array, so the list box holds the
                ' items themselves and shows each through its ToString.
                lstNetworksStocks.Items.AddRange(colStocks.ToArray)
            End If
        Else
            tabStocks.Enabled = False
            lstNetworksStocks.Items.Add(CallaRo.TL("Not authorized for Stocks!"))
        End If

        'Setup futures networks
        lstNetworksFutures.Items.Clear()
        If goSecurity.AuthorizedARM2Futures Then
            If colFutures.Count = 0 Then
                lstNetworksFutures.Items.Add(CallaRo.TL("No networks found!"))
            Else
                lstNetworksFutures.Items.AddRange(colFutures.ToArray)
            End If
        Else
            TabFutures.Enabled = False
            lstNetworksFutures.Items.Add(CallaRo.TL("Not authorized for Futures!"))
        End If

        'Setup funds networks
        lstNetworksFunds.Items.Clear()
        If goSecurity.AuthorizedARM2Funds Then
            If colFunds.Count = 0 Then
                lstNetworksFunds.Items.Add(CallaRo.TL("No networks found!"))
            Else
                lstNetworksFunds.Items.AddRange(colFunds.ToArray)
            End If
        Else
            TabFunds.Enabled = False
            lstNetworksFunds.Items.Add(CallaRo.TL("Not authorized for Funds!"))
        End If

    End Sub

    '**********************************************************************
    '* Method: GetValues
    '*
    '**********************************************************************
    Friend Sub GetValues()

    End Sub

	'**********************************************************************
	'* Method: ValidateInput
	'*
	'* This method validates control data
	'*
	'**********************************************************************
	Friend Function ValidateInput() As Boolean


		' No checks are made, so callers always see the input as valid.
		Return True

	End Function
End Class
