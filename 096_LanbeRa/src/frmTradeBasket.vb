' Shows a basket of symbols as pending orders, either to open new trades or to close existing
' positions, and turns the user's allocation settings into an order request. Init fills the
' embedded ctlThrottleOrders grid with one TypeThrottleTrade per symbol and then starts a 500 ms
' timer. On each tick the timer refreshes prices and recomputes quantities, using the allocation
' inputs checked silently by ValidData. When the grid raises its submit event, open mode validates
' again with messages, saves the settings and raises OnSubmitOrders; close mode skips all of that,
' and the owner reads the selection through GetTradesToClose. Init must run before the form is
' shown, because it sets the close flag and creates the timer.
#Region "================= Imports"

Imports PelviLix
Imports CallaRo
Imports BelleTec
Imports QuariRex

#End Region

Public Class frmTradeBasket

#Region "================= Events"

    ''' <summary>
    ''' Raised from FormClosing for every close (submit, Cancel or the window's close box), passing
    ''' the form so the owner can read it or release it.
    ''' </summary>
    Friend Event OnTradeBasketFormClosing(ByVal sender As frmTradeBasket)
    ''' <summary>
    ''' Raised only in open mode after ValidData passes; sID is the group from Init and
    ''' sInvestmentMethod is one of four fixed codes.
    ''' </summary>
    Friend Event OnSubmitOrders(ByVal sID As String, ByVal colTrades As SortedList(Of String, TypeThrottleTrade), ByVal sTradePlan As String, ByVal sInvestmentMethod As String, ByVal fInvestmentValue As Single)
    Friend Event OnChartSymbol(sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

#End Region

#Region "================= Class Level Variables"

    ''' <summary>
    ''' Parallel arrays as handed to Init, where the same index in each describes one symbol.
    ''' </summary>
    Private msGroup As String
    Private masSymbol() As String
    Private masCountry() As String
    Private masExchange() As String
    Private manSymbolType() As enuSymbolType

    ''' <summary>
    ''' Grid that lists the orders, computes quantities and raises the submit and chart events;
    ''' InitializeNSComponents places it in the panel.
    ''' </summary>
    Private WithEvents ctlBasketTrades As New ctlThrottleOrders()
    ''' <summary>
    ''' Created in Init rather than the constructor and disposed with the form.
    ''' </summary>
    Private WithEvents moTradeTimer As Timer
    ''' <summary>
    ''' True when the form was opened to close positions; decides whether submit raises
    ''' OnSubmitOrders and whether compact mode may show the open-mode controls again.
    ''' </summary>
    Private mbCloseTrades As Boolean

#End Region

#Region "================= Initialization / Termination"

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub InitializeNSComponents()
        With ctlBasketTrades
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            ' Dock Fill takes precedence over the anchor, so the grid always fills the panel.
            .Dock = DockStyle.Fill
            .Parent = pnlctlBasketOrders
        End With
    End Sub

    Private Sub frmTradeBasket_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        RaiseEvent OnTradeBasketFormClosing(Me)
    End Sub

    Private Sub frmTradeBasket_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        ' The timer only exists once Init has run, so a form disposed without Init has nothing to
        ' dispose.
        If moTradeTimer IsNot Nothing Then moTradeTimer.Dispose()
    End Sub

    ''' <summary>
    ''' Returns whether there is anything to act on. In close mode that means at least one symbol
    ''' holds exactly one open position; in open mode it means at least one symbol has no open
    ''' position yet. Every array must be at least as long as asSymbol. Example with three symbols
    ''' where only the second is held: open mode adds all three, unticks the second and returns
    ''' True; close mode adds only the second and returns True.
    ''' </summary>
    Public Function Init(ByVal bBasket As Boolean, ByVal oDataManager As IDataManager, ByVal sGroup As String, ByVal asSymbol() As String, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anSymbolType As enuSymbolType(), ByVal asName As String(), ByVal bClose As Boolean, ByVal oOTUtility As IOTUtility) As Boolean
        Dim i As Integer
        Dim oIni As CIni
        Dim oTradeDetails As TypeThrottleTrade
        Dim oSymbol As tSymbol
        Dim sBroker As String
        Dim sAccount As String
        Dim sKey As String
        Dim nOffset As Integer
        Dim bHasPositions As Boolean
        Dim oPositionManager As IPositionManager
        Dim bTrade As Boolean
        Dim oSymbolInfo As LandeBex
        Dim nYLocation As Integer = Me.fraAllocationMethod.Bottom + 20
        Dim colTrades As New SortedList(Of String, TypeThrottleTrade)

        ' Example: group "Tech" with bClose False gives "Trade Basket - Tech" when bBasket is True
        ' and "Trade Tech" when it is False.
        Me.Text = CStr(IIf(bClose, "Close", "Trade")) & TIIf(bBasket, " Basket - ", " ") & sGroup
        Me.msGroup = sGroup
        Me.masSymbol = asSymbol
        Me.masCountry = asCountry
        Me.masExchange = asExchange
        Me.manSymbolType = anSymbolType
        mbCloseTrades = bClose

        ' Every trade goes to the default broker's default account; both values are stamped on
        ' each trade and built into its key.
        sBroker = goBrokerManager.DefaultBroker.Broker
        sAccount = goBrokerManager.DefaultBroker.DefaultAccount.AccountName

        cmbTradeplan.Items.Clear()
        cmbTradeplan.Items.AddRange(goBrokerManager.TradePlanManager.TemplateNames.ToArray)
        ' Guarantees a "(None)" entry; clearing the selection lets LoadValues pick the saved plan
        ' by text.
        If cmbTradeplan.Items.Contains("(None)") = False Then cmbTradeplan.Items.Add("(None)")
        cmbTradeplan.SelectedIndex = -1

        Call LoadValues()

        ' The ini handle is disposed straight after Initialize, so anything the grid needs from it
        ' has to be read during that call.
        oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        ctlBasketTrades.Initialize(oIni, sBroker, sAccount, oDataManager, True, bClose)
        oIni.Dispose()

        Dim abBuy(asSymbol.Length - 1) As Boolean
        For i = 0 To asSymbol.Length - 1
            oTradeDetails = New TypeThrottleTrade
            oSymbol = New tSymbol
            oSymbol.sSymbol = asSymbol(i)
            oSymbol.sCountry = asCountry(i)
            oSymbol.sExchange = asExchange(i)
            oSymbol.nSymbolType = anSymbolType(i)
            oSymbol.sName = asName(i)
            oSymbol.sGroup = sGroup
            oTradeDetails.oSymbol = oSymbol
            ' When no symbol info comes back, the margin keeps its default.
            Call oOTUtility.GetSymbolInfo(asSymbol(i), asCountry(i), oSymbolInfo)
            If oSymbolInfo IsNot Nothing Then oTradeDetails.dMargin = oSymbolInfo.Margin
            oTradeDetails.sAccount = sAccount
            oTradeDetails.sBroker = sBroker

            ' SortedList.Add throws on a duplicate key, so the same symbol appearing twice in the
            ' arrays makes Init fail.
            sKey = CTradePlanUtils.CreateKey(sBroker, sAccount, oSymbol.sSymbol, oSymbol.sCountry, oSymbol.sExchange, oSymbol.nSymbolType)
            ' Here bTrade means an open position already exists for this symbol in the account.
            bTrade = goBrokerManager.DefaultBroker.OpenPositionCollection.ContainsPosition(sAccount, asSymbol(i), asCountry(i), asExchange(i), anSymbolType(i))

            ' Close mode lists only held symbols, and only those with a single position entry;
            ' symbols holding several entries are left out.
            If bClose Then
                oTradeDetails.bTrade = bTrade
                If bTrade Then
                    oPositionManager = goBrokerManager.DefaultBroker.OpenPositionCollection.Position(sAccount, asSymbol(i), asCountry(i), asExchange(i), anSymbolType(i))
                    If oPositionManager.NumPositions = 1 Then
                        ' The sign of the closeable quantity gives the side: -200 becomes quantity
                        ' 200 with bLong False.
                        oTradeDetails.nQuantity = Math.Abs(oPositionManager.Positions(0).CloseableQuantity)
                        oTradeDetails.bLong = (oPositionManager.Positions(0).CloseableQuantity > 0)
                        colTrades.Add(sKey, oTradeDetails)
                        bHasPositions = True
                    End If
                End If
            Else
                ' Open mode lists every symbol but leaves already-held ones unticked, so they show
                ' without being traded by default.
                oTradeDetails.bTrade = Not bTrade
                colTrades.Add(sKey, oTradeDetails)
                bHasPositions = (bHasPositions OrElse Not bTrade)
            End If
        Next i

        Call ctlBasketTrades.AddOrders(colTrades)

        ' A Windows Forms timer, so moTradeTimer_Tick runs on the UI thread and can read the
        ' controls directly.
        moTradeTimer = New Timer
        moTradeTimer.Interval = 500
        moTradeTimer.Enabled = True

        Me.lblTradeplan.Visible = (bClose = False)
        Me.cmbTradeplan.Visible = (bClose = False)
        Me.optLong.Visible = (bClose = False)
        Me.optShort.Visible = (bClose = False)
        Me.fraAllocationMethod.Visible = (bClose = False)
        ' Closes the gap left by the hidden controls: with a 120-pixel frame the offset is 150,
        ' the panel moves up 150 and grows 150, and the form shrinks by 150, so the panel's bottom
        ' margin is unchanged.
        If bClose Then
            nOffset = Me.fraAllocationMethod.Height + 30
            With Me.pnlctlBasketOrders
                .Top -= nOffset
                .Height += nOffset
            End With
            Me.Height -= nOffset
        End If
        Return bHasPositions
    End Function

    ''' <summary>
    ''' Restores the last saved settings, falling back to 10 percent and 1000 dollars on first use.
    ''' </summary>
    Private Sub LoadValues()
        txtPercentPerBasket.Text = goGlobals.goIni.LoadData("BasketTrading", "PercBPPerBasket", 10.0).ToString
        txtDollarPerBasket.Text = goGlobals.goIni.LoadData("BasketTrading", "DollarPerBasket", 1000).ToString
        txtDollarPerSymbol.Text = goGlobals.goIni.LoadData("BasketTrading", "DollarPerSymbol", 1000).ToString
        txtPercentPerSymbol.Text = goGlobals.goIni.LoadData("BasketTrading", "PercBPPerSymbol", 10.0).ToString

        Dim nInvestmentMethod As ITradePlanManager.enuInvestmentMethod
        ' The fallback is the enum's zero value, because the variable has not been assigned yet; a
        ' stored value matching no case leaves every allocation option unchecked.
        nInvestmentMethod = goGlobals.goIni.LoadData("BasketTrading", "AllocationMethod", CInt(nInvestmentMethod))
        Select Case nInvestmentMethod
            Case ITradePlanManager.enuInvestmentMethod.Percent_of_Buying_Power_Per_Basket
                optPercentPerBasket.Checked = True
            Case ITradePlanManager.enuInvestmentMethod.Dollar_Amount_Per_Basket
                optDollarPerBasket.Checked = True
            Case ITradePlanManager.enuInvestmentMethod.Dollar_Amount_Per_Trade
                optDollarPerSymbol.Checked = True
            Case ITradePlanManager.enuInvestmentMethod.Percent_of_Buying_Power_Per_Trade
                optPercentPerSymbol.Checked = True
        End Select

        ' Falls back to the checkbox's current state.
        chkRoundTo.Checked = goGlobals.goIni.LoadData("BasketTrading", "UseTradeInIncrements", chkRoundTo.Checked)
        txtRoundTo.Text = goGlobals.goIni.LoadData("BasketTrading", "TradeInIncrements", 10).ToString

        ' ValidData requires a selected item, so submitting depends on this name matching one of
        ' the listed plans.
        cmbTradeplan.Text = goGlobals.goIni.LoadData("BasketTrading", "TradePlan", "(None)")

        ' Direction is never restored, so the user must pick Long or Short each time before
        ' ValidData passes.
        optLong.Checked = False
        optShort.Checked = False

    End Sub

    ''' <summary>
    ''' Runs only on an open-mode submit after ValidData has passed; a non-numeric box keeps
    ''' whatever value was stored before.
    ''' </summary>
    Private Sub SaveValues()
        If IsNumeric(txtPercentPerBasket.Text) Then goGlobals.goIni.SaveData("BasketTrading", "PercBPPerBasket", CSng(txtPercentPerBasket.Text))
        If IsNumeric(txtDollarPerBasket.Text) Then goGlobals.goIni.SaveData("BasketTrading", "DollarPerBasket", CSng(txtDollarPerBasket.Text))
        If IsNumeric(txtDollarPerSymbol.Text) Then goGlobals.goIni.SaveData("BasketTrading", "DollarPerSymbol", CSng(txtDollarPerSymbol.Text))
        If IsNumeric(txtPercentPerSymbol.Text) Then goGlobals.goIni.SaveData("BasketTrading", "PercBPPerSymbol", CSng(txtPercentPerSymbol.Text))

        Dim nInvestmentMethod As ITradePlanManager.enuInvestmentMethod
        Select Case True
            Case optPercentPerBasket.Checked : nInvestmentMethod = ITradePlanManager.enuInvestmentMethod.Percent_of_Buying_Power_Per_Basket
            Case optDollarPerBasket.Checked : nInvestmentMethod = ITradePlanManager.enuInvestmentMethod.Dollar_Amount_Per_Basket
            Case optDollarPerSymbol.Checked : nInvestmentMethod = ITradePlanManager.enuInvestmentMethod.Dollar_Amount_Per_Trade
            Case optPercentPerSymbol.Checked : nInvestmentMethod = ITradePlanManager.enuInvestmentMethod.Percent_of_Buying_Power_Per_Trade
        End Select
        goGlobals.goIni.SaveData("BasketTrading", "AllocationMethod", CInt(nInvestmentMethod))

        goGlobals.goIni.SaveData("BasketTrading", "UseTradeInIncrements", chkRoundTo.Checked)
        ' CInt rounds to the nearest even number, so "10.6" saves 11 and "10.5" saves 10.
        If IsNumeric(txtRoundTo.Text) Then goGlobals.goIni.SaveData("BasketTrading", "TradeInIncrements", CInt(txtRoundTo.Text))

        goGlobals.goIni.SaveData("BasketTrading", "TradePlan", cmbTradeplan.Text)
    End Sub

    ''' <summary>
    ''' Checks direction, then the chosen allocation method and its amount, then the increment, then
    ''' the trade plan, returning at the first failure. The results come back through the ByRef
    ''' arguments; nRoundTo is set only when rounding is checked. bSilent suppresses message boxes
    ''' for the timer. Only the per-basket percentage is capped at 100.
    ''' </summary>
    Private Function ValidData(ByRef nInvestmentMethod As ITradePlanManager.enuInvestmentMethod, ByRef fValue As Single, ByRef nRoundTo As Integer, ByVal bSilent As Boolean) As Boolean
        If optLong.Checked = False AndAlso optShort.Checked = False Then
            If bSilent = False Then MsgBox("Select Long or Short", vbOKOnly, "Select Direction")
            Return False
        End If

        If Me.optPercentPerBasket.Checked Then
            nInvestmentMethod = ITradePlanManager.enuInvestmentMethod.Percent_of_Buying_Power_Per_Basket
            If IsNumeric(txtPercentPerBasket.Text) = False Then
                If bSilent = False Then MsgBox("Percent of BP to Invest needs to be a numeric value.", vbOKOnly, "Invalid Percent Of BP")
                Return False
            End If
            ' The text converts implicitly to Single; IsNumeric above guards the conversion.
            fValue = txtPercentPerBasket.Text
            If fValue <= 0 Then
                If bSilent = False Then MsgBox("Percent of BP to Invest needs to be a positive value.", vbOKOnly, "Invalid Percent Of BP")
                Return False
            ElseIf fValue > 100 Then
                If bSilent = False Then MsgBox("Percent of BP to Invest needs to be between 0 and 100.", vbOKOnly, "Invalid Percent Of BP")
                Return False
            End If
        ElseIf Me.optDollarPerBasket.Checked Then
            nInvestmentMethod = ITradePlanManager.enuInvestmentMethod.Dollar_Amount_Per_Basket
            If IsNumeric(txtDollarPerBasket.Text) = False Then
                If bSilent = False Then MsgBox("Dollar Amount per Basket needs to be a numeric value.", vbOKOnly, "Invalid Dollar Amount")
                Return False
            End If
            fValue = txtDollarPerBasket.Text
            If fValue <= 0 Then
                If bSilent = False Then MsgBox("Dollar Amount per Basket needs to be a positive value.", vbOKOnly, "Invalid Dollar Amount")
                Return False
            End If
        ElseIf Me.optDollarPerSymbol.Checked Then
            nInvestmentMethod = ITradePlanManager.enuInvestmentMethod.Dollar_Amount_Per_Trade
            If IsNumeric(txtDollarPerSymbol.Text) = False Then
                If bSilent = False Then MsgBox("Dollar Amount per Symbol needs to be a numeric value.", vbOKOnly, "Invalid Dollar Amount")
                Return False
            End If
            fValue = txtDollarPerSymbol.Text
            If fValue <= 0 Then
                If bSilent = False Then MsgBox("Dollar Amount per Symbol needs to be a positive value.", vbOKOnly, "Invalid Dollar Amount")
                Return False
            End If
        ElseIf Me.optPercentPerSymbol.Checked Then
            nInvestmentMethod = ITradePlanManager.enuInvestmentMethod.Percent_of_Buying_Power_Per_Trade
            If IsNumeric(txtPercentPerSymbol.Text) = False Then
                If bSilent = False Then MsgBox("Percent of BP to Invest needs to be a numeric value.", vbOKOnly, "Invalid Percent Of BP")
                Return False
            End If
            fValue = txtPercentPerSymbol.Text
            If fValue <= 0 Then
                If bSilent = False Then MsgBox("Percent of BP to Invest needs to be a positive value.", vbOKOnly, "Invalid Percent Of BP")
                Return False
            End If
        Else
            If bSilent = False Then MsgBox("Select investment calculation method.", vbOKOnly, "No method selected")
            Return False
        End If
        If chkRoundTo.Checked Then
            If IsNumeric(txtRoundTo.Text) = False Then
                If bSilent = False Then MsgBox("Trade in Increments of needs to be a numeric value.", vbOKOnly, "Invalid Round To")
                Return False
            End If
            ' The implicit conversion rounds, so "2.5" becomes 2 and "0.4" becomes 0, which the
            ' check below rejects.
            nRoundTo = txtRoundTo.Text
            If nRoundTo <= 0 Then
                If bSilent = False Then MsgBox("Trade in Increments of needs to be a positive value.", vbOKOnly, "Invalid Round To")
                Return False
            End If
        End If
        ' In the single-line If, Return False belongs to the Then part, so in silent mode a
        ' missing trade plan still falls through to True and the timer keeps computing quantities.
        If cmbTradeplan.SelectedIndex = -1 Then
            If bSilent = False Then MsgBox("Select the tradeplan to trade", vbOKOnly, "Select Tradeplan") : Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The grid fills the four ByRef arrays with the symbols chosen for closing; the owner calls
    ''' this after a close-mode submit.
    ''' </summary>
    Friend Sub GetTradesToClose(ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType As enuSymbolType())
        ctlBasketTrades.GetTradesToClose(asSymbol, asCountry, asExchange, anSymbolType)
    End Sub

    Protected Overrides Sub TranslateForm()
        optShort.Text = TL("SHORT")
        optLong.Text = TL("LONG")
        cmdCancel.Text = TL("Cancel")
    End Sub

    ''' <summary>
    ''' Skips work while hidden. Prices are refreshed before quantities so the sizing uses current
    ''' prices. Invalid input passes an amount of 0 instead of skipping the update, and nRoundTo
    ''' stays 0 when rounding is off.
    ''' </summary>
    Private Sub moTradeTimer_Tick(sender As Object, e As EventArgs) Handles moTradeTimer.Tick
        Dim nInvestmentMethod As ITradePlanManager.enuInvestmentMethod
        Dim fValue As Single
        Dim nRoundTo As Integer

        If Me.Visible = False Then Exit Sub
        Call ctlBasketTrades.UpdateLastPrices()
        ' nInvestmentMethod may already hold the chosen method even when a later check fails.
        If ValidData(nInvestmentMethod, fValue, nRoundTo, True) = False Then fValue = 0
        Call ctlBasketTrades.UpdateQuantities(nInvestmentMethod, fValue, chkRoundTo.Checked, nRoundTo)
    End Sub

    Private Sub ctlThrottleOrders_OnChartSymbol(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) Handles ctlBasketTrades.OnChartSymbol
        RaiseEvent OnChartSymbol(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    ''' <summary>
    ''' Close mode neither validates nor raises an event and just returns OK. Open mode stays open
    ''' on invalid input; otherwise it saves the settings, maps the option to its code, re-reads the
    ''' amount and raises OnSubmitOrders.
    ''' </summary>
    Private Sub ctlThrottleOrders_OnSubmitOrders(colTrades As SortedList(Of String, TypeThrottleTrade), bCloseTrades As Boolean) Handles ctlBasketTrades.OnSubmitOrders
        Dim nRoundTo As Integer
        Dim nInvestmentMethod As ITradePlanManager.enuInvestmentMethod
        Dim fValue As Single
        Dim sInvestmentMethod As String
        Dim sTradePlan As String = ""

        If mbCloseTrades = False Then
            If ValidData(nInvestmentMethod, fValue, nRoundTo, False) = False Then Exit Sub

            Call SaveValues()

            Select Case True
                Case optPercentPerBasket.Checked
                    sInvestmentMethod = "BasketPercBP"
                    fValue = CSng(txtPercentPerBasket.Text)
                Case optDollarPerBasket.Checked
                    sInvestmentMethod = "BasketDollarAmount"
                    fValue = CSng(txtDollarPerBasket.Text)
                Case optDollarPerSymbol.Checked
                    sInvestmentMethod = "SymbolDollarAmount"
                    fValue = CSng(txtDollarPerSymbol.Text)
                Case optPercentPerSymbol.Checked
                    sInvestmentMethod = "SymbolPercBP"
                    fValue = CSng(txtPercentPerSymbol.Text)
                ' ValidData has already required one option to be checked, so this branch is
                ' reached only if that rule changes.
                Case Else
                    Throw New ArgumentException("Invalid investment method")
            End Select
            ' The non-silent ValidData has already required a selection here.
            If cmbTradeplan.SelectedIndex >= 0 Then sTradePlan = cmbTradeplan.SelectedItem.ToString
            RaiseEvent OnSubmitOrders(msGroup, colTrades, sTradePlan, sInvestmentMethod, fValue)
        End If
        ' DialogResult is set before Close, and OnTradeBasketFormClosing fires after
        ' OnSubmitOrders.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Layout captured when compact mode is switched on and put back when it is switched off.
    ''' </summary>
    Private mptOldClientSize As Size
    Private mptOldPanelSize As Size
    Private miOldPanelTop As Integer
    Private miOldCompactLeft As Integer
    Private miOldStayOnTOpLeft As Integer
    Private mcolOldBackColor As Color
    Private mptOldMinimumSize As Size

    Private Sub chkStayOnTop_CheckedChanged(sender As Object, e As EventArgs) Handles chkStayOnTop.CheckStateChanged
        Me.TopMost = chkStayOnTop.Checked
    End Sub

    ''' <summary>
    ''' Compact mode hides the trade plan, direction and allocation controls; in close mode they
    ''' stay hidden either way. The unchecked branch restores whatever the last checked branch
    ''' stored.
    ''' </summary>
    Private Sub chkCompact_CheckedChanged(sender As Object, e As EventArgs) Handles chkCompact.CheckedChanged
        lblTradeplan.Visible = (chkCompact.Checked = False) AndAlso mbCloseTrades = False
        cmbTradeplan.Visible = chkCompact.Checked = False AndAlso mbCloseTrades = False
        optShort.Visible = chkCompact.Checked = False AndAlso mbCloseTrades = False
        optLong.Visible = chkCompact.Checked = False AndAlso mbCloseTrades = False
        fraAllocationMethod.Visible = chkCompact.Checked = False AndAlso mbCloseTrades = False
        If chkCompact.Checked Then
            Me.mptOldMinimumSize = MyBase.MinimumSize
            MyBase.MinimumSize = New Size(50, 50)
            Me.mcolOldBackColor = Me.BackColor
            ' Takes the direction colour set by optShort_CheckedChanged; with no direction chosen,
            ' optShort carries the form's own colour.
            Me.BackColor = IIf(optLong.Checked, optLong.BackColor, optShort.BackColor)
            Me.mptOldClientSize = MyBase.ClientSize
            Me.mptOldPanelSize = pnlctlBasketOrders.Size
            Me.miOldPanelTop = pnlctlBasketOrders.Top
            Me.miOldCompactLeft = chkCompact.Left
            Me.miOldStayOnTOpLeft = chkStayOnTop.Left
            ctlBasketTrades.CompactDisplay(True)
            ' Shrinks the client area to the compact grid's height, with the width 150 pixels
            ' narrower than the grid.
            MyBase.ClientSize = New Size(ctlBasketTrades.Width - 150, ctlBasketTrades.Height)
            chkCompact.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            chkStayOnTop.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
            chkCompact.Left = pnlctlBasketOrders.Left
            chkStayOnTop.Left = chkCompact.Left + chkCompact.Width + 5
            pnlctlBasketOrders.Dock = DockStyle.Fill
        Else
            Me.BackColor = Me.mcolOldBackColor
            MyBase.MinimumSize = Me.mptOldMinimumSize
            MyBase.ClientSize = Me.mptOldClientSize
            pnlctlBasketOrders.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top Or AnchorStyles.Bottom
            pnlctlBasketOrders.Dock = DockStyle.None
            pnlctlBasketOrders.Top = Me.miOldPanelTop
            pnlctlBasketOrders.Size = Me.mptOldPanelSize
            ctlBasketTrades.CompactDisplay(False)
            chkCompact.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            chkStayOnTop.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
            chkCompact.Left = Me.miOldCompactLeft
            chkStayOnTop.Left = Me.miOldStayOnTOpLeft
        End If
    End Sub

    ''' <summary>
    ''' Shared by all four allocation options; only the box for the chosen method stays editable.
    ''' </summary>
    Private Sub optPercBP_CheckedChanged(sender As Object, e As EventArgs) Handles optPercentPerSymbol.CheckedChanged, optPercentPerBasket.CheckedChanged, optDollarPerSymbol.CheckedChanged, optDollarPerBasket.CheckedChanged
        txtPercentPerBasket.Enabled = optPercentPerBasket.Checked
        txtPercentPerSymbol.Enabled = optPercentPerSymbol.Checked
        txtDollarPerBasket.Enabled = optDollarPerBasket.Checked
        txtDollarPerSymbol.Enabled = optDollarPerSymbol.Checked
    End Sub

    ''' <summary>
    ''' Tells the grid the side, where True means long, then tints the chosen option light red for
    ''' short or light green for long.
    ''' </summary>
    Private Sub optShort_CheckedChanged(sender As Object, e As EventArgs) Handles optLong.CheckedChanged, optShort.CheckedChanged
        ctlBasketTrades.SetDirection(optLong.Checked)
        If optShort.Checked Then
            optShort.BackColor = Color.FromArgb(255, 255, 128, 128)
            optLong.BackColor = Me.BackColor
        ElseIf optLong.Checked Then
            optShort.BackColor = Me.BackColor
            optLong.BackColor = Color.FromArgb(255, 128, 255, 128)
        Else
            optShort.BackColor = Me.BackColor
            optLong.BackColor = Me.BackColor
        End If
    End Sub

#End Region

End Class
