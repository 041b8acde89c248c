' Loads a CallaRo.TypeGroupTraderSettings value into this control's sort-field combo, text boxes,
' check boxes and voting buttons, and relabels ETF-specific controls for ETF groups. Initialize
' stores the ETF flag in mbETF so the combo's SelectedIndexChanged handler can apply the same
' weighted-voting cutoff Initialize uses. Three numeric text boxes share one key filter.
Partial Public Class ctlGroupTraderSettings
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Set before the combo is filled, because selecting an item there raises SelectedIndexChanged,
    ''' which reads this flag.
    ''' </summary>
    Private mbETF As Boolean

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Public Sub Initialize(ByVal asField() As String, ByVal asCaption() As String, ByVal nNumFields As Integer, _
                          ByVal tSettings As CallaRo.TypeGroupTraderSettings, ByVal bETF As Boolean)

        Dim nIndex As Integer

        mbETF = bETF

        cmbSortField.Items.Clear()

        For nIndex = 0 To nNumFields - 1
            'Dont add Weight weighing factor if group is not ETF group 
            If (bETF OrElse asField(nIndex).ToUpper <> "WEIGHT") Then
                cmbSortField.Items.Add(New PelviLix.modAppUtils.ListItem(asField(nIndex), asCaption(nIndex)))
                ' A case-insensitive match selects the item just added, which is always the last
                ' one in the list.
                If String.Compare(asField(nIndex), tSettings.sSortField, True) = 0 Then
                    cmbSortField.SelectedIndex = cmbSortField.Items.Count - 1
                End If
            End If
        Next

        ' When no listed field matches the saved one, the first item is chosen.
        If cmbSortField.SelectedIndex < 0 Then
            cmbSortField.SelectedIndex = 0
        End If

        txtTopCharts.Text = tSettings.nTopCharts.ToString
        txtLoopback.Text = tSettings.nLoopBack.ToString

        ' Stored as a fraction and shown as a percent, so 0.6 appears as 60.
        txtPercent.Text = (tSettings.fPercentage * 100).ToString

        ' The box means analyze only the top members, so it is the inverse of bAnalyzeAll.
        chkAnalyzeTopMembers.Checked = Not (tSettings.bAnalyzeAll)
        chkNewSignals.Checked = tSettings.bUseNewAndReinforced
        Select Case tSettings.nVotingMethod
            Case CallaRo.enuGroupVotingMethod.Majority
                optMajority.Checked = True
            Case CallaRo.enuGroupVotingMethod.All
                optAll.Checked = True
            Case CallaRo.enuGroupVotingMethod.Percent
                optPercent.Checked = True
            ' Any unrecognized voting method falls back to Majority.
            Case Else
                optMajority.Checked = True
        End Select
        ' Matches the rule in cmbSortField_SelectedIndexChanged; for a non-ETF group at sort index
        ' 3, weighted voting shows unchecked even if it was saved as on.
        chkWeightedVoting.Checked = tSettings.bWeightedVoting AndAlso Not (cmbSortField.SelectedIndex > IIf(mbETF, 3, 2))

        chkPlotGroupChart.Checked = tSettings.bPlotGroupChart
        chkFastPlotting.Checked = tSettings.bFastPlotting
        chkRunStrategiesOnGroupSymbols.Checked = tSettings.bRunStrategiesOnGroupSymbols

        chkPlotETFOnly.Checked = tSettings.bPlotMainSymbolOnly

        If bETF Then
            chkRunStrategiesOnGroupSymbols.Text = CallaRo.TL("Run Strategies on ETF Symbols")
            chkPlotGroupChart.Text = CallaRo.TL("Always Plot the ETF Chart when Plotting the Members")
            lblPercent.Text = CallaRo.TL("% of the charts (weights) must fire Long (or Short)")
        Else
            ' Its checked state was still set above.
            chkPlotETFOnly.Visible = False
        End If

        txtCorrelationPeriods.Text = tSettings.nCorrelationPeriods
        txtCorrelationEMAPeriods.Text = tSettings.nCorrelationEMAPeriods
        txtCorrelationSecandPeriods.Text = tSettings.nCorrelationSecantPeriods
        txtBetaCorrelationPeriods.Text = tSettings.nBetaCorrelationPeriods
        txtRelativeStrenghtPeriods.Text = tSettings.nRelativeStrengthPeriods

        ' These three groups appear only for users who pass goSecurity.AuthorizedDalrizaInternal.
        grpCorrelationParams.Visible = goSecurity.AuthorizedDalrizaInternal
        grpBetaParams.Visible = goSecurity.AuthorizedDalrizaInternal
        grpRelativeStrengthParams.Visible = goSecurity.AuthorizedDalrizaInternal


    End Sub

    Private Sub txtPercent_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPercent.KeyPress
        e.Handled = Not IsKeyPressValid(e.KeyChar)
    End Sub

    Private Sub txtTopCharts_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTopCharts.KeyPress
        e.Handled = Not IsKeyPressValid(e.KeyChar)
    End Sub

    Private Sub txtLoopback_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLoopback.KeyPress
        e.Handled = Not IsKeyPressValid(e.KeyChar)
    End Sub

    ''' <summary>
    ''' Only characters that Char.IsNumber accepts and backspace (code 8) pass; anything else beeps
    ''' and is dropped through e.Handled.
    ''' </summary>
    Private Function IsKeyPressValid(ByVal chrKeyPressed As Char) As Boolean
        Const mc_nBackSpace As Integer = 8

        If Char.IsNumber(chrKeyPressed) = True OrElse Asc(chrKeyPressed) = mc_nBackSpace Then
            Return True
        Else
            Beep()
            Return False
        End If

    End Function

    Private Sub cmbSortField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSortField.SelectedIndexChanged
        ' Past the cutoff (index 3 for ETF, 2 otherwise), weighted voting is forced off and
        ' locked; at or below it, the box is re-enabled but keeps its state.
        If cmbSortField.SelectedIndex > IIf(mbETF, 3, 2) Then
            chkWeightedVoting.Checked = False
            chkWeightedVoting.Enabled = False
        Else
            chkWeightedVoting.Enabled = True
        End If
    End Sub
End Class
