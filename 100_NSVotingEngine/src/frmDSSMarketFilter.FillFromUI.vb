''' <summary>
''' The rest of the market balance form, in no folder of this part (written for this project from
''' its callers): the filter read back from the controls, and the timeframe list's item chosen by a
''' timeframe (the list runs Current+5 down to Current-5, so the item is 5 minus the timeframe).
''' </summary>
Partial Public Class frmDSSMarketFilter

    Public Sub FillMarketFilterFromUI(ByVal oMarketFilter As CDSSMarketFilter)
        oMarketFilter.Reset()
        oMarketFilter.Symbol = txtSymbol.Text.Trim
        oMarketFilter.Formula = txtVBAFormula.Text
        oMarketFilter.Timeframe = 5 - Math.Max(0, cmbTimeframe.SelectedIndex)
        oMarketFilter.MaxLongs = CInt(Val(txtMaxLongs.Text))
        oMarketFilter.MaxShorts = CInt(Val(txtMaxShorts.Text))
        ' The UI shows percentages and the filter keeps fractions: "25" is 0.25
        oMarketFilter.MaxLongsPerc = CSng(Val(txtMaxLongPerc.Text) / 100)
        oMarketFilter.MinLongsPerc = CSng(Val(txtMinLongPerc.Text) / 100)
    End Sub

    Private Sub SelectTimframeItem(ByVal cmb As ComboBox, ByVal nTimeframe As Integer)
        cmb.SelectedIndex = Math.Max(0, Math.Min(cmb.Items.Count - 1, 5 - nTimeframe))
    End Sub

End Class
