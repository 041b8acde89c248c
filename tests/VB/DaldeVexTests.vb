Imports System.IO
Imports CallaRo
Imports DaldeVex
Imports PelviLix
Imports PelviLix.modAITypes
Imports Xunit

' 026's genetic-algorithm solver on a knowledge base the test makes: its genes table and samples of
' three continuous genes G1..G3, where a long wins (3 to 4) only where G1 >= 80 and G2 < 20.
Public Class DaldeVexTests
    Implements IDisposable

    Private ReadOnly msDir As String = Path.Combine(Path.GetTempPath(), "DaldeVexTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly msPath As String = Path.Combine(msDir, "GA.otd")
    ' The start's busy pointer and progress line, which the tests after these find again
    Private ReadOnly moProcess As IOTProcessStatus = modMain.goProcess
    Private ReadOnly moMouse As INSMouse = modMain.goMouse

    Public Sub New()
        Directory.CreateDirectory(msDir)
        Call New dao.DBEngine().CreateDatabase(msPath, "").Close()
        Dim oBusy As New CBusy
        modMain.goProcess = oBusy
        modMain.goMouse = oBusy
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        modMain.goProcess = moProcess
        modMain.goMouse = moMouse
        Directory.Delete(msDir, True)
    End Sub

    Private Function Connect() As CADOConnection
        Dim oConn As New CADOConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & msPath)
        oConn.Open()
        Return oConn
    End Function

    ' A static GA "GA" of the three genes (each of its own frequency domain) as the block sets it up, with
    ' nSamples samples a weekday apart from 1/2/2024 (no samples: none)
    Private Function MakeGA(ByVal nSamples As Integer, ByRef colGenes As Collection) As CGeneticAlgorithm
        Dim oGA As New CGeneticAlgorithm("GA", 3, msPath)

        oGA.InitializeSettings(True, 3)
        oGA.Discretization = 5
        oGA.PopulationSize = 100
        oGA.NoOfRules = 20
        oGA.Iterations = 40
        oGA.ConstraintMinNumActiveGenes = 2
        oGA.UploadInputStatsEnabled = False
        colGenes = New Collection
        Using oConn As CADOConnection = Connect()
            CGeneticAlgorithm.CreateGAGenesTable(oConn, "GA", CGeneticAlgorithm.GENES_TABLE, True)
            For nGene As Integer = 1 To 3
                oConn.ExecuteNonQuery("INSERT INTO [GA_GAGenes] VALUES (" & nGene & ", 'G" & nGene & "', '', 0, False, 0, 0, False, False, False, False, '', 0, 3, False, False" & String.Concat(Enumerable.Repeat(", 0", 22)) & ")")
                colGenes.Add(New TypeInput With {.nNumber = nGene, .sFormula = "G" & nGene, .sSymbol = "", .sCondition = "", .nSignal = enuAISignalType.enuBoth, .nType = enuAIMeasurementType.eMeasurement, .nFrequencyDomain = nGene})
                oGA.SetGeneType(nGene - 1, CGeneticAlgorithm.enuGeneType.enuContinuous, 3, True)
                oGA.SetGeneType(nGene - 1, CGeneticAlgorithm.enuGeneType.enuContinuous, 3, False)
            Next
        End Using
        If nSamples = 0 Then Return oGA
        oGA.CreateDataTable(3)
        Using oConn As CADOConnection = Connect()
            For Each tSample In Samples(nSamples)
                oConn.ExecuteNonQuery(String.Format(Globalization.CultureInfo.InvariantCulture,
                    "INSERT INTO [GA_Data] VALUES ({0}, 'AAA', #{1:MM/dd/yyyy}#, #{2:MM/dd/yyyy}#, #{2:MM/dd/yyyy}#, 1, {3}, {3}, 1, 1, 1, {3}, 1, {4}, {4}, 1, 1, 1, {4}, 0, True, True, 0, 0, {5}, {6}, {7})",
                    tSample.Item1, tSample.Item2, tSample.Item2.AddDays(1), tSample.Item4, -tSample.Item4, tSample.Item3(0), tSample.Item3(1), tSample.Item3(2)))
            Next
        End Using
        Return oGA
    End Function

    ' The samples: number, date (a weekday apart from 1/2/2024), G1..G3 and the long's profit
    Private Function Samples(ByVal nSamples As Integer) As List(Of Tuple(Of Integer, Date, Single(), Single))
        Dim oRandom As New Random(7)
        Dim dDate As Date = #1/1/2024#
        Dim colSamples As New List(Of Tuple(Of Integer, Date, Single(), Single))

        For nSample As Integer = 1 To nSamples
            dDate = dDate.AddDays(If(dDate.DayOfWeek = DayOfWeek.Friday, 3, 1))
            Dim afGene() As Single = {CSng(oRandom.NextDouble() * 100), CSng(oRandom.NextDouble() * 100), CSng(oRandom.NextDouble() * 100)}
            colSamples.Add(Tuple.Create(nSample, dDate, afGene, CSng(If(afGene(0) >= 80 AndAlso afGene(1) < 20, 3, -1) + oRandom.NextDouble())))
        Next
        Return colSamples
    End Function

    Private Function LoadRules(ByVal oGA As CGeneticAlgorithm, ByVal colGenes As Collection, ByVal bLong As Boolean) As CChromosome()
        Dim atRules() As CChromosome = Nothing
        Assert.True(oGA.LoadRules(colGenes, bLong, oGA.Name, 3, Date.MinValue, False, New CGeneticAlgorithm.TypeGALookup, False, CGeneticAlgorithm.enuGALookupType.enuPPT, Nothing, atRules))
        Return atRules
    End Function

    ' The run form trains longs and shorts as the GA Signals block runs it: the long rules it keeps are
    ' the rule the samples were made with (G1 in its top fifth, G2 in its bottom one, G3 any), shorts none
    <Fact>
    Public Sub RunFindsTheRuleTheDataWasMadeWith()
        Dim colGenes As Collection = Nothing
        Dim oGA As CGeneticAlgorithm = MakeGA(600, colGenes)
        Dim nIterations As Integer

        Using frm As New frmGARun(oGA)
            frm.Show()
            frm.Run(oGA, Nothing, colGenes, False, 0, "Test")
        End Using
        Dim atRules() As CChromosome = LoadRules(oGA, colGenes, True)
        Assert.NotEmpty(atRules)
        For Each oRule As CChromosome In atRules
            Assert.Equal(New Integer() {4, 0, -1}, oRule.Genes)
            Assert.True(oRule.Profit >= 2 AndAlso oRule.HitRate >= 50 AndAlso oRule.Hits >= 10, oRule.ToString())
        Next
        Assert.Empty(LoadRules(oGA, colGenes, False))
        oGA.GetNoOfIterations(True, Date.MinValue, nIterations)
        Assert.Equal(40, nIterations)
    End Sub

    ' Crossover and mutation give each gene a bin of its type or -1 (a required gene never -1), and one
    ' gene of a frequency domain at most
    <Fact>
    Public Sub EvolutionKeepsGenesInTheirRanges()
        Dim colGenes As Collection = Nothing
        Dim oGA As CGeneticAlgorithm = MakeGA(0, colGenes)
        Dim anMax() As Integer = {1, 2, 4, 4}
        Dim abRequired() As Boolean = {False, True, False, False}
        Dim anDomain() As Integer = {1, 2, 3, 3}

        oGA.MutationRate = 100
        For nGene As Integer = 0 To 3
            oGA.SetGeneType(nGene, {CGeneticAlgorithm.enuGeneType.enuBinary, CGeneticAlgorithm.enuGeneType.enuTrinary, CGeneticAlgorithm.enuGeneType.enuContinuous, CGeneticAlgorithm.enuGeneType.enuContinuous}(nGene), 4, True)
        Next
        oGA.InitializePopulation(True, 4, True, abRequired, anDomain, {1, 1, 2, 2}, True)
        For nIteration As Integer = 1 To 30
            oGA.Evolve(True, 4, abRequired, anDomain, nIteration, New Integer(30) {}, 0)
        Next
        Dim atPopulation() As CChromosome = CType(GetType(CGeneticAlgorithm).GetField("matPopulation", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oGA), CChromosome())
        Assert.Equal(120, atPopulation.Length)
        For Each oRule As CChromosome In atPopulation
            For nGene As Integer = 0 To 3
                Assert.InRange(oRule.Genes(nGene), If(abRequired(nGene), 0, -1), anMax(nGene))
            Next
            Assert.False(oRule.Genes(2) <> -1 AndAlso oRule.Genes(3) <> -1, oRule.ToString())
        Next
    End Sub

    ' The next generation keeps, in their places, the survivors that meet the constraints (20 distinct rules)
    <Fact>
    Public Sub EvolutionKeepsTheSurvivorsThatMeetTheConstraints()
        Dim colGenes As Collection = Nothing
        Dim oGA As CGeneticAlgorithm = MakeGA(0, colGenes)
        Dim abRequired() As Boolean = {False, False, False}
        Dim oPopulation As Reflection.FieldInfo = GetType(CGeneticAlgorithm).GetField("matPopulation", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

        oGA.InitializePopulation(True, 3, True, abRequired, {1, 2, 3}, {1, 1, 1}, True)
        Dim atPopulation() As CChromosome = CType(oPopulation.GetValue(oGA), CChromosome())
        For n As Integer = 0 To 19
            atPopulation(n) = New CChromosome(True) With {.Genes = {n Mod 5, n \ 5, -1}, .Fitness = n, .NumActiveGenes = 2, .ConstraintsOK = True}
        Next
        oGA.Evolve(True, 3, abRequired, {1, 2, 3}, 1, New Integer(1) {}, 0)
        atPopulation = CType(oPopulation.GetValue(oGA), CChromosome())
        Assert.Equal(Enumerable.Range(0, 20).Select(Function(n) String.Format("{0},{1},-1", n Mod 5, n \ 5)), atPopulation.Take(20).Select(Function(o) String.Join(",", o.Genes)))
    End Sub

    ' The automatic adjustment finds the PPT threshold that leaves the desired signals per 1000 bars:
    ' rules of PPT 1, 2, 3 and 4 with 10 hits each over 1000 bars give 20 signals from 2.5 up; more than
    ' all the rules give, the lowest PPT
    <Fact>
    Public Sub AdjustmentReachesTheDesiredSignalCount()
        Dim colGenes As Collection = Nothing
        Dim oGA As CGeneticAlgorithm = MakeGA(0, colGenes)
        Dim nTrainBars As Integer = 1000
        Dim fThreshold As Single

        oGA.SaveRules(True, Enumerable.Range(1, 4).Select(Function(n) New CChromosome(True) With {.Genes = {n, -1, 0}, .Profit = n, .Hits = 10, .NumActiveGenes = 2}).ToArray(), 0, 3, Date.MinValue, Date.MinValue, True)
        Assert.True(oGA.AdjustFilter(colGenes, New CGeneticAlgorithm.TypeGALookup, Date.MinValue, CGeneticAlgorithm.enuGALookupType.enuPPT, "", "", 20, nTrainBars, fThreshold))
        Assert.Equal(2.5F, fThreshold)
        Assert.True(oGA.AdjustFilter(colGenes, New CGeneticAlgorithm.TypeGALookup, Date.MinValue, CGeneticAlgorithm.enuGALookupType.enuPPT, "", "", 50, nTrainBars, fThreshold))
        Assert.Equal(1.0F, fThreshold)
    End Sub

    ' Checked with the genes, a knowledge base of long rules alone has a long rules table and no short one
    <Fact>
    Public Sub KnowledgeBaseOfLongRulesAloneHasNoShortRules()
        Dim colGenes As Collection = Nothing
        Dim oGA As CGeneticAlgorithm = MakeGA(0, colGenes)
        Dim bLong As Boolean, bShort As Boolean

        oGA.SaveRules(True, {New CChromosome(True) With {.Genes = {4, 0, -1}, .Profit = 3, .Hits = 12, .NumActiveGenes = 2}}, 0, 3, Date.MinValue, Date.MinValue, True)
        oGA.CheckKBs(colGenes, New CGeneticAlgorithm.TypeGALookup, Date.MinValue, "", "", 0, bLong, 0, 0, bShort, 0, 0, 0)
        Assert.Equal({True, False}, {bLong, bShort})
    End Sub

    ' Tuned constraints are saved with the knowledge base, loaded back for a resumed run over the
    ' untuned ones, which stay the floor that RestoreConstraints returns to
    <Fact>
    Public Sub TunedConstraintsAreSavedAndRestored()
        Dim colGenes As Collection = Nothing
        Dim oGA As CGeneticAlgorithm = MakeGA(0, colGenes)

        oGA.LoadTunedConstraints(False)
        oGA.ConstraintMinProfit = 3.5F
        oGA.ConstraintMinHits = 25
        oGA.SaveTunedConstraints()
        Dim oResumed As New CGeneticAlgorithm("GA", 3, msPath)
        oResumed.InitializeSettings(True, 3)
        oResumed.LoadTunedConstraints(True)
        Assert.Equal({3.5F, 25.0F}, {oResumed.ConstraintMinProfit, CSng(oResumed.ConstraintMinHits)})
        oResumed.RestoreConstraints()
        Assert.Equal({2.0F, 10.0F}, {oResumed.ConstraintMinProfit, CSng(oResumed.ConstraintMinHits)})
    End Sub

    ' A knowledge base's tables read with GetDataTables and written under another name with CopyKBs give
    ' the same rules and grid
    <Fact>
    Public Sub KnowledgeBaseTablesAreCopiedAndLoadedBack()
        Dim colGenes As Collection = Nothing
        Dim oGA As CGeneticAlgorithm = MakeGA(0, colGenes)
        Dim adtRulesL() As DataTable = Nothing, adtRulesS() As DataTable = Nothing
        Dim dtInfoL As DataTable = Nothing, dtInfoS As DataTable = Nothing, dtGridL As DataTable = Nothing, dtGridS As DataTable = Nothing
        Dim dtStatsL As DataTable = Nothing, dtStatsS As DataTable = Nothing, dtDisabledL As DataTable = Nothing, dtDisabledS As DataTable = Nothing
        Dim dtSymbols As DataTable = Nothing, dtGroups As DataTable = Nothing
        Dim afData()() As Single = {New Single() {1, 2, 3, 4, 5}, New Single() {0, 1, 1, 0, 1}, New Single() {5, 4, 3, 2, 1}}
        Dim anLookup(,) As List(Of Integer) = Nothing

        oGA.SaveRules(True, {New CChromosome(True) With {.Genes = {4, 0, -1}, .Fitness = 3.25, .Profit = 3.25, .Hits = 12, .HitRate = 100, .NumActiveGenes = 2}}, 0, 3, Date.MinValue, Date.MinValue, True)
        oGA.SetGeneType(1, CGeneticAlgorithm.enuGeneType.enuBinary, 3, True)
        Assert.True(oGA.RescaleDataSet(3, 5, False, False, afData, True, anLookup))
        oGA.SaveGrid(3, True, Date.MinValue, False)
        oGA.GetDataTables(adtRulesL, adtRulesS, dtInfoL, dtInfoS, dtGridL, dtGridS, dtStatsL, dtStatsS, dtDisabledL, dtDisabledS, dtSymbols, dtGroups)
        Dim oCopy As New CGeneticAlgorithm("Copy", 3, msPath)
        oCopy.Discretization = 5
        oCopy.CopyKBs(adtRulesL, adtRulesS, dtInfoL, dtInfoS, dtGridL, dtGridS, dtStatsL, dtStatsS, dtDisabledL, dtDisabledS, dtSymbols, dtGroups, 3, 3)

        Dim atRules() As CChromosome = LoadRules(oCopy, colGenes, True)
        Assert.Equal(New Integer() {4, 0, -1}, atRules.Single().Genes)
        Assert.Equal({3.25, 12, 100}, {atRules(0).Profit, atRules(0).Hits, atRules(0).HitRate})
        oCopy.LoadGrid("Copy", 3, True, Date.MinValue)
        Dim afGrid(,) As Single = CType(GetType(CGeneticAlgorithm).GetField("mafGridLong", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oCopy), Single(,))
        Assert.Equal({2.0F, 3.0F, 4.0F, 5.0F}, {afGrid(0, 0), afGrid(0, 1), afGrid(0, 2), afGrid(0, 3)})
        Assert.Equal({0.0F, 0.0F, 2.0F}, {afGrid(1, 0), afGrid(1, 3), afGrid(2, 0)})
    End Sub

    ' A dynamic GA keeps the disabled genes a period each: the lists saved for two periods read back each
    ' its own, a period saved again its new list
    <Fact>
    Public Sub DisabledGenesAreSavedForTheirPeriod()
        Dim colGenes As Collection = Nothing
        Dim oGA As CGeneticAlgorithm = MakeGA(0, colGenes)
        Dim atGenes() As TypeInput = {New TypeInput}.Concat(colGenes.Cast(Of TypeInput)).ToArray()
        Dim anDisabled() As Integer = Nothing

        oGA.Dynamic = True
        oGA.SaveDisabledGenes(atGenes, True, {2}, #6/28/2024#)
        oGA.SaveDisabledGenes(atGenes, True, {1, 3}, #12/31/2024#)
        oGA.SaveDisabledGenes(atGenes, True, {3}, #6/28/2024#)
        oGA.DisabledGenes(#6/28/2024#, True, anDisabled)
        Assert.Equal({3}, anDisabled)
        oGA.DisabledGenes(#12/31/2024#, True, anDisabled)
        Assert.Equal({1, 3}, anDisabled)
    End Sub

    ' A dynamic GA re-tests the rules of an earlier period on the new period's samples: the rule the
    ' samples were made with survives into the new period's rules, one the samples never pay fails
    <Fact>
    Public Sub SurvivingRulesAreThoseThatStillPass()
        Dim colGenes As Collection = Nothing
        Dim oGA As CGeneticAlgorithm = MakeGA(0, colGenes)
        Dim colSamples As List(Of Tuple(Of Integer, Date, Single(), Single)) = Samples(600)
        Dim afData()() As Single = Enumerable.Range(0, 3).Select(Function(g) colSamples.Select(Function(t) t.Item3(g)).ToArray()).ToArray()
        Dim anLookup(,) As List(Of Integer) = Nothing
        Dim afOnes() As Single = Enumerable.Repeat(1.0F, 600).ToArray()
        Dim atRules() As CChromosome = Nothing

        oGA.Dynamic = True
        oGA.SaveRules(True, {New CChromosome(True) With {.Genes = {0, 4, -1}}, New CChromosome(True) With {.Genes = {4, 0, -1}}}, 0, 3, #6/30/2025#, #1/1/2024#, True)
        Assert.True(oGA.RescaleDataSet(3, 600, False, False, afData, True, anLookup))
        Dim oDataSet As New CGADataSet(anLookup, afData, Enumerable.Range(1, 600).ToArray(), Enumerable.Repeat("AAA", 600).ToArray(), colSamples.Select(Function(t) t.Item2).ToArray(),
                                       colSamples.Select(Function(t) t.Item2.AddDays(1)).ToArray(), Enumerable.Repeat(1, 600).ToArray(), colSamples.Select(Function(t) t.Item4).ToArray(),
                                       afOnes, afOnes, afOnes, afOnes, afOnes, 600)
        oGA.FindSurvivingRules(True, oDataSet, {False, False, False}, 3, #1/1/2024#, #12/31/2026#, colGenes)

        Assert.True(oGA.LoadRules(colGenes, True, "GA", 3, #12/31/2026#, False, New CGeneticAlgorithm.TypeGALookup, False, CGeneticAlgorithm.enuGALookupType.enuPPT, Nothing, atRules))
        Assert.Equal(New Integer() {4, 0, -1}, atRules.Single().Genes)
        Assert.Equal(1, oGA.NumRulesFound)
    End Sub

    ' After an edit of the inputs (which backs the tables up first) a resumed run re-checks the stored
    ' rules against the samples: one the samples never pay is dropped, the rule they were made with kept
    <Fact>
    Public Sub ResumedRunRechecksModifiedRules()
        Dim colGenes As Collection = Nothing
        Dim oGA As CGeneticAlgorithm = MakeGA(600, colGenes)

        oGA.SaveRules(True, {New CChromosome(True) With {.Genes = {0, 4, -1}}, New CChromosome(True) With {.Genes = {4, 0, -1}}}, 0, 3, Date.MinValue, Date.MinValue, True)
        oGA.CreateInfoTable(True)
        oGA.CreateInfoTable(False)
        oGA.BackupTables(True, True, True)
        Assert.True(oGA.ModifiedRulesExist())
        Using frm As New frmGARun(oGA)
            frm.Show()
            frm.Run(oGA, Nothing, colGenes, True, 0, "Test")
        End Using
        Assert.All(LoadRules(oGA, colGenes, True), Sub(oRule) Assert.Equal(New Integer() {4, 0, -1}, oRule.Genes))
        Assert.False(oGA.ModifiedRulesExist())
    End Sub

End Class
