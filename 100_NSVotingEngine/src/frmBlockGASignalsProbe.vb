' Shows one probe found by a genetic algorithm: the gene list, the fitness function and target,
' the training and testing summary, and the rule's statistics. The constructor fills a DataTable
' with one row per gene that applies to the probe's direction, through a DataView sorted by gene
' number, and binds that view to an owner-drawn grid. The grid draws long and short icons in the
' Result and Bin Req columns and greys out disabled genes. Double-click and the context menu open
' a bin-range dialog. The two sample buttons rebuild the algorithm's sample data for a report or a
' scatter plot.
Imports NSVotingEngine
Imports CallaRo
Imports PelviLix
Imports EvmeRen
Imports DaldeVex
Imports C1.Win.C1TrueDBGrid


Namespace Global.NSVotingEngine
Friend Class frmBlockGASignalsProbe
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' Arrow images loaded in SetupGridDrawing; they are drawn in grid cells and in picResult, so
    ''' they must be loaded before SetupRule runs and before the grid paints.
    ''' </summary>
    Dim moLongImage As Image
    Dim moShortImage As Image
    Dim msUniqueID As String
    Dim msPath As String
    Dim moProbe As PelviLix.CAIProbe
    Dim mdtGenes As DataTable
    Dim mdvGenes As DataView
    ''' <summary>
    ''' One-based Collection of TypeInput genes, in chromosome order; its Count also sets the gene
    ''' count when sample data is rebuilt.
    ''' </summary>
    Dim mcolGenes As Collection
    ''' <summary>
    ''' Signal types passed unchanged to GetRuleDataSamples when sample data is built.
    ''' </summary>
    Dim manSigTypes() As Integer
    Dim msSymbol As String
    Dim msGroup As String
    ''' <summary>
    ''' Gene numbers whose grid rows are drawn with a grey background; Nothing means no gene is
    ''' greyed.
    ''' </summary>
    Dim manDisabledGenes() As Integer
    ' AIResults index of each row of mdtGenes, in the order the rows were added.
    Dim manAIIndex As New System.Collections.Generic.List(Of Integer)


    Public Sub New(ByVal colGenes As Collection, ByVal oProbe As PelviLix.CAIProbe, _
                   ByVal nFitnessType As DaldeVex.CGeneticAlgorithm.enuFitnessType, ByVal sPath As String, _
                   ByVal sUniqueID As String, ByVal oStopNBar As CallaRo.CStopBase, ByVal oStopNPP As CallaRo.CStopBase, _
                   ByVal anSigTypes() As Integer, ByVal sSymbol As String, ByVal sGroup As String, _
                   ByVal anDisabled() As Integer)
        ' The order of the calls below matters. The grid's owner-draw flags and images are set up
        ' before any rows exist. BindDataTables must create mdvGenes before SetupChromosome adds
        ' rows through it. SetupInfo sets bSamples by reference, and SetupRule reads it to enable
        ' the sample buttons.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        mcolGenes = colGenes
        moProbe = oProbe
        msPath = sPath
        msUniqueID = sUniqueID
        manSigTypes = anSigTypes
        msSymbol = sSymbol
        msGroup = sGroup
        manDisabledGenes = anDisabled

        'Initialize the DataTable
        InitializeDataTable()

        'Setup the custom drawing for the chromosome grid
        SetupGridDrawing()

        'Bind the data grids
        BindDataTables()

        'Setup the chromosome grid
        SetupChromosome()

        'Setup the fitness function information
        SetupFitness(nFitnessType, oStopNBar, oStopNPP)

        'Setup the analysis information
        Dim bSamples As Boolean
        SetupInfo(sPath, sUniqueID, bSamples)

        'Setup the rule information
        SetupRule(bSamples)

    End Sub

    ''' <summary>
    ''' Column order matters: SetupGridDrawing turns on owner drawing by index for columns 0 to 10,
    ''' and the OwnerDrawCell handler reads the gene number as column 0.
    ''' </summary>
    Private Sub InitializeDataTable()
        'Initializing a datatable that will be populated with
        'all the information that will be displayed in the
        'chromosome grid (tdbChromosome), which is bound to it

        mdtGenes = New DataTable

        'add columns
        mdtGenes.Columns.Add("Number", Type.GetType("System.Int16"))
        mdtGenes.Columns.Add("Gene", Type.GetType("System.String"))
        mdtGenes.Columns.Add("Symbol", Type.GetType("System.String"))
        mdtGenes.Columns.Add("Timeframe", Type.GetType("System.String"))
        mdtGenes.Columns.Add("Dynamic", Type.GetType("System.Boolean"))
        mdtGenes.Columns.Add("Req", Type.GetType("System.Boolean"))
        mdtGenes.Columns.Add("Result", Type.GetType("System.String"))
        mdtGenes.Columns.Add("Bin", Type.GetType("System.Int16"))
        mdtGenes.Columns.Add("Min", Type.GetType("System.String"))
        mdtGenes.Columns.Add("Max", Type.GetType("System.String"))
        mdtGenes.Columns.Add("Bin Req", Type.GetType("System.String"))
    End Sub

    Private Sub BindDataTables()
        ' Sorting the view by Number means view row positions can differ from DataTable row
        ' positions, which is why AIResultIndex maps through the underlying row.
        mdvGenes = New DataView(mdtGenes)
        mdvGenes.Sort = "Number"
        Me.tdbChromosome.SetDataBinding(mdvGenes, "", True)
    End Sub

    Private Sub SetupFitness(ByVal nFitnessType As DaldeVex.CGeneticAlgorithm.enuFitnessType, ByVal oStopNBar As CallaRo.CStopBase, ByVal oStopNPP As CallaRo.CStopBase)
        'set gen algo fitness info on labels
        Select Case nFitnessType
            Case DaldeVex.CGeneticAlgorithm.enuFitnessType.ProfitPerTrade
                lblFitness.Text = TL("Fitness: Profit per Trade")
            Case DaldeVex.CGeneticAlgorithm.enuFitnessType.APR
                lblFitness.Text = TL("Fitness: APR")
            Case DaldeVex.CGeneticAlgorithm.enuFitnessType.HitRate
                lblFitness.Text = TL("Fitness: Hit Rate")
            Case DaldeVex.CGeneticAlgorithm.enuFitnessType.Neural_SignalToNoise
                lblFitness.Text = TL("Fitness: Signal To Noise Ratio")
            Case DaldeVex.CGeneticAlgorithm.enuFitnessType.Excursion
                lblFitness.Text = TL("Fitness: Excursion")
            Case DaldeVex.CGeneticAlgorithm.enuFitnessType.WilderRisk
                lblFitness.Text = TL("Fitness: Wilders Risk")
            Case DaldeVex.CGeneticAlgorithm.enuFitnessType.Formula
                lblFitness.Text = TL("Fitness: OmniLanguage Formula")
            Case DaldeVex.CGeneticAlgorithm.enuFitnessType.EquityCurve
                lblFitness.Text = TL("Fitness: Equity Curve")
        End Select

        'set info on the target
        If oStopNBar.Enabled = True Then
            lblTarget.Text = TL("Target: N-bars")
            ' ParameterValue(0) holds the bar count.
            lblTargetInfo.Text = TL("Number of bars: " & oStopNBar.ParameterValue(0).ToString)
        ElseIf oStopNPP.Enabled = True Then
            lblTarget.Text = TL("Target: Next Pivot Point")
            Select Case oStopNPP.Term
                Case enuTerm.Short
                    lblTargetInfo.Text = "Term: Short"
                Case enuTerm.Medium
                    lblTargetInfo.Text = "Term: Medium"
                Case enuTerm.Long
                    lblTargetInfo.Text = "Term: Long"
            End Select
        Else
            lblTarget.Text = TL("Target: Srategy's Exits")
            lblTargetInfo.Text = ""
        End If
    End Sub

    Private Sub SetupInfo(ByVal sPath As String, ByVal sUniqueID As String, ByRef bSamples As Boolean)
        ' A fresh algorithm object is pointed at this analysis's path and name, so it reads the
        ' stored results rather than the state of a running algorithm.
        Dim oGenAlgo As New DaldeVex.CGeneticAlgorithm

        'check the ga info to see if the ga was run or not
            Dim sTrainProp As String = ""
            Dim sTestProp As String = ""
            Dim sInfo As String = ""
            Dim bKB As Boolean
            Dim bSingleGenSteps As Boolean
            Dim nDynamicDate As Date
            Dim nGenes As Integer

            'get gen algo training info
            oGenAlgo.Path = sPath
            oGenAlgo.Name = sUniqueID
            oGenAlgo.Dynamic = moProbe.Dynamic
            ' A non-dynamic probe passes Date.MinValue as the dynamic date; only a dynamic probe
            ' passes its own date.
            nDynamicDate = Date.MinValue
            If moProbe.Dynamic Then
                nDynamicDate = moProbe.DynamicDate
            End If
            ' CheckKBs supplies bSamples, which flows back to the constructor, along with the
            ' training and testing descriptions shown below.
            oGenAlgo.CheckKBs(nDynamicDate, bKB, bSingleGenSteps, bSamples, sTrainProp, sTestProp, sInfo, Nothing, nGenes)
            ' Both description strings still empty after CheckKBs is taken to mean the algorithm
            ' has never run.
            If sTrainProp.Length = 0 And sTestProp.Length = 0 Then
                lblInformation.Text = TL("The Genetic Algorithm was not run yet.")
            Else
                lblInformation.Text = sTrainProp & vbCrLf & vbCrLf & sTestProp & vbCrLf & sInfo
            End If
    End Sub

    ''' <summary>
    ''' nIndex walks every gene in mcolGenes. nRow counts only the genes that match the probe's
    ''' direction and indexes AIResults and RuleReqBin, so the two counters drift apart as soon as a
    ''' gene is skipped.
    ''' </summary>
    Private Sub SetupChromosome()
        Dim nIndex As Integer
        Dim nRow As Integer = 0
        Dim sRuleReq As String
        Dim oInput As TypeInput
        Dim drv As DataRowView
        Dim sDesc As String
        Dim sResult As String
        Dim sMin As String
        Dim sMax As String
        Dim sTimeframe As String

        'now, loop thru the chromosome
        For nIndex = 0 To mcolGenes.Count - 1
            'first get the result of the gene from the grid
            oInput = mcolGenes(nIndex + 1)

            ' A long probe skips genes whose signal type is Short, and a short probe skips genes
            ' whose signal type is Long. All other genes are counted.
            If (moProbe.LongSig And oInput.nSignal <> enuAISignalType.Short) Or _
               (Not moProbe.LongSig And oInput.nSignal <> enuAISignalType.Long) Then

                'get the formula of the gene
                sDesc = ""
                sResult = ""
                sMin = ""
                sMax = ""
                sRuleReq = ""
                ' Boolean genes use value 0 for False and 1 for True. Their required bin is 0 for
                ' False, 1 for True and -1 for don't care. Any other value leaves the text empty.
                If moProbe.AIResults(nRow).BoolOperator Then
                    If moProbe.RuleReqBin(nRow) = 0 Then
                        sRuleReq = "False"
                    ElseIf moProbe.RuleReqBin(nRow) = 1 Then
                        sRuleReq = "True"
                    ElseIf moProbe.RuleReqBin(nRow) = -1 Then
                        sRuleReq = TL("Don't Care")
                    End If
                    If moProbe.AIResults(nRow).Value = 0 Then
                        sResult = "False"
                        sMin = ""
                        sMax = ""
                    ElseIf moProbe.AIResults(nRow).Value = 1 Then
                        sResult = "True"
                        sMin = ""
                        sMax = ""
                    End If
                ElseIf moProbe.AIResults(nRow).Symbol Or moProbe.AIResults(nRow).Group Then
                    If moProbe.RuleReqBin(nRow) = -1 Then
                        'required type was don't care, don't display anything
                        sRuleReq = TL("Don't Care")
                    Else
                        'required type is symbol or group
                        If moProbe.AIResults(nRow).Symbol Then
                            sRuleReq = msSymbol
                        Else
                            sRuleReq = msGroup
                        End If
                    End If
                    If moProbe.AIResults(nRow).Symbol Then
                        sResult = msSymbol
                    Else
                        sResult = msGroup
                    End If
                    sMin = ""
                    sMax = ""
                ElseIf moProbe.AIResults(nRow).SystemBased Then

                    ' System-based genes code 1 as Long, 2 as Short and 0 as No Signal. Long and
                    ' Short are written untranslated so that OwnerDrawCell can match them and draw
                    ' the arrow icons.
                    If moProbe.RuleReqBin Is Nothing = False Then
                        If moProbe.RuleReqBin(nRow) = 1 Then
                            sRuleReq = "Long"
                        ElseIf moProbe.RuleReqBin(nRow) = 2 Then
                            sRuleReq = "Short"
                        ElseIf moProbe.RuleReqBin(nRow) = -1 Then
                            sRuleReq = TL("Don't Care")
                        ElseIf moProbe.RuleReqBin(nRow) = 0 Then
                            sRuleReq = TL("No Signal")
                        End If
                    End If

                    sMin = ""
                    sMax = ""

                    If moProbe.AIResults(nRow).Value = 1 Then
                        sResult = "Long"
                    ElseIf moProbe.AIResults(nRow).Value = 2 Then
                        sResult = "Short"
                    ElseIf moProbe.AIResults(nRow).Value = 0 Then
                        sResult = "No Signal"
                    End If

                Else
                    ' Numeric genes show the bin's edges. Bins holds the boundaries between bins.
                    ' Bin 0 has only an upper edge, the last bin has only a lower edge, and middle
                    ' bins have both. For example, with Bins upper bound 2: Bin 1 gives Bins(0) to
                    ' Bins(1), Bin 2 gives Bins(1) to Bins(2), and Bin 3 gives Bins(2) with no
                    ' maximum.
                    sResult = moProbe.AIResults(nRow).Value
                    If moProbe.AIResults(nRow).Bin = 0 Then
                        sMin = ""
                        sMax = moProbe.AIResults(nRow).Bins(0)
                    ElseIf moProbe.AIResults(nRow).Bin - 1 < moProbe.AIResults(nRow).Bins.GetUpperBound(0) Then
                        sMin = moProbe.AIResults(nRow).Bins(moProbe.AIResults(nRow).Bin - 1)
                        sMax = moProbe.AIResults(nRow).Bins(moProbe.AIResults(nRow).Bin)
                    Else
                        sMin = moProbe.AIResults(nRow).Bins(moProbe.AIResults(nRow).Bin - 1)
                        sMax = ""
                    End If
                    If moProbe.RuleReqBin Is Nothing = False Then
                        If moProbe.RuleReqBin(nRow) = -1 Then
                            sRuleReq = TL("Don't Care")
                        Else
                            ' The required bin number is shown as text; -1 is replaced by the
                            ' don't-care label above.
                            sRuleReq = moProbe.RuleReqBin(nRow)
                        End If
                    End If
                End If

                'if the chromosome's required value is don't care,
                'don't add the gene to the grid
                If Not (moProbe.RuleReqBin(nRow) = -1) Then

                    'add it to the grid
                    drv = mdvGenes.AddNew()
                    drv("Number") = oInput.nNumber
                    drv("Gene") = oInput.sFormula
                    drv("Symbol") = oInput.sSymbol

                    'Timeframe
                    sTimeframe = "Current"
                    ' The timeframe offset is shown relative to the current bar: 3 gives "Current
                    ' + 3", -2 gives "Current - 2", and 0 gives "Current".
                    If oInput.nTimeframe > 0 Then
                        sTimeframe &= " + " & oInput.nTimeframe.ToString
                    End If
                    If oInput.nTimeframe < 0 Then
                        sTimeframe &= " - " & Math.Abs(oInput.nTimeframe).ToString
                    End If
                    drv("Timeframe") = sTimeframe
                    'End Timeframe

                    drv("Dynamic") = oInput.bDynamic
                    drv("Req") = oInput.bRequired
                    drv("Result") = sResult
                    drv("Bin") = moProbe.AIResults(nRow).Bin
                    drv("Min") = sMin
                    drv("Max") = sMax
                    drv("Bin Req") = sRuleReq
                    ' EndEdit commits the new row to mdtGenes. The AIResults index is then
                    ' recorded, so manAIIndex stays in the same order as mdtGenes.Rows.
                    drv.EndEdit()
                    manAIIndex.Add(nRow)
                End If

                'increment the row counter
                nRow += 1
            End If
        Next
    End Sub

    Private Sub SetupRule(ByVal bSamples As Boolean)
        'set rule information
        lblRule.Text = TL("Using Rule: ")
        lblRuleValue.Text = moProbe.Rule.ToString

        'set fitness information
        lblFitnessResult.Text = TL("Fitness Result: ")
        ' Statistics are rounded to two decimals; for example, a fitness of 12.3456 shows as
        ' "12.35 %".
        lblFitnessResultValue.Text = Math.Round(moProbe.Fitness, 2).ToString & " %"

        lblHitRate.Text = TL("Hit Rate: ")
        lblHitRateValue.Text = Math.Round(moProbe.HitRate, 2).ToString & " %"

        lblStdDev.Text = TL("Standard Deviation: ")
        lblStdDevValue.Text = Math.Round(moProbe.StdDev, 2).ToString

        lblAPR.Text = TL("APR: ")
        lblAPRValue.Text = Math.Round(moProbe.APR, 2).ToString

        lblHits.Text = TL("Hits: ")
        ' Hits is converted to Decimal before rounding.
        lblHitsValue.Text = Math.Round(CDec(moProbe.Hits), 2).ToString

        lblProfitPerTrade.Text = TL("Profit Per Trade: ")
        lblProfitPerTradeValue.Text = Math.Round(moProbe.ProfitPerTrade, 2).ToString

        ' A rule of 0 gets no direction image. It also keeps both sample buttons disabled below,
        ' even when samples exist.
        If moProbe.Rule <> 0 Then
            If moProbe.LongSig Then
                picResult.Image = moLongImage
            Else
                picResult.Image = moShortImage
            End If
        End If

        'turn sample buttons on if the ga ran and if the rule is on
        cmdRuleInfo.Enabled = bSamples And moProbe.Rule <> 0

        cmdScatterPlot.Enabled = bSamples And moProbe.Rule <> 0

        cmdScatterPlot.Visible = True

    End Sub

    Private Sub SetupGridDrawing()
        Dim nFlg As Boolean
        Dim rm As New MelleNexResource.VotingEngineResource
        Dim oStream As System.IO.Stream

        'Setup the ability to custom draw the columns of
        'the chromosome grid. Set a flag to allow for the custom
        'drawing of the columns and load images that will be drawn
        'instead of values from the database (i.e. "Long" should
        'show a "long" icon)

        'Set the flag that allows for the ownerdraw of the 
        'columns on the grid that displays the chromosome
        nFlg = True
        ' All eleven columns (indexes 0 to 10) are owner drawn, so OwnerDrawCell fires for every
        ' cell. That is how the disabled-gene grey can reach every column, not just the icon
        ' columns.
        tdbChromosome.Splits(0).DisplayColumns(0).OwnerDraw = nFlg

        tdbChromosome.Splits(0).DisplayColumns(1).OwnerDraw = nFlg
        tdbChromosome.Splits(0).DisplayColumns(2).OwnerDraw = nFlg
        tdbChromosome.Splits(0).DisplayColumns(3).OwnerDraw = nFlg
        tdbChromosome.Splits(0).DisplayColumns(4).OwnerDraw = nFlg
        tdbChromosome.Splits(0).DisplayColumns(5).OwnerDraw = nFlg
        tdbChromosome.Splits(0).DisplayColumns(6).OwnerDraw = nFlg
        tdbChromosome.Splits(0).DisplayColumns(7).OwnerDraw = nFlg
        tdbChromosome.Splits(0).DisplayColumns(8).OwnerDraw = nFlg
        tdbChromosome.Splits(0).DisplayColumns(9).OwnerDraw = nFlg
        tdbChromosome.Splits(0).DisplayColumns(10).OwnerDraw = nFlg

        'load the up-arrow image for long signals
        oStream = rm.GetType.Assembly.GetManifestResourceStream("MelleNexResource.Long.ico")
        moLongImage = Image.FromStream(oStream)

        'load the down-arrow image for short signals
        oStream = rm.GetType.Assembly.GetManifestResourceStream("MelleNexResource.Short.ico")
        moShortImage = Image.FromStream(oStream)

    End Sub

    ''' <summary>
    ''' Called by the base form to set the translated captions of controls whose text does not
    ''' change with the data.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("GA Signals Probe")
        cmdOK.Text = TL("&OK")
        fraGenes.Text = TL("Genes")
        fraFitness.Text = TL("Fitness Function")
        fraInformation.Text = TL("Genetic Algorithm Information")
        lblResult.Text = TL("Result:")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub tdbChromosome_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbChromosome.OwnerDrawCell
        Dim drv As DataRowView
        Dim nGeneNum As Integer

        ' The column is identified by its caption, compared without regard to case. Only Result
        ' and Bin Req can hold Long or Short text.
        If String.Compare(e.Column.ToString, "Result", True) = 0 OrElse _
           String.Compare(e.Column.ToString, "Bin Req", True) = 0 Then

            'Fill the background
            Dim nBrush As New SolidBrush(e.Style.BackColor)
            e.Graphics.FillRectangle(nBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)

            ' Handled is set only when an icon replaces the text. For any other text the grid
            ' still draws the value over the background filled above.
            If e.Text = "Long" Then
                e.Handled = True
                e.Graphics.DrawImage(moLongImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
            ElseIf e.Text = "Short" Then
                e.Handled = True
                e.Graphics.DrawImage(moShortImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
            End If

            'dispose the brush
            nBrush.Dispose()
        End If

        'set color of disabled genes
        If manDisabledGenes Is Nothing Then Exit Sub
        ' e.Row is a position in the sorted view, so the row is read through mdvGenes, and column
        ' 0 gives the gene number that is checked against the disabled list.
        drv = mdvGenes(e.Row)
        nGeneNum = drv(0)
        If manDisabledGenes.Contains(nGeneNum) Then
            e.Style.BackColor = Color.Gray
        End If
    End Sub

    Private Sub tdbChromosome_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbChromosome.MouseUp
        ' A right-click first selects the row under the pointer and moves the Bookmark there, so
        ' the context menu's handlers act on that row. RowContaining returns -1 when the pointer
        ' is below the last row, and then nothing happens.
        If e.Button = MouseButtons.Right Then
            If tdbChromosome.RowContaining(e.Y) > -1 Then
                tdbChromosome.SelectedRows.Clear()
                tdbChromosome.SelectedRows.Add(tdbChromosome.RowContaining(e.Y))
                tdbChromosome.Bookmark = tdbChromosome.RowContaining(e.Y)
                If e.Button = MouseButtons.Right Then
                    cmGeneMenu.Show(tdbChromosome, New System.Drawing.Point(e.X, e.Y))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps a grid (view) row to its AIResults index. The view row gives its DataRow, the row's
    ''' position in mdtGenes gives a position in manAIIndex, and that entry is the AIResults index.
    ''' For example, if the third gene added has the lowest Number, view row 0 maps to
    ''' manAIIndex(2).
    ''' </summary>
    Private Function AIResultIndex(ByVal nViewRow As Integer) As Integer
        Return manAIIndex(mdtGenes.Rows.IndexOf(mdvGenes(nViewRow).Row))
    End Function

    Private Sub mnuGeneRanges_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGeneRanges.Click
        ' Relies on the Bookmark set by the right-click in tdbChromosome_MouseUp.
        Dim nAI As Integer = AIResultIndex(tdbChromosome.Bookmark)
        Dim oBinInfo As New frmBlockGASignalsProbeBins(moProbe.AIResults(nAI).SystemBased, moProbe.AIResults(nAI).BoolOperator, moProbe.AIResults(nAI).Bins)
        oBinInfo.ShowDialog()
        oBinInfo.Dispose()
    End Sub

    Private Sub tdbChromosome_DoubleClick(ByVal Sender As Object, ByVal e As EventArgs) Handles tdbChromosome.DoubleClick
        Dim binInfo As frmBlockGASignalsProbeBins
        Dim pMouse As Point

        ' DoubleClick carries no coordinates, so the current screen mouse position is converted to
        ' grid coordinates to find the row.
        pMouse = tdbChromosome.PointToClient(MousePosition())
        If tdbChromosome.RowContaining(pMouse.Y) > -1 Then
            tdbChromosome.SelectedRows.Clear()
            tdbChromosome.SelectedRows.Add(tdbChromosome.RowContaining(pMouse.Y))
            tdbChromosome.Bookmark = tdbChromosome.RowContaining(pMouse.Y)

            Dim nAI As Integer = AIResultIndex(tdbChromosome.Bookmark)
            binInfo = New frmBlockGASignalsProbeBins(moProbe.AIResults(nAI).SystemBased, moProbe.AIResults(nAI).BoolOperator, moProbe.AIResults(nAI).Bins)
            binInfo.ShowDialog()
            binInfo.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Shared by both sample buttons; sender decides whether a rules report or a scatter plot is
    ''' produced.
    ''' </summary>
    Private Sub cmdSamplesReports_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRuleInfo.Click, cmdScatterPlot.Click
        Dim oGenAlgo As New DaldeVex.CGeneticAlgorithm
        Dim nGenes As Integer
        Dim nDiscretize As Integer
        Dim bDynamic As Boolean
        Dim oIni As New CIni(msPath, msUniqueID)
        Dim oDS As DataSet
        Dim oDT As DataTable

        'set gen algo object properties
        oGenAlgo.Path = msPath
        oGenAlgo.Name = msUniqueID
        oGenAlgo.Genes = mcolGenes.Count
        ' Discretization and the dynamic flag come from this analysis's GASettings, with defaults
        ' of 8 and False when the keys are missing.
        nDiscretize = oIni.LoadData("GASettings", "Discretization", 8)
        oGenAlgo.Discretization = nDiscretize
        bDynamic = oIni.LoadData("GASettings", "Dynamic", False)
        oGenAlgo.Dynamic = bDynamic
        oIni.Dispose()

        ' load the required grids from the database
        nGenes = oGenAlgo.GetNumGenes(moProbe.LongSig, Not moProbe.LongSig)
        oGenAlgo.LoadGrid(msUniqueID, nGenes, moProbe.LongSig, moProbe.DynamicDate)
        oGenAlgo.LoadSymbolAndGroupIDs()

        'Get the master datatable that represents the sample
        oDT = oGenAlgo.GetRuleDataSamples(moProbe.Rule, moProbe.LongSig, manSigTypes, moProbe.Dynamic, moProbe.DynamicStartDate, moProbe.DynamicDate, oDS)
        If oDT Is Nothing Then
            Exit Sub
        End If

        If sender Is cmdRuleInfo Then
            'Initialize the reporting object
            Dim oReport As New CGARulesReport
            oReport.Initialize(msUniqueID, moProbe.Rule, oDS)
            oReport.GenerateReport(False)
        Else
            'Show results of the query in a scatter plot
            Dim scatterForm As New frmBlockGASignalsScatter(oDT, moProbe.LongSig)
            scatterForm.ShowDialog()
            scatterForm.Dispose()
        End If

        'Cleanup
        oDS.Dispose()
        oDT.Dispose()
    End Sub


End Class
End Namespace
