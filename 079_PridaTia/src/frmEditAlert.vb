Imports CallaRo
Imports CallaRo.modLocalize

''' <summary>
''' The alert dialog of the alert manager (add, edit, trendline): the symbol, the quote field and
''' direction, the limit, the periodicity among the loaded ones, good-till-cancelled, and what the
''' alert does when it fires (AlertType: 1 sound, 2 message, 4 alerts viewer). A trendline alert
''' keeps its line; its limit is the line's value as the manager works it out. The form was in no
''' folder and is written for this project from CAlertManager's calls.
''' </summary>
Friend Class frmEditAlert

    ' The quote fields an alert can watch, in the order offered
    Private Shared ReadOnly manFields() As IAlertManager.enuAlertType = {IAlertManager.enuAlertType.Last, IAlertManager.enuAlertType.Bid, IAlertManager.enuAlertType.Ask,
        IAlertManager.enuAlertType.OpenPrice, IAlertManager.enuAlertType.High, IAlertManager.enuAlertType.Low, IAlertManager.enuAlertType.PreviousClose,
        IAlertManager.enuAlertType.NetChange, IAlertManager.enuAlertType.PercentChange, IAlertManager.enuAlertType.Volume,
        IAlertManager.enuAlertType.High52Week, IAlertManager.enuAlertType.Low52Week}

    Private manPeriodicities() As enuPeriodicity
    Private manCompressions() As Short
    Private moOTUtility As IOTUtility
    Private moTrendline As IAlert

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Alert")
        lblSymbol.Text = TL("Symbol:")
        lblField.Text = TL("Alert on:")
        optAbove.Text = TL("At or above")
        optBelow.Text = TL("At or below")
        lblLimit.Text = TL("Limit:")
        lblPeriod.Text = TL("Periodicity:")
        chkGTC.Text = TL("Good till cancelled")
        chkSound.Text = TL("Play sound")
        chkDialog.Text = TL("Show a message")
        chkViewer.Text = TL("Show the alerts viewer")
        chkShowChart.Text = TL("Show the chart")
        cmdOK.Text = TL("OK")
        cmdCancel.Text = TL("Cancel")
    End Sub

    Friend Sub Initialize(ByVal sSymbol As String, ByVal anPeriodicities() As enuPeriodicity, ByVal anCompressions() As Short, ByVal oOTUtility As IOTUtility)
        manPeriodicities = anPeriodicities
        manCompressions = anCompressions
        moOTUtility = oOTUtility
        txtSymbol.Text = sSymbol
        cmbField.Items.Clear()
        For Each nField As IAlertManager.enuAlertType In manFields
            cmbField.Items.Add(CAlertUtil.AlertTypeName(nField))
        Next
        cmbField.SelectedIndex = 0
        cmbPeriod.Items.Clear()
        For n As Integer = 0 To anPeriodicities.Length - 1
            cmbPeriod.Items.Add(PelviLix.CProfile.GetPeriod(anPeriodicities(n), anCompressions(n)).Description)
        Next
        If cmbPeriod.Items.Count > 0 Then cmbPeriod.SelectedIndex = 0
    End Sub

    Friend Sub InitRegularAlert(ByVal sSymbol As String, ByVal fPrice As Single)
        txtSymbol.Text = sSymbol
        If fPrice <> 0 Then txtLimit.Text = Format(fPrice)
    End Sub

    Friend Sub InitTrendlineAlert(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreateDate As Date, ByVal dX1 As Date, ByVal fY1 As Single,
                                  ByVal dX2 As Date, ByVal fY2 As Single, ByVal bPriceAbove As Boolean)
        moTrendline = New CVTAlert With {.Trendline = True, .DateCreated = dCreateDate, .TrendlineDate1 = dX1, .TrendlinePrice1 = fY1, .TrendlineDate2 = dX2, .TrendlinePrice2 = fY2}
        txtSymbol.Text = sSymbol
        txtSymbol.Enabled = False
        txtLimit.Text = Format(fY2)
        txtLimit.Enabled = False
        ' The price above the line now crosses it going down
        optBelow.Checked = bPriceAbove
        optAbove.Checked = Not bPriceAbove
        SelectPeriod(nPeriodicity, nCompression)
        cmbPeriod.Enabled = False
    End Sub

    Friend Sub InitData(ByVal oAlert As IAlert)
        txtSymbol.Text = oAlert.Symbol
        If oAlert.Trendline Then
            InitTrendlineAlert(oAlert.Symbol, oAlert.Periodicity, oAlert.Compression, oAlert.DateCreated, oAlert.TrendlineDate1, oAlert.TrendlinePrice1,
                               oAlert.TrendlineDate2, oAlert.TrendlinePrice2, oAlert.DirectionBelow)
        End If
        If Array.IndexOf(manFields, oAlert.RTField) >= 0 Then cmbField.SelectedIndex = Array.IndexOf(manFields, oAlert.RTField)
        optBelow.Checked = oAlert.DirectionBelow
        optAbove.Checked = Not oAlert.DirectionBelow
        txtLimit.Text = Format(oAlert.Limit)
        SelectPeriod(oAlert.Periodicity, oAlert.Compression)
        chkGTC.Checked = oAlert.GTC
        chkSound.Checked = oAlert.AlertType Mod 2 = 1
        chkDialog.Checked = oAlert.AlertType \ 2 Mod 2 = 1
        chkViewer.Checked = oAlert.AlertType \ 4 Mod 2 = 1
        txtWAVPath.Text = oAlert.WAVPath
        chkShowChart.Checked = oAlert.ShowChart
    End Sub

    ''' <summary>
    ''' The dialog's values into the alert. A symbol the symbol database does not know keeps the
    ''' default country, exchange and type; a new alert starts active, created now.
    ''' </summary>
    Friend Sub GetValues(ByVal oAlert As IAlert)
        Dim oSymbol As LandeBex = Nothing
        oAlert.Symbol = txtSymbol.Text.Trim()
        If moOTUtility IsNot Nothing AndAlso moOTUtility.GetSymbolInfo(oAlert.Symbol, "", oSymbol) Then
            oAlert.Country = oSymbol.Country
            oAlert.Exchange = oSymbol.Exchange
            oAlert.SymbolType = oSymbol.SymbolType
        ElseIf oAlert.Country = "" Then
            oAlert.Country = CAlertUtil.DefaultCountry
            oAlert.Exchange = CAlertUtil.DefaultExchange
            oAlert.SymbolType = CAlertUtil.DefaultSymbolType
        End If
        oAlert.RTField = manFields(cmbField.SelectedIndex)
        oAlert.DirectionBelow = optBelow.Checked
        oAlert.Limit = CSng(txtLimit.Text)
        If cmbPeriod.SelectedIndex >= 0 Then
            oAlert.Periodicity = manPeriodicities(cmbPeriod.SelectedIndex)
            oAlert.Compression = manCompressions(cmbPeriod.SelectedIndex)
        End If
        oAlert.GTC = chkGTC.Checked
        oAlert.AlertType = If(chkSound.Checked, 1, 0) + If(chkDialog.Checked, 2, 0) + If(chkViewer.Checked, 4, 0)
        oAlert.WAVPath = txtWAVPath.Text
        oAlert.ShowChart = chkShowChart.Checked
        If moTrendline IsNot Nothing Then
            oAlert.Trendline = True
            oAlert.TrendlineDate1 = moTrendline.TrendlineDate1
            oAlert.TrendlinePrice1 = moTrendline.TrendlinePrice1
            oAlert.TrendlineDate2 = moTrendline.TrendlineDate2
            oAlert.TrendlinePrice2 = moTrendline.TrendlinePrice2
            oAlert.DateCreated = moTrendline.DateCreated
        End If
        If oAlert.AlertID = 0 Then
            oAlert.Status = IAlertManager.enuAlertStatus.Active
            If moTrendline Is Nothing Then oAlert.DateCreated = Now
        End If
    End Sub

    Private Sub SelectPeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        For n As Integer = 0 To manPeriodicities.Length - 1
            If manPeriodicities(n) = nPeriodicity AndAlso manCompressions(n) = nCompression Then cmbPeriod.SelectedIndex = n
        Next
    End Sub

    ''' <summary>
    ''' A symbol and a number for the limit are needed.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If txtSymbol.Text.Trim() = "" Then
            MsgBox(TL("Please enter a symbol for the alert."), MsgBoxStyle.Information, TL("Alert"))
        ElseIf Not IsNumeric(txtLimit.Text) Then
            MsgBox(TL("Please enter a number for the alert's limit."), MsgBoxStyle.Information, TL("Alert"))
        Else
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

End Class
