' Represents one rule for the genetic algorithm: an integer per feature, where -1 marks an
' inactive gene and any other value picks a bin, plus the statistics scored for that rule.
' Initialize makes copies by duplicating the gene array and the cached gene ID, then calling
' CopyStats for the scores. Reset clears the scores before the rule is scored again, recounts the
' active genes and drops the cached ID. The shared Compare functions are sort comparers that order
' rules from highest to lowest on one score. ToString, Dump and GenesID render the genes as text.
Imports PelviLix.modAITypes
Public Class CChromosome
    Public RuleNumber As Integer '- rule counter - for display/dump purposes only - not persisted
    ''' <summary>
    ''' Dump also reads this flag: a long rule skips inputs whose nSignal is 2, and a short rule
    ''' skips those whose nSignal is 1.
    ''' </summary>
    Public mbLong As Boolean '- use 1 is long or 2 short so can be used directly as bin number for GA

    '- only first two values need to be saved as rest can be computed -- check Chromosome Mapping on page 221
    Public Genes() As Integer '- array of gene values - each gene represents a feature 
    Public NumActiveGenes As Integer '- number of active genes in chromsome

    Public StartDate As Date
    Public EndDate As Date
    '- the period a rule is scored over after training (SaveInputStatsToServer)
    Public PostAnalysisSP As Date
    Public PostAnalysisEP As Date

    Public Fitness As Double '- Fitness value 
    Public Hits As Integer '- # of patterns identified
    Public StandardDeviation As Double '- Standard deviation of profit/loss
    Public Profit As Double '- Total Profit/Loss 
    Public APR As Double
    Public HitRate As Single
    Public EC As Double '- Expected cumulative n-gain
    Public SignalToNoiseRatio As Single '- Signal to Noise ratio
    Public Excursion As Single '- Excursion ratio
    Public WildersRisk As Single '- Static ratio
    Public ProfitUnweighted As Double '- Total Profit/Loss 
    Public APRUnweighted As Double
    Public SignalToNoiseRatioUnweighted As Single '- Signal to Noise ratio
    Public ExcursionUnweighted As Single '- Excursion ratio
    Public WildersRiskUnweighted As Single '- Static ratio
    Public AvgBarsInTrade As Single
    Public Uniqueness As Single '- number of unique hits/number of hits
    Public ConstraintsOK As Boolean '- does total fullfill all of the constraints
    Public PerformedGoodRuleSelection As Boolean '- does this pass the good rule selection criteria?

    ''' <summary>
    ''' Cache for GenesID, where an empty string means not yet built; Reset clears it and Initialize
    ''' copies it, so after changing Genes directly call Reset before relying on GenesID.
    ''' </summary>
    Private msGenesID As String = ""

    ''' <summary>
    ''' Leaves Genes unassigned, so Genes must be set before Reset, CompareTo, ToString, Dump or
    ''' GenesID is called.
    ''' </summary>
    Public Sub New(ByVal bLong As Boolean)
        mbLong = bLong
    End Sub

    Public Sub New(ByVal oChromosome As CChromosome)
        Initialize(oChromosome)

    End Sub

    Public Sub Initialize(ByVal oChromosome As CChromosome)

        ' Allocates a new array and copies the values into it, so later gene changes in either
        ' chromosome do not reach the other.
        ReDim Genes(oChromosome.Genes.Length - 1)
        oChromosome.Genes.CopyTo(Genes, 0)

        msGenesID = oChromosome.GenesID

        CopyStats(oChromosome)
    End Sub

    ''' <summary>
    ''' Copies the side, the scores, the active-gene count and the training dates; RuleNumber, Genes
    ''' and the post-analysis dates are left as they were.
    ''' </summary>
    Public Sub CopyStats(ByVal oChromosome As CChromosome)
        mbLong = oChromosome.mbLong

        Fitness = oChromosome.Fitness
        Hits = oChromosome.Hits
        StandardDeviation = oChromosome.StandardDeviation
        Profit = oChromosome.Profit
        Excursion = oChromosome.Excursion
        APR = oChromosome.APR
        EC = oChromosome.EC
        SignalToNoiseRatio = oChromosome.SignalToNoiseRatio
        WildersRisk = oChromosome.WildersRisk
        ProfitUnweighted = oChromosome.ProfitUnweighted
        ExcursionUnweighted = oChromosome.ExcursionUnweighted
        APRUnweighted = oChromosome.APRUnweighted
        SignalToNoiseRatioUnweighted = oChromosome.SignalToNoiseRatioUnweighted
        WildersRiskUnweighted = oChromosome.WildersRiskUnweighted
        HitRate = oChromosome.HitRate
        AvgBarsInTrade = oChromosome.AvgBarsInTrade
        NumActiveGenes = oChromosome.NumActiveGenes
        Uniqueness = oChromosome.Uniqueness
        StartDate = oChromosome.StartDate
        EndDate = oChromosome.EndDate
        ConstraintsOK = oChromosome.ConstraintsOK
        PerformedGoodRuleSelection = oChromosome.PerformedGoodRuleSelection

    End Sub

    Public Sub Reset()
        Hits = 0
        ' Ranks an unscored rule below any real fitness when sorting with CompareHighestFitness.
        Fitness = Single.MinValue
        APR = 0
        HitRate = 0
        Profit = 0
        EC = 0
        SignalToNoiseRatio = 0
        Excursion = 0
        WildersRisk = 0
        APRUnweighted = 0
        ProfitUnweighted = 0
        SignalToNoiseRatioUnweighted = 0
        ExcursionUnweighted = 0
        WildersRiskUnweighted = 0
        StandardDeviation = 0
        AvgBarsInTrade = 0
        Uniqueness = 0
        ConstraintsOK = False
        PerformedGoodRuleSelection = False

        ' Counts the genes that are not -1; for example, genes {-1, 3, 0} give 2.
        NumActiveGenes = 0
        For i As Integer = 0 To Genes.Length - 1

            If Genes(i) <> -1 Then
                NumActiveGenes += 1
            End If
        Next
        msGenesID = ""
    End Sub

    ''' <summary>
    ''' Returns True when each gene position of tChromosome holds the same value here; the loop runs
    ''' over tChromosome's length, so this chromosome needs at least that many genes.
    ''' </summary>
    Public Function CompareTo(ByVal tChromosome As CChromosome) As Boolean
        Dim i As Integer

        For i = 0 To tChromosome.Genes.Length - 1
            If CInt(Genes(i)) <> tChromosome.Genes(i) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' When the argument has the higher fitness, this chromosome takes on its genes and statistics
    ''' through Initialize; otherwise nothing changes.
    ''' </summary>
    Public Sub CompareFitness(ByVal tChromosome As CChromosome)
        If Fitness < tChromosome.Fitness Then
            Dim oTempChromosome As CChromosome
            oTempChromosome = tChromosome
            tChromosome = Me
            Initialize(oTempChromosome)
        End If

    End Sub

    ''' <summary>
    ''' The arguments are swapped in the comparison so that a sort using this comparer puts the
    ''' highest fitness first; the three functions below do the same for hit rate, profit and EC.
    ''' </summary>
    Public Shared Function CompareHighestFitness(ByVal x As CChromosome, ByVal y As CChromosome) As Integer
        Return y.Fitness.CompareTo(x.Fitness)
    End Function

    Public Shared Function CompareHighestHitRate(ByVal x As CChromosome, ByVal y As CChromosome) As Integer
        Return y.HitRate.CompareTo(x.HitRate)
    End Function

    Public Shared Function CompareHighestProfit(ByVal x As CChromosome, ByVal y As CChromosome) As Integer
        Return y.Profit.CompareTo(x.Profit)
    End Function

    Public Shared Function CompareHighestEC(ByVal x As CChromosome, ByVal y As CChromosome) As Integer
        Return y.EC.CompareTo(x.EC)
    End Function

    Public Overrides Function ToString() As String
        Dim sRuleGenes As String = ""
        For i As Integer = 0 To Genes.Length - 1
            ' An inactive gene prints as a dot, and bin n prints as the nth letter counting from
            ' A, so genes {-1, 0, 2} give ".AC".
            sRuleGenes &= If(Genes(i) = -1, ".", ChrW(Asc("A") + Genes(i)))
        Next
        Return (If(RuleNumber > 0, "Rule: " & RuleNumber & vbCrLf, "") & sRuleGenes & "; Fitness: " & Fitness & "; Hits: " & Hits & "; Constraints: " & If(ConstraintsOK, "OK", "FAILED"))
    End Function

    ''' <summary>
    ''' Gene i is matched to the i-th input of colGenes that is not skipped for this side, so Genes
    ''' must not have an active index beyond the kept inputs.
    ''' </summary>
    Public Function Dump(ByVal colGenes As Collection) As String
        '- sort the variables first by bin
        Dim sobjGenes As New SortedList(Of Integer, String)
        Dim oTypeInput As TypeInput
        Dim sRule As String = ""
        Dim nGeneNum As Integer = 0


        For nCheckGene = 1 To colGenes.Count
            oTypeInput = colGenes.Item(nCheckGene)
            ' For example, a long rule over inputs with nSignal 1, 2, 1 keeps the first and third
            ' inputs as genes 0 and 1.
            If oTypeInput.nSignal = If(mbLong, 2, 1) Then
                Continue For
            End If

            sobjGenes.Add(nGeneNum, If(oTypeInput.sSymbol.Trim.Length > 0, oTypeInput.sSymbol & ": ", "") & oTypeInput.sFormula)
            nGeneNum += 1


        Next

        For i As Integer = 0 To Genes.Length - 1
            If Genes(i) <> -1 Then
                sRule &= sobjGenes(i) & "; Bin: " & ChrW(Asc("A") + Genes(i)) & vbCrLf

            End If

        Next

        Return (If(RuleNumber > 0, "Rule: " & RuleNumber & vbCrLf, "") & sRule & "Fitness: " & Fitness & "; Hits: " & Hits & "; Constraints: " & If(ConstraintsOK, "OK", "FAILED"))
    End Function

    ''' <summary>
    ''' Joins the active genes as index:value pairs separated by a bar, e.g. genes {-1, 3, 0} give
    ''' "1:3|2:0", and caches the result.
    ''' </summary>
    Public Function GenesID() As String

        Dim strID As String = ""

        ' An all-inactive rule yields an empty ID, which is rebuilt on every call because an empty
        ' cache counts as unset.
        If msGenesID.Length > 0 Then
            Return msGenesID
        End If

        For n As Integer = 0 To Genes.Length - 1
            If Genes(n) = -1 Then
                Continue For
            End If


            msGenesID &= If(msGenesID.Length > 0, "|", "") & n & ":" & Genes(n)
        Next
        Return msGenesID
    End Function

End Class
