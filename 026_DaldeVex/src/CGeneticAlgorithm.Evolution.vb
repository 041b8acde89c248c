' Runs one generation of a genetic search over rule chromosomes, then summarizes stored rules and
' finds the data rows each chromosome matches. Evolve keeps the first mnNoOfRules slots of
' matPopulation as survivors and writes mnPopulationSize crossed and mutated children after them.
' It then replaces duplicates, and members that break the constraints, with random chromosomes.
' The batch path runs FindHits over every member and passes the resulting per-index hit lists to
' CalculateFitness, which adds each evaluated member to a cache keyed by gene ID so that later
' FindHits calls skip it. CalculateStats and CountRules query the rules tables, whose gene columns
' can be split across several numbered tables, and share the FROM/WHERE text built by
' SelectRulesTables.
Imports System.Drawing.Drawing2D
Imports PelviLix.modUtility
Imports PelviLix.modDBUtils
Imports PelviLix.modAITypes
Imports PelviLix.modMiningUtils

Imports System.Math
Imports PelviLix

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

#Region "Public Properties and Variables"

    ''' <summary>
    ''' Gene count above which CalculateStats stops joining every numbered rules table and, for a
    ''' single-gene query, joins only the table that holds that gene's column.
    ''' </summary>
    Public Const MAX_GENES_PER_TABLE As Integer = 220                           'The Access limit is supposed to be 256, but it blows up with 218
    ''' <summary>
    ''' Suffix added to the sanitized strategy name to form the long-side rules table; extra gene
    ''' columns live in the same name followed by 2, 3 and so on.
    ''' </summary>
    Public Const LONG_RULES_TABLE As String = "_Rules-L"
    Public Const SHORT_RULES_TABLE As String = "_Rules-S"

#End Region

#Region "Private Properties and Variables"

#End Region

#Region "Main Evolution Functions"

    ''' <summary>
    ''' Builds the next generation in place. Survivors may first be reset or thinned, children come
    ''' from one-point crossover with optional mixing in of stored good rules, then mutation, and
    ''' finally a bounded dedupe and constraint pass over survivors plus children. anNumRules holds
    ''' the rule count per iteration, and nNumRulesLastResetIter marks where good rules found since
    ''' the last reset start in matGoodRules.
    ''' </summary>
    Public Sub Evolve(ByVal bLong As Boolean, _
                      ByVal nGenes As Integer, _
                      ByVal abRequired() As Boolean, _
                      ByVal anFrequencyDomain() As Integer, _
                      ByVal nIteration As Integer, _
                      ByVal anNumRules() As Integer, _
                      ByVal nNumRulesLastResetIter As Integer)
        Dim nRetry As Integer
        Dim bKick As Boolean
        ' Maps an exact fitness value to the survivor indexes that have it, so the number of
        ' survivors sharing one fitness can be capped.
        Dim oFitnessList As New SortedList(Of Double, List(Of Integer))
        Dim oUnique As SortedList(Of String, String)
        Dim oGoodRules As New SortedList(Of String, String)
        Dim sGenesID As String
        Dim nIndex As Integer
        Dim atNewPopulation() As CChromosome
        Dim nGene As Short
        Dim bChanged As Boolean
        Dim nParent1 As Integer
        Dim nParent2 As Integer
        Dim nGoodRule As Integer
        Dim nHalf As Integer
        Dim nBlock As Integer

        ' A kick is checked only on iterations that are multiples of the kick period, beyond the
        ' first period, when the previous iteration found rules and the last survivor meets the
        ' constraints. Example: period 10, iteration 30, anNumRules(29)=12 and anNumRules(20)=10,
        ' minimum 5: growth of 2 is below 5, so every survivor is replaced.
        If nIteration > mnEvolve_KickSurvivorsNumIterations AndAlso nIteration Mod mnEvolve_KickSurvivorsNumIterations = 0 AndAlso anNumRules(nIteration - 1) > 0 AndAlso matPopulation(mnNoOfRules - 1).ConstraintsOK Then
            bKick = anNumRules(nIteration - 1) - anNumRules(nIteration - mnEvolve_KickSurvivorsNumIterations) < mnEvolve_KickSurvivorsMinRules
        End If

        ' A kick discards all survivors and restarts them at random; otherwise only the surplus
        ' survivors with repeated fitness values are replaced.
        If bKick Then
            For nIndex = 0 To mnNoOfRules - 1
                matPopulation(nIndex) = CreateRandomChromosome(nGenes, bLong, abRequired, anFrequencyDomain)
            Next
        Else
            For nIndex = 0 To mnNoOfRules - 1
                If Not oFitnessList.ContainsKey(matPopulation(nIndex).Fitness) Then
                    oFitnessList.Add(matPopulation(nIndex).Fitness, New List(Of Integer))
                End If
                ' At most five survivors may share an identical fitness value; the sixth and later
                ' ones found in index order are replaced with random chromosomes instead of being
                ' recorded.
                If oFitnessList(matPopulation(nIndex).Fitness).Count >= 5 Then
                    matPopulation(nIndex) = CreateRandomChromosome(nGenes, bLong, abRequired, anFrequencyDomain)
                Else
                    oFitnessList(matPopulation(nIndex).Fitness).Add(nIndex)
                End If
            Next
        End If

        ' Children get fresh gene arrays, so crossover can write every position without disturbing
        ' the parents it reads from matPopulation.
        ReDim atNewPopulation(mnPopulationSize - 1)
        For nIndex = 0 To mnPopulationSize - 1
            atNewPopulation(nIndex) = New CChromosome(bLong)
            atNewPopulation(nIndex).Genes = New Integer(nGenes - 1) {}
        Next

        'Crossover
        nHalf = CInt(Rnd() * mnPopulationSize / 2)
        ' A size of at least 2 keeps the block step above zero and gives each block more than one
        ' pair.
        If nHalf < 2 Then nHalf = 2
        For nBlock = 0 To mnPopulationSize - 1 Step nHalf * 2
            For nIndex = 0 To nHalf - 1
                ' The last block can be partial; this stops at the end of the population.
                If nBlock + nIndex >= mnPopulationSize Then Exit For
                ' Cut point in 0..nGenes-1 (Rnd*(nGenes-1)+0.5 rounded). Positions below it come
                ' from the first source and the rest from the second.
                nGene = CShort(Rnd() * (nGenes - 1) + 0.5)
                nParent1 = nBlock + nIndex
                ' The partner index wraps around. Example: population 100, nHalf 15, block 90,
                ' nIndex 5 gives (90+5+15) Mod 100 = 10, so that child overwrites a slot already
                ' filled by block 0.
                nParent2 = (nBlock + nIndex + nHalf) Mod mnPopulationSize
                ' Mixes in a stored good rule only when at least two good rules were found since
                ' the last reset. The index is then drawn from
                ' matGoodRules(nNumRulesLastResetIter) to the last one, so older rules are never
                ' used.
                If Rnd() < mfEvolve_RuleCrossoverPercent AndAlso matGoodRules.Count - nNumRulesLastResetIter > 1 Then
                    nGoodRule = nNumRulesLastResetIter + CInt(Rnd() * (matGoodRules.Count - nNumRulesLastResetIter - 1) + 0.5)
                    For nPos As Integer = 0 To nGenes - 1
                        atNewPopulation(nParent1).Genes(nPos) = If(nPos < nGene, matPopulation(nParent1).Genes(nPos), matGoodRules(nGoodRule).Genes(nPos))
                        atNewPopulation(nParent2).Genes(nPos) = If(nPos < nGene, matGoodRules(nGoodRule).Genes(nPos), matPopulation(nParent1).Genes(nPos))
                    Next
                Else
                    ' Plain one-point crossover: each child takes the head of one parent and the
                    ' tail of the other.
                    For nPos As Integer = 0 To nGenes - 1
                        atNewPopulation(nParent1).Genes(nPos) = matPopulation(If(nPos < nGene, nParent1, nParent2)).Genes(nPos)
                        atNewPopulation(nParent2).Genes(nPos) = matPopulation(If(nPos < nGene, nParent2, nParent1)).Genes(nPos)
                    Next
                End If
            Next
        Next

        'Mutation
        For nIndex = 0 To mnPopulationSize - 1
            ' mnMutationRate is a percentage. With a rate of 5, Rnd*100 falls below 5 about one
            ' time in twenty, and the child then gets one gene re-drawn.
            If mnMutationRate > Rnd() * 100 Then
                ' Rnd*nGenes-0.5 rounded picks a gene index from 0 to nGenes-1; abRequired for
                ' that index is passed so RandomizeGene can treat required genes differently.
                nGene = CShort(Rnd() * nGenes - 0.5)
                RandomizeGene(atNewPopulation(nIndex), nGene, bLong, nGenes, abRequired(nGene))
            End If
            atNewPopulation(nIndex).Reset()
            ' A child left with no active genes matches nothing, so it is replaced by random
            ' chromosomes until one has at least one active gene.
            Do While atNewPopulation(nIndex).NumActiveGenes = 0
                nGene = CShort(Rnd() * nGenes - 0.5)
                atNewPopulation(nIndex) = CreateRandomChromosome(nGenes, bLong, abRequired, anFrequencyDomain)
            Loop
        Next

        ' Children occupy matPopulation from index mnNoOfRules upward, after the survivors, so
        ' later loops span mnPopulationSize + mnNoOfRules entries.
        atNewPopulation.CopyTo(matPopulation, mnNoOfRules)

        For nIndex = 0 To matGoodRules.Length - 1
            sGenesID = matGoodRules(nIndex).GenesID()
            ' SortedList.Add throws on a repeated key, so every entry in matGoodRules must have a
            ' distinct GenesID here.
            oGoodRules.Add(sGenesID, sGenesID)
        Next

        'Replace duplicates and chromosomes that break the constraints
        Do
            bChanged = False
            ' Each pass starts from the good-rule IDs, so a member equal to a stored good rule, or
            ' to an earlier member in this pass, is replaced.
            oUnique = New SortedList(Of String, String)(oGoodRules)
            For nIndex = 0 To mnPopulationSize + mnNoOfRules - 1
                sGenesID = matPopulation(nIndex).GenesID()
                If oUnique.ContainsKey(sGenesID) Then
                    ' The random replacement is not checked in this pass; bChanged forces another
                    ' pass that checks it.
                    matPopulation(nIndex) = CreateRandomChromosome(nGenes, bLong, abRequired, anFrequencyDomain)
                    bChanged = True
                ElseIf matPopulation(nIndex).ConstraintsOK Then
                    oUnique.Add(sGenesID, sGenesID)
                Else
                    ' A member that fails the constraints gets a frequency-domain check first. It
                    ' is replaced only if it then has no active genes or, when mbDontCare is set,
                    ' falls outside the configured minimum or enabled maximum number of active
                    ' genes.
                    CheckFrequencyDomain(matPopulation(nIndex), nGenes, anFrequencyDomain)
                    If matPopulation(nIndex).NumActiveGenes = 0 _
                    OrElse (mbDontCare AndAlso matPopulation(nIndex).NumActiveGenes < mnConstraintMinNumActiveGenes) _
                    OrElse (mbDontCare AndAlso mbConstraintMaxGenesEnabled AndAlso matPopulation(nIndex).NumActiveGenes > mnConstraintMaxNumActiveGenes) Then
                        matPopulation(nIndex) = CreateRandomChromosome(nGenes, bLong, abRequired, anFrequencyDomain)
                        bChanged = True
                    Else
                        oUnique.Add(sGenesID, sGenesID)
                    End If
                End If
            Next
            ' At most 10 passes, so a population whose random replacements keep colliding or
            ' failing still ends; members changed in the last pass may remain unchecked.
            nRetry += 1
        Loop While bChanged AndAlso nRetry < 10
    End Sub

    ''' <summary>
    ''' Counts, for each member, the genes that are not -1, with bAll selecting every member rather
    ''' than only those where the count is zero.
    ''' </summary>
    Private Sub DumpNILLChromosomes(ByVal sName As String, ByVal bAll As Boolean)
        Dim nIndex As Integer
        Dim nNILL As Integer

        For nIndex = 0 To matPopulation.Count - 1
            nNILL = 0
            For nGene As Integer = 0 To matPopulation(nIndex).Genes.Count - 1
                If matPopulation(nIndex).Genes(nGene) <> -1 Then
                    nNILL += 1
                End If
            Next
            If nNILL = 0 Or bAll Then
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tallies, over the survivors, how many use each gene (value &gt;= 0) and compares each tally
    ''' with 20% of mnNoOfRules.
    ''' </summary>
    Private Sub DumpDiversity()
        Dim nGenes() As Integer
        Dim nGene As Integer
        Dim nRule As Integer

        ReDim nGenes(mnNumGenes - 1)
        For nRule = 0 To mnNoOfRules - 1
            For nGene = 0 To mnNumGenes - 1
                If matPopulation(nRule).Genes(nGene) >= 0 Then
                    nGenes(nGene) += 1
                End If
            Next
        Next
        For nGene = 0 To mnNumGenes - 1
            If nGenes(nGene) > (mnNoOfRules * 0.2) Then
            End If
        Next
    End Sub

#End Region

#Region "StrategyExplorer Functions"

    ''' <summary>
    ''' Single-gene convenience form: an nGene of 0 or less means no gene filter (Nothing list), and
    ''' the required-gene filter is off.
    ''' </summary>
    Public Function CalculateStats(ByVal atGenes() As TypeInput, _
                                   ByVal bLong As Boolean, _
                                   ByVal dDate As DateTime, _
                                   ByVal sAccuracyClause As String, _
                                   ByVal nGene As Integer, _
                                   ByVal bRemaining As Boolean, _
                                   ByRef fAvgHits As Single, _
                                   ByRef fAvgFitness As Single, _
                                   ByRef fAvgStDev As Single, _
                                   ByRef fAvgPPT As Single, _
                                   ByRef fAvgHitRate As Single, _
                                   ByRef fAvgAPR As Single, _
                                   ByRef fAvgSNR As Single, _
                                   ByRef fAvgWildersRisk As Single, _
                                   ByRef fAvgExcursion As Single, _
                                   ByRef fAvgBarsInTrade As Single, _
                                   ByRef fAvgUniqueness As Single) As Integer
        Dim anGeneList() As Integer = Nothing

        If nGene > 0 Then
            ReDim anGeneList(0)
            anGeneList(0) = nGene
        End If
        Return CalculateStats(atGenes, bLong, dDate, sAccuracyClause, anGeneList, False, 0, bRemaining, fAvgHits, fAvgFitness, fAvgStDev, fAvgPPT, fAvgHitRate, fAvgAPR, fAvgSNR, fAvgWildersRisk, fAvgExcursion, fAvgBarsInTrade, fAvgUniqueness)
    End Function

    ''' <summary>
    ''' Sums the stat columns of the rules matching the filters and divides by a rule count taken
    ''' from CountRules, returning that count. With bRemaining it covers rules where none of
    ''' anGeneList is active; otherwise it covers rules where at least one is. bRequired
    ''' additionally requires nRequiredGene to be active (bRemaining) or inactive (otherwise). All
    ''' outputs stay zero when the rules table is missing.
    ''' </summary>
    Public Function CalculateStats(ByVal atGenes() As TypeInput, _
                                   ByVal bLong As Boolean, _
                                   ByVal dDate As DateTime, _
                                   ByVal sAccuracyClause As String, _
                                   ByVal anGeneList() As Integer, _
                                   ByVal bRequired As Boolean, _
                                   ByVal nRequiredGene As Integer, _
                                   ByVal bRemaining As Boolean, _
                                   ByRef fAvgHits As Single, _
                                   ByRef fAvgFitness As Single, _
                                   ByRef fAvgStDev As Single, _
                                   ByRef fAvgPPT As Single, _
                                   ByRef fAvgHitRate As Single, _
                                   ByRef fAvgAPR As Single, _
                                   ByRef fAvgSNR As Single, _
                                   ByRef fAvgWildersRisk As Single, _
                                   ByRef fAvgExcursion As Single, _
                                   ByRef fAvgBarsInTrade As Single, _
                                   ByRef fAvgUniqueness As Single) As Integer
        Dim oStatsRS As dao.Recordset
        Dim oDB As dao.Database
        Dim oConn As CADOConnection
        Dim nha As Integer
        Dim nTotalHits As Integer
        Dim nGene As Integer
        Dim sSQL As String
        Dim sWhere As String
        Dim bWhere As Boolean
        Dim nCount As Integer

        Dim sRulesTable As String
        Dim sConnection As String

        ' Jet OLEDB connection to the strategy database at msPath, used here only for table and
        ' column existence checks; the query itself goes through a DAO database on the same file.
        sConnection = "Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath
        oConn = New CADOConnection(sConnection)
        ' The outputs are ByRef accumulators, so they must start from zero before the record loop
        ' adds to them.
        fAvgHits = 0
        fAvgFitness = 0
        fAvgStDev = 0
        fAvgPPT = 0
        fAvgHitRate = 0
        fAvgAPR = 0
        fAvgSNR = 0
        fAvgWildersRisk = 0
        fAvgExcursion = 0
        fAvgBarsInTrade = 0
        fAvgUniqueness = 0

        sRulesTable = SQLFixup(msName) & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)
        oConn.Open()

        If oConn.TableExists(sRulesTable) Then
            ' Single-gene queries on dynamic or very wide strategies join only the table holding
            ' that gene's column, instead of every numbered table.
            If (mbDynamic OrElse atGenes.Length > MAX_GENES_PER_TABLE) AndAlso anGeneList IsNot Nothing AndAlso anGeneList.Length = 1 Then
                Dim sClause As String
                Dim sGene As String
                Dim bFirstTable As Boolean
                Dim nSuffix As Integer

                'Input is Dynamic, so just join the rules tables to the chromosomes table
                sGene = "Gene" & CStr(GetInputIndex(atGenes, anGeneList(0), bLong))
                ' The base table is searched first, then suffixes 2, 3 and so on, until the column
                ' is found or the next numbered table does not exist.
                bFirstTable = oConn.FieldExists(sRulesTable, sGene)
                If bFirstTable Then
                    sSQL = "SELECT * FROM [" & sRulesTable & "]"
                Else
                    nSuffix = 1
                    Do While bFirstTable = False
                        nSuffix += 1
                        If oConn.TableExists(sRulesTable & nSuffix.ToString) = False Then Exit Do
                        bFirstTable = oConn.FieldExists(sRulesTable & nSuffix.ToString, sGene)
                    Loop
                    ' The stat columns are selected from the base table and only the extra table's
                    ' columns are added. In dynamic mode rows are matched on both ID and Date,
                    ' because a rule ID repeats across dates.
                    sSQL = "SELECT [" & sRulesTable & "].ID,"
                    If mbDynamic Then
                        sSQL &= " [" & sRulesTable & "].Date, "
                    End If
                    sSQL &= "Fitness, Hits, StDeviation, Profit, APR, SNR, WildersRisk, HitRate, AvgBarsInTrade, Excursion, Uniqueness, [" & sRulesTable & nSuffix.ToString & "].* "
                    sSQL &= "FROM ([" & sRulesTable & "] LEFT JOIN [" & sRulesTable & nSuffix.ToString & "] ON [" & sRulesTable & "].[ID] = [" & sRulesTable & nSuffix.ToString & "].[ID]"
                    If mbDynamic Then sSQL &= " AND [" & sRulesTable & "].[Date] = [" & sRulesTable & nSuffix.ToString & "].[Date]"
                    sSQL &= ") "
                End If

                sClause = ""
                If mbDynamic Then
                    ' Dynamic data keeps rules per day, so the rows are limited to the half-open
                    ' range [dDate, dDate+1 day).
                    sClause &= " WHERE [" & sRulesTable & "].[Date] >= #" & DateFormatToUS(dDate.Date) & "# AND [" & sRulesTable & "].[Date] < #" & DateFormatToUS(dDate.Date.AddDays(1)) & "# "
                    bWhere = True
                End If
                If sAccuracyClause.Length > 0 Then
                    sClause &= If(bWhere, " AND ", " WHERE ") & sAccuracyClause
                    bWhere = True
                End If

                sSQL &= sClause
            Else
                sSQL = "SELECT * " & SelectRulesTables(atGenes, bLong, dDate, sAccuracyClause, oConn, bWhere)
            End If

            'Query
            oDB = goDBEngine().OpenDatabase(msPath, False, False)

            'Add the rest of the genes
            sWhere = ""
            If anGeneList IsNot Nothing Then
                For nGene = 0 To anGeneList.Length - 1
                    If sWhere.Length = 0 Then
                        ' bWhere tells whether a WHERE already exists, so the gene group is opened
                        ' with AND or WHERE as needed.
                        sWhere = If(bWhere, " AND (", " WHERE (")
                    End If
                    ' With bRemaining each gene must be inactive (-1) and the tests are ANDed;
                    ' otherwise any gene being active qualifies and the tests are ORed. Example
                    ' for genes 3 and 7 without bRemaining: " WHERE (Gene3 <> -1 OR Gene7 <> -1)".
                    sWhere &= "Gene" & CStr(GetInputIndex(atGenes, anGeneList(nGene), bLong)) & If(bRemaining, " = - 1 AND ", " <> -1 OR ")
                Next
                If sWhere.EndsWith(" AND ") OrElse sWhere.EndsWith(" OR ") Then
                    ' Cuts the last four characters. That removes " OR " entirely, and for " AND "
                    ' it leaves a single space, which is harmless before the closing parenthesis.
                    sWhere = sWhere.Substring(0, sWhere.Length - 4)
                    sWhere &= ")"
                    If bRequired Then
                        ' The required gene is tested opposite to the list: active when counting
                        ' remaining rules, inactive otherwise. This matches the subtraction used
                        ' later for nCount.
                        sWhere &= " AND Gene" & CStr(GetInputIndex(atGenes, nRequiredGene, bLong)) & If(bRemaining, " <> -1", " = -1")
                    End If
                    sSQL &= sWhere
                End If
            End If

            oStatsRS = Nothing
            Try
                oStatsRS = oDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
                ' Only sums are kept here; dividing by a count taken from a separate query keeps
                ' the record loop free of its own counter.
                Do While oStatsRS.EOF = False
                    nha = CInt(oStatsRS.Fields("Hits").Value)
                    nTotalHits += nha
                    fAvgFitness += CSng(oStatsRS.Fields("Fitness").Value)
                    fAvgStDev += CSng(oStatsRS.Fields("StDeviation").Value)
                    fAvgPPT += CSng(oStatsRS.Fields("Profit").Value)
                    fAvgHitRate += CSng(oStatsRS.Fields("HitRate").Value)
                    fAvgAPR += CSng(oStatsRS.Fields("APR").Value)
                    fAvgSNR += CSng(oStatsRS.Fields("SNR").Value)
                    fAvgWildersRisk += CSng(oStatsRS.Fields("WildersRisk").Value)
                    fAvgExcursion += CSng(oStatsRS.Fields("Excursion").Value)
                    fAvgBarsInTrade += CSng(oStatsRS.Fields("AvgBarsInTrade").Value)
                    fAvgUniqueness += CSng(oStatsRS.Fields("Uniqueness").Value)

                    oStatsRS.MoveNext()
                Loop
            Finally
                ' The recordset, DAO database and connection are closed even if the query or a
                ' field conversion throws.
                If oStatsRS IsNot Nothing Then oStatsRS.Close()
                oDB.Close()
                oDB = Nothing
                oConn.Close()
                oConn.Dispose()
            End Try
        Else
            oConn.Close()
            oConn.Dispose()
        End If

        'Now, let's get the count of rules
        If bRequired AndAlso anGeneList IsNot Nothing AndAlso anGeneList.Length > 0 Then
            Dim anWithRequired(anGeneList.Length) As Integer
            anGeneList.CopyTo(anWithRequired, 0)
            anWithRequired(anGeneList.Length) = nRequiredGene
            If bRemaining Then
                nCount = CountRules(atGenes, bLong, dDate, sAccuracyClause, anGeneList) - CountRules(atGenes, bLong, dDate, sAccuracyClause, anWithRequired)
            Else
                nCount = CountRules(atGenes, bLong, dDate, sAccuracyClause, New Integer() {nRequiredGene}) - CountRules(atGenes, bLong, dDate, sAccuracyClause, anWithRequired)
            End If
        ElseIf bRemaining Then
            nCount = CountRules(atGenes, bLong, dDate, sAccuracyClause, anGeneList)
        Else
            ' All rules minus those with every listed gene inactive gives the rules using at least
            ' one listed gene. The 0 selects the single-gene overload, which passes Nothing, so no
            ' gene filter applies.
            nCount = CountRules(atGenes, bLong, dDate, sAccuracyClause, 0) - CountRules(atGenes, bLong, dDate, sAccuracyClause, anGeneList)
        End If

        'Average...
        If nCount > 0 Then
            fAvgHits = nTotalHits / nCount
            fAvgFitness /= nCount
            fAvgStDev /= nCount
            fAvgPPT /= nCount
            fAvgHitRate /= nCount
            fAvgAPR /= nCount
            fAvgSNR /= nCount
            fAvgWildersRisk /= nCount
            fAvgExcursion /= nCount
            fAvgBarsInTrade /= nCount
            fAvgUniqueness /= nCount
        End If

        Return nCount
    End Function

    'Common rules calculation
    Private Function SelectRulesTables(ByVal atGenes() As TypeInput, _
                                       ByVal bLong As Boolean, _
                                       ByVal dDate As DateTime, _
                                       ByVal sAccuracyClause As String, _
                                       ByVal oConn As CADOConnection, _
                                       ByRef bWhere As Boolean) As String
        ' Builds the shared " FROM ... [WHERE ...]" text over the base rules table and every
        ' consecutive numbered table from 2 upward. bWhere is returned so callers know whether to
        ' append with AND or WHERE.
        Dim nTable As Integer
        Dim sRules As String
        Dim sJoin As String
        Dim sSQL As String
        Dim sTable As String
        Dim nGene As Integer

        sTable = SQLFixup(msName) & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)
        nTable = 2
        sRules = ""
        sJoin = ""
        bWhere = False
        Do While oConn.TableExists(sTable & nTable.ToString)
            ' One opening parenthesis is prepended per join and each join closes its own, which
            ' nests the joins. Example with tables 2 and 3: "FROM (([T] LEFT JOIN [T2] ON ...)
            ' LEFT JOIN [T3] ON ...)".
            sRules &= "("
            sJoin &= "LEFT JOIN [" & sTable & nTable.ToString & "] ON [" & sTable & "].[ID] = [" & sTable & nTable.ToString & "].[ID]"
            If mbDynamic Then sJoin &= " AND [" & sTable & "].[Date] = [" & sTable & nTable.ToString & "].[Date]"
            sJoin &= ") "
            nTable += 1
        Loop

        sSQL = " FROM " & sRules & "[" & sTable & "] " & sJoin

        If mbDynamic Then
            sSQL &= " WHERE [" & sTable & "].[Date] >= #" & DateFormatToUS(dDate.Date) & "# AND [" & sTable & "].[Date] < #" & DateFormatToUS(dDate.Date.AddDays(1)) & "# "
            bWhere = True
        End If
        If sAccuracyClause.Length > 0 Then
            sSQL &= If(bWhere, " AND ", " WHERE ") & sAccuracyClause
            bWhere = True
        End If

        ' Only for static strategies whose genes fit the table limit: rules using a gene disabled
        ' for this side are excluded. A gene disabled for long is ignored if its signal is
        ' short-only, and the reverse for short. Index 0 is never checked.
        If mbDynamic = False AndAlso atGenes.Length <= MAX_GENES_PER_TABLE AndAlso atGenes IsNot Nothing Then
            For nGene = 1 To atGenes.Length - 1
                If (bLong AndAlso atGenes(nGene).bDisabledLong AndAlso atGenes(nGene).nSignal <> enuAISignalType.TypeSignalShortOnly) _
                OrElse (Not bLong AndAlso atGenes(nGene).bDisabledShort AndAlso atGenes(nGene).nSignal <> enuAISignalType.TypeSignalLongOnly) Then
                    sSQL &= If(bWhere, " AND ", " WHERE ") & "Gene" & GetInputIndex(atGenes, nGene, bLong) & " = -1"
                    bWhere = True
                End If
            Next
        End If
        Return sSQL
    End Function

    ''' <summary>
    ''' Single-gene convenience form; an nGene of 0 or less counts all rules under the common
    ''' filters.
    ''' </summary>
    Public Function CountRules(ByVal atGenes() As TypeInput, _
                               ByVal bLong As Boolean, _
                               ByVal dDate As DateTime, _
                               ByVal sAccuracyClause As String, _
                               ByVal nGene As Integer) As Integer
        Dim anGeneList() As Integer = Nothing

        If nGene > 0 Then
            ReDim anGeneList(0)
            anGeneList(0) = nGene
        End If
        Return CountRules(atGenes, bLong, dDate, sAccuracyClause, anGeneList)
    End Function

    ''' <summary>
    ''' Counts rules under the common filters where every gene in anGeneList is inactive (-1). It
    ''' returns 0 when the base rules table does not exist.
    ''' </summary>
    Public Function CountRules(ByVal atGenes() As TypeInput, _
                               ByVal bLong As Boolean, _
                               ByVal dDate As DateTime, _
                               ByVal sAccuracyClause As String, _
                               ByVal anGeneList() As Integer) As Integer
        Dim oClauseRS As dao.Recordset
        Dim oDB As dao.Database
        Dim oConn As CADOConnection
        Dim sSQL As String
        Dim nGene As Integer
        Dim nCount As Integer
        Dim bWhere As Boolean
        Dim sConnection As String
        Dim sRulesTable As String

        sConnection = "Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath
        oConn = New CADOConnection(sConnection)

        sRulesTable = SQLFixup(msName) & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)
        oConn.Open()
        If oConn.TableExists(sRulesTable) Then
            sSQL = "SELECT COUNT(*) AS RecNum" & SelectRulesTables(atGenes, bLong, dDate, sAccuracyClause, oConn, bWhere)

            'Query
            oDB = goDBEngine().OpenDatabase(msPath, False, False)

            'Add the rest of the genes
            If anGeneList IsNot Nothing Then
                For nGene = 0 To anGeneList.Length - 1
                    ' Any WHERE from SelectRulesTables appears after the leading " FROM", so a
                    ' position above 0 means one exists and each gene test is ANDed on.
                    sSQL &= If(sSQL.LastIndexOf("WHERE") > 0, " AND ", " WHERE ") & "Gene" & GetInputIndex(atGenes, anGeneList(nGene), bLong) & " = -1"
                Next
            End If

            oClauseRS = oDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
            nCount = CInt(oClauseRS.Fields("RecNum").Value)
            oClauseRS.Close()
            oDB.Close()
            oDB = Nothing
        End If
        oConn.Close()
        oConn.Dispose()

        Return nCount
    End Function

    'Batch Run Functions
    Public Function FindHits(ByVal oCachedStats As SortedList(Of String, CChromosome), ByVal bAllStats As Boolean, ByVal oDataSet As CGADataSet, ByVal nNumGenes As Integer) As List(Of Integer)()
        ' Uses the instance's population and settings; the returned array is indexed like
        ' matPopulation and is what CalculateFitness expects as aoHits.
        Return FindHits(matPopulation, oCachedStats, mbFilterInTrade, bAllStats, oDataSet, nNumGenes, mbDontCare, mnConstraintMinNumActiveGenes, mnDiscretization)
    End Function

    Private Shared Function FindHits(ByVal atPopulation() As CChromosome, _
                                     ByVal oCachedStats As SortedList(Of String, CChromosome), _
                                     ByVal bFilterInTrade As Boolean, _
                                     ByVal bAllStats As Boolean, _
                                     ByVal oDataSet As CGADataSet, _
                                     ByVal nNumGenes As Integer, _
                                     ByVal bDontCare As Boolean, _
                                     ByVal nConstraintMinNumActiveGenes As Integer, _
                                     ByVal nDiscretization As Integer) As List(Of Integer)()
        ' bSerial is reset to False on every call, so the Parallel.For branch is the one taken.
        Static bSerial As Boolean = False

        bSerial = False
        Dim aoHits(atPopulation.Length - 1) As List(Of Integer)
        If bSerial Then
            For nIndex As Integer = 0 To atPopulation.Length - 1
                aoHits(nIndex) = FindHits(atPopulation(nIndex), oCachedStats, bFilterInTrade, bAllStats, oDataSet, nNumGenes, bDontCare, nConstraintMinNumActiveGenes, nDiscretization)
            Next
        Else
            ' Each iteration writes only its own slot of aoHits, so the results need no locking.
            Parallel.For(0, atPopulation.Length, Sub(nIndex As Integer)
                                                     aoHits(nIndex) = FindHits(atPopulation(nIndex), oCachedStats, bFilterInTrade, bAllStats, oDataSet, nNumGenes, bDontCare, nConstraintMinNumActiveGenes, nDiscretization)
                                                 End Sub)
        End If
        Return aoHits
    End Function

    ''' <summary>
    ''' Returns the data rows matched by every active gene of one chromosome. Nothing means the
    ''' chromosome needs no new evaluation (it already has hits, or its gene ID is cached, unless
    ''' bAllStats). An empty list means it has fewer active genes than the minimum under mbDontCare.
    ''' </summary>
    Private Shared Function FindHits(ByVal oChromosome As CChromosome, _
                                     ByVal oCachedStats As SortedList(Of String, CChromosome), _
                                     ByVal bFilterInTrade As Boolean, _
                                     ByVal bAllStats As Boolean, _
                                     ByVal oDataSet As CGADataSet, _
                                     ByVal nNumGenes As Integer, _
                                     ByVal bDontCare As Boolean, _
                                     ByVal nConstraintMinNumActiveGenes As Integer, _
                                     ByVal nDiscretization As Integer) As List(Of Integer)
        Dim oHits As New List(Of Integer)
        Dim oGenesBySize As New SortedList(Of Integer, Integer)
        Dim nSize As Integer
        Dim oLookup As List(Of Integer)
        Dim bMatch As Boolean
        Dim nGene As Integer
        Dim nRow As Integer

        If Not bAllStats AndAlso oChromosome.Hits > 0 Then
            Return Nothing
        Else
            If Not bAllStats AndAlso oCachedStats IsNot Nothing Then
                If oCachedStats.ContainsKey(oChromosome.GenesID()) Then Return Nothing
            End If
            If Not bAllStats AndAlso bDontCare AndAlso oChromosome.NumActiveGenes < nConstraintMinNumActiveGenes Then
                Return oHits
            Else
                'Sort the active genes by the size of their lookup lists
                For nGene = 0 To nNumGenes - 1
                    If oChromosome.Genes(nGene) <> -1 Then
                        ' anLookup(gene, value) lists the rows where that gene has that value. Its
                        ' length ranks how selective the gene is.
                        nSize = oDataSet.anLookup(nGene, oChromosome.Genes(nGene)).Count
                        ' Equal sizes are made unique by bumping the key. Example: sizes 500, 40,
                        ' 40 become keys 500, 40, 41, so both 40-row genes stay and one is still
                        ' checked first.
                        Do While oGenesBySize.ContainsKey(nSize)
                            nSize += 1
                        Loop
                        oGenesBySize.Add(nSize, nGene)
                    End If
                Next

                'Start from the smallest list and check the other genes
                oLookup = oDataSet.anLookup(oGenesBySize.Values(0), oChromosome.Genes(oGenesBySize.Values(0)))
                oGenesBySize.RemoveAt(0)
                For Each nRow In oLookup
                    bMatch = True
                    For Each nOtherGene As Integer In oGenesBySize.Values
                        If oChromosome.Genes(nOtherGene) <> oDataSet.anDataSet(nOtherGene)(nRow) Then
                            bMatch = False
                            Exit For
                        End If
                    Next
                    If bMatch Then oHits.Add(nRow)
                Next

                ' A rule that matches a large share of the data is treated as matching nothing.
                ' Example: 100000 rows and discretization 5 give a cap of 10000, so 12000 hits
                ' (also above 10000) are cleared.
                If oHits.Count > 10000 AndAlso oHits.Count > oDataSet.anDataSet(0).Length / nDiscretization / 2 Then oHits.Clear()
                If bFilterInTrade Then oHits = FilterInTrade(oHits, oDataSet)
                Return oHits
            End If
        End If
    End Function

    ''' <summary>
    ''' Drops hits that fall inside an earlier kept hit's trade on the same symbol, so overlapping
    ''' entries are not counted twice. It relies on hits arriving in row order.
    ''' </summary>
    Private Shared Function FilterInTrade(ByVal oHits As List(Of Integer), ByVal oDataSet As CGADataSet) As List(Of Integer)
        Dim oFiltered As New List(Of Integer)
        Dim nNextBar As Integer
        Dim sSymbol As String = ""

        For Each nHit As Integer In oHits
            ' A hit is kept when it lies past the previous kept trade's end bar or the symbol
            ' changes. Example: a kept hit at row 10 with 5 bars in trade sets nNextBar to 15, so
            ' row 12 is dropped and row 16 is kept.
            If nHit > nNextBar Or oDataSet.asSymbols(nHit) <> sSymbol Then
                oFiltered.Add(nHit)
                nNextBar = nHit + oDataSet.anBarsInTrade(nHit)
                sSymbol = oDataSet.asSymbols(nHit)
            End If
        Next
        Return oFiltered
    End Function

    ''' <summary>
    ''' Scores every member (children plus survivors) using the hit list at the same index, so
    ''' aoHits must come from FindHits on this same population.
    ''' </summary>
    Public Sub CalculateFitness(ByVal oCachedStats As SortedList(Of String, CChromosome), _
                                ByVal aoHits() As List(Of Integer), _
                                ByVal oDataSet As CGADataSet, _
                                ByVal nGenes As Integer, _
                                ByVal dStartDate As DateTime, _
                                ByVal dEndDate As DateTime)
        Dim bSerial As Boolean = False
        Dim sGenesID As String

        ' Forced to False, so fitness always runs in parallel, followed by the cache update.
        bSerial = False
        If bSerial Then
            For nIndex As Integer = 0 To mnPopulationSize + mnNoOfRules - 1
                CalculateFitnessByIndividual(matPopulation(nIndex), oCachedStats, bSerial, False, False, aoHits(nIndex), oDataSet, nGenes, mnECMaxPositions, False, dStartDate, dEndDate)
            Next
        Else
            Parallel.For(0, mnPopulationSize + mnNoOfRules, Sub(nIndex As Integer)
                                                                 CalculateFitnessByIndividual(matPopulation(nIndex), oCachedStats, bSerial, False, False, aoHits(nIndex), oDataSet, nGenes, mnECMaxPositions, False, dStartDate, dEndDate)
                                                             End Sub)
            ' Cache entries are added after Parallel.For has finished, on one thread, so the
            ' SortedList is never written by concurrent iterations. Members whose gene ID is
            ' already cached are skipped.
            If oCachedStats IsNot Nothing Then
                For nIndex As Integer = 0 To mnPopulationSize + mnNoOfRules - 1
                    sGenesID = matPopulation(nIndex).GenesID()
                    If Not oCachedStats.ContainsKey(sGenesID) Then oCachedStats.Add(sGenesID, matPopulation(nIndex))
                Next
            End If
        End If
    End Sub
#End Region

End Class
