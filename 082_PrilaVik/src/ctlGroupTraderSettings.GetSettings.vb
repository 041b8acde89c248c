' Written for this project from its caller frmGroupTraderSettings: GetSettings reads back what
' Initialize showed.
Partial Public Class ctlGroupTraderSettings

    Public Sub GetSettings(ByRef tSettings As CallaRo.TypeGroupTraderSettings)
        If cmbSortField.SelectedIndex >= 0 Then tSettings.sSortField = CStr(CType(cmbSortField.SelectedItem, PelviLix.modAppUtils.ListItem).oData)
        tSettings.nTopCharts = CInt(Val(txtTopCharts.Text))
        tSettings.nLoopBack = CInt(Val(txtLoopback.Text))
        ' The percentage is shown as a whole number and stored as a fraction
        tSettings.fPercentage = CSng(Val(txtPercent.Text) / 100)
        tSettings.bAnalyzeAll = Not chkAnalyzeTopMembers.Checked
        tSettings.bUseNewAndReinforced = chkNewSignals.Checked
        tSettings.nVotingMethod = If(optAll.Checked, CallaRo.enuGroupVotingMethod.All, If(optPercent.Checked, CallaRo.enuGroupVotingMethod.Percent, CallaRo.enuGroupVotingMethod.Majority))
        tSettings.bWeightedVoting = chkWeightedVoting.Checked
        tSettings.bPlotGroupChart = chkPlotGroupChart.Checked
        tSettings.bFastPlotting = chkFastPlotting.Checked
        tSettings.bRunStrategiesOnGroupSymbols = chkRunStrategiesOnGroupSymbols.Checked
        tSettings.bPlotMainSymbolOnly = chkPlotETFOnly.Checked
        tSettings.nCorrelationPeriods = CInt(Val(txtCorrelationPeriods.Text))
        tSettings.nCorrelationEMAPeriods = CInt(Val(txtCorrelationEMAPeriods.Text))
        tSettings.nCorrelationSecantPeriods = CInt(Val(txtCorrelationSecandPeriods.Text))
        tSettings.nBetaCorrelationPeriods = CInt(Val(txtBetaCorrelationPeriods.Text))
        tSettings.nRelativeStrengthPeriods = CInt(Val(txtRelativeStrenghtPeriods.Text))
    End Sub

End Class
