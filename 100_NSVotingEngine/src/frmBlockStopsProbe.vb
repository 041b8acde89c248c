' Shows, for the single bar nRec, how the block-stops rules played out, in three panels: entry,
' exit and re-entry. The constructor loads four icons and then fills the panels in a fixed order.
' SetupEntries returns the combined signal's sign at nRec by reference, and SetupExits returns
' whether the open trade exits on nRec; SetupReEntry needs both, so it must run last. The icon
' fields are shared with the grid's owner-draw handler, which turns the codes "1", "-1", "2" and
' "3" in the Signal column into images.
Imports NSVotingEngine
Imports PelviLix
Imports PelviLix.modSignals
Imports PelviLix.modProfit
Imports CallaRo
Imports CallaRo.modLocalize

Namespace Global.NSVotingEngine
Friend Class frmBlockStopsProbe

    Inherits frmBase

    ''' <summary>
    ''' Icons loaded by SetupGridDrawing and reused by every picture box and by
    ''' tdbStops_OwnerDrawCell, so they must be set before any Setup method runs or the grid paints.
    ''' </summary>
    Dim moLongImage As Image
    Dim moShortImage As Image
    Dim moXImage As Image
    Dim moStopImage As Image

    ''' <summary>
    ''' Copy of the caller's stops table with an added Signal column; the grid is bound to this
    ''' copy, so rows added here stay out of the caller's table.
    ''' </summary>
    Dim mdtStops As DataTable

#Region " Windows Form Designer generated code "

    Friend Sub New(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod, ByVal nRec As Integer, _
        ByVal tEntryExecution As CBlockStops.TypeEntryExecution, ByVal dtEntryParameters As DataTable, _
        ByVal tExitExecution As CBlockStops.TypeExitExecution, ByVal dtStops As DataTable, _
        ByVal tReEntryExecution As CBlockStops.TypeReEntryExecution, ByVal dtReEntryParameters As DataTable)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        SetupGridDrawing()

        ' Both are out values: SetupEntries sets the combined entry sign, and SetupExits sets
        ' whether the current trade exits on nRec. Both feed SetupReEntry, which is why the three
        ' calls keep this order.
        Dim enEntrySig As enuSigSign
        Dim bExit As Boolean
        SetupEntries(oSignals, oPeriod, nRec, tEntryExecution, dtEntryParameters, enEntrySig)
        SetupExits(oSignals, oPeriod, nRec, tExitExecution, dtStops, bExit)
        SetupReEntry(oDP, oSignals, oPeriod, tReEntryExecution, dtReEntryParameters, nRec, enEntrySig, bExit)

    End Sub

#End Region

    ''' <summary>
    ''' Reads each icon from the embedded resources of the assembly that defines
    ''' VotingEngineResource; a misspelled resource name yields no stream, and the image load then
    ''' fails.
    ''' </summary>
    Private Sub SetupGridDrawing()
        Dim oResource As New MelleNexResource.VotingEngineResource

        Dim oStream As System.IO.Stream
        oStream = oResource.GetType().Assembly.GetManifestResourceStream("MelleNexResource.Long.ico")
        moLongImage = Image.FromStream(oStream)

        oStream = oResource.GetType().Assembly.GetManifestResourceStream("MelleNexResource.Short.ico")
        moShortImage = Image.FromStream(oStream)

        oStream = oResource.GetType().Assembly.GetManifestResourceStream("MelleNexResource.X.ico")
        moXImage = Image.FromStream(oStream)

        oStream = oResource.GetType().Assembly.GetManifestResourceStream("MelleNexResource.Stop.ico")
        moStopImage = Image.FromStream(oStream)

    End Sub

    Private Sub SetupEntries(ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod, ByVal nRec As Integer, ByVal tEntryExecution As CBlockStops.TypeEntryExecution, ByVal dtEntryParameters As DataTable, ByRef nEntrySig As enuSigSign)

        ' The label is built in three pieces; if mnEnterTrades matches none of the three cases,
        ' only the opening and closing pieces are joined.
        lblEnterTrades.Text = TL("Enter ")
        If tEntryExecution.mnEnterTrades = CBlockStops.enumEnterTrades.enuBoth Then
            lblEnterTrades.Text &= TL("both long and short")
        ElseIf tEntryExecution.mnEnterTrades = CBlockStops.enumEnterTrades.enuLongs Then
            lblEnterTrades.Text &= TL("long")
        ElseIf tEntryExecution.mnEnterTrades = CBlockStops.enumEnterTrades.enuShorts Then
            lblEnterTrades.Text &= TL("short")
        End If
        lblEnterTrades.Text &= TL(" trades.")

        Dim oTrack As CVotingSignals.TypeTrack
        Dim anRow() As Integer

        Dim nX As Integer
        Dim nSig As enuSigSign

        ' The first child signal supplies the sign shown in picCurrentSig; with no children, nSig
        ' keeps its default value, CInt turns it into 0, and the picture stays empty.
        If oSignals.NumChildSignals <> 0 Then
            oTrack = New CVotingSignals.TypeTrack(oSignals.ChildSignals(0), oPeriod, anRow, anRow)
            ' The early exit relies on anRec rising. When several signals share nRec, the last one
            ' wins: with anRec 10, 12, 12, 15 and nRec 12, the third sign is kept and the loop
            ' stops at 15.
            For nX = 0 To oTrack.nNumSignals - 1
                If oTrack.anRec(nX) = nRec Then
                    nSig = SigSign(oTrack.anSig(nX))
                ElseIf oTrack.anRec(nX) > nRec Then
                    Exit For
                End If
            Next nX
            If CInt(nSig) Then
                If nSig = enuSigSign.enuLong Then
                    picCurrentSig.Image = moLongImage
                ElseIf nSig = enuSigSign.enuShort Then
                    picCurrentSig.Image = moShortImage
                End If
            End If
        End If

        ' Same scan over the combined signal; its sign at nRec is the entry result passed back
        ' through nEntrySig.
        oTrack = New CVotingSignals.TypeTrack(oSignals, oPeriod, anRow, anRow)
        For nX = 0 To oTrack.nNumSignals - 1
            If oTrack.anRec(nX) = nRec Then
                nEntrySig = SigSign(oTrack.anSig(nX))
            ElseIf oTrack.anRec(nX) > nRec Then
                Exit For
            End If
        Next nX
        ' An X means the first child signalled on nRec but the combined signal did not.
        If CInt(nSig) And nEntrySig = enuSigSign.enuNoSig Then
            picEntryResult.Image = moXImage
        ElseIf nEntrySig = enuSigSign.enuLong Then
            picEntryResult.Image = moLongImage
        ElseIf nEntrySig = enuSigSign.enuShort Then
            picEntryResult.Image = moShortImage
        End If


        Dim nTotal As Integer
        Dim aoOrders() As COrderStrategy
        lblResultReason.Text = ""
        ' Runs only for that X case. It looks for an order whose signal entry came before nRec and
        ' that is still open at nRec: either its exit is at or after nRec, or it has no exit
        ' signal and its entry is on or after nRec. Every match writes the same text, so one match
        ' is enough.
        If nEntrySig = enuSigSign.enuNoSig And CInt(nSig) Then
            nTotal = CType(oSignals, CVoteLineBase).GetOrders(oPeriod.Periodicity, oPeriod.Compression, aoOrders)
            For nX = 0 To nTotal - 1
                If aoOrders(nX).nSigEntryRec < nRec And (aoOrders(nX).nExitRec >= nRec Or (aoOrders(nX).nSigExitRec = 0 And aoOrders(nX).nEntryRec >= nRec)) Then
                    lblResultReason.Text = TL("The signal was filtered out because a preavious signal is still in progress.")
                End If
            Next
        End If


        ' Only the two range executions take parameters, so only they enable the parameter frame
        ' and bind its grid.
        Select Case tEntryExecution.mnExecution

            Case CBlockStops.enumEntryExecution.enuMarketOnClose
                lblEntryExecution.Text = TL("Market on Close (current bar)")
                fraEntryParameters.Enabled = False
            Case CBlockStops.enumEntryExecution.enuMarketOnOpen
                lblEntryExecution.Text = TL("Market on Open (next bar)")
                fraEntryParameters.Enabled = False
            Case CBlockStops.enumEntryExecution.enuMarketRange
                lblEntryExecution.Text = TL("Market Above/Below Range over N-Bars")
                fraEntryParameters.Enabled = True
            Case CBlockStops.enumEntryExecution.enuLimitRange
                lblEntryExecution.Text = TL("Limit Above/Below Range over N-Bars")
                fraEntryParameters.Enabled = True

        End Select

        If fraEntryParameters.Enabled Then
            tdbEntryParameters.SetDataBinding(dtEntryParameters, "", True)
        End If


    End Sub

    Private Sub SetupExits(ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod, ByVal nRec As Integer, ByVal tExitExecution As CBlockStops.TypeExitExecution, ByVal dtStops As DataTable, ByRef bExit As Boolean)

        Select Case tExitExecution.mnExecution

            Case CBlockStops.enumExitExecution.enuMarketOnClose
                lblExitExecution.Text = TL("Market on Close (current bar)")
            Case CBlockStops.enumExitExecution.enuMarketOnCloseThruStop
                lblExitExecution.Text = TL("Market on Close (current bar) Through Stop")
            Case CBlockStops.enumExitExecution.enuMarketOnOpen
                lblExitExecution.Text = TL("Market on Open (next bar)")
            Case CBlockStops.enumExitExecution.enuStopMarket
                lblExitExecution.Text = TL("Stop Market")

        End Select

        ' Columns 0 to 4 are filled by position below, so the caller's table needs at least five
        ' columns in that order.
        mdtStops = dtStops.Copy
        mdtStops.Columns.Add("Signal")

        Dim oTrack As CVotingSignals.TypeTrack
        Dim anRow() As Integer
        Dim nSys As Integer
        Dim nS As Integer
        Dim nRecX As Integer

        Dim nTotal As Integer
        Dim aoOrders() As COrderStrategy
        ' Takes the first order whose entry-to-exit range covers nRec, stopping once an order
        ' starts after nRec. bExit is true only when that order exits exactly on nRec; for
        ' example, entry 8, exit 12 and nRec 12. If no order covers nRec, nCurrSig keeps its
        ' default and bExit stays False.
        nTotal = CType(oSignals, CVoteLineBase).GetOrders(oPeriod.Periodicity, oPeriod.Compression, aoOrders)
        Dim nCurrSig As enuSigSign
        Dim nX As Integer
        For nX = 0 To nTotal - 1
            If aoOrders(nX).nEntryRec <= nRec And aoOrders(nX).nExitRec >= nRec Then
                If aoOrders(nX).bLong Then
                    nCurrSig = enuSigSign.enuLong
                Else
                    nCurrSig = enuSigSign.enuShort
                End If
                bExit = (aoOrders(nX).nExitRec = nRec)
                Exit For
            ElseIf aoOrders(nX).nEntryRec > nRec Then
                Exit For
            End If
        Next nX

        Dim drRow As DataRow
        ' The loop starts at 1, so child 0, which drives the entry picture, gets no row. Each
        ' other child gets one row with fixed defaults, and its Signal is "1" or "-1" only when it
        ' signalled on nRec; otherwise it is left blank.
        For nSys = 1 To oSignals.NumChildSignals - 1
            oTrack = New CVotingSignals.TypeTrack(oSignals.ChildSignals(nSys), oPeriod, anRow, anRow)
            drRow = mdtStops.NewRow
            drRow(0) = oTrack.sSystem
            drRow(1) = True
            drRow(2) = False
            drRow(3) = 0
            drRow(4) = False

            For nS = 0 To oTrack.nNumSignals - 1
                nRecX = oTrack.anRec(nS)
                If nRecX = nRec Then
                    If SigSign(oTrack.anSig(nS)) = enuSigSign.enuLong Then
                        drRow("Signal") = "1"
                    ElseIf SigSign(oTrack.anSig(nS)) = enuSigSign.enuShort Then
                        drRow("Signal") = "-1"
                    End If
                End If
            Next nS
            mdtStops.Rows.Add(drRow)

        Next nSys

        If nCurrSig = enuSigSign.enuLong Then
            picExitCurrentTrade.Image = moLongImage
        ElseIf nCurrSig = enuSigSign.enuShort Then
            picExitCurrentTrade.Image = moShortImage
        End If
        If bExit Then
            picExitResult.Image = moStopImage
        End If

        ' The Signal column is added to the table after the copy, so the grid column is pointed at
        ' that field explicitly.
        tdbStops.SetDataBinding(mdtStops, "", True)
        tdbStops.Columns("Signal").DataField = "Signal"

        ' Index 5 is the Signal column of the grid's layout
        tdbStops.Splits.Item(0).DisplayColumns.Item(5).OwnerDraw = True
        ' Only rows whose first grid column reads True are displayed.
        tdbStops.Splits.Item(0).FilterActive = True
        tdbStops.Columns(0).FilterText = "True"


    End Sub


    Private Sub SetupReEntry(ByVal oDP As COTDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod, ByVal tReEntryExecution As CBlockStops.TypeReEntryExecution, ByVal dtReEntryParameters As DataTable, ByVal nRec As Integer, ByVal nEntrySig As enuSigSign, ByVal bExit As Boolean)

        Select Case tReEntryExecution.mnExecution
            Case CBlockStops.enumReEntryExecution.enuNone
                lblReEntryExecution.Text = TL("Do Not re-enter trades")
                fraReEntryParameters.Enabled = False
            Case CBlockStops.enumReEntryExecution.enuReEnter
                lblReEntryExecution.Text = TL("Re-Enter trades if stopped out")
                fraReEntryParameters.Enabled = True
            Case CBlockStops.enumReEntryExecution.enuReverse
                lblReEntryExecution.Text = TL("Reverse trades if stopped out")
                fraReEntryParameters.Enabled = True
        End Select

        If fraReEntryParameters.Enabled Then
            tdbReEntryParameters.SetDataBinding(dtReEntryParameters, "", True)
        End If

        Dim oTrack As CVotingSignals.TypeTrack
        Dim oSym As LandeBex
        Dim anRow() As Integer
        oTrack = New CVotingSignals.TypeTrack(oSignals, oPeriod, anRow, anRow)
        Dim nSig As Integer
        Dim nX As Integer

        Dim nStartRec As Integer = nRec
        Dim nReEntries As Integer = 0
        Dim tpsData As TypeProfitStats
        Dim nCurrSig As enuSigSign = enuSigSign.enuNoSig
        ' nSig becomes the index of the first signal at or after nRec. If there is none, it stays
        ' 0, the backward walk does nothing, and nStartRec stays equal to nRec.
        For nX = 0 To oTrack.nNumSignals - 1
            If oTrack.anRec(nX) >= nRec Then
                nSig = nX
                Exit For
            End If
        Next nX

        ' Walks backwards from the signal just before nRec. A signal with any bit of 6291456 set
        ' counts as a re-entry. Otherwise, the first one with a bit of 7 set fixes the start
        ' record and sign, and one with a bit of 496 set ends the walk without changing them.
        For nX = nSig - 1 To 0 Step -1
            If (oTrack.anSig(nX) And 6291456) = 0 Then
                If oTrack.anSig(nX) And 7 Then
                    nStartRec = oTrack.anRec(nX)
                    nCurrSig = SigSign(oTrack.anSig(nX))
                    Exit For
                ElseIf oTrack.anSig(nX) And 496 Then
                    Exit For
                End If
            Else
                nReEntries = nReEntries + 1
            End If

        Next nX

        Dim nNumEntries As Integer
        Dim nMaxLoss As Integer
        Dim nOrigSig As Integer
        Dim oProfitData As CProfitData

        ' The symbol object is needed only to fetch profit data, and it is disposed right after.
        oSym = oDP.GetSymbolObject
        oProfitData = CProfitData.GetProfitData(oSym, oDP)
        oSym.Dispose()

        ' Statistics cover the bars from nStartRec through nRec inclusive, hence the +1; for
        ' example, start 20 and nRec 24 give 5 bars.
        tpsData.Calculate(oTrack.anSig, oTrack.anRec, oTrack.nNumSignals, oDP.ArrClose(), oDP.ArrTBO, oDP.TradePeriodPC.NumBarsPerYear, oProfitData, nStartRec, nRec - nStartRec + 1)
        ' Parameters are positional: 0 is compared with the re-entry count, 1 is a loss percent
        ' negated here (5 becomes -5), and 2 is compared with the bars since the start record. Any
        ' parameter beyond mnNumParam stays 0.
        For nX = 0 To tReEntryExecution.mnNumParam - 1
            If nX = 0 Then
                nNumEntries = CInt(tReEntryExecution.afOptParam(nX))
            ElseIf nX = 1 Then
                nMaxLoss = CInt(tReEntryExecution.afOptParam(nX)) * -1
            ElseIf nX = 2 Then
                nOrigSig = CInt(tReEntryExecution.afOptParam(nX))
            End If
        Next nX

        lblReEntryOrigSig.Text = TL("Original trade bars ago (" & nOrigSig & "): " & nRec - nStartRec)
        lblReEntryNumber.Text = TL("Number of Re-Entries (" & nNumEntries & "): " & nReEntries)
        lblReEntryLoss.Text = TL("% Net Profit (" & nMaxLoss & "%): " & Math.Round(tpsData.fTotalNet, 2)) & "%"

        Dim imImage As Image
        ' The checks run only when the trade exits on nRec and the entry sign is nonzero. They are
        ' chained, so a failing test shows an X and leaves the later pictures empty. For example,
        ' nOrigSig 10 against 12 bars since the start gives an X on the first check and nothing
        ' else.
        If bExit And nEntrySig Then
            If nEntrySig = enuSigSign.enuLong Then
                imImage = moLongImage
            Else
                imImage = moShortImage
            End If

            If nOrigSig < nRec - nStartRec Then
                picReEntryOrigSig.Image = moXImage
            Else
                picReEntryOrigSig.Image = imImage
                If nNumEntries < nReEntries Then
                    picReEntryNumber.Image = moXImage
                Else
                    picReEntryNumber.Image = imImage
                    ' nMaxLoss is negative, so the X appears when net profit has fallen below it;
                    ' a limit of 5 becomes -5, and a net of -7.3 fails.
                    If nMaxLoss > tpsData.fTotalNet Then
                        picReEntryLoss.Image = moXImage
                    Else
                        picReEntryLoss.Image = imImage
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets only the fixed captions; the labels that depend on the execution settings passed in are
    ''' filled by the Setup methods.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        cmdOK.Text = TL("&OK")

        fraEntries.Text = TL("Entries")
        fraExits.Text = TL("Exits")
        fraReentry.Text = TL("Re-Entry")

        fraEnterTrades.Text = TL("Type of Trades to enter")
        fraEntryExecution.Text = TL("Execution")
        fraEntryParameters.Text = TL("Parameters")

        fraExitExecution.Text = TL("Execution")

        fraReEntryExecution.Text = TL("Execution")
        fraReEntryParameters.Text = TL("Parameters")

    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Me.Close()

    End Sub


    ''' <summary>
    ''' Draws each owner-drawn cell itself, since Handled is set first. A known code is painted as
    ''' an icon centred over the cell background: a 16-pixel icon in a 60-wide cell starting at x
    ''' 100 lands at 100 + 30 - 8 = 122. Any other text is drawn as plain text offset 4 pixels. Both
    ''' brushes are created for each cell and disposed at the end.
    ''' </summary>
    Private Sub tdbStops_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbStops.OwnerDrawCell

        Dim sbBackColor As New SolidBrush(e.Style.BackColor)
        Dim sbForeColor As New SolidBrush(e.Style.ForeColor)
        Dim imImage As Image = Nothing

        e.Handled = True
        If e.Text = "1" Then
            imImage = moLongImage
        ElseIf e.Text = "-1" Then
            imImage = moShortImage
        ElseIf e.Text = "2" Then
            imImage = moXImage
        ElseIf e.Text = "3" Then
            imImage = moStopImage
        Else
            e.Graphics.FillRectangle(sbBackColor, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
            e.Graphics.DrawString(e.Text, e.Column.Style.Font, sbForeColor, e.CellRect.Left + 4, e.CellRect.Top)
        End If

        If Not (imImage Is Nothing) Then
            e.Graphics.FillRectangle(sbBackColor, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
            e.Graphics.DrawImage(imImage, CInt(e.CellRect.Left + e.CellRect.Width / 2 - (imImage.Width / 2)), CInt(e.CellRect.Top + e.CellRect.Height / 2 - (imImage.Height / 2)))
        End If

        sbBackColor.Dispose()
        sbForeColor.Dispose()

    End Sub
End Class
End Namespace
