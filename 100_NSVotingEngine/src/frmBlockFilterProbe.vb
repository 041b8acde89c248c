' A dialog that shows how each block filter of a voting signal voted at one record of a period,
' whether the filter consensus passed for long and for short, and the incoming and resulting
' signal icons. The constructor first fills the grid and counts long and short votes, then uses
' those counts to apply the consensus rule, which sets two flags that the panel paint handler
' reads. Each grid row's signal cell holds 2, 1, -1 or 0, and the owner-draw handler turns that
' code into a green top half, a red bottom half, both or neither.
Option Strict Off
Option Explicit On

Imports CallaRo
Imports PelviLix.modSignals
Imports C1.Win.C1TrueDBGrid
Imports System.IO
Imports NSVotingEngineResource.VotingEngineResource

Friend Class frmBlockFilterProbe
       Inherits frmBase
       ''' <summary>
       ''' One row per filter: the filter name and a numeric vote code drawn as colored bars rather
       ''' than as text.
       ''' </summary>
       Dim mdtFilters As DataTable
       ''' <summary>
       ''' Set only by SetupFilterInfo and read on every repaint of pnlFilterConsensus; both stay
       ''' False if the filter method matches none of the three known cases.
       ''' </summary>
       Dim mbLongPassed, mbShortPassed As Boolean

       Friend Sub New(ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As PelviLix.CPeriod, ByVal nRec As Integer, ByVal nFilterMethod As CBlockFilter.enuFilterMethod, ByVal fFilterPct As Single)
           MyBase.New()

           ' This call is required by the Win Form Designer.
           InitializeComponent()

           ' These counters start at zero and are filled by reference in SetupGrid.
           Dim nFilters, nLongs, nShorts As Integer

           ' The order matters, because SetupFilterInfo needs the counts that SetupGrid produces.
           SetupGrid(oSignals, oPeriod, nRec, nFilters, nLongs, nShorts)
           SetupFilterInfo(nFilterMethod, fFilterPct, nFilters, nLongs, nShorts)
           SetupSignals(oSignals, oPeriod, nRec)

       End Sub

       Private Sub SetupGrid(ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As PelviLix.CPeriod, ByVal nRec As Integer, ByRef nFilters As Integer, ByRef nLongs As Integer, ByRef nShorts As Integer)
           Dim i As Integer
           Dim nRow As DataRow
           Dim sFilter, sSubTypeString As String
           Dim aQualifiedLongs(), aQualifiedShorts() As Boolean

           mdtFilters = New DataTable

           mdtFilters.Columns.Add(TL("Filter"))
           mdtFilters.Columns.Add(TL("Signal"))

           tdbFilters.SetDataBinding(mdtFilters, "", True)

           ' Column 1 is painted by tdbFilters_OwnerDrawCell, so its raw code never shows as text.
           tdbFilters.Splits(0).DisplayColumns(1).OwnerDraw = True

           ' TrackFilter gives each filter's name and per-record qualification arrays for this
           ' periodicity and compression; only index nRec is read.
           For i = 0 To oSignals.NumFilters(oPeriod.Periodicity, oPeriod.Compression) - 1
               oSignals.TrackFilter(oPeriod.Periodicity, oPeriod.Compression, i, sFilter, sSubTypeString, aQualifiedLongs, aQualifiedShorts)

               nRow = mdtFilters.NewRow

               nRow(0) = sFilter
               ' A filter qualifying both ways gets code 2 and adds to both tallies, so nLongs +
               ' nShorts can exceed nFilters.
               If CBool(aQualifiedLongs.GetValue(nRec)) And CBool(aQualifiedShorts.GetValue(nRec)) Then
                   nRow(1) = 2
                   nShorts = nShorts + 1
                   nLongs = nLongs + 1
               ElseIf aQualifiedLongs.GetValue(nRec) Then
                   nRow(1) = 1
                   nLongs = nLongs + 1
               ElseIf aQualifiedShorts.GetValue(nRec) Then
                   nRow(1) = -1
                   nShorts = nShorts + 1
               Else
                   nRow(1) = 0
               End If

               nFilters = nFilters + 1

               mdtFilters.Rows.Add(nRow)

           Next i

       End Sub

       Private Sub SetupFilterInfo(ByVal nFilterMethod As CBlockFilter.enuFilterMethod, ByVal fFilterPct As Single, ByVal nFilters As Integer, ByVal nLongs As Integer, ByVal nShorts As Integer)
           Dim dPct, dPctShort As Double

           lblNumFilters.Text = "# of Filters: " & nFilters
           lblNumLongs.Text = "# of Long Filters: " & nLongs
           lblNumShorts.Text = "# of Short Filters: " & nShorts

           ' Integer "/" yields a Double, so 3 long out of 5 filters gives 60. With no filters, 0
           ' / 0 is NaN and both percent tests below come out False.
           dPct = System.Math.Round(nLongs / nFilters * 100, 2)

           dPctShort = System.Math.Round(nShorts / nFilters * 100, 2)

           ' The required share arrives as a fraction and is scaled to a percent so it matches
           ' dPct, for example 0.6 becomes 60.
           fFilterPct = System.Math.Round(fFilterPct * 100, 2)

           If nFilterMethod = CBlockFilter.enuFilterMethod.enuAll Then
               lblFilterConsensus.Text = "All of the filters must fire long/short."

               ' With zero filters, nLongs and nFilters are both 0, so this rule passes for long
               ' and for short.
               If nLongs = nFilters Then
                   mbLongPassed = True
               End If

               If nShorts = nFilters Then
                   mbShortPassed = True
               End If
           ElseIf nFilterMethod = CBlockFilter.enuFilterMethod.enuAny Then
               lblFilterConsensus.Text = "Any of the filters must fire long/short."

               If nLongs > 0 Then
                   mbLongPassed = True
               End If

               If nShorts > 0 Then
                   mbShortPassed = True
               End If
           ElseIf nFilterMethod = CBlockFilter.enuFilterMethod.enuPercent Then
               lblFilterConsensus.Text = fFilterPct & "% of the filters must fire long(" & dPct & "%)/short(" & dPctShort & "%)"

               ' A tie passes: 60% against a required 60 sets the flag.
               If dPct >= fFilterPct Then
                   mbLongPassed = True
               End If

               If dPctShort >= fFilterPct Then
                   mbShortPassed = True
               End If
           End If

       End Sub

       Private Sub SetupSignals(ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As PelviLix.CPeriod, ByVal nRec As Integer)
           Dim aZeros() As Integer

           Dim oVotingEngineResources = New NSVotingEngineResource.VotingEngineResource()
           Dim str As System.IO.Stream = oVotingEngineResources.GetType().Assembly.GetManifestResourceStream("NSVotingEngineResource.Long.ico")
           Dim imgLong As Image = Image.FromStream(str)

           str = oVotingEngineResources.GetType().Assembly.GetManifestResourceStream("NSVotingEngineResource.Short.ico")
           Dim imgShort As Image = Image.FromStream(str)

           str = oVotingEngineResources.GetType().Assembly.GetManifestResourceStream("NSVotingEngineResource.X.ico")
           Dim imgNeutral As Image = Image.FromStream(str)

           ' This evaluates the combined signal after filtering at nRec. A neutral value matches
           ' no case and leaves the picture empty.
           Dim oResultsSeries As New CVotingSignals.TypeTrack(oSignals, oPeriod, aZeros, aZeros)

           Select Case oResultsSeries.Value(nRec)
               Case enuSigSign.enuLong
                   picResultSig.Image = imgLong
               Case enuSigSign.enuShort
                   picResultSig.Image = imgShort
           End Select

           ' The incoming signal is taken only from the first child signal.
           If oSignals.NumChildSignals > 0 Then
               Dim oInputSeries As New CVotingSignals.TypeTrack(oSignals.ChildSignals(0), oPeriod, aZeros, aZeros)

               Select Case oInputSeries.Value(nRec)
                   Case enuSigSign.enuLong
                       picIncommingSig.Image = imgLong
                   Case enuSigSign.enuShort
                       picIncommingSig.Image = imgShort
               End Select

               If oInputSeries.Value(nRec) And oResultsSeries.Value(nRec) = enuSigSign.enuNeutral Then picResultSig.Image = imgNeutral
           End If
       End Sub

       ''' <summary>
       ''' Captions are passed through TL; the label texts set in SetupFilterInfo are not.
       ''' </summary>
       Protected Overrides Sub TranslateForm()

           Me.Text = TL("Filters Vote Probe")

           cmdOK.Text = TL("&OK")

           fraFilterConsensus.Text = TL("Entry filter consensus")

           lblIncommingSig.Text = TL("Incomming Signal:")
           lblResultSig.Text = TL("Resulting Signal:")

       End Sub

       Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

           Me.Close()

       End Sub

       Private Sub tdbFilters_OwnerDrawCell(ByVal sender As Object, ByVal e As OwnerDrawCellEventArgs) Handles tdbFilters.OwnerDrawCell
           Dim oBackBrush As New SolidBrush(e.Style.BackColor)
           Dim oLongBrush As New SolidBrush(Color.Green)
           Dim oShortBrush As New SolidBrush(Color.Red)

           ' Marking the event handled stops the grid from drawing the cell's default text, so the
           ' If below is always entered.
           e.Handled = True

           If e.Handled Then
               e.Graphics.FillRectangle(oBackBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)

               ' The cell value arrives as text. Code 2 satisfies both tests and fills both
               ' halves.
               If e.Text = "1" Or e.Text = "2" Then
                   e.Graphics.FillRectangle(oLongBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height / 2)
               End If

               If e.Text = "-1" Or e.Text = "2" Then
                   e.Graphics.FillRectangle(oShortBrush, e.CellRect.Left, e.CellRect.Top + e.CellRect.Height / 2, e.CellRect.Width, e.CellRect.Height / 2)
               End If
           End If

           oBackBrush.Dispose()
           oLongBrush.Dispose()
           oShortBrush.Dispose()

       End Sub

       Private Sub pnlFilterConsensus_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles pnlFilterConsensus.Paint
           Dim oeGraphics As Graphics
           Dim oLongBrush As New SolidBrush(Color.Green)
           Dim oShortBrush As New SolidBrush(Color.Red)
           ' The top half is painted green when long passed and the bottom half red when short
           ' passed. With neither flag set, the panel keeps its normal background.
           oeGraphics = pnlFilterConsensus.CreateGraphics

           If mbLongPassed Then oeGraphics.FillRectangle(oLongBrush, 0, 0, pnlFilterConsensus.Width, pnlFilterConsensus.Height \ 2)
           If mbShortPassed Then oeGraphics.FillRectangle(oShortBrush, 0, pnlFilterConsensus.Height \ 2, pnlFilterConsensus.Width, pnlFilterConsensus.Height)

           oeGraphics.Dispose()

           oLongBrush.Dispose()
           oShortBrush.Dispose()
       End Sub
   End Class
