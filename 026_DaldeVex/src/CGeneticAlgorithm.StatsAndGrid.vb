' Persists and reloads genetic algorithm results for one side, long or short, in a Jet database at
' msPath, with table names built from msName plus the suffix constants. SaveStats gets per-gene
' figures from CalculateStats and upserts them into the stats table. When auto-disable is on, it
' also ranks the genes by a chosen metric and writes disabled flags; SaveDisabledGenes writes
' those flags from an explicit list instead. SaveInfo appends an iteration row and accumulates
' per-gene delete-effect figures into the genes table, and LoadGrid reloads the discretization
' bounds into the mafGrid and manType arrays. The CheckKBs overloads report which rule and data
' tables exist and build summary text, and in dynamic mode (mbDynamic) most reads and writes are
' narrowed to the rows of one date.
Option Strict On
Option Explicit On
Option Infer Off

Imports VB = Microsoft.VisualBasic
Imports dao
Imports CallaRo
Imports PelviLix
Imports PelviLix.modUtility

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Suffixes appended to msName to form the per-side table names; the same SQL serves both
    ''' sides, so each long/short pair must share column names and column order.
    ''' </summary>
    Public Const LONG_GRID_TABLE As String = "_Grid-L"
    Public Const SHORT_GRID_TABLE As String = "_Grid-S"
    Public Const LONG_INFO_TABLE As String = "_Info-L"
    Public Const SHORT_INFO_TABLE As String = "_Info-S"
    Public Const LONG_STATS_TABLE As String = "_Stats-L"
    Public Const SHORT_STATS_TABLE As String = "_Stats-S"
    Public Const LONG_DISABLEDGENES_TABLE As String = "_DisabledGenes-L"
    Public Const SHORT_DISABLEDGENES_TABLE As String = "_DisabledGenes-S"

    ''' <summary>
    ''' Returns before opening the database when CheckKBs reports no rules table for the chosen
    ''' side. Gene indexes start at 1, so atGenes(0) is never read. The gene number stored in the
    ''' stats and disabled tables is the atGenes index e, and the auto-disable pass uses it to index
    ''' atGenes again.
    ''' </summary>
    Public Sub SaveStats(ByVal atGenes() As modAITypes.TypeInput, ByVal bLong As Boolean, ByVal dDate As Date, ByVal bRecalcStats As Boolean)
        'Calculate statistics for this gene and discriminator and load the statistics into the gene statistics table.
        Dim sSQL As String
        Dim e As Integer
        Dim nNumDisabled As Integer
        Dim sFields As String
        Dim sValues As String
        Dim nNumRules As Integer
        Dim fHits As Single
        Dim fFitness As Single
        Dim fStDev As Single
        Dim fPPT As Single
        Dim fHR As Single
        Dim fAPR As Single
        Dim fSNR As Single
        Dim fRisk As Single
        Dim fEC As Single
        Dim fTrade As Single
        Dim fUnique As Single
        Dim fUsage As Single
        Dim rcGeneStats As DataTable
        Dim bExists As Boolean
        Dim nNumGenes As Integer
        Dim nGene As Integer
        Dim nTotalRules As Integer

        ' nTotalRules, obtained with a gene argument of 0, is the denominator of each gene's Usage
        ' fraction below.
        nTotalRules = CountRules(atGenes, bLong, dDate, "", 0)
        nNumGenes = 0
        nNumDisabled = 0
        Dim bSamples As Boolean, bShort As Boolean, bLong2 As Boolean
        ' Only bLong2 or bShort is read afterwards; the data-table flag is not used here.
        Call Me.CheckKBs(bLong2, bShort, bSamples)
        If bLong Then
            If Not bLong2 Then Exit Sub
        Else
            If Not bShort Then Exit Sub
        End If

        ' Each method opens its own Jet OLE DB connection to the database file at msPath and
        ' closes it before returning.
        Dim db As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        db.Open()

        'Remove any genes disabled by the user this day.
        '----------------------------------------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------------------------
        sSQL = msName & If(bLong, LONG_DISABLEDGENES_TABLE, SHORT_DISABLEDGENES_TABLE)
        ' Clearing the disabled table first makes the inserts at the end start from an empty set:
        ' every row in non-dynamic mode, only dDate's rows in dynamic mode. If the table is
        ' absent, CreateDisabledGenesTable is called instead.
        If db.TableExists(sSQL) Then
            sFields = "DELETE FROM [" & sSQL & "]"
            If mbDynamic Then sFields &= " WHERE [Date] = #" & modDBUtils.DateFormatToUS(dDate) & "#"
            db.ExecuteNonQuery(sFields)
        Else
            CreateDisabledGenesTable(bLong)
        End If

        'Get the statistics table.
        '----------------------------------------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------------------------
        sFields = msName & If(bLong, LONG_STATS_TABLE, SHORT_STATS_TABLE)
        ' The incoming bRecalcStats value is replaced on both branches. Statistics are
        ' recalculated only when the stats table had to be created or holds no rows (for dDate in
        ' dynamic mode), so existing figures are otherwise kept as they are.
        If Not db.TableExists(sFields) Then
            db.Close()
            CreateStatsTable(bLong)
            db.Open()
            bRecalcStats = True
        Else
            sSQL = "SELECT * FROM [" & sFields & "] "
            If mbDynamic Then sSQL &= " WHERE [Date] = #" & modDBUtils.DateFormatToUS(dDate) & "#"

            rcGeneStats = db.GetDataTable(sSQL, sFields)
            bRecalcStats = (rcGeneStats Is Nothing OrElse rcGeneStats.Rows.Count = 0)
        End If

        'Calculate the statistics for each gene in this solution.
        '----------------------------------------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------------------------
        For e = 1 To atGenes.Length - 1
            ' Progress runs over indexes 1..Length-1; for example, e = 5 of 20 genes reports 25%.
            ' A one-element atGenes array never enters the loop, so the division is never reached.
            RaiseEvent UpdateStatus(String.Format("Calculating Report Statistics for {0}: {1} of {2} ({3}%).", If(bLong, "Longs", "Shorts"), e, CInt(atGenes.Length - 1), CInt(100 * e / (atGenes.Length - 1))))
            'Skip the current gene of the other type.
            If bLong Then
                ' Genes whose signal belongs to the other side are skipped and not counted in
                ' nNumGenes; genes with any other signal value are processed for both sides.
                If atGenes(e).nSignal = modAITypes.enuAISignalType.AI_SHORT_SIGNAL Then GoTo NextGene
            Else
                If atGenes(e).nSignal = modAITypes.enuAISignalType.AI_LONG_SIGNAL Then GoTo NextGene
            End If

            If bRecalcStats Then
                'Calculate the statistics that use this gene.
                nNumRules = CalculateStats(atGenes, bLong, dDate, "", e, False, fHits, fFitness, fStDev, fPPT, fHR, fAPR, fSNR, fRisk, fEC, fTrade, fUnique)
                If nTotalRules = 0 Then
                    fUsage = 0
                Else
                    ' Usage is this gene's share of all rules; for example, 3 of 12 rules gives
                    ' 0.25. A side with no rules gets 0 rather than a division by zero.
                    fUsage = CSng(nNumRules / nTotalRules)
                End If

                ' Looks for an existing row for this gene (and date, in dynamic mode) to choose
                ' between UPDATE and INSERT. Repeated runs therefore rewrite one row per gene
                ' instead of adding duplicates.
                sSQL = "SELECT * FROM [" & sFields & "] WHERE Gene = " & modDBUtils.NumericToUS(e)
                If mbDynamic Then sSQL &= " And [Date] = #" & modDBUtils.DateFormatToUS(dDate) & "#"
                rcGeneStats = db.GetDataTable(sSQL, sFields)
                bExists = rcGeneStats IsNot Nothing AndAlso rcGeneStats.Rows.Count > 0
                If bExists Then
                    sSQL = "UPDATE [" & sFields & "] SET [NumRules] = " & modDBUtils.NumericToUS(nNumRules)
                    sSQL &= ", [Hits] = " & modDBUtils.NumericToUS(fHits)
                    sSQL &= ", [Fitness] = " & modDBUtils.NumericToUS(fFitness)
                    sSQL &= ", [StDeviation] = " & modDBUtils.NumericToUS(fStDev)
                    sSQL &= ", [PPT] = " & modDBUtils.NumericToUS(fPPT)
                    sSQL &= ", [HitRate] = " & modDBUtils.NumericToUS(fHR)
                    sSQL &= ", [APR] = " & modDBUtils.NumericToUS(fAPR)
                    sSQL &= ", [SNR] = " & modDBUtils.NumericToUS(fSNR)
                    sSQL &= ", [WildersRisk] = " & modDBUtils.NumericToUS(fRisk)
                    sSQL &= ", [Excursion] = " & modDBUtils.NumericToUS(fEC)
                    sSQL &= ", [BarsInTrade] = " & modDBUtils.NumericToUS(fTrade)
                    sSQL &= ", [Uniqueness] = " & modDBUtils.NumericToUS(fUnique)
                    sSQL &= ", [Usage] = " & modDBUtils.NumericToUS(fUsage)
                    sSQL &= " WHERE [Gene] = " & modDBUtils.NumericToUS(e)
                    If mbDynamic Then sSQL &= " And [Date] = #" & modDBUtils.DateFormatToUS(dDate) & "#"

                    db.ExecuteNonQuery(sSQL)
                Else
                    ' The INSERT names no columns. The value order (Gene, Date when dynamic,
                    ' NumRules, the eleven metrics, Usage) must therefore match the stats table's
                    ' column order exactly.
                    sValues = modDBUtils.NumericToUS(e) & ","
                    If mbDynamic Then sValues &= "#" & modDBUtils.DateFormatToUS(dDate) & "#, "
                    sValues &= modDBUtils.NumericToUS(nNumRules) & ", "
                    sValues &= modDBUtils.NumericToUS(fHits) & ", "
                    sValues &= modDBUtils.NumericToUS(fFitness) & ", "
                    sValues &= modDBUtils.NumericToUS(fStDev) & ", "
                    sValues &= modDBUtils.NumericToUS(fPPT) & ", "
                    sValues &= modDBUtils.NumericToUS(fHR) & ", "
                    sValues &= modDBUtils.NumericToUS(fAPR) & ", "
                    sValues &= modDBUtils.NumericToUS(fSNR) & ", "
                    sValues &= modDBUtils.NumericToUS(fRisk) & ", "
                    sValues &= modDBUtils.NumericToUS(fEC) & ", "
                    sValues &= modDBUtils.NumericToUS(fTrade) & ", "
                    sValues &= modDBUtils.NumericToUS(fUnique) & ", "
                    sValues &= modDBUtils.NumericToUS(fUsage)
                    sSQL = "INSERT INTO [" & sFields & "] VALUES(" & sValues & ")"

                    db.ExecuteNonQuery(sSQL)
                End If
            End If

            ' nNumGenes counts genes eligible for auto-disable: those not required, plus required
            ' frequency-domain genes while mbFrequencyDomain is set. It is counted for every
            ' processed gene, even when stats were not recalculated.
            If Not atGenes(e).bRequired OrElse (atGenes(e).bFrequencyDomain AndAlso mbFrequencyDomain) Then nNumGenes += 1
NextGene:
        Next

        'Find all disabled genes based on the AutoDisable preference and save them to the disabled table.
        '----------------------------------------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------------------------
        If mbAutoDisableGenes Then
            RaiseEvent UpdateStatus(String.Format("Automatic Disabling of Genes for {0}.", If(bLong, "Longs", "Shorts")))

            sSQL = "SELECT * FROM [" & sFields & "]"
            If mbDynamic Then sSQL &= " WHERE [Date] = #" & modDBUtils.DateFormatToUS(dDate) & "#"

            sSQL &= " ORDER BY ["
            ' mnAutoDisableMetric picks the ranking column, 0 through 11; Usage cannot be chosen.
            ' mbAutoDisableHighest sorts descending so the highest values come first, and the
            ' secondary Gene ordering resolves ties by lowest gene number.
            Select Case mnAutoDisableMetric
                Case 0 : sSQL &= "NumRules"
                Case 1 : sSQL &= "Hits"
                Case 2 : sSQL &= "Fitness"
                Case 3 : sSQL &= "StDeviation"
                Case 4 : sSQL &= "PPT"
                Case 5 : sSQL &= "HitRate"
                Case 6 : sSQL &= "APR"
                Case 7 : sSQL &= "SNR"
                Case 8 : sSQL &= "WildersRisk"
                Case 9 : sSQL &= "Excursion"
                Case 10 : sSQL &= "BarsInTrade"
                Case 11 : sSQL &= "Uniqueness"
            End Select
            sSQL &= "] "
            sSQL &= If(mbAutoDisableHighest, "DESC", "ASC")
            sSQL &= ", [Gene] ASC"
            rcGeneStats = db.GetDataTable(sSQL, sFields)
            ' sFields is reused for the disabled table name, so the stats table name is no longer
            ' held after this line.
            sFields = msName & If(bLong, LONG_DISABLEDGENES_TABLE, SHORT_DISABLEDGENES_TABLE)
            If rcGeneStats IsNot Nothing AndAlso rcGeneStats.Rows.Count > 0 Then
                For e = 0 To rcGeneStats.Rows.Count - 1
                    nGene = CInt(rcGeneStats.Rows(e).Item("Gene"))

                    'Update the disabled genes table.
                    bExists = Not atGenes(nGene).bRequired OrElse (atGenes(nGene).bFrequencyDomain AndAlso mbFrequencyDomain)
                    sValues = modDBUtils.NumericToUS(nGene) & ","
                    If mbDynamic Then sValues &= "#" & modDBUtils.DateFormatToUS(dDate) & "#, "
                    ' A row is marked True while fewer eligible genes than the quota have been
                    ' passed in ranking order. For example, 25% of 10 eligible genes gives
                    ' CInt(2.5) = 2, since CInt rounds halves to even, so the first two eligible
                    ' genes in sort order are disabled. Ineligible genes always get False and do
                    ' not use up the quota, and every stats row read gets exactly one disabled
                    ' row.
                    sValues &= If(bExists AndAlso nNumDisabled < CInt(((mfAutoDisablePercent / 100) * nNumGenes)), "True", "False")
                    sSQL = "INSERT INTO [" & sFields & "] VALUES(" & sValues & ")"
                    db.ExecuteNonQuery(sSQL)
                    ' nNumDisabled counts eligible genes seen, not only those marked True; because
                    ' marking stops once it reaches the quota, the True rows number min(eligible,
                    ' quota).
                    If bExists Then nNumDisabled += 1
                Next
            End If
        End If

        db.Close()
        db.Dispose()
        db = Nothing
    End Sub

    ''' <summary>
    ''' Rewrites the disabled flags for one side from an explicit list of gene numbers (in dynamic
    ''' mode those of dDate alone).
    ''' </summary>
    Public Sub SaveDisabledGenes(ByVal atGenes() As modAITypes.TypeInput, ByVal bLong As Boolean, ByVal anDisabled() As Integer, ByVal dDate As Date)
        'Find all disabled genes based on the AutoDisable preference and save them to the disabled table.
        Dim sSQL As String
        Dim e As Integer
        Dim sFields As String
        Dim sTable As String
        Dim nGene As Integer

        Dim db As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        db.Open()

        'Remove any genes disabled by the user this day.
        '----------------------------------------------------------------------------------------------------------------------------
        '----------------------------------------------------------------------------------------------------------------------------
        sTable = msName & If(bLong, LONG_DISABLEDGENES_TABLE, SHORT_DISABLEDGENES_TABLE)
        ' In dynamic mode only dDate's rows are removed, through a parameterized command on the
        ' wrapper's underlying OleDb connection. In non-dynamic mode, or when the table is
        ' missing, CreateDisabledGenesTable is called and no DELETE runs here.
        If mbDynamic AndAlso db.TableExists(sTable) Then
            Using oCmd As New OleDb.OleDbCommand("DELETE FROM [" & sTable & "] WHERE [Date] = ?", db.Connection)
                oCmd.Parameters.AddWithValue("?", dDate)
                oCmd.ExecuteNonQuery()
            End Using
        Else
            CreateDisabledGenesTable(bLong)
        End If
        ' With a null or empty list nothing is inserted. Otherwise every gene from index 1 on gets
        ' a row keyed by its nNumber rather than its array index, flagged True when that number
        ' appears in anDisabled (LINQ Contains over the array).
        If anDisabled IsNot Nothing AndAlso anDisabled.Length > 0 Then
            For e = 1 To atGenes.Length - 1
                'Update the disabled genes table.
                nGene = atGenes(e).nNumber
                sFields = modDBUtils.NumericToUS(nGene) & ","
                If mbDynamic Then sFields &= "#" & modDBUtils.DateFormatToUS(dDate) & "#, "
                sFields &= If(anDisabled.Contains(nGene), "True", "False")
                sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sFields & ")"
                db.ExecuteNonQuery(sSQL)
            Next
        End If

        db.Close()
        db.Dispose()
        db = Nothing
    End Sub

    ''' <summary>
    ''' Two independent writes share one connection: an optional iteration row for the Info table,
    ''' then an optional accumulation of per-gene counters into the genes table. The Using block
    ''' disposes the connection on every exit path, including the Exit Sub taken when the genes
    ''' query returns nothing.
    ''' </summary>
    Public Sub SaveInfo(ByVal bLong As Boolean, ByVal bSaveIterations As Boolean, ByVal bSaveGeneStats As Boolean, ByVal nIter As Integer, ByVal nDeltaIter As Integer, ByVal dEndDate As Date, ByVal bLastDynamicGA As Boolean, ByVal fFitness As Single, ByVal fMaxFitness As Single, ByVal nNumRules As Integer)
        Dim sSQL As String
        Dim sFields As String
        Dim sTable As String = msName & If(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
        Dim rcInfo As DataTable
        Dim e As Integer
        Dim nIterations As Integer
        Dim nRemoved As Integer
        Dim sType As String = If(bLong, "Long", "Short")
        Dim dAvgFitness As Double
        Dim dAvgPPT As Double
        Dim dAvgHR As Double
        Dim dAvgEC As Double
        Dim dStDevFitness As Double
        Dim dStDevPPT As Double
        Dim dStDevHR As Double
        Dim dStDevEC As Double

        Using db As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            db.Open()
            If bSaveIterations Then
                sSQL = modDBUtils.NumericToUS(nIter) & ","
                If mbDynamic Then sSQL &= "#" & modDBUtils.DateFormatToUS(dEndDate) & "#, "
                ' Infinite or NaN fitness is stored as 0, so the INSERT always receives an
                ' ordinary number.
                If Single.IsInfinity(fFitness) OrElse Single.IsNaN(fFitness) Then fFitness = 0
                sSQL &= modDBUtils.NumericToUS(fFitness) & "," & modDBUtils.NumericToUS(nNumRules)
                ' Positional INSERT in this order: nIter, the end date in dynamic mode, fitness,
                ' rule count.
                sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sSQL & ")"
                db.ExecuteNonQuery(sSQL)
            End If

            'Update the Info table.
            If bSaveGeneStats AndAlso nDeltaIter > 0 Then

                'We don't want to overwrite the AI system information if bSaveGeneStats is false (this is only done when we are being called from FinalizeResults with no paramters).
                If Not mbDynamic OrElse bLastDynamicGA Then
                    sFields = SQLFixup(msName & GENES_TABLE)
                    ' Signal 0 rows are selected for both sides, 1 only for longs and 2 only for
                    ' shorts. Ordering by Number gives the row index e that must line up with the
                    ' e-th entries of malistGeneDeleteEffect, manGeneUsedCount and
                    ' manGeneDeleteCount.
                    sSQL = "SELECT * FROM [" & sFields & "] WHERE [Signal]=0 Or [Signal]=" & CStr(If(bLong, 1, 2)) & " ORDER BY [Number]"
                    rcInfo = db.GetDataTable(sSQL, sFields)
                    If rcInfo Is Nothing Then Exit Sub

                    For e = 0 To rcInfo.Rows.Count - 1
                        dAvgFitness = 0
                        dAvgPPT = 0
                        dAvgHR = 0
                        dAvgEC = 0
                        dStDevFitness = 0
                        dStDevPPT = 0
                        dStDevHR = 0
                        dStDevEC = 0

                        ' Averages divide the summed deltas by manGeneUsedCount(e), not by the
                        ' list length, and the deviation is the population form: divide by the
                        ' count, then take the square root. For example, fitness deltas 1 and 3
                        ' with a used count of 2 give average 2 and deviation sqrt((1+1)/2) = 1.
                        ' Without a list or with a zero count, the deviations stay 0.
                        If malistGeneDeleteEffect IsNot Nothing AndAlso malistGeneDeleteEffect(e) IsNot Nothing Then
                            For Each eff As CDeleteEffect In malistGeneDeleteEffect(e)
                                dAvgFitness += eff.dFitness
                                dAvgPPT += eff.dPPT
                                dAvgHR += eff.dHR
                                dAvgEC += eff.dEC
                            Next
                            If manGeneUsedCount(e) > 0 Then
                                dAvgFitness /= manGeneUsedCount(e)
                                dAvgPPT /= manGeneUsedCount(e)
                                dAvgHR /= manGeneUsedCount(e)
                                dAvgEC /= manGeneUsedCount(e)
                                For Each eff As CDeleteEffect In malistGeneDeleteEffect(e)
                                    dStDevFitness += (eff.dFitness - dAvgFitness) ^ 2
                                    dStDevPPT += (eff.dPPT - dAvgPPT) ^ 2
                                    dStDevHR += (eff.dHR - dAvgHR) ^ 2
                                    dStDevEC += (eff.dEC - dAvgEC) ^ 2
                                Next
                                dStDevFitness = (dStDevFitness / manGeneUsedCount(e)) ^ 0.5
                                dStDevPPT = (dStDevPPT / manGeneUsedCount(e)) ^ 0.5
                                dStDevHR = (dStDevHR / manGeneUsedCount(e)) ^ 0.5
                                dStDevEC = (dStDevEC / manGeneUsedCount(e)) ^ 0.5
                            End If
                        End If

                        ' Iterations and Removed accumulate across calls by adding this run's
                        ' nDeltaIter and delete count to the stored values. Used and the delta and
                        ' deviation columns are overwritten with this run's figures.
                        nIterations = CInt(rcInfo.Rows(e).Item("Iterations" & sType)) + nDeltaIter
                        nRemoved = CInt(rcInfo.Rows(e).Item("Removed" & sType)) + manGeneDeleteCount(e)

                        sSQL = "UPDATE [" & sFields & "] SET "
                        sSQL &= "[Iterations" & sType & "]   = " & nIterations
                        sSQL &= ", [Used" & sType & "]         = " & manGeneUsedCount(e)
                        sSQL &= ", [Removed" & sType & "]      = " & nRemoved
                        sSQL &= ", [DeltaFitness" & sType & "] = " & modDBUtils.NumericToUS(dAvgFitness)
                        sSQL &= ", [DeltaPPT" & sType & "]     = " & modDBUtils.NumericToUS(dAvgPPT)
                        sSQL &= ", [DeltaHR" & sType & "]      = " & modDBUtils.NumericToUS(dAvgHR)
                        sSQL &= ", [DeltaEC" & sType & "]      = " & modDBUtils.NumericToUS(dAvgEC)
                        sSQL &= ", [StDev" & sType & "]        = " & modDBUtils.NumericToUS(dStDevFitness)
                        sSQL &= ", [StDevPPT" & sType & "]     = " & modDBUtils.NumericToUS(dStDevPPT)
                        sSQL &= ", [StDevHR" & sType & "]      = " & modDBUtils.NumericToUS(dStDevHR)
                        sSQL &= ", [StDevEC" & sType & "]      = " & modDBUtils.NumericToUS(dStDevEC)
                        sSQL &= " WHERE [Number] = " & CInt(rcInfo.Rows(e).Item("Number"))

                        db.ExecuteNonQuery(sSQL)
                    Next
                    rcInfo.Dispose()
                    rcInfo = Nothing
                End If
            End If
            db.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Rebuilds one side's in-memory grid from the grid table. Each row's 1-based ID selects array
    ''' row ID-1, so every stored ID must lie in 1..nGenes or the array access throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Sub LoadGrid(ByVal sUniqueID As String, ByVal nGenes As Integer, ByVal bLong As Boolean, ByVal dDate As Date)
        Dim sSQL As String
        Dim e As Integer
        Dim nType As Integer
        Dim fBound As Single
        Dim sTable As String
        Dim rcGrid As DataTable
        Dim u As Integer

        Dim db As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

        If bLong Then
            ' ReDim without Preserve discards the previous grid. Each gene holds
            ' mnDiscretization-1 bounds; for example, mnDiscretization 5 gives slots 0..3, filled
            ' from columns Bound0..Bound3.
            ReDim mafGridLong(0 To nGenes - 1, 0 To mnDiscretization - 2)
            ReDim manTypeLong(0 To nGenes - 1)
        Else
            ReDim mafGridShort(0 To nGenes - 1, 0 To mnDiscretization - 2)
            ReDim manTypeShort(0 To nGenes - 1)
        End If

        sTable = msName & If(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)
        sSQL = "SELECT * FROM [" & sTable & "]"
        sSQL &= AddWhereStatement(New Date(), dDate, False, bLong)

        'Reload the grid of statistics from the database.
        db.Open()
        ' The Finally closes and disposes the connection even when reading a row throws.
        Try
        rcGrid = db.GetDataTable(sSQL, sTable)
        If Not rcGrid Is Nothing Then
            For u = 0 To rcGrid.Rows.Count - 1
                ' Genes with no row in the table keep type 0 from the ReDim.
                nType = CInt(rcGrid.Rows(u).Item("Type"))
                If bLong Then
                    manTypeLong(CInt(rcGrid.Rows(u).Item("ID")) - 1) = CType(nType, enuGeneType)
                Else
                    manTypeShort(CInt(rcGrid.Rows(u).Item("ID")) - 1) = CType(nType, enuGeneType)
                End If
                ' Only GT_FLOAT genes read bound columns; other types leave their grid row at
                ' zeros.
                If nType = enuGeneType.GT_FLOAT Then
                    For e = 0 To mnDiscretization - 2
                        fBound = CSng(rcGrid.Rows(u).Item("Bound" & CStr(e)))
                        If bLong Then
                            mafGridLong(CInt(rcGrid.Rows(u).Item("ID")) - 1, e) = fBound
                        Else
                            mafGridShort(CInt(rcGrid.Rows(u).Item("ID")) - 1, e) = fBound
                        End If
                    Next
                End If
            Next
            rcGrid.Dispose()
            rcGrid = Nothing
        End If
        Finally
            db.Close()
            db.Dispose()
        End Try
        db = Nothing
    End Sub

    ''' <summary>
    ''' Fills the summary strings for a knowledge base: which sides exist, iteration counts, final
    ''' fitness and rule counts, sample counts from the ini file, and the data date range. sLongInfo
    ''' and sShortInfo are assigned only for sides that exist, and the iteration counts are also
    ''' returned ByRef.
    ''' </summary>
    Public Overloads Sub CheckKBs(ByVal dEndDate As Date, ByRef bLong As Boolean, ByRef bShort As Boolean, ByRef bSamples As Boolean, ByRef sLongInfo As String, ByRef sShortInfo As String, ByRef sDataInfo As String, ByRef nCurIterationsLong As Integer, ByRef nCurIterationsShort As Integer)
        Dim nIterationsLong As Integer
        Dim nIterationsShort As Integer
        Dim fMaxFitnessLong As Single
        Dim afFitnessLong() As Single
        Dim afPPTLong() As Single
        Dim anNumRulesLong() As Integer
        Dim fMaxFitnessShort As Single
        Dim afFitnessShort() As Single
        Dim afPPTShort() As Single
        Dim anNumRulesShort() As Integer
        Dim nNumRulesLong As Integer
        Dim nNumRulesShort As Integer

        Dim ini As New CIni(msPath, msName)

        Dim dStartDate As Date
        Dim dEndDataDate As Date
        Dim nNumSamplesLong As Integer
        Dim nNumSamplesShort As Integer
        Dim sFields As String
        Dim sSQL As String
        Dim db2 As CADOConnection
        Dim rc As DataTable

        Dim nNumSymbols As Integer

        Dim dLastSampleDate As Date = #1/2/1970#
        Dim dLastUpdatedGA As Date
        ' The long-form overload supplies bLong, bShort and nNumSymbols; the three-argument call
        ' that follows supplies only bSamples, and its side flags are discarded.
        CheckKBs(Nothing, New TypeGALookup, dEndDate, "", "", 0, bLong, 0, 0, bShort, 0, 0, nNumSymbols)
        Dim bLongSamples As Boolean, bShortSamples As Boolean
        CheckKBs(bLongSamples, bShortSamples, bSamples)

        ' GetInfo fills arrays sized 0..n, and element n is read as the final value, so the last
        ' iteration's fitness and rule count are reported. With zero iterations both stay 0.
        GetNoOfIterations(True, dEndDate, nIterationsLong)
        nCurIterationsLong = nIterationsLong
        If nIterationsLong > 0 Then
            ReDim afFitnessLong(0 To nIterationsLong)
            ReDim afPPTLong(0 To nIterationsLong)
            ReDim anNumRulesLong(0 To nIterationsLong)
            GetInfo(True, dEndDate, afFitnessLong, afPPTLong, anNumRulesLong)
            fMaxFitnessLong = CSng(afFitnessLong(nIterationsLong))
            nNumRulesLong = CInt(anNumRulesLong(nIterationsLong))
        End If
        GetNoOfIterations(False, dEndDate, nIterationsShort)
        nCurIterationsShort = nIterationsShort
        If nIterationsShort > 0 Then
            ReDim afFitnessShort(0 To nIterationsShort)
            ReDim afPPTShort(0 To nIterationsShort)
            ReDim anNumRulesShort(0 To nIterationsShort)
            GetInfo(False, dEndDate, afFitnessShort, afPPTShort, anNumRulesShort)
            fMaxFitnessShort = CSng(afFitnessShort(nIterationsShort))
            nNumRulesShort = CInt(anNumRulesShort(nIterationsShort))
        End If

        Dim dbDao As dao.Database = goDBEngine.OpenDatabase(msPath, False, True)
        ' dLastSampleDate starts at 1/2/1970, so without a data table it loses the comparison
        ' below. The reported run date is then the later of the side's Info table LastUpdated and
        ' the data table's LastUpdated.
        If bSamples Then dLastSampleDate = CDate(dbDao.TableDefs(msName & DATA_TABLE).LastUpdated)
        If bLong Then
            dLastUpdatedGA = CDate(dbDao.TableDefs(msName & LONG_INFO_TABLE).LastUpdated)
            If dLastSampleDate > dLastUpdatedGA Then dLastUpdatedGA = dLastSampleDate
            sLongInfo = modLocalize.TL("A Genetic Algorithm for longs was run on %1.", CStr(dLastUpdatedGA)) + vbNewLine
            sLongInfo &= modLocalize.TL("Number of Iterations: ") & modDBUtils.NumericToUS(nIterationsLong) & ". " & vbNewLine
            sLongInfo &= modLocalize.TL("Final fitness: ") & modDBUtils.NumericToUS(CSng(Math.Round(fMaxFitnessLong, 5))) & " %. " & vbNewLine
            sLongInfo &= modLocalize.TL("Total number of rules found: ") & modDBUtils.NumericToUS(nNumRulesLong) & ". " & vbNewLine
            ' Sample counts come from the ini Samples section, and the line is added only when the
            ' count is positive.
            nNumSamplesLong = CInt(ini.LoadData("Samples", "NumLong", 0))
            If nNumSamplesLong > 0 Then sLongInfo &= modLocalize.TL("Number of collected samples: ") & CStr(nNumSamplesLong) & ". " & vbNewLine
        End If
        If bShort Then
            dLastUpdatedGA = CDate(dbDao.TableDefs(msName & SHORT_INFO_TABLE).LastUpdated)
            If dLastSampleDate > dLastUpdatedGA Then dLastUpdatedGA = dLastSampleDate
            sShortInfo = modLocalize.TL("A Genetic Algorithm for shorts was run on %1.", CStr(dLastUpdatedGA)) + vbNewLine
            sShortInfo &= modLocalize.TL("Number of Iterations: ") & modDBUtils.NumericToUS(nIterationsShort) & ". " & vbNewLine
            sShortInfo &= modLocalize.TL("Final fitness: ") & modDBUtils.NumericToUS(CSng(Math.Round(fMaxFitnessShort, 5))) & " %. " & vbNewLine
            sShortInfo &= modLocalize.TL("Total number of rules found: ") & modDBUtils.NumericToUS(nNumRulesShort) & ". " & vbNewLine
            nNumSamplesShort = CInt(ini.LoadData("Samples", "NumShort", 0))
            If nNumSamplesShort > 0 Then sShortInfo &= modLocalize.TL("Number of collected samples: ") & CStr(nNumSamplesShort) & ". " & vbNewLine
        End If
        dbDao.Close()

        ' In dynamic mode the start date comes from the first row of the long rules table when
        ' longs have iterations, otherwise from the short table, and the end date is dEndDate. If
        ' no row is found, dStartDate stays at the default Date, which fails the 1/2/1970 test
        ' below, so no data text is produced.
        If mbDynamic Then
            db2 = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            sFields = SQLFixup(msName) & If(nIterationsLong > 0, LONG_RULES_TABLE, SHORT_RULES_TABLE)
            sSQL = "SELECT * FROM [" & sFields & "]"
            sSQL &= AddWhereStatement(New Date(0), dEndDate, False, nIterationsLong > 0)

            db2.Open()
            If db2.TableExists(sFields) Then
                rc = db2.GetDataTable(sSQL, sFields)
                If rc IsNot Nothing AndAlso rc.Rows.Count > 0 Then
                    dStartDate = CDate(rc.Rows(0).Item("StartDate"))
                End If
            End If
            db2.Close()
            db2.Dispose()
            dEndDataDate = dEndDate
        Else
            ' The non-dynamic defaults, Today for the start and 1/1/1970 for the end, both fail
            ' the test below, so no data text is added until both dates have been saved in the ini
            ' file.
            dStartDate = ini.LoadData("Samples", "StartDate", Today())
            dEndDataDate = ini.LoadData("Samples", "EndDate", #1/1/1970#)
        End If

        Dim ePeriodicity As CallaRo.enuPeriodicity
        Dim nCompression As Short
        ePeriodicity = CType(ini.LoadData("Train", "Periodicity", CInt(enuPeriodicity.PERIOD_UNDEFINED)), enuPeriodicity)
        nCompression = CShort(ini.LoadData("Train", "Compression", 0))
        ini.Dispose()

        ' Data text needs at least one side, a start before today, and both dates after 1/2/1970.
        ' When the periodicity is undefined, the range text is appended to whatever sDataInfo
        ' already held, and without a long side the text is prefixed with five blank lines.
        If ((bLong Or bShort) AndAlso dStartDate < Today()) And dEndDataDate > #1/2/1970# AndAlso dStartDate > #1/2/1970# Then
            If ePeriodicity <> enuPeriodicity.PERIOD_UNDEFINED Then sDataInfo = vbNewLine & "Timeframe: " & CPeriod.GetDescription(New CPeriod(ePeriodicity, nCompression), CPeriod.enuCPeriodDescription.CPD_LONG) & "."
            sDataInfo &= vbNewLine & "Data Collection Date Range: " & CStr(dStartDate) & " to " & CStr(dEndDataDate) & "."
            If nNumSymbols > 0 Then sDataInfo &= vbNewLine & "Number of Symbols: " & nNumSymbols.ToString
            If Not bLong Then sDataInfo = vbNewLine & vbNewLine & vbNewLine & vbNewLine & vbNewLine & sDataInfo
        End If
    End Sub

    ''' <summary>
    ''' Each flag is True when the matching table exists for msName: long rules, short rules and
    ''' data. SaveStats relies on this to skip a side that has no rules table.
    ''' </summary>
    Public Overloads Sub CheckKBs(ByRef bLong As Boolean, ByRef bShort As Boolean, ByRef bSamples As Boolean)
        Dim db As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

        db.Open()
        bLong = db.TableExists(msName & LONG_RULES_TABLE)
        bShort = db.TableExists(msName & SHORT_RULES_TABLE)
        bSamples = db.TableExists(msName & DATA_TABLE)
        db.Close()
        db.Dispose()
    End Sub

End Class
