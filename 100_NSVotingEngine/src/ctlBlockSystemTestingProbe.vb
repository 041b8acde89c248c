' Lists the voting systems whose signals fall within a lookback window ending at a given record,
' with each system's direction shown as an icon. SetupVoteProbe builds a fresh table, then adds
' the columns and binds them to the grid, then loads the icons, then fills the rows from each
' signal track. The signal column holds "1" for buy or "-1" for sell as text. The owner-draw
' handler then paints the matching icon in place of that text.
Option Strict Off
Option Explicit On

Imports C1.Win.C1TrueDBGrid
Imports CallaRo
Imports PelviLix
Imports PelviLix.modSignals

Friend Class ctlBlockSystemTestingProbe
    Inherits CallaRo.ctlBase

    ''' <summary>
    ''' Bound to tdbSystems, with one row per qualifying signal; each SetupVoteProbe call replaces
    ''' it with a new empty table.
    ''' </summary>
    Private moSystemsData As DataTable
    Private moLongImage As Image
    Private moShortImage As Image

    Protected Overrides Sub TranslateForm()
    End Sub

    ''' <summary>
    ''' Order matters: the table must exist before SetupGridColumns adds columns and binds it, and
    ''' the columns must exist before LoadGrid writes cells by index.
    ''' </summary>
    Public Sub SetupVoteProbe(ByVal oSignals As CallaRo.CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal nLookBack As Integer)

        moSystemsData = New DataTable

        Dim oPeriod As New CPeriod(oDP.Periodicity, oDP.Compression)

        SetupGridColumns(nLookBack)
        SetupGridDrawing()
        LoadGrid(oDP, oSignals, dBTEndDate, nRec, oPeriod, nLookBack)

    End Sub

    Private Sub SetupGridColumns(ByVal nLookBack As Integer)
        moSystemsData.Columns.Add(modLocalize.TL("System"), Type.GetType("System.String"))
        moSystemsData.Columns.Add(modLocalize.TL("Signal"), Type.GetType("System.String"))
        ' The Date column exists only for a nonzero lookback, and LoadGrid writes oRow(2) under
        ' the same test, so the two conditions must stay in step.
        If nLookBack <> 0 Then moSystemsData.Columns.Add(modLocalize.TL("Date"), Type.GetType("System.DateTime"))

        tdbSystems.DataSource = moSystemsData
        tdbSystems.Splits(0).DisplayColumns(0).Width = 215
        tdbSystems.Splits(0).DisplayColumns(1).Width = 30

        If nLookBack <> 0 Then tdbSystems.Splits(0).DisplayColumns(2).Width = 100
    End Sub

    Private Sub SetupGridDrawing()
        Dim oInfo As New NSVotingEngineResource.VotingEngineResource
        Dim oStr As IO.Stream

        tdbSystems.Splits(0).DisplayColumns(1).OwnerDraw = True

        ' The icons are read from resources once and kept across later setups of the same control.
        If moLongImage Is Nothing Then
            oStr = oInfo.GetType().Assembly.GetManifestResourceStream("NSVotingEngineResource.Long.ico")
            moLongImage = Image.FromStream(oStr)
        End If

        If moShortImage Is Nothing Then
            oStr = oInfo.GetType().Assembly.GetManifestResourceStream("NSVotingEngineResource.Short.ico")
            moShortImage = Image.FromStream(oStr)
        End If

    End Sub

    Private Sub LoadGrid(ByVal oDP As CNSDPBase, ByVal oSignals As CallaRo.CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal nRec As Integer, ByVal oPeriod As CPeriod, ByVal nLookBack As Integer)

        Dim nTracks As Integer
        Dim oRow As DataRow
        Dim j As Integer
        Dim nTrack As Integer
        Dim oTrack As CVotingSignals.TypeTrack

        nTracks = oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression)
        For nTrack = 0 To nTracks - 1
            oTrack = New CVotingSignals.TypeTrack(oSignals, nTrack, dBTEndDate, oPeriod)

            For j = 0 To oTrack.nNumSignals - 1
                ' The window is inclusive: with nRec = 100 and nLookBack = 5, signals at records
                ' 95 through 100 qualify. The first signal past nRec ends this track's loop, so no
                ' later signal in the track is checked.
                If oTrack.anRec(j) >= nRec - nLookBack And oTrack.anRec(j) <= nRec Then
                    ' NA signals add no row; buy becomes "1" and sell becomes "-1", while any
                    ' other sign leaves the cell empty.
                    If SigSign(oTrack.anSig(j)) <> CInt(PelviLix.modSignals.enuSigSign.eNA) Then
                        oRow = moSystemsData.NewRow
                        oRow(0) = oTrack.sSystem
                        oRow(1) = ""
                        If SigSign(oTrack.anSig(j)) = CInt(PelviLix.modSignals.enuSigSign.eBuy) Then oRow(1) = "1"
                        If SigSign(oTrack.anSig(j)) = CInt(PelviLix.modSignals.enuSigSign.eSell) Then oRow(1) = "-1"

                        If nLookBack <> 0 Then oRow(2) = oDP.Date(oTrack.anRec(j))

                        moSystemsData.Rows.Add(oRow)
                    End If

                ElseIf (oTrack.anRec(j) > nRec) Then
                    Exit For
                End If
            Next j
        Next nTrack
    End Sub


    Private Sub tdbSystems_OwnerDrawCell(ByVal sender As Object, ByVal e As OwnerDrawCellEventArgs) Handles tdbSystems.OwnerDrawCell
        Dim oBackBrush As New SolidBrush(e.Style.BackColor)
        Dim oForeBrush As New SolidBrush(e.Style.ForeColor)
        Dim oImg As Image = Nothing

        ' Only "1" and "-1" cells are marked handled; every other cell is left to the grid's own
        ' drawing.
        If e.Text = "1" Then
            oImg = moLongImage
            e.Handled = True
        ElseIf e.Text = "-1" Then
            oImg = moShortImage
            e.Handled = True
        End If

        If e.Handled = True Then
            ' The background is filled first so the "1" or "-1" text is hidden, then the icon is
            ' drawn 2 pixels in from the cell corner.
            e.Graphics.FillRectangle(oBackBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)

            If Not (oImg Is Nothing) Then
                e.Graphics.DrawImage(oImg, e.CellRect.Left + 2, e.CellRect.Top + 2)
            End If
        End If

        oBackBrush.Dispose()
        oForeBrush.Dispose()

    End Sub

End Class
