' A user control that explains how block voting resolved one bar. It shows a grid of each source's
' signals inside a lookback window, the signal counts, text for the voting method and the conflict
' resolution rule, and a Long, Short or X icon for each outcome. SetupVoteProbe drives the work in
' order: it builds the columns, enables owner drawing and loads the icons, fills the rows, and
' then writes the rule texts. The image fields are shared by the setup methods and the
' OwnerDrawCell handler, which turns the "1" and "-1" texts in the Signal column into Long and
' Short icons.
Imports PelviLix.modSignals

Partial Friend Class ctlBlockVotingProbe
    Inherits CallaRo.ctlBase

#Region "variables"

    ''' <summary>
    ''' All four images are loaded together by SetupGridDrawing. moShortImage is loaded last and
    ''' acts as the loaded flag, so if an earlier stream fails it stays Nothing and the next call
    ''' reloads all four.
    ''' </summary>
    Private moCheckImage As Image
    Private moXImage As Image
    Private moLongImage As Image
    Private moShortImage As Image

    ''' <summary>
    ''' Holds the summary of one bar. nSources is how many atData entries LoadGrid walks. nLongs and
    ''' nShorts feed the count labels and percentages. The two Sig fields are the outcomes of voting
    ''' and of conflict resolution, and they pick the icons.
    ''' </summary>
    Friend Structure tVotingProbe
        Dim nSources As Integer
        Dim nLongs As Short
        Dim nShorts As Integer
        Dim nVoteMethodSig As enuSigSign
        Dim nConflictResSig As enuSigSign
        ''' <summary>
        ''' Each entry's anRec, anSig and anLongScore arrays are read in parallel up to nNumSig.
        ''' LoadGrid stops at the first record after nRec, so any signals listed after that one are
        ''' never shown.
        ''' </summary>
        Dim atData() As CBlockVoting.TypeVoteData
    End Structure

#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Only the frame captions are set here. Label texts are built and translated later, in the
    ''' setup methods.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        fraSignals.Text = CallaRo.modLocalize.TL("Signals")
        fraVotingMethod.Text = CallaRo.modLocalize.TL("Voting Method")
        fraConflictResolution.Text = CallaRo.modLocalize.TL("Conflict Resolution")
    End Sub

    ''' <summary>
    ''' This fills the grid, counts, rule texts and icons for one bar. Each call binds a new
    ''' DataTable. The images are loaded on the first call and reused after that.
    ''' </summary>
    Friend Sub SetupVoteProbe(tVotingProbe As tVotingProbe, oDP As CallaRo.CNSDPBase, nRec As Integer, nTolerance As Integer, nVoteMethod As CBlockVoting.enuVoteMethod, fVotePct As Single,
                              nConflictRes As CBlockVoting.enuConflictResolution, fConflictPct As Single)

        ' A fresh table on each call replaces the grid's previous DataSource, so rows from an
        ' earlier bar never carry over.
        Dim oBlocksData As New DataTable

        'setup test systems grid
        SetupGridColumns(oBlocksData, tdbVotedSignals)
        ' Must run after SetupGridColumns, because it marks display column 3 as owner drawn and
        ' that column exists only once the table is bound.
        SetupGridDrawing(tdbVotedSignals)
        LoadGrid(tVotingProbe, oDP, oBlocksData, nRec, nTolerance)

        SetupVotingMethod(tVotingProbe, nVoteMethod, fVotePct)
        SetupConflictRes(tVotingProbe, nConflictRes, fConflictPct)
        ' Uses the same window as LoadGrid. For example, with nRec 100 and nTolerance 5, records
        ' 95 through 100 are shown.
        lblLookbackPeriod.Text = CallaRo.modLocalize.TL("Lookback Period: " & nTolerance)
    End Sub

    ''' <summary>
    ''' Headers are translated through TL, but LoadGrid writes cells by position 0 to 4 and owner
    ''' drawing targets position 3. Any change to the column order must be matched in both places.
    ''' </summary>
    Sub SetupGridColumns(ByRef oSystemsData As DataTable, ByRef tdbSystems As C1.Win.C1TrueDBGrid.C1TrueDBGrid)

        'create columns
        oSystemsData.Columns.Add(CallaRo.modLocalize.TL("Block"), Type.GetType("System.String"))
        oSystemsData.Columns.Add(CallaRo.modLocalize.TL("System"), Type.GetType("System.String"))
        oSystemsData.Columns.Add(CallaRo.modLocalize.TL("Advisor"), Type.GetType("System.Int32"))
        oSystemsData.Columns.Add(CallaRo.modLocalize.TL("Signal"), Type.GetType("System.String"))
        oSystemsData.Columns.Add(CallaRo.modLocalize.TL("Date"), Type.GetType("System.DateTime"))
        ' Widths are set by position after binding, so they follow the column order above.
        tdbSystems.DataSource = oSystemsData
        tdbSystems.Splits(0).DisplayColumns(0).Width = 87
        tdbSystems.Splits(0).DisplayColumns(1).Width = 87
        tdbSystems.Splits(0).DisplayColumns(2).Width = 54
        tdbSystems.Splits(0).DisplayColumns(3).Width = 51
        tdbSystems.Splits(0).DisplayColumns(4).Width = 45

    End Sub

    Sub SetupGridDrawing(ByRef tdbSystems As C1.Win.C1TrueDBGrid.C1TrueDBGrid)
        Dim oResource As New NSVotingEngineResource.VotingEngineResource
        Dim oStream As IO.Stream

        ' Set on every call, before the early exit, because each call binds a new table.
        tdbSystems.Splits(0).DisplayColumns(3).OwnerDraw = True

        ' The icons are loaded only once per control instance.
        If moShortImage IsNot Nothing Then Exit Sub

        ' oResource only serves to reach the assembly that embeds the icons. Each name must match
        ' an embedded resource exactly, or no stream comes back and loading the image fails.
        oStream = oResource.GetType.Assembly.GetManifestResourceStream("NSVotingEngineResource.Check.ico")
        moCheckImage = Image.FromStream(oStream)

        oStream = oResource.GetType.Assembly.GetManifestResourceStream("NSVotingEngineResource.X.ico")
        moXImage = Image.FromStream(oStream)

        oStream = oResource.GetType.Assembly.GetManifestResourceStream("NSVotingEngineResource.Long.ico")
        moLongImage = Image.FromStream(oStream)

        oStream = oResource.GetType.Assembly.GetManifestResourceStream("NSVotingEngineResource.Short.ico")
        moShortImage = Image.FromStream(oStream)

    End Sub

    Private Sub LoadGrid(tVotingProbe As tVotingProbe, oDP As CallaRo.CNSDPBase, ByRef oSystemsData As DataTable, nRec As Integer, nTolerance As Integer)
        Dim oSystemRow As DataRow
        Dim nSource As Integer
        Dim nBlocksig As Integer

        ' Adds one row per source, even when none of its signals falls in the window. Such a row
        ' keeps only the Block column, plus System if applicable.
        For nSource = 0 To tVotingProbe.nSources - 1
            oSystemRow = oSystemsData.NewRow
            oSystemRow.Item(0) = tVotingProbe.atData(nSource).sBlock
            ' The System column is filled only when the source has no long score array. When
            ' scores exist, the Advisor column shows the score instead.
            If tVotingProbe.atData(nSource).anLongScore Is Nothing Then
                oSystemRow.Item(1) = tVotingProbe.atData(nSource).sSource
            End If

            ' Later signals in the window overwrite earlier ones, so each row shows the last
            ' qualifying signal. With nRec 100, nTolerance 5 and anRec {90, 96, 99, 102}: 90 is
            ' skipped, 96 is written, 99 overwrites it, and 102 ends the loop.
            For nBlocksig = 0 To tVotingProbe.atData(nSource).nNumSig - 1
                If tVotingProbe.atData(nSource).anRec(nBlocksig) >= nRec - nTolerance And tVotingProbe.atData(nSource).anRec(nBlocksig) <= nRec Then
                    If tVotingProbe.atData(nSource).anLongScore IsNot Nothing Then
                        oSystemRow.Item(2) = tVotingProbe.atData(nSource).anLongScore(nBlocksig)
                    End If
                    ' Only Long and Short write the Signal text. A later signal with neither sign
                    ' updates the date but leaves the earlier "1" or "-1" in place.
                    If SigSign(tVotingProbe.atData(nSource).anSig(nBlocksig)) = enuSigSign.Long Then
                        oSystemRow.Item(3) = "1"
                    End If
                    If SigSign(tVotingProbe.atData(nSource).anSig(nBlocksig)) = enuSigSign.Short Then
                        oSystemRow.Item(3) = "-1"
                    End If
                    oSystemRow.Item(4) = oDP.Date(tVotingProbe.atData(nSource).anRec(nBlocksig))
                ElseIf tVotingProbe.atData(nSource).anRec(nBlocksig) > nRec Then
                    Exit For
                End If
            Next nBlocksig

            oSystemsData.Rows.Add(oSystemRow)
        Next nSource

        ' These counts come from the structure, not from the rows placed in the grid.
        lblNumSignals.Text = CallaRo.modLocalize.TL("# of Signals: " & (tVotingProbe.nLongs + tVotingProbe.nShorts))
        lblNumLongs.Text = CallaRo.modLocalize.TL("# of Long Signals: " & tVotingProbe.nLongs)
        lblNumShorts.Text = CallaRo.modLocalize.TL("# of Short Signals: " & tVotingProbe.nShorts)
        LblNumSources.Text = CallaRo.modLocalize.TL("# of Sources: " & tVotingProbe.nSources)
    End Sub

    Private Sub SetupVotingMethod(tVotingProbe As tVotingProbe, nVoteMethod As CBlockVoting.enuVoteMethod, fVotePct As Single)
        Dim nTempPct As Single
        Dim sLong_Short As String = ""

        'setup voting method
        If nVoteMethod = CBlockVoting.enuVoteMethod.enuAll Then
            lblVotingMethod.Text = CallaRo.modLocalize.TL("All inputs below Signal Line must fire Long (or Short)")
        ElseIf nVoteMethod = CBlockVoting.enuVoteMethod.enuPercent Then
            'check % of Longs
            If tVotingProbe.nLongs > 0 Then
                sLong_Short = "Long"
                nTempPct = CType(tVotingProbe.nLongs / tVotingProbe.nSources, Single)
            End If
            'check % of shorts
            If nTempPct < CType(tVotingProbe.nShorts / tVotingProbe.nSources, Single) Then
                sLong_Short = "Short"
                nTempPct = CType(tVotingProbe.nShorts / tVotingProbe.nSources, Single)
            End If
            ' fVotePct is a fraction, so 0.6 is shown as "At Least 60% ".
            lblVotingMethod.Text = CallaRo.modLocalize.TL("At Least " & Math.Round(fVotePct * 100, 2) & "% ")
            If sLong_Short <> "" Then
                lblVotingMethod.Text &= CallaRo.modLocalize.TL("(" & Math.Round(nTempPct * 100, 2) & "% " & sLong_Short & ") ")
            End If
            lblVotingMethod.Text &= CallaRo.modLocalize.TL("of all inputs below the Signal Line must fire Long (or Short)")
        ElseIf nVoteMethod = CBlockVoting.enuVoteMethod.enuBestRank Then
            lblVotingMethod.Text = CallaRo.modLocalize.TL("Best signal according to Rank")
        ElseIf nVoteMethod = CBlockVoting.enuVoteMethod.enuBestScore Then
            lblVotingMethod.Text = CallaRo.modLocalize.TL("Best signal according to Score")
        ElseIf nVoteMethod = CBlockVoting.enuVoteMethod.enuAny Then
            lblVotingMethod.Text = CallaRo.modLocalize.TL("Majority of Longs (or Shorts)")
        End If

        ' X appears only when signals existed but the vote produced no direction. With no signals
        ' at all the picture is cleared.
        If tVotingProbe.nVoteMethodSig = enuSigSign.Long Then
            picVotingMethod.Image = moLongImage
        ElseIf tVotingProbe.nVoteMethodSig = enuSigSign.Short Then
            picVotingMethod.Image = moShortImage
        ElseIf tVotingProbe.nVoteMethodSig = enuSigSign.Nothing And (tVotingProbe.nLongs <> 0 Or tVotingProbe.nShorts <> 0) Then
            'We have seed data but no Long or Short signals
            picVotingMethod.Image = moXImage
        Else
            picVotingMethod.Image = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The percentage shown is measured against the Longs plus Shorts, not against nSources, and
    ''' only for the direction held in nConflictResSig. For example, 3 Longs, 1 Short and a Long
    ''' result give 75%. With no resulting direction, the parenthesis is left out.
    ''' </summary>
    Private Sub SetupConflictRes(tVotingProbe As tVotingProbe, nConflictRes As CBlockVoting.enuConflictResolution, fConflictPct As Single)
        Dim nTempPct As Single
        Dim sLong_Short As String = ""

        If nConflictRes = CBlockVoting.enuConflictResolution.enuIgnore Then
            lblConflictResolution.Text = CallaRo.modLocalize.TL("Generate signals anyway (ignore the conflict)")
        ElseIf nConflictRes = CBlockVoting.enuConflictResolution.enuNoSignal Then
            lblConflictResolution.Text = CallaRo.modLocalize.TL("Do not generate a signal")
        ElseIf nConflictRes = CBlockVoting.enuConflictResolution.enuPercent Then
            If tVotingProbe.nConflictResSig = enuSigSign.Long Then
                nTempPct = CType(tVotingProbe.nLongs / (tVotingProbe.nLongs + tVotingProbe.nShorts), Single)
                sLong_Short = "Long"
            End If
            If tVotingProbe.nConflictResSig = enuSigSign.Short Then
                nTempPct = CType(tVotingProbe.nShorts / (tVotingProbe.nLongs + tVotingProbe.nShorts), Single)
                sLong_Short = "Short"
            End If
            lblConflictResolution.Text = CallaRo.modLocalize.TL("At least " & Math.Round(fConflictPct * 100, 2) & "% ")
            If sLong_Short <> "" Then
                lblConflictResolution.Text &= CallaRo.modLocalize.TL("(" & Math.Round(nTempPct * 100, 2) & "% " & sLong_Short & ") ")
            End If
            lblConflictResolution.Text &= CallaRo.modLocalize.TL("of all signals below the Signal Line must fire Long (or Short) in the direction of the signal")
        End If

        ' X here means the vote produced a direction but conflict resolution left none.
        If tVotingProbe.nConflictResSig = enuSigSign.Long Then
            picConflictResolution.Image = moLongImage
        ElseIf tVotingProbe.nConflictResSig = enuSigSign.Short Then
            picConflictResolution.Image = moShortImage
        ElseIf tVotingProbe.nConflictResSig = enuSigSign.Nothing And tVotingProbe.nVoteMethodSig <> enuSigSign.Nothing Then
            'We have Long and/or Short signals to start with but no Long or Short signals
            picConflictResolution.Image = moXImage
        Else
            picConflictResolution.Image = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Only cells whose text is "1" or "-1" are painted here: the background is filled and the icon
    ''' is drawn 2 pixels in from the top-left corner. Every other cell leaves e.Handled false and
    ''' keeps the grid's default drawing.
    ''' </summary>
    Private Sub tdbSystems_OwnerDrawCell(sender As Object, e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbVotedSignals.OwnerDrawCell
        Dim oBackBrush As SolidBrush = New SolidBrush(e.Style.BackColor)
        Dim oForeBrush As SolidBrush = New SolidBrush(e.Style.ForeColor)
        Dim oIcon As Image = Nothing

        'see what reason to assign to the code
        If e.Text = "1" Then
            oIcon = moLongImage
            e.Handled = True
        ElseIf e.Text = "-1" Then
            oIcon = moShortImage
            e.Handled = True
        End If

        If e.Handled = True Then

            ' Draw background
            e.Graphics.FillRectangle(oBackBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
            ' Draw Image
            If oIcon IsNot Nothing Then
                e.Graphics.DrawImage(oIcon, e.CellRect.Left + 2, e.CellRect.Top + 2)
            End If

        End If

        ' The brushes are created anew for each painted cell, so they are disposed before the
        ' handler returns.
        oBackBrush.Dispose()
        oForeBrush.Dispose()
    End Sub

End Class
