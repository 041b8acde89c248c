Imports CallaRo
Imports CallaRo.modLocalize

''' <summary>
''' The Seasonality block's settings: the seasonal period (quarter, month or week of the year, week
''' of the quarter, day of the month or week, hour of the week or day), the seasonal lookback, and
''' whether it is measured against a market symbol. In the Strategy Wizard (a parameter delegate) a
''' click reports the setting as a parameter. In no folder of this part: written for this project
''' from its caller (CBlockSeasonality.EditSettingsEx).
''' </summary>
Friend Class frmBlockSeasonality
    Inherits CallaRo.frmBase

    Private ReadOnly manPeriods() As enuSeasonalityPeriodicity = {enuSeasonalityPeriodicity.QuarterOfYear, enuSeasonalityPeriodicity.MonthOfYear,
        enuSeasonalityPeriodicity.WeekOfYear, enuSeasonalityPeriodicity.WeekOfQuarter, enuSeasonalityPeriodicity.DayOfMonth, enuSeasonalityPeriodicity.DayOfWeek,
        enuSeasonalityPeriodicity.HourOfWeek, enuSeasonalityPeriodicity.HourOfDay}
    Private ReadOnly masPeriods() As String = {"Quarter of Year", "Month of Year", "Week of Year", "Week of Quarter", "Day of Month", "Day of Week", "Hour of Week", "Hour of Day"}
    Private ReadOnly cmbPeriod As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 150}
    Private ReadOnly nudLookback As New NumericUpDown With {.Minimum = 1, .Maximum = 1000}
    Private ReadOnly chkMarketRelative As New CheckBox With {.AutoSize = True}
    Private ReadOnly txtSymbol As New TextBox With {.Width = 100}
    Private ReadOnly lblPeriod As New Label With {.AutoSize = True}
    Private ReadOnly lblLookback As New Label With {.AutoSize = True}
    Private ReadOnly cmdOK As New Button
    Private ReadOnly cmdCancel As New Button With {.DialogResult = DialogResult.Cancel}
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Public Sub New()
        MyBase.New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Dim oLayout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
        oLayout.Controls.Add(lblPeriod) : oLayout.Controls.Add(cmbPeriod)
        oLayout.Controls.Add(lblLookback) : oLayout.Controls.Add(nudLookback)
        oLayout.Controls.Add(chkMarketRelative) : oLayout.Controls.Add(txtSymbol)
        Dim oButtons As New FlowLayoutPanel With {.AutoSize = True}
        oButtons.Controls.AddRange(New Control() {cmdOK, cmdCancel})
        oLayout.Controls.Add(oButtons)
        Controls.Add(oLayout)
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        For Each sPeriod As String In masPeriods
            cmbPeriod.Items.Add(TL(sPeriod))
        Next
        AddHandler chkMarketRelative.CheckedChanged, Sub() txtSymbol.Enabled = chkMarketRelative.Checked
        AddHandler cmbPeriod.MouseUp, Sub() AddParam("Period", enuFieldType.enumList, 0, manPeriods.Length - 1)
        AddHandler nudLookback.MouseUp, Sub() AddParam("Lookback", enuFieldType.enumInteger, 1, 1000)
        AddHandler chkMarketRelative.MouseUp, Sub() AddParam("MarketRelative", enuFieldType.enumList, 0, 1)
        AddHandler cmdOK.Click, AddressOf cmdOK_Click
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Seasonality")
        lblPeriod.Text = TL("Seasonal period:")
        lblLookback.Text = TL("Seasonal lookback:")
        chkMarketRelative.Text = TL("Relative to the market:")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub

    Friend Sub Initialize(ByVal nPeriod As enuSeasonalityPeriodicity, ByVal bMarketRelative As Boolean, ByVal sSymbol As String, ByVal nLookback As Integer,
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        mdelAddParam = delAddParam
        cmbPeriod.SelectedIndex = Math.Max(0, Array.IndexOf(manPeriods, nPeriod))
        nudLookback.Value = Math.Max(nudLookback.Minimum, Math.Min(nudLookback.Maximum, nLookback))
        chkMarketRelative.Checked = bMarketRelative
        txtSymbol.Text = sSymbol
        txtSymbol.Enabled = bMarketRelative
    End Sub

    Friend Sub GetValues(ByRef nPeriod As enuSeasonalityPeriodicity, ByRef bMarketRelative As Boolean, ByRef sSymbol As String, ByRef nLookback As Integer)
        nPeriod = manPeriods(Math.Max(0, cmbPeriod.SelectedIndex))
        bMarketRelative = chkMarketRelative.Checked
        sSymbol = txtSymbol.Text.Trim.ToUpper
        nLookback = CInt(nudLookback.Value)
    End Sub

    Private Sub AddParam(ByVal sParam As String, ByVal nType As enuFieldType, ByVal fMin As Single, ByVal fMax As Single)
        If mdelAddParam Is Nothing Then Exit Sub
        mdelAddParam.Invoke(New String() {Nothing, Nothing, sParam}, nType, nType = enuFieldType.enumList, fMin, fMax, 1)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        If chkMarketRelative.Checked AndAlso txtSymbol.Text.Trim.Length = 0 Then
            MsgBox(TL("Enter the market's symbol!"), MsgBoxStyle.Exclamation)
            Return
        End If
        DialogResult = If(BlockReadOnly OrElse mdelAddParam IsNot Nothing, DialogResult.Cancel, DialogResult.OK)
    End Sub

End Class
