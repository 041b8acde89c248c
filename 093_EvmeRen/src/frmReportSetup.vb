Option Strict Off
Option Explicit On
Imports CallaRo
Imports PelviLix

' Written for this project: the report setup of a strategy (100's strategy editor opens it from
' its Reports button), from its caller. The user picks one of the strategy's timeframes and the
' strategy or the symbol performance summary; OK builds it from the profile's orders
' (CPerformanceSummary) and shows it.
Public Class frmReportSetup

    Private msProfilePath As String
    Private msProfileName As String
    Private masStrategies() As String
    Private mtSettings As TypeAnalyzeSettings

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' colTimeframes holds the strategy's timeframes (CPeriod values).
    ''' </summary>
    Public Sub Initialize(ByVal sProfilePath As String, ByVal sProfileName As String, ByVal asStrategies() As String, ByVal colTimeframes As SortedList, ByVal tSettings As TypeAnalyzeSettings)
        msProfilePath = sProfilePath
        msProfileName = sProfileName
        masStrategies = asStrategies
        mtSettings = tSettings
        cmbTimeframe.Items.Clear()
        If colTimeframes IsNot Nothing Then
            For Each oPeriod As CPeriod In colTimeframes.Values
                cmbTimeframe.Items.Add(oPeriod)
            Next
        End If
        cmbTimeframe.DisplayMember = "DescriptionTL"
        If cmbTimeframe.Items.Count > 0 Then cmbTimeframe.SelectedIndex = 0
        cmbReport.SelectedIndex = 0
        cmdOK.Enabled = cmbTimeframe.Items.Count > 0
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim oPeriod As CPeriod = CType(cmbTimeframe.SelectedItem, CPeriod)
        Dim oSummary As CPerformanceSummary

        If oPeriod Is Nothing Then Exit Sub
        goMouse.Busy()
        oSummary = New CPerformanceSummary(modUtility.goDBEngine().OpenDatabase(msProfilePath))
        If oSummary.Initialize(msProfileName, masStrategies, masStrategies(0), oPeriod.Periodicity, oPeriod.Compression, mtSettings) Then
            goMouse.Done()
            oSummary.GenerateReport(False, If(cmbReport.SelectedIndex = 0, enuReportTypes.enuStrategyPerformanceSummary, enuReportTypes.enuSymbolPerformanceSummary))
        Else
            goMouse.Done()
            MsgBox(TL("There are no trades to report for this timeframe."), MsgBoxStyle.Information, Me.Text)
            Exit Sub
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
