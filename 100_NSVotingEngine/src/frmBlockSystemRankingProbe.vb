Imports System.Data
Imports CallaRo
Imports CallaRo.modLocalize
Imports PelviLix

''' <summary>
''' The Performance (system ranking) block's vote probe at a bar: the filters in force (minimum hit
''' rate, APR and signals, most systems) and each system track with whether it passed, its back-test
''' statistics at the back-test end (hit rate, APR, signals) and its signal at the bar. In no folder
''' of this part: written for this project from its caller (CBlockSystemRanking.DoVoteProbe), as
''' ctlBlockSystemTestingProbe shows the systems' signals.
''' </summary>
Friend Class frmBlockSystemRankingProbe
    Inherits CallaRo.frmBase

    Private ReadOnly lblFilters As New Label With {.AutoSize = True, .Dock = DockStyle.Top, .Padding = New Padding(6)}
    Private WithEvents tdbSystems As New C1.Win.C1TrueDBGrid.C1TrueDBGrid With {.Dock = DockStyle.Fill, .ReadOnly = True}
    Private ReadOnly cmdOK As New Button With {.DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
    Private ReadOnly moLongImage As Image
    Private ReadOnly moShortImage As Image

    Friend Sub New(ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As CNSDPBase, ByVal nRec As Integer,
                   ByVal sHitRate As String, ByVal sAPR As String, ByVal sNumSignals As String, ByVal sMaxSystems As String)
        MyBase.New()
        Size = New Size(560, 420)
        StartPosition = FormStartPosition.CenterParent
        Controls.Add(tdbSystems)
        Controls.Add(lblFilters)
        Controls.Add(cmdOK)
        AcceptButton = cmdOK
        Dim oRes As New NSVotingEngineResource.VotingEngineResource
        moLongImage = Image.FromStream(oRes.GetType.Assembly.GetManifestResourceStream("NSVotingEngineResource.Long.ico"))
        moShortImage = Image.FromStream(oRes.GetType.Assembly.GetManifestResourceStream("NSVotingEngineResource.Short.ico"))

        Dim lstFilters As New List(Of String)
        If sHitRate.Length > 0 Then lstFilters.Add(TL("Minimum hit rate: %1 %", sHitRate))
        If sAPR.Length > 0 Then lstFilters.Add(TL("Minimum APR: %1 %", sAPR))
        If sNumSignals.Length > 0 Then lstFilters.Add(TL("Minimum signals: %1", sNumSignals))
        If sMaxSystems.Length > 0 Then lstFilters.Add(TL("Most systems: %1", sMaxSystems))
        lblFilters.Text = oDP.Date(nRec).ToString & vbCrLf & If(lstFilters.Count = 0, TL("No filters"), String.Join(vbCrLf, lstFilters))

        Dim dtSystems As New DataTable
        dtSystems.Columns.Add(TL("System"), GetType(String))
        dtSystems.Columns.Add(TL("Passed"), GetType(Boolean))
        dtSystems.Columns.Add(TL("Hit Rate %"), GetType(Single))
        dtSystems.Columns.Add(TL("APR %"), GetType(Single))
        dtSystems.Columns.Add(TL("Signals"), GetType(Integer))
        dtSystems.Columns.Add(TL("Signal"), GetType(String))
        Dim oPeriod As New CPeriod(oDP.Periodicity, oDP.Compression)
        For nTrack As Integer = 0 To oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression) - 1
            Dim oTrack As New CVotingSignals.TypeTrack(oSignals, nTrack, dBTEndDate, oPeriod)
            Dim nSign As modSignals.enuSigSign = oTrack.Signal(nRec)
            dtSystems.Rows.Add(oTrack.sSystem, oTrack.bPassed Or oTrack.bForced, oTrack.tStats.nHitRate, oTrack.tStats.fAPR,
                               oTrack.tStats.nl + oTrack.tStats.ns, If(nSign = modSignals.enuSigSign.enuLong, "1", If(nSign = modSignals.enuSigSign.enuShort, "-1", "")))
        Next
        tdbSystems.SetDataBinding(dtSystems, "", True)
        tdbSystems.Splits(0).DisplayColumns(dtSystems.Columns.Count - 1).OwnerDraw = True
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Performance Probe")
        cmdOK.Text = TL("&OK")
    End Sub

    Private Sub tdbSystems_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbSystems.OwnerDrawCell
        If e.Text <> "1" AndAlso e.Text <> "-1" Then Return
        Using oBrush As New SolidBrush(e.Style.BackColor)
            e.Graphics.FillRectangle(oBrush, e.CellRect)
        End Using
        e.Graphics.DrawImage(If(e.Text = "1", moLongImage, moShortImage), e.CellRect.Left + 2, e.CellRect.Top + 2)
        e.Handled = True
    End Sub

End Class
