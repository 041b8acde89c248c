' Displays one account's equity history as a line chart and its performance figures as formatted
' labels. ChangeAccount only forwards to UpdateEquityCurve, which rebuilds the chart's single
' series and every label from the account on each call, so no account data is kept between calls.
' TranslateForm and the end of UpdateEquityCurve both set the chart's translated tooltip.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports PelviLix
Imports C1.Win.C1Chart

Partial Friend Class ctlEquityCurve
    Inherits ctlBase
    
    Private msAccountName As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()


    End Sub

    Protected Overrides Sub TranslateForm()
        ttMain.SetToolTip(c1cOutput2D, TL("Equity Curve"))
    End Sub

    Friend Sub Initialize(ByVal oINI As CIni, ByVal bVirtualBroker As Boolean)

    End Sub

    Friend Sub Terminate(ByVal oINI As CIni)

    End Sub

    Friend Sub ChangeAccount(ByVal oAccount As IAccount)
        UpdateEquityCurve(oAccount)
    End Sub

    ''' <summary>
    ''' Rebuilds the chart from scratch on every call; oAccount must be set, since its members are
    ''' read without checks.
    ''' </summary>
    Friend Sub UpdateEquityCurve(ByVal oAccount As IAccount)
        c1cOutput2D.ChartGroups(0).ChartData.SeriesList.Clear()
        c1cOutput2D.Footer.Visible = True
        c1cOutput2D.Footer.Text = " "
        c1cOutput2D.ChartArea.AxisX.AnnoFormat = FormatEnum.DateShort
        c1cOutput2D.ChartArea.AxisY.AnnoFormat = FormatEnum.NumericCurrency
        c1cOutput2D.BorderStyle = BorderStyle.None
        c1cOutput2D.Interaction.Enabled = True
        ' Automatic axis limits let the scale refit to each new account's date and equity range.
        c1cOutput2D.ChartArea.AxisX.AutoMax = True
        c1cOutput2D.ChartArea.AxisX.AutoMin = True
        c1cOutput2D.ChartArea.AxisY.AutoMax = True
        c1cOutput2D.ChartArea.AxisY.AutoMin = True
        c1cOutput2D.ChartArea.AxisX.Text = "Date"
        c1cOutput2D.ChartArea.AxisY.Text = "Equity"
        c1cOutput2D.ChartGroups(0).ChartData.SeriesList.Clear()
        With c1cOutput2D.ChartGroups(0).ChartData.SeriesList.AddNewSeries
            .SymbolStyle.Color = Color.Black
            .LineStyle.Color = Color.Black
            .LineStyle.Pattern = LinePatternEnum.Solid
            .SymbolStyle.Shape = SymbolShapeEnum.Dot
            .SymbolStyle.Size = 1
            ' Dates become X and equity values Y, paired by position, so both arrays need matching
            ' order and length.
            .X.CopyDataIn(oAccount.EquityDates)
            .Y.CopyDataIn(oAccount.EquityValues)
        End With
        ' "$0.00" puts a literal dollar sign before two decimals, so 1234.5 shows as $1234.50.
        lblStartingBalanceValue.Text = Format(oAccount.StartingBalance, "$0.00")
        lblEndingBalanceValue.Text = Format(oAccount.EndingBalance, "$0.00")
        lblNetProfitValue.Text = Format(oAccount.NetProfit, "$0.00")
        ' The % in the format multiplies by 100, so a value of 0.1234 shows as 12.34%.
        lblPercentReturnValue.Text = Format(oAccount.PercentReturn, "0.00%")
        lblMaxDrawdownValue.Text = Format(oAccount.MaxDrawdown, "$0.00")
        lblMaxDDPercentValue.Text = Format(oAccount.MaxDrawdownPercent, "0.00%")
        lblReturnvsDDValue.Text = Format(oAccount.ReturnvsDrawdown, "0.00")
        lblAnnualPercentReturnValue.Text = Format(oAccount.AnnualPercentReturn, "0.00%")
        lblAveragePercentInvestedValue.Text = Format(oAccount.AveragePercentInvested, "0.00%")
        lblNoOfTradesValue.Text = oAccount.NumberOfTrades.ToString()
        lblHitRateValue.Text = Format(oAccount.HitRate, "0.00%")
        lblPPTValue.Text = Format(oAccount.ProfitPerTrade, "0.00%")
        ' Reapplies the same translated tooltip that TranslateForm sets.
        ttMain.SetToolTip(c1cOutput2D, TL("Equity Curve"))
    End Sub

End Class
