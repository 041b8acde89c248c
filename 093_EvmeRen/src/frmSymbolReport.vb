Option Strict On
Imports CallaRo
Imports CallaRo.modLocalize

''' <summary>
''' Lists the symbols that have orders. The chosen symbol's report, a performance summary or a
''' performance detail as the object that opened the window gives it (GetSymbolReport), opens in
''' the report window. The form was in no folder of the part and is written for this project from
''' the calls of CPerformanceSummary and CPerformanceDetail.
''' </summary>
Public Class frmSymbolReport
    Inherits CallaRo.frmBase

    Friend WithEvents lstSymbols As ListBox
    Friend WithEvents cmdView As Button
    Friend WithEvents cmdClose As Button

    Private moPerformanceSummary As CPerformanceSummary
    Private moPerformanceDetail As CPerformanceDetail

    Public Sub New()
        MyBase.New()
        Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}

        lstSymbols = New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
        cmdClose = New Button With {.Text = "Close"}
        cmdView = New Button With {.Text = "View"}
        pnlButtons.Controls.Add(cmdClose)
        pnlButtons.Controls.Add(cmdView)
        Controls.Add(lstSymbols)
        Controls.Add(pnlButtons)
        ClientSize = New Size(240, 320)
        StartPosition = FormStartPosition.CenterParent
        Text = "Symbol Report"
    End Sub

    Friend Sub Initialize(ByVal oPerformanceSummary As CPerformanceSummary, ByVal asSymbols() As String)
        moPerformanceSummary = oPerformanceSummary
        LoadSymbols(asSymbols)
    End Sub

    Friend Sub Initialize(ByVal oPerformanceDetail As CPerformanceDetail, ByVal asSymbols() As String)
        moPerformanceDetail = oPerformanceDetail
        LoadSymbols(asSymbols)
    End Sub

    Private Sub LoadSymbols(ByVal asSymbols() As String)
        lstSymbols.Items.Clear()
        If asSymbols IsNot Nothing Then lstSymbols.Items.AddRange(asSymbols)
        If lstSymbols.Items.Count > 0 Then lstSymbols.SelectedIndex = 0
        cmdView.Enabled = lstSymbols.Items.Count > 0
    End Sub

    Private Sub cmdView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdView.Click, lstSymbols.DoubleClick
        Dim sSymbol As String

        If lstSymbols.SelectedItem Is Nothing Then Exit Sub
        sSymbol = CStr(lstSymbols.SelectedItem)
        If moPerformanceSummary IsNot Nothing Then
            ShowReport(moPerformanceSummary.GetSymbolReport(sSymbol), enuReportTypes.SymbolPerformanceSummary, TL("Symbol Performance Summary Report"), Nothing, False, True)
        ElseIf moPerformanceDetail IsNot Nothing Then
            ShowReport(moPerformanceDetail.GetSymbolReport(sSymbol), enuReportTypes.SymbolPerformance, TL("Symbol Performance Detail Report"), Nothing, False, True)
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Close()
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL(Me.Text)
        cmdView.Text = TL(cmdView.Text)
        cmdClose.Text = TL(cmdClose.Text)
    End Sub

End Class
