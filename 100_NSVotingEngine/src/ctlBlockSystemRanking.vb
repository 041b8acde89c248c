Option Strict On
Option Explicit On

Imports CallaRo.modLocalize

''' <summary>
''' The settings of the "Performance" block (CBlockSystemRanking): what the systems (or the
''' strategies, in the strategy manager) are ranked by, which minimums they must meet (hit rate,
''' APR, number of signals), and how many of them stay active. In no folder of this part: written
''' for this project from its callers (the block, its form and the strategy manager's form).
''' </summary>
Friend Class ctlBlockSystemRanking
    Inherits CallaRo.ctlBase

    ''' <summary>Where set (the Strategy Wizard), a click reports the setting as a parameter</summary>
    Friend mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter
    ''' <summary>The form is closing: a click no longer reports a parameter</summary>
    Friend ParentFormClosing As Boolean

    Private mbStrategyVoting As Boolean
    Private ReadOnly lblRateBy As New Label With {.AutoSize = True}
    Private ReadOnly cmbRateBy As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 160}
    Private ReadOnly chkHitRate As New CheckBox With {.AutoSize = True}
    Private ReadOnly txtHitRate As New TextBox With {.Width = 60}
    Private ReadOnly chkAPR As New CheckBox With {.AutoSize = True}
    Private ReadOnly txtAPR As New TextBox With {.Width = 60}
    Private ReadOnly chkSignals As New CheckBox With {.AutoSize = True}
    Private ReadOnly txtSignals As New TextBox With {.Width = 60}
    Private ReadOnly chkLimit As New CheckBox With {.AutoSize = True}
    Private ReadOnly txtMaxActive As New TextBox With {.Width = 60}

    ' The ranking choices in the list's order
    Private Shared ReadOnly manRateBy() As CBlockSystemRanking.enuSystemRate = {CBlockSystemRanking.enuSystemRate.enuHitRate, CBlockSystemRanking.enuSystemRate.enuAPR,
        CBlockSystemRanking.enuSystemRate.enuNetProfit, CBlockSystemRanking.enuSystemRate.enuAvgPerTrade, CBlockSystemRanking.enuSystemRate.enuNone}

    Public Sub New()
        MyBase.New()
        Dim oLayout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2}
        oLayout.Controls.Add(lblRateBy, 0, 0) : oLayout.Controls.Add(cmbRateBy, 1, 0)
        oLayout.Controls.Add(chkHitRate, 0, 1) : oLayout.Controls.Add(txtHitRate, 1, 1)
        oLayout.Controls.Add(chkAPR, 0, 2) : oLayout.Controls.Add(txtAPR, 1, 2)
        oLayout.Controls.Add(chkSignals, 0, 3) : oLayout.Controls.Add(txtSignals, 1, 3)
        oLayout.Controls.Add(chkLimit, 0, 4) : oLayout.Controls.Add(txtMaxActive, 1, 4)
        Controls.Add(oLayout)
        Size = New Size(360, 170)
        For Each oControl As Control In New Control() {cmbRateBy, chkHitRate, txtHitRate, chkAPR, txtAPR, chkSignals, txtSignals, chkLimit, txtMaxActive}
            AddHandler oControl.Click, AddressOf Parameter_Click
        Next
    End Sub

    Protected Overrides Sub TranslateForm()
        Dim sWhat As String = If(mbStrategyVoting, TL("strategies"), TL("systems"))
        lblRateBy.Text = TL("Rank the %1 by:", sWhat)
        chkHitRate.Text = TL("Minimum hit rate (%)")
        chkAPR.Text = TL("Minimum APR (%)")
        chkSignals.Text = TL("Minimum number of signals")
        chkLimit.Text = TL("Active %1 at most", sWhat)
        cmbRateBy.Items.Clear()
        cmbRateBy.Items.AddRange(New Object() {TL("Hit Rate"), TL("APR"), TL("Net Profit"), TL("Average per Trade"), TL("None")})
    End Sub

    Friend Sub Initialize(ByVal bStrategyVoting As Boolean, ByVal nRateBy As CBlockSystemRanking.enuSystemRate, ByVal nFilterBy As CBlockSystemRanking.enuSystemFilter,
                          ByVal fMinHitRate As Single, ByVal fMinAPR As Single, ByVal nMinSignals As Integer, ByVal bLimitSystems As Boolean, ByVal nMaxActive As Integer,
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        mbStrategyVoting = bStrategyVoting
        TranslateForm()
        cmbRateBy.SelectedIndex = Math.Max(0, Array.IndexOf(manRateBy, nRateBy))
        chkHitRate.Checked = (nFilterBy And CBlockSystemRanking.enuSystemFilter.enuHitRate) <> 0
        chkAPR.Checked = (nFilterBy And CBlockSystemRanking.enuSystemFilter.enuAPR) <> 0
        chkSignals.Checked = (nFilterBy And CBlockSystemRanking.enuSystemFilter.enuNumSignals) <> 0
        txtHitRate.Text = fMinHitRate.ToString
        txtAPR.Text = fMinAPR.ToString
        txtSignals.Text = nMinSignals.ToString
        chkLimit.Checked = bLimitSystems
        txtMaxActive.Text = nMaxActive.ToString
        mdelAddParam = delAddParam
    End Sub

    Friend Sub GetValues(ByRef nRateBy As CBlockSystemRanking.enuSystemRate, ByRef nFilterBy As CBlockSystemRanking.enuSystemFilter, ByRef fMinHitRate As Single,
                         ByRef fMinAPR As Single, ByRef nMinSignals As Integer, ByRef bLimitSystems As Boolean, ByRef nMaxActive As Integer)
        nRateBy = manRateBy(Math.Max(0, cmbRateBy.SelectedIndex))
        nFilterBy = CBlockSystemRanking.enuSystemFilter.enuNone
        If chkHitRate.Checked Then nFilterBy = nFilterBy Or CBlockSystemRanking.enuSystemFilter.enuHitRate
        If chkAPR.Checked Then nFilterBy = nFilterBy Or CBlockSystemRanking.enuSystemFilter.enuAPR
        If chkSignals.Checked Then nFilterBy = nFilterBy Or CBlockSystemRanking.enuSystemFilter.enuNumSignals
        fMinHitRate = CSng(txtHitRate.Text)
        fMinAPR = CSng(txtAPR.Text)
        nMinSignals = CInt(txtSignals.Text)
        bLimitSystems = chkLimit.Checked
        nMaxActive = CInt(txtMaxActive.Text)
    End Sub

    Friend Function ValidateInput() As Boolean
        For Each oText As TextBox In New TextBox() {txtHitRate, txtAPR, txtSignals, txtMaxActive}
            If Not IsNumeric(oText.Text) OrElse CSng(oText.Text) < 0 Then
                MsgBox(TL("The values need to be numbers, zero or more!"), MsgBoxStyle.Exclamation)
                oText.Focus()
                Return False
            End If
        Next
        Return True
    End Function

    Private Sub Parameter_Click(ByVal sender As Object, ByVal e As EventArgs)
        If mdelAddParam Is Nothing OrElse ParentFormClosing Then Return
        Dim asKeys(2) As String
        If sender Is cmbRateBy Then
            asKeys(2) = "RateBy" : mdelAddParam.Invoke(asKeys, enuFieldType.enumList, True, 1, 5, 1)
        ElseIf sender Is txtHitRate Then
            asKeys(2) = "MinHitRate" : mdelAddParam.Invoke(asKeys, enuFieldType.enumInteger, False, 0, 100, 5)
        ElseIf sender Is txtAPR Then
            asKeys(2) = "MinAPR" : mdelAddParam.Invoke(asKeys, enuFieldType.enumInteger, False, 0, 100, 5)
        ElseIf sender Is txtSignals Then
            asKeys(2) = "MinSignals" : mdelAddParam.Invoke(asKeys, enuFieldType.enumInteger, False, 0, 50, 1)
        ElseIf sender Is txtMaxActive Then
            asKeys(2) = "MaxActive" : mdelAddParam.Invoke(asKeys, enuFieldType.enumInteger, False, 1, 20, 1)
        Else
            asKeys(2) = "FilterBy" : mdelAddParam.Invoke(asKeys, enuFieldType.enumList, True, 0, 15, 1)
        End If
    End Sub

End Class
