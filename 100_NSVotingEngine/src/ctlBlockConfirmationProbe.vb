' Builds a grid and a summary icon showing whether the sources of a block voting signal confirmed
' the vote at bar nRec within a tolerance window of bars. SetupVoteProbe finds the voting bar and
' sizes the window from it. It then creates the date columns, loads the icons, and adds a "Result"
' row and a "Signal" row. LoadSystems and LoadVotedSignal add one row per source and accumulate
' long, short and source counts through ByRef counters. SetupForm turns those counts into labels
' and an icon. Cells hold 1, -1 or 2, and the owner-draw handler renders them as long, short or X
' icons.
Imports PelviLix.modSignals
Imports System.Windows.Forms
Imports PelviLix.CPeriod
Imports C1.Win.C1TrueDBGrid
Imports System.Drawing
Imports System.IO
Imports NSVotingEngineResource

Partial Friend Class ctlBlockConfirmationProbe
    Inherits CallaRo.ctlBase
    ''' <summary>
    ''' Backing table for tdbConfirm: column 0 is the row label, and columns 1..n are consecutive
    ''' bars ending at nRec.
    ''' </summary>
    Private moSystemsData As DataTable
    ''' <summary>
    ''' Icons loaded by SetupGridDrawing and shared by SetupForm and the owner-draw handler; until
    ''' it runs they are Nothing and icon cells draw nothing.
    ''' </summary>
    Private moLongImage As Image
    Private moShortImage As Image
    Private moXImage As Image

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Sub TranslateForm()
        fraTolerance.Text = CallaRo.modLocalize.TL("Confirmation Tolerance")
        fraConfirmation.Text = CallaRo.modLocalize.TL("Minimum number of Signals")
    End Sub

    ''' <summary>
    ''' Entry point; it rebuilds moSystemsData from scratch on each call, so it replaces any earlier
    ''' probe.
    ''' </summary>
    Friend Sub SetupVoteProbe(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CVotingSignalsBase, ByVal dBTEndDate As DateTime, ByVal nRec As Integer, ByVal oPeriod As PelviLix.CPeriod, ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer, ByVal nConfirmMethod As CBlockConfirmation.enuConfirmationMethod, ByVal fConfirmPct As Single)
        Dim nRecFirst As Integer
        Dim nRecTemp As Integer
        Dim nSig As enuSigSign
        Dim nVotedSignal As enuSigSign
        Dim drVoteRow As DataRow
        Dim bSigOnNRec As Boolean
        Dim nLongs As Integer
        Dim nShorts As Integer
        Dim nSources As Integer

        moSystemsData = New DataTable
        nRecTemp = nRec

        'find the first occurence of a voted signal
        Dim nArrayDummy() As Integer
        Dim oSigs As New CVotingSignals.TypeTrack(oSignals, oPeriod, nArrayDummy, nArrayDummy)

        ' The voted result is read before the child check, but it is only used if the grid gets
        ' built.
        nVotedSignal = oSigs(nRec)
        ' With no child signals there is no voting source to locate, so the grid is left empty.
        If oSignals.NumChildSignals = 0 Then Return

        oSigs = New CVotingSignals.TypeTrack(oSignals.ChildSignals(0), oPeriod, nArrayDummy, nArrayDummy)

        ' Scans the first child's signals for the last non-neutral one between nRec -
        ' nToleranceAfter and nRec; the scan stops at the first record past nRec. If nothing
        ' matches, nRecTemp stays at nRec.
        For i As Integer = 0 To oSigs.nNumSignals - 1
            If oSigs.anRec(i) <= nRec And oSigs.anRec(i) >= nRec - nToleranceAfter And SigSign(oSigs.anSig(i)) <> enuSigSign.Neutral Then
                nRecTemp = oSigs.anRec(i)
                nSig = SigSign(oSigs.anSig(i))
            ElseIf oSigs.anRec(i) > nRec Then
                Exit For
            End If
        Next

        ' The window starts nToleranceBefore bars before the voting bar, e.g. nRecTemp=98 and
        ' tolerance 2 give a first bar of 96.
        nRecFirst = nRecTemp - nToleranceBefore

        'Don't proceed with grid if invalid ranges
        If nRecFirst < 0 Then Return

        ' Passes the number of bars from nRecFirst to nRec inclusive: with nRec=100, nRecTemp=98
        ' and tolerance 2 that is 100-98+2+1=5 columns (bars 96..100), plus the System column.
        SetupGridColumns(oDP, nRec - nRecTemp + nToleranceBefore + 1, oDP.Periodicity, nRecFirst)
        SetupGridDrawing()

        'First row is voted signal
        drVoteRow = moSystemsData.NewRow
        drVoteRow(0) = "Result"
        ' Columns.Count - 1 is the last column, which is always bar nRec.
        If nVotedSignal = enuSigSign.Long Then drVoteRow(tdbConfirm.Columns.Count - 1) = 1
        If nVotedSignal = enuSigSign.Short Then drVoteRow(tdbConfirm.Columns.Count - 1) = -1
        ' A value of 2 (drawn as X) means a source signal exists in the window but the vote came
        ' out neutral.
        If SigSign(nSig) <> enuSigSign.Neutral And nVotedSignal = enuSigSign.Neutral Then drVoteRow(tdbConfirm.Columns.Count - 1) = 2

        moSystemsData.Rows.Add(drVoteRow)

        'Second Row is the signal that voted (may not be voted signal)
        drVoteRow = moSystemsData.NewRow
        drVoteRow(0) = "Signal"
        ' Maps the voting bar to its column: with 6 columns, nRec=100 and nRecTemp=98 this gives
        ' 6-3=3, which is bar 98.
        If nSig = enuSigSign.Long Then drVoteRow(tdbConfirm.Columns.Count - (nRec - nRecTemp + 1)) = 1
        If nSig = enuSigSign.Short Then drVoteRow(tdbConfirm.Columns.Count - (nRec - nRecTemp + 1)) = -1
        moSystemsData.Rows.Add(drVoteRow)

        'Get's the signal that actually voted in the block
        LoadSystems(oDP, oSignals, dBTEndDate, nRec, nRecTemp, nToleranceBefore, oPeriod, nLongs, nShorts, nSources, bSigOnNRec)

        'Get's the rest of the sources: voted, agreeing, disagreeing, etc
        For i As Integer = 1 To oSignals.NumChildSignals - 1
            If oSignals.ChildSignals(i).HasTracks = True Then
                LoadSystems(oDP, oSignals.ChildSignals(i), dBTEndDate, nRec, nRecTemp, nToleranceBefore, oPeriod, nLongs, nShorts, nSources, bSigOnNRec)
            Else
                LoadVotedSignal(oDP, oSignals.ChildSignals(i), nRec, nRecTemp, nToleranceBefore, oPeriod, nLongs, nShorts, nSources, bSigOnNRec)
            End If
        Next

        'Fill in the blanks for the signals that did not vote, but were during blk voting period
        If nRecTemp <> nRec And bSigOnNRec = False Then
            For j As Integer = 2 To moSystemsData.Rows.Count - 1
                moSystemsData.Rows(j)(tdbConfirm.Columns.Count - 1) = 2
            Next
        End If

        SetupForm(nToleranceBefore, nToleranceAfter, nConfirmMethod, fConfirmPct, nSig, nLongs, nShorts, nSources)

    End Sub

    ''' <summary>
    ''' Adds one row per track of oSignals. Each track counts toward nSources even without a signal
    ''' in the window, which lowers the share used by the percentage method.
    ''' </summary>
    Private Sub LoadSystems(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CVotingSignalsBase, ByVal dBTEndDate As DateTime, ByVal nRec As Integer, ByVal nVotedSigRec As Integer, ByVal nToleranceBefore As Integer, ByVal oPeriod As PelviLix.CPeriod, ByRef nLongs As Integer, ByRef nShorts As Integer, ByRef nSources As Integer, ByRef bSigOnNRec As Boolean)
        Dim nTracks As Integer
        Dim oTempSignal As CVotingSignals.TypeTrack
        Dim drTempRow As DataRow
        Dim i As Integer
        Dim nRecTemp As Integer
        Dim nToleranceCol As Integer
        Dim nSigTemp As enuSigSign

        nTracks = oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression)

        ' Tracks are fetched by index up to the backtest end date dBTEndDate.
        For j As Integer = 0 To nTracks - 1
            oTempSignal = New CVotingSignals.TypeTrack(oSignals, j, dBTEndDate, oPeriod)

            drTempRow = moSystemsData.NewRow
            drTempRow(0) = oTempSignal.sSystem

            'find correct column and voted dir for the system
            nToleranceCol = 0
            nSigTemp = enuSigSign.Neutral
            For i = 0 To oTempSignal.nNumSignals - 1
                nRecTemp = oTempSignal.anRec.GetValue(i)
                ' The last signal inside the window wins because later matches overwrite the
                ' column and sign. The column formula reduces to nRecTemp - firstBar + 1, e.g. bar
                ' 97 with first bar 96 gives column 2.
                If nRecTemp >= nVotedSigRec - nToleranceBefore And nRecTemp <= nRec Then
                    nToleranceCol = nRec - (nVotedSigRec - nToleranceBefore) - (nRec - nRecTemp) + 1
                    nSigTemp = SigSign(oTempSignal.anSig.GetValue(i))
                End If
                'If sig on nRec then flag it so we won't blank out system
                If nRecTemp = nRec Then bSigOnNRec = True
            Next

            If nSigTemp = enuSigSign.Short Then
                drTempRow(nToleranceCol) = -1
                nShorts = nShorts + 1
            End If
            If nSigTemp = enuSigSign.Long Then
                drTempRow(nToleranceCol) = 1
                nLongs = nLongs + 1
            End If
            nSources = nSources + 1
            moSystemsData.Rows.Add(drTempRow)
        Next j
    End Sub

    ''' <summary>
    ''' Same row-building as LoadSystems, but for a child without tracks: its whole signal list
    ''' forms a single row.
    ''' </summary>
    Private Sub LoadVotedSignal(ByVal oDP As CallaRo.CNSDPBase, ByVal oSignals As CallaRo.CVotingSignalsBase, ByVal nRec As Integer, ByVal nVotedSigRec As Integer, ByVal nToleranceBefore As Integer, ByVal oPeriod As PelviLix.CPeriod, ByRef nLongs As Integer, ByRef nShorts As Integer, ByRef nSources As Integer, ByRef bSigOnNRec As Boolean)
        Dim oSigs As CVotingSignals.TypeTrack
        Dim drTempRow As DataRow
        Dim i As Integer
        Dim nToleranceCol As Integer
        Dim nSigTemp As enuSigSign

        Dim nArrayDummy() As Integer
        oSigs = New CVotingSignals.TypeTrack(oSignals, oPeriod, nArrayDummy, nArrayDummy)

        drTempRow = moSystemsData.NewRow
        drTempRow(0) = oSigs.sSystem

        'find correct column and voted dir for the system
        For i = 0 To oSigs.nNumSignals - 1
            ' Any signal on nRec, even a neutral one, sets the flag that keeps the nRec column
            ' from being filled with X.
            If oSigs.anRec(i) = nRec Then bSigOnNRec = True
            If oSigs.anRec(i) >= nVotedSigRec - nToleranceBefore And oSigs.anRec(i) <= nRec Then
                nToleranceCol = nRec - (nVotedSigRec - nToleranceBefore) - (nRec - oSigs.anRec(i)) + 1
                nSigTemp = SigSign(oSigs.anSig(i))
            End If
        Next

        If nSigTemp = enuSigSign.Short Then
            drTempRow(nToleranceCol) = -1
            nShorts = nShorts + 1
        End If

        If nSigTemp = enuSigSign.Long Then
            drTempRow(nToleranceCol) = 1
            nLongs = nLongs + 1
        End If

        nSources = nSources + 1
        moSystemsData.Rows.Add(drTempRow)

    End Sub

    ''' <summary>
    ''' Fills the tolerance and count labels and picks the summary icon. The X icon replaces the
    ''' direction icon when the confirmation rule is not met. A neutral vote shows no icon.
    ''' </summary>
    Private Sub SetupForm(ByVal nToleranceBefore As Integer, ByVal nToleranceAfter As Integer, ByVal nConfirmMethod As CBlockConfirmation.enuConfirmationMethod, ByVal fConfirmPct As Single, ByVal nVotedSignal As enuSigSign, ByVal nLongs As Integer, ByVal nShorts As Integer, ByVal nSources As Integer)
        Dim bBadSignals As Boolean
        Dim fConfirmPercent As Single

        lblToleranceBefore.Text = CallaRo.modLocalize.TL("Before Signal: " & nToleranceBefore)
        lblToleranceAfter.Text = CallaRo.modLocalize.TL("After Signal: " & nToleranceAfter)

        lblLongs.Text = CallaRo.modLocalize.TL("# of Longs: " & nLongs)
        lblShorts.Text = CallaRo.modLocalize.TL("# of Shorts: " & nShorts)

        ' Under the "all" rule, e.g. 3 longs out of 4 sources fails a long vote; under "any", a
        ' single matching source is enough.
        If nConfirmMethod = CBlockConfirmation.enuConfirmationMethod.enuAll Then
            lblMinSignals.Text = "All of the sources must fire long (or short)."
            If nVotedSignal = enuSigSign.Long Then bBadSignals = Not (nLongs = nSources)
            If nVotedSignal = enuSigSign.Short Then bBadSignals = Not (nShorts = nSources)
        ElseIf nConfirmMethod = CBlockConfirmation.enuConfirmationMethod.enuAny Then
            lblMinSignals.Text = "Any of the sources must fire long (or short)."
            If nVotedSignal = enuSigSign.Long Then bBadSignals = (nLongs = 0)
            If nVotedSignal = enuSigSign.Short Then bBadSignals = (nShorts = 0)
        ElseIf nConfirmMethod = CBlockConfirmation.enuConfirmationMethod.enuPercentage Then
            lblMinSignals.Text = Math.Round(fConfirmPct * 100, 2) & "% of the sources must fire long (or short)."
            If nVotedSignal = enuSigSign.Long Then
                ' With no sources the share counts as 100%, so the percentage rule is met by
                ' default.
                If nSources = 0 Then
                    fConfirmPercent = 1
                Else
                    fConfirmPercent = nLongs / nSources
                End If

                lblMinSignals.Text = lblMinSignals.Text & Math.Round(fConfirmPercent * 100, 2) & "% of the sources are long."

            End If

            If nVotedSignal = enuSigSign.Short Then
                If nSources = 0 Then
                    fConfirmPercent = 1
                Else
                    fConfirmPercent = nShorts / nSources
                End If

                lblMinSignals.Text = lblMinSignals.Text & Math.Round(fConfirmPercent * 100, 2) & "% of the sources are short."

            End If

            ' For example, 3 longs of 4 sources gives 0.75, which is below a required 0.8, so the
            ' X icon is shown.
            bBadSignals = (fConfirmPercent < fConfirmPct)

        End If


        If nVotedSignal <> enuSigSign.Neutral Then
            If bBadSignals = True Then
                picMinSignals.Image = moXImage
            ElseIf nVotedSignal = enuSigSign.Long Then
                picMinSignals.Image = moLongImage
            ElseIf nVotedSignal = enuSigSign.Short Then
                picMinSignals.Image = moShortImage
            End If
        End If

    End Sub


    ''' <summary>
    ''' Reads the three icons from manifest resources embedded in the assembly that defines
    ''' VotingEngineResource; a missing resource name would leave the stream Nothing for
    ''' Image.FromStream.
    ''' </summary>
    Private Sub SetupGridDrawing()
        Dim resGrid As New VotingEngineResource

        Dim myS As Stream
        myS = resGrid.GetType().Assembly.GetManifestResourceStream("NSVotingEngineResource.Long.ico")
        moLongImage = Image.FromStream(myS)

        myS = resGrid.GetType().Assembly.GetManifestResourceStream("NSVotingEngineResource.Short.ico")
        moShortImage = Image.FromStream(myS)

        myS = resGrid.GetType().Assembly.GetManifestResourceStream("NSVotingEngineResource.X.ico")
        moXImage = Image.FromStream(myS)

    End Sub
    ''' <summary>
    ''' Takes over all drawing for the date columns: Handled=True suppresses default painting, so
    ''' each branch must paint the background itself.
    ''' </summary>
    Private Sub tdbSystems_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbConfirm.OwnerDrawCell
        Dim bg As New SolidBrush(e.Style.BackColor)
        Dim fg As New SolidBrush(e.Style.ForeColor)
        Dim drawImage As Image = Nothing

        e.Handled = True

        If e.Text = "1" Then
            drawImage = moLongImage
        ElseIf e.Text = "-1" Then
            drawImage = moShortImage
        ElseIf e.Text = "2" Then
            drawImage = moXImage
        Else
            e.Graphics.FillRectangle(bg, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
            e.Graphics.DrawString(e.Text, e.Column.Style.Font, fg, e.CellRect.Left + 4, e.CellRect.Top)
        End If

        If Not (drawImage Is Nothing) Then
            e.Graphics.FillRectangle(bg, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
            ' Centers the icon in the cell, e.g. left 10, width 75 and a 16-pixel icon give an x
            ' position of 10+37.5-8, rounded by CInt.
            e.Graphics.DrawImage(drawImage, CInt((e.CellRect.Left + e.CellRect.Width / 2) - drawImage.Width / 2), CInt((e.CellRect.Top + e.CellRect.Height / 2) - drawImage.Height / 2))
        End If

        bg.Dispose()
        fg.Dispose()
    End Sub
    ''' <summary>
    ''' Creates the System column, then one Int32 column per bar starting at nFirstRec. Headers are
    ''' localized bar dates, so two bars with the same formatted text would clash as DataTable
    ''' column names.
    ''' </summary>
    Public Sub SetupGridColumns(ByVal oDP As CallaRo.CNSDPBase, ByVal nColumns As Integer, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nFirstRec As Integer)

        Dim dBTDate As Date
        Dim sDate As String

        moSystemsData.Columns.Add(CallaRo.modLocalize.TL("System"), System.Type.GetType("System.String"))

        For k As Integer = 0 To nColumns - 1
            dBTDate = oDP.Date(nFirstRec + k)
            sDate = dBTDate.ToString("g")
            ' Non-daily bars are labelled by short date and time, daily bars by short date.
            If nPeriodicity <> CallaRo.enuPeriodicity.Day Then
                moSystemsData.Columns.Add(CallaRo.modLocalize.TL(sDate), System.Type.GetType("System.Int32"))
            Else
                moSystemsData.Columns.Add(CallaRo.modLocalize.TL(dBTDate.ToString("d")), System.Type.GetType("System.Int32"))
            End If
        Next

        ' Binding must come before the display-column setup because Splits(0).DisplayColumns is
        ' populated from the bound table.
        tdbConfirm.DataSource = moSystemsData

        tdbConfirm.Splits(0).DisplayColumns(0).Width = 75
        tdbConfirm.Splits(0).DisplayColumns(0).HeadingStyle.HorizontalAlignment = AlignHorzEnum.Center
        ' Index 0 is the System column, so only columns 1..nColumns are owner-drawn as icons.
        For k As Integer = 1 To nColumns
            tdbConfirm.Splits(0).DisplayColumns(k).Width = 75
            tdbConfirm.Splits(0).DisplayColumns(k).OwnerDraw = True
            tdbConfirm.Splits(0).DisplayColumns(k).HeadingStyle.HorizontalAlignment = AlignHorzEnum.Center
        Next

    End Sub
End Class
