''' <summary>
''' The trade calculator (and option calculator) that frmAllocation shows: the sizing methods of
''' CTradeSize (a fixed number of shares, a fixed amount, a percent of equity) with their amounts,
''' the part of that size to allocate (ctlAllocationAdjuster), the quantity it comes to at the last
''' close, and a pair's spread ratio. The control was in no folder; it is written for this project
''' from frmAllocation's calls, in the plainest layout.
''' </summary>
Friend Class ctlAllocation
    Inherits CallaRo.ctlBase

    Friend WithEvents fraVTMethods As GroupBox
    Friend WithEvents optFixedTradeSize As RadioButton
    Friend WithEvents optFixedAmount As RadioButton
    Friend WithEvents optPercentOfEquity As RadioButton
    Friend WithEvents txtFixedTradeSize As TextBox
    Friend WithEvents txtFixedAmount As TextBox
    Friend WithEvents txtPercentOfEquity As TextBox
    Friend WithEvents cmdVTSetDefault As Button
    Friend WithEvents lblDefaultMethod As Label
    Friend WithEvents ctlAdjuster As ctlAllocationAdjuster
    Friend WithEvents lblQuantity As Label
    Friend WithEvents lblSpreadRatio As Label
    Friend WithEvents txtSpreadRatio As TextBox

    Private Const SECTION_ALLOCATION As String = "AllocationControl"
    Private Const SECTION_OPTION_ALLOCATION As String = "OptionAllocationControl"

    Private moDP As CNSDPBase
    Private moTradePlan As ITradePlan
    Private moTradeSize As CTradeSize
    Private mtParams As CTradeSize.TypeTradeSizeParameters
    Private mbOption As Boolean
    Private mfQuantity As Single

    Public Sub New()
        fraVTMethods = New GroupBox With {.Location = New Point(6, 4), .Size = New Size(300, 110)}
        optFixedTradeSize = New RadioButton With {.Location = New Point(10, 20), .Size = New Size(150, 22)}
        optFixedAmount = New RadioButton With {.Location = New Point(10, 50), .Size = New Size(150, 22)}
        optPercentOfEquity = New RadioButton With {.Location = New Point(10, 80), .Size = New Size(150, 22)}
        txtFixedTradeSize = New TextBox With {.Location = New Point(170, 20), .Size = New Size(110, 22)}
        txtFixedAmount = New TextBox With {.Location = New Point(170, 50), .Size = New Size(110, 22)}
        txtPercentOfEquity = New TextBox With {.Location = New Point(170, 80), .Size = New Size(110, 22)}
        fraVTMethods.Controls.AddRange(New Control() {optFixedTradeSize, optFixedAmount, optPercentOfEquity, txtFixedTradeSize, txtFixedAmount, txtPercentOfEquity})
        cmdVTSetDefault = New Button With {.Location = New Point(6, 120), .Size = New Size(100, 24)}
        lblDefaultMethod = New Label With {.Location = New Point(112, 124), .Size = New Size(200, 20)}
        ctlAdjuster = New ctlAllocationAdjuster With {.Location = New Point(320, 4), .Size = New Size(70, 140)}
        lblQuantity = New Label With {.Location = New Point(6, 154), .Size = New Size(300, 20)}
        lblSpreadRatio = New Label With {.Location = New Point(6, 180), .Size = New Size(100, 20)}
        txtSpreadRatio = New TextBox With {.Location = New Point(112, 178), .Size = New Size(80, 22)}
        Controls.AddRange(New Control() {fraVTMethods, cmdVTSetDefault, lblDefaultMethod, ctlAdjuster, lblQuantity, lblSpreadRatio, txtSpreadRatio})
        Size = New Size(400, 210)
        TranslateForm()
    End Sub

    Protected Overrides Sub TranslateForm()
        If fraVTMethods Is Nothing Then Exit Sub
        fraVTMethods.Text = TL("Trade Size")
        optFixedTradeSize.Text = TL("Fixed Trade Size")
        optFixedAmount.Text = TL("Fixed Amount")
        optPercentOfEquity.Text = TL("Percent of Equity")
        cmdVTSetDefault.Text = TL("Set Default")
        lblSpreadRatio.Text = TL("Spread Ratio")
    End Sub

    Friend Sub Initialize(ByVal oDP As CNSDPBase, ByVal oTradePlan As ITradePlan, ByVal oTradeSize As CTradeSize, ByVal tTradeSizeParams As CTradeSize.TypeTradeSizeParameters, ByVal fSpreadRatio As Single, ByVal oBrokerageIni As CIni, ByVal bOptionCalculator As Boolean)
        moDP = oDP
        moTradePlan = oTradePlan
        moTradeSize = oTradeSize
        mtParams = tTradeSizeParams
        mbOption = bOptionCalculator
        txtFixedTradeSize.Text = CStr(mtParams.dFixedTradeSize)
        txtFixedAmount.Text = CStr(mtParams.dFixedAmount)
        txtPercentOfEquity.Text = CStr(mtParams.dPercentOfEQuity)
        Select Case If(mtParams.sVTSelectedMethod, "").ToUpperInvariant
            Case CTradeSize.METHOD_FIXED_AMOUNT.ToUpperInvariant : optFixedAmount.Checked = True
            Case CTradeSize.METHOD_PERCENT_OF_EQUITY.ToUpperInvariant : optPercentOfEquity.Checked = True
            Case Else : optFixedTradeSize.Checked = True
        End Select
        lblDefaultMethod.Text = TL("Default: %1", If(mtParams.sVTSelectedMethod, CTradeSize.METHOD_FIXED_TRADE_SIZE))
        txtSpreadRatio.Text = CStr(fSpreadRatio)
        lblSpreadRatio.Visible = Not mbOption AndAlso oDP IsNot Nothing AndAlso (oDP.SymbolType = enuSymbolType.Spread OrElse oDP.SymbolType = enuSymbolType.RatioSpread)
        txtSpreadRatio.Visible = lblSpreadRatio.Visible
        ctlAdjuster.Initialize(100, 0)
        Recalculate()
    End Sub

    ''' <summary>The method and amounts as the boxes give them.</summary>
    Private Function CurrentParameters() As CTradeSize.TypeTradeSizeParameters
        Dim tParams As CTradeSize.TypeTradeSizeParameters = mtParams
        Dim dValue As Double
        If Double.TryParse(txtFixedTradeSize.Text, dValue) Then tParams.dFixedTradeSize = dValue
        If Double.TryParse(txtFixedAmount.Text, dValue) Then tParams.dFixedAmount = dValue
        If Double.TryParse(txtPercentOfEquity.Text, dValue) Then tParams.dPercentOfEQuity = dValue
        tParams.sVTSelectedMethod = If(optFixedAmount.Checked, CTradeSize.METHOD_FIXED_AMOUNT, If(optPercentOfEquity.Checked, CTradeSize.METHOD_PERCENT_OF_EQUITY, CTradeSize.METHOD_FIXED_TRADE_SIZE))
        Return tParams
    End Function

    ''' <summary>The quantity of the chosen method, allocated in part.</summary>
    Private Sub Recalculate() Handles optFixedTradeSize.CheckedChanged, optFixedAmount.CheckedChanged, optPercentOfEquity.CheckedChanged, txtFixedTradeSize.TextChanged, txtFixedAmount.TextChanged, txtPercentOfEquity.TextChanged
        If moTradeSize Is Nothing Then Exit Sub
        mfQuantity = CSng(Math.Floor(moTradeSize.GetDefaultMethodQuantity(moDP, CTradePlanUtils.GetLastRec(moDP), CurrentParameters, Nothing, moTradePlan) * ctlAdjuster.CurrentAllocation / 100.0!))
        lblQuantity.Text = TL("Quantity: %1", mfQuantity)
    End Sub

    Private Sub ctlAdjuster_OnAllocationChanged(ByVal fCurrentAllocation As Single) Handles ctlAdjuster.OnAllocationChanged
        Recalculate()
    End Sub

    Private Sub cmdVTSetDefault_Click(sender As Object, e As EventArgs) Handles cmdVTSetDefault.Click
        SetDefaultAllocation()
    End Sub

    ''' <summary>The method and amounts shown become the default (saved at Terminate).</summary>
    Friend Sub SetDefaultAllocation()
        mtParams = CurrentParameters()
        lblDefaultMethod.Text = TL("Default: %1", mtParams.sVTSelectedMethod)
    End Sub

    ''' <summary>Saves the default method in the profile's settings.</summary>
    Friend Sub Terminate(ByVal oBrokerageIni As CIni, ByVal oProfileIni As CIni)
        If oProfileIni IsNot Nothing AndAlso moTradeSize IsNot Nothing Then
            moTradeSize.SaveParameters(oProfileIni, If(mbOption, SECTION_OPTION_ALLOCATION, SECTION_ALLOCATION), If(mbOption, mtParams, CurrentParameters))
        End If
    End Sub

    Friend Sub GetValues(ByRef fQuantity As Single, ByRef fSpreadRatio As Single)
        Dim fRatio As Single
        fQuantity = mfQuantity
        If Single.TryParse(txtSpreadRatio.Text, fRatio) Then fSpreadRatio = fRatio
    End Sub

    Public WriteOnly Property DP() As CNSDPBase
        Set(Value As CNSDPBase)
            moDP = Value
            Recalculate()
        End Set
    End Property

End Class
