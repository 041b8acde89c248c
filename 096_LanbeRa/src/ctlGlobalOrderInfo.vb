' Windows Forms control where the user sets a trade plan's side (long, short or either), its
' account and its initial quantity, and sees a summary of the plan's orders. Initialize must run
' first: it stores the data provider and order support, builds the CTradeSize sizing object and
' fills the account list. Assigning TradePlan then loads the plan into the controls with the
' change handlers detached, and attaches them again afterwards. User edits are reported to the
' host through the Friend events; only the account is written back into the plan directly, while
' quantity, side and spread ratio travel only as events.
Imports CallaRo
Imports PelviLix
Imports QuariRex

Friend Class ctlGlobalOrderInfo
    Inherits CallaRo.ctlBase

    Private Const INI_SECTION_GLOBAL_ORDER_INFO As String = "Global Order Info"
    Private Const INI_ITEM_USE_DEFAULT_QUANTITY As String = "Use Default Quantity"

    ''' <summary>
    ''' Bounds used by the Validating check and when accepting a computed size; a computed size
    ''' outside them is replaced with COrderUtils.DefaultQuantity.
    ''' </summary>
    Private Const MIN_QUANTITY As Integer = 0
    Private Const MAX_QUANTITY As Integer = 10000000

    ''' <summary>
    ''' Stays Nothing until TradePlan is assigned; UpdateTradeDescriptions checks for that, but the
    ''' account and calculator paths assume it is set.
    ''' </summary>
    Private moTradePlan As ITradePlan
    Private moDP As CNSDPBase

    Private moOrderSupport As IOrderSupport

    Private msBroker As String
    Private msAccountName As String

    Private msProfile As String

    ''' <summary>
    ''' Created in Initialize and used by UpdateTradePlan, UpdateInitialQuantity and the calculator,
    ''' so those need Initialize to have run.
    ''' </summary>
    Private moTradeSize As CTradeSize
    ''' <summary>
    ''' Loaded from the profile INI "AllocationControl" entry in InitTradeSize, and loaded again
    ''' each time the calculator dialog closes.
    ''' </summary>
    Private mtTradeSizeParams As CTradeSize.TypeTradeSizeParameters
    ''' <summary>
    ''' Starts as the Initialize argument and changes only when the calculator returns a different
    ''' ratio.
    ''' </summary>
    Private mfSpreadRatio As Single
    ''' <summary>
    ''' When False the Either option is hidden, because its Visible follows its Enabled state in
    ''' UpdateTradePlan.
    ''' </summary>
    Private mbUseEither As Boolean

    ''' <summary>
    ''' bLong and bEither arrive as (True, False) for long, (False, False) for short and (False,
    ''' True) for either.
    ''' </summary>
    Friend Event OnTradeChanged(ByVal bLong As Boolean, ByVal bEither As Boolean)
    Friend Event OnQuantityChanged(ByVal fQuantity As Single)
    Friend Event OnSpreadRatioChanged(ByVal fSpreadRatio As Single)
    Friend Event OnAccountChanged(ByVal sAccount As String)
    Friend Event OnSubmitPlan()
    Friend Event OnCancelPlan()

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region " Control Overrides "
    Protected Overrides Sub TranslateForm()
        fraGlobalOrderInfo.Text = TL("Global Order Information")
        lblAccount.Text = TL("Account:")
        lblInitialQuantity.Text = TL("Initial Quantity:")
        ' Passing False redraws the position label without raising OnQuantityChanged; the call
        ' does nothing until Initialize has set the order support.
        UpdateSubmitLabel(False)
        cmdCancel.Text = TL("&Cancel")
        cmdTradeCalculator.Text = TL("Trade Calculator")
        chkDefaultQuantity.Text = TL("Set as default.")

        ttMain.SetToolTip(optTradeTypeLong, "Set trade plan long.")
        ttMain.SetToolTip(optTradeTypeShort, "Set trade plan short.")
        ttMain.SetToolTip(cmdCancel, TL("Cancel trade plan setup."))
        ttMain.SetToolTip(cmdSubmit, TL("Submit trade plan."))
        ttMain.SetToolTip(cmdTradeCalculator, "Calculator to adjust entry quantity.")
        ttMain.SetToolTip(chkDefaultQuantity, "Check to save the current quantity above as the quantity to always use.")
    End Sub
#End Region

#Region " Event Handlers "
    ''' <summary>
    ''' Only ever narrows the labels, so they never overlap the Cancel button or run past the frame.
    ''' For example, with Left 10, Width 500 and Cancel at 400, the width becomes 400 minus (10 plus
    ''' the right margin).
    ''' </summary>
    Private Sub ctlGlobalOrderInfo_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If (Me.lblPosition.Left + Me.lblPosition.Width) > Me.cmdCancel.Left Then
            Me.lblPosition.Width = Me.cmdCancel.Left - (Me.lblPosition.Left + Me.lblPosition.Margin.Right)
        End If

        If (Me.lblWarning.Left + Me.lblWarning.Width) > Me.fraGlobalOrderInfo.Width Then
            Me.lblWarning.Width = Me.fraGlobalOrderInfo.Width - (Me.lblWarning.Left + Me.lblWarning.Margin.Right)
        End If
    End Sub

    ''' <summary>
    ''' Letters and spaces are blocked, but punctuation such as "." or "," still gets through.
    ''' Control characters also pass, including the one produced by Ctrl+V, so pasted text is caught
    ''' only by Validating.
    ''' </summary>
    Private Sub txtInitialQuantity_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtInitialQuantity.KeyPress
        If Not (Char.IsDigit(e.KeyChar) = True Or Char.IsControl(e.KeyChar) = True _
                                              Or Char.IsPunctuation(e.KeyChar) = True) _
                                              Then
            e.Handled = True
            Return
        End If
    End Sub

    ''' <summary>
    ''' This handler has no Handles clause. It is attached in UpdateTradePlan, so typing raises
    ''' OnQuantityChanged only after a plan has been assigned.
    ''' </summary>
    Private Sub txtInitialQuantity_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        UpdateSubmitLabel(True)
    End Sub

    Private Sub txtInitialQuantity_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtInitialQuantity.Validating
        Dim value As Integer

        ' Text that does not parse as a whole number, such as "1.5" or ",", is treated as out of
        ' range, so InitialQuantity never silently reports 0 for it.
        Dim bParsed As Boolean = Integer.TryParse(Me.txtInitialQuantity.Text, value)

        If Not bParsed OrElse value < MIN_QUANTITY OrElse value > MAX_QUANTITY Then
            MsgBox(TL("The entered value is not within the acceptable range.") & ControlChars.NewLine & _
                   TL("The acceptable range for this value is (%1) to (%2).", MIN_QUANTITY, MAX_QUANTITY), _
                   MsgBoxStyle.Information, _
                   TL("Value Out of Range"))
            ' Cancelling keeps focus in the box until the text is a whole number from 0 to
            ' 10,000,000.
            e.Cancel = True
            Return

        End If
    End Sub

    Private Sub optTradeTypeEither_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' CheckedChanged fires on both the option losing the check and the one gaining it.
        ' Returning early on the unchecked side means only the newly selected option raises
        ' OnTradeChanged.
        If Not Me.optTradeTypeEither.Checked Then
            Return
        End If

        RaiseEvent OnTradeChanged(False, True)
        UpdateTradeTypeDisplay()
    End Sub

    Private Sub optTradeTypeLong_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not Me.optTradeTypeLong.Checked Then
            Return
        End If

        RaiseEvent OnTradeChanged(True, False)
        UpdateTradeTypeDisplay()
    End Sub

    Private Sub optTradeTypeShort_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not Me.optTradeTypeShort.Checked Then
            Return
        End If

        If Me.optTradeTypeShort.Checked Then
            RaiseEvent OnTradeChanged(False, False)
        End If
        UpdateTradeTypeDisplay()
    End Sub

    Private Sub lstAccounts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sAccount As String

        ' SelectedIndex is -1 when nothing is selected, for instance after the list is cleared.
        If Me.lstAccounts.SelectedIndex < 0 Then Exit Sub

        sAccount = CType(Me.lstAccounts.Items(Me.lstAccounts.SelectedIndex), String)

        ' The new account is written into the plan before UpdateInitialQuantity, because that
        ' method sizes the trade from moTradePlan.AccountName.
        moTradePlan.AccountName = sAccount

        ' Update initial quantity based on account.
        UpdateInitialQuantity()

        RaiseEvent OnAccountChanged(sAccount)
    End Sub

    Private Sub cmdTradeCalculator_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTradeCalculator.Click
        ' Two INI objects are needed: the system one is passed to the dialog, and the profile one
        ' is used on Terminate and for reloading the sizing parameters.
        Dim oSystemIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        Dim oProfileIni As New CIni(CDBUtils.ProfileDBPath(Me.msProfile), CDBUtils.INITableName)
        Dim hAllocCalculator As New frmAllocation
        Dim fAllocationAmount As Single
        Dim fSpreadRatio As Single
        Dim dr As DialogResult

        hAllocCalculator.Initialize(Me.moDP, Me.moTradePlan, Me.moTradeSize, Me.mtTradeSizeParams, Me.mfSpreadRatio, oSystemIni, False)

        dr = hAllocCalculator.ShowDialog(Me.ParentForm)
        If dr = Windows.Forms.DialogResult.OK Then
            Call hAllocCalculator.GetValues(fAllocationAmount, fSpreadRatio)

            If mfSpreadRatio <> fSpreadRatio Then
                mfSpreadRatio = fSpreadRatio
                RaiseEvent OnSpreadRatioChanged(mfSpreadRatio)
                Call UpdateTradeDescriptions()

            End If

            ' A zero or negative allocation leaves the quantity box unchanged.
            If (fAllocationAmount > 0) Then
                ' For example, 250 is copied as is, while 20,000,000 exceeds MAX_QUANTITY and
                ' becomes the default quantity. Setting the text fires TextChanged, which raises
                ' OnQuantityChanged.
                If CDec(fAllocationAmount) >= MIN_QUANTITY _
                        And CDec(fAllocationAmount) <= MAX_QUANTITY Then
                    txtInitialQuantity.Text = fAllocationAmount.ToString()

                Else
                    txtInitialQuantity.Text = COrderUtils.DefaultQuantity.ToString()

                End If
            End If
        End If

        ' Terminate runs whatever the dialog returned, and the sizing parameters are then read
        ' again from the profile so the control matches what the profile holds after the dialog.
        Call hAllocCalculator.Terminate(oSystemIni, oProfileIni)
        hAllocCalculator = Nothing

        mtTradeSizeParams = moTradeSize.LoadParameters(oProfileIni, "AllocationControl", moDP)

        oSystemIni.Dispose()
        oProfileIni.Dispose()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        RaiseEvent OnCancelPlan()
    End Sub

    Private Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSubmit.Click
        ' Logs the order summary exactly as shown, so the log records what the user saw when
        ' submitting.
        Call CLogUtils.LogIt("Submit click: " & lblPosition.Text, CLogUtils.enuLogFrequency.Normal)
        RaiseEvent OnSubmitPlan()
    End Sub
#End Region
#Region " Public Methods "
    ''' <summary>
    ''' Paper-based order support always gets the neutral colour; otherwise green, red or yellow
    ''' follows the checked side. The quantity is parsed as a Single, so "1.5" reports 1.5 here even
    ''' though InitialQuantity returns 0 for it.
    ''' </summary>
    Private Sub UpdateSubmitLabel(ByVal bFireQuantityChanged As Boolean)
        Dim dQuantity As Single

        If moOrderSupport Is Nothing Then Exit Sub

        If moOrderSupport.PaperBased = True Then
            lblPosition.BackColor = System.Drawing.SystemColors.Control
        Else
            If optTradeTypeLong.Checked Then
                lblPosition.BackColor = System.Drawing.Color.LimeGreen
            ElseIf optTradeTypeShort.Checked Then
                lblPosition.BackColor = System.Drawing.Color.Tomato
            ElseIf optTradeTypeEither.Checked Then
                lblPosition.BackColor = System.Drawing.Color.Yellow
            Else
                lblPosition.BackColor = System.Drawing.SystemColors.Control
            End If
        End If

        If Not Single.TryParse(Me.txtInitialQuantity.Text, dQuantity) Then
            dQuantity = 0
        End If

        If bFireQuantityChanged Then
            RaiseEvent OnQuantityChanged(dQuantity)
        End If

        UpdateTradeDescriptions()

    End Sub

    ''' <summary>
    ''' Must be called before TradePlan is assigned. It fixes the data provider, order support,
    ''' profile, spread ratio and Either permission for the life of the control.
    ''' </summary>
    Friend Sub Initialize(ByVal oDP As CNSDPBase, _
                          ByVal oSymbol As LandeBex, _
                          ByVal oOrderSupport As IOrderSupport, _
                          ByVal sBroker As String, _
                          ByVal sProfile As String, _
                          ByVal fSpreadRatio As Single, _
                          ByVal nAdvisor As Integer, _
                          ByVal bUseEither As Boolean)
        Dim oAccounts As New System.Collections.Generic.List(Of String)
        Dim nIndex As Integer
        Dim nLastRec As Integer

        moDP = oDP
        moOrderSupport = oOrderSupport
        msBroker = sBroker
        msProfile = sProfile
        mfSpreadRatio = fSpreadRatio
        mbUseEither = bUseEither

        ' Hide this button for now.
        chkDefaultQuantity.Enabled = False
        chkDefaultQuantity.Visible = False

        ' Set units appropriate for symbol.
        If oDP.SymbolType = enuSymbolType.Future Then
            lblUnit.Text = TL("Contracts")
        End If

        ' Initialize trade sizing utility object.
        nLastRec = CTradePlanUtils.GetLastRec(moDP)
        ' The sizing object is seeded with the date and close price of the provider's last record.
        moTradeSize = New CTradeSize(oSymbol, moDP.Date(nLastRec), moDP.Close(nLastRec), nAdvisor, Me.moOrderSupport, Me.msProfile, False)

        ' Get accounts.
        If moOrderSupport.NumSupportedAccounts > 0 Then
            For nIndex = 0 To moOrderSupport.NumSupportedAccounts - 1
                oAccounts.Add(moOrderSupport.GetAccountName(nIndex))
            Next nIndex

            oAccounts.Sort()
            Me.lstAccounts.Items.AddRange(oAccounts.ToArray)

        Else
            lstAccounts.Enabled = False

        End If

    End Sub

    Public WriteOnly Property DP() As CNSDPBase
        Set(ByVal value As CNSDPBase)
            moDP = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when the list is empty, and also when it has items but none is selected.
    ''' </summary>
    Friend ReadOnly Property Account() As String
        Get

            If Me.lstAccounts.Items.Count > 0 Then
                Return CType(lstAccounts.SelectedItem, String)
            Else
                Return Nothing
            End If

        End Get
    End Property

    ''' <summary>
    ''' Text that is blank or not a whole number, such as "12.5", yields 0.
    ''' </summary>
    Friend ReadOnly Property InitialQuantity() As Integer
        Get
            Dim nValue As Integer

            ' Validate initial quantity field.
            If Integer.TryParse(txtInitialQuantity.Text, nValue) Then
                Return nValue
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Assigning reloads every control from the plan; bEither tells the control to show the plan as
    ''' Either instead of as short.
    ''' </summary>
    Friend WriteOnly Property TradePlan(Optional ByVal bEither As Boolean = False) As ITradePlan
        Set(ByVal oTradePlan As ITradePlan)
            UpdateTradePlan(oTradePlan, bEither)
        End Set
    End Property
#End Region
#Region " Private Methods "
    ''' <summary>
    ''' The handlers are detached so that setting options, text and selection in code does not echo
    ''' events back to the host. Finally attaches them again even if loading throws. On the first
    ''' call nothing is attached yet, and RemoveHandler then does nothing.
    ''' </summary>
    Private Sub UpdateTradePlan(ByVal oTradePlan As ITradePlan, bEither As Boolean)
        RemoveHandler optTradeTypeEither.CheckedChanged, AddressOf Me.optTradeTypeEither_CheckedChanged
        RemoveHandler optTradeTypeLong.CheckedChanged, AddressOf Me.optTradeTypeLong_CheckedChanged
        RemoveHandler optTradeTypeShort.CheckedChanged, AddressOf Me.optTradeTypeShort_CheckedChanged
        RemoveHandler txtInitialQuantity.TextChanged, AddressOf txtInitialQuantity_TextChanged
        RemoveHandler lstAccounts.SelectedIndexChanged, AddressOf lstAccounts_SelectedIndexChanged

        Try
            moTradePlan = oTradePlan
            msAccountName = moTradePlan.AccountName

            ' Update account for trade sizing utility object.
            moTradeSize.UpdateAccount(msAccountName)

            ' Init trade sizing utility object.
            InitTradeSize(moTradePlan.InitialQuantity, moTradePlan.Started)

            Dim bLongSide As Boolean = oTradePlan.LongSide

            optTradeTypeLong.Checked = bLongSide
            ' For example, LongSide False with bEither True checks only Either; with bEither False
            ' it checks Short.
            optTradeTypeShort.Checked = (Not bLongSide) AndAlso (Not bEither)
            optTradeTypeEither.Checked = bEither

            ' If trade, set controls appropriate to whether order is executed and support for short side.
            txtInitialQuantity.Enabled = Not moTradePlan.Started
            cmdTradeCalculator.Enabled = txtInitialQuantity.Enabled
            optTradeTypeLong.Enabled = txtInitialQuantity.Enabled
            optTradeTypeShort.Enabled = txtInitialQuantity.Enabled
            optTradeTypeEither.Enabled = txtInitialQuantity.Enabled AndAlso mbUseEither
            optTradeTypeEither.Visible = optTradeTypeEither.Enabled
            lstAccounts.Enabled = txtInitialQuantity.Enabled

            ' Global order type selector
            optTradeTypeLong.Enabled = Not moTradePlan.Started
            optTradeTypeShort.Enabled = optTradeTypeLong.Enabled
            optTradeTypeEither.Enabled = optTradeTypeLong.Enabled

            ' Option plans that have option orders relabel the sides: calls show Bullish and
            ' Bearish, and other classes show Neutral on both.
            If moTradePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.Option _
                        AndAlso moTradePlan.HasOptionOrders Then

                If moTradePlan.OptionsClass = ITradePlanTemplate.enuOptionsClass.CallOptions Then
                    optTradeTypeLong.Text = TL("Bullish")
                    optTradeTypeShort.Text = TL("Bearish")
                Else
                    optTradeTypeLong.Text = TL("Neutral")
                    optTradeTypeShort.Text = TL("Neutral")
                End If

            Else
                optTradeTypeLong.Text = TL("Buy")
                optTradeTypeShort.Text = TL("Sell")
            End If

            ' Select the correct account
            Me.lstAccounts.SelectedItem = moTradePlan.AccountName

            UpdateTradeTypeDisplay()
            UpdateTradeDescriptions()

        Finally
            AddHandler optTradeTypeEither.CheckedChanged, AddressOf Me.optTradeTypeEither_CheckedChanged
            AddHandler optTradeTypeLong.CheckedChanged, AddressOf Me.optTradeTypeLong_CheckedChanged
            AddHandler optTradeTypeShort.CheckedChanged, AddressOf Me.optTradeTypeShort_CheckedChanged
            AddHandler txtInitialQuantity.TextChanged, AddressOf txtInitialQuantity_TextChanged
            AddHandler Me.lstAccounts.SelectedIndexChanged, AddressOf Me.lstAccounts_SelectedIndexChanged
        End Try
    End Sub

    ''' <summary>
    ''' Builds the position label from the order summaries of the first step only, using the plan's
    ''' stored InitialQuantity instead of the text box.
    ''' </summary>
    Private Sub UpdateTradeDescriptions()
        Dim oTradeStep As ITradeStep
        Dim oCondition As ITradeCondition
        Dim oOrder As ITradePlanOrder
        Dim nLastRec As Integer
        Dim sDescriptions As String = ""

        If moTradePlan Is Nothing Then Exit Sub
        If moTradePlan.Steps.Count <= 0 Then Exit Sub

        nLastRec = CTradePlanUtils.GetLastRec(moDP)

        ' For now, use the first step only.
        oTradeStep = moTradePlan.Steps(0)

        For Each oCondition In oTradeStep.Conditions
            For Each oOrder In oCondition.Orders
                sDescriptions = sDescriptions & oOrder.OrderSummary(True, moTradePlan.InitialQuantity, moDP, nLastRec, True) & ", "

            Next oOrder
        Next oCondition

        ' This drops the trailing ", ", so two orders give "A, B"; a plan with no orders clears
        ' the label.
        If sDescriptions.Length > 0 Then
            sDescriptions = sDescriptions.Remove(sDescriptions.Length - 2, 2)
        End If

        lblPosition.Text = sDescriptions
        lblPosition.Refresh()

    End Sub

    Private Sub UpdateTradeTypeDisplay()
        ' Passing Nothing gives Color.Empty, which returns an unchecked option to its inherited
        ' background.
        optTradeTypeEither.BackColor = TIIf(optTradeTypeEither.Checked, System.Drawing.Color.Yellow, Nothing)
        optTradeTypeShort.BackColor = TIIf(optTradeTypeShort.Checked, System.Drawing.Color.Tomato, Nothing)
        optTradeTypeLong.BackColor = TIIf(optTradeTypeLong.Checked, System.Drawing.Color.LimeGreen, Nothing)

        UpdateSubmitLabel(False)

        optTradeTypeEither.Refresh()
        optTradeTypeLong.Refresh()
        optTradeTypeShort.Refresh()

        ' The hard-to-borrow note appears only for Short or Either, and only once both order
        ' support and the data provider are set.
        If (optTradeTypeEither.Checked OrElse optTradeTypeShort.Checked) AndAlso
            Me.moOrderSupport IsNot Nothing AndAlso
            Me.moDP IsNot Nothing AndAlso
            Me.moOrderSupport.IsEasyToBorrow(moDP.Symbol, moDP.SymbolType) = False Then
            lblWarning.Text = $"Note: {moDP.Symbol} is hard to borrow against."

        Else
            lblWarning.Text = ""

        End If
    End Sub

    ''' <summary>
    ''' Recomputes the default size for the plan's current account. It is called from the account
    ''' handler, so the new text raises OnQuantityChanged.
    ''' </summary>
    Private Sub UpdateInitialQuantity()
        Dim oIni As CIni
        Dim nRecIndex As Integer

        ' A disabled box means the plan has started, and its quantity must stay as it is.
        If txtInitialQuantity.Enabled = False Then Exit Sub

        ' Update account
        moTradeSize.UpdateAccount(moTradePlan.AccountName)

        nRecIndex = CTradePlanUtils.GetLastRec(moDP)
        ' With no data record to size from, the current text is kept.
        If nRecIndex < 0 Then Exit Sub

        oIni = New CIni(CDBUtils.ProfileDBPath(Me.msProfile), CDBUtils.INITableName)

        txtInitialQuantity.Text = moTradeSize.GetDefaultMethodQuantity(moDP, nRecIndex, mtTradeSizeParams, oIni, moTradePlan).ToString()

        oIni.Dispose()
    End Sub

    ''' <summary>
    ''' Loads the sizing parameters and computes the default size. That size is stored in the plan
    ''' only when the plan has not started and has no quantity yet.
    ''' </summary>
    Private Sub InitTradeSize(ByVal fInitialQuantity As Single, _
                              ByVal bPlanStarted As Boolean)
        Dim oIni As New CIni(CDBUtils.ProfileDBPath(Me.msProfile), CDBUtils.INITableName)
        Dim nLastRec As Integer

        ' Load parameters
        mtTradeSizeParams = moTradeSize.LoadParameters(oIni, "AllocationControl", moDP)

        nLastRec = CTradePlanUtils.GetLastRec(moDP)
        ' Without any data the plan's own quantity is shown and CurrentTradeSize is left as it
        ' was.
        If nLastRec < 0 Then
            oIni.Dispose()
            txtInitialQuantity.Text = moTradePlan.InitialQuantity.ToString()
            Exit Sub
        End If

        ' Get default initial quantity.
        moTradeSize.CurrentTradeSize = moTradeSize.GetDefaultMethodQuantity(moDP, nLastRec, mtTradeSizeParams, oIni, moTradePlan)
        oIni.Dispose()

        ' If the quantity is not set, set to the default account based shares
        If Not bPlanStarted AndAlso fInitialQuantity <= 0 Then
            If CDec(moTradeSize.CurrentTradeSize) >= MIN_QUANTITY _
                    And CDec(moTradeSize.CurrentTradeSize) <= MAX_QUANTITY Then
                moTradePlan.InitialQuantity = moTradeSize.CurrentTradeSize

            Else
                moTradePlan.InitialQuantity = COrderUtils.DefaultQuantity

            End If
        End If

        ' This runs while TextChanged is detached in UpdateTradePlan, so showing the quantity
        ' raises no OnQuantityChanged.
        txtInitialQuantity.Text = moTradePlan.InitialQuantity.ToString()
    End Sub
#End Region

End Class
