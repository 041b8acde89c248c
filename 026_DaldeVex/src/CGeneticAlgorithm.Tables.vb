Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports CallaRo
Imports PelviLix
Imports PelviLix.modAITypes
Imports PelviLix.modDBUtils

' Written for this project: the members of CGeneticAlgorithm that its other files, frmGARun and
' 100's GA Signals block call and that are in no file. The knowledge-base tables have the columns
' that ValidateGATables, 100's ValidateTables and the readers of each table expect; a rule is
' judged by the constraints CalculateMinRequirementsScore scores; a continuous gene is binned by
' the grid bounds that LoadGrid, GetRuleDataSamples and the server upload read.
Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

    'Tuning averages of the population (AvgPopulation*) and the iteration tuning last lowered at
    Private mfAvgPopulationAPR As Single
    Private mfAvgPopulationEC As Single
    Private mfAvgPopulationHR As Single
    Private mfAvgPopulationHits As Single
    Private mfAvgPopulationPPT As Single
    Private mfAvgPopulationUniqueness As Single
    Private mnLastTuningIteration As Integer

#Region "Knowledge-base tables"

    Private Function OpenKB() As CADOConnection
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        oConn.Open()
        Return oConn
    End Function

    ''' <summary>
    ''' Drops the table when it exists and creates it with the given columns (the Date column only
    ''' for a dynamic GA, and the primary key only for a static one, as ValidateGATables checks).
    ''' </summary>
    Private Sub CreateTable(ByVal sTable As String, ByVal sKey As String, ByVal sDynamicColumns As String, ByVal sColumns As String)
        DeleteTable(sTable)
        Using oConn As CADOConnection = OpenKB()
            oConn.ExecuteNonQuery("CREATE TABLE [" & SQLFixup(sTable) & "] ([" & sKey & "] INT NOT NULL, " &
                                  If(mbDynamic, sDynamicColumns, "") & sColumns &
                                  If(mbDynamic, ")", ", PRIMARY KEY ([" & sKey & "]))"))
        End Using
    End Sub

    ''' <summary>
    ''' The genes table (bStatistics True: the inputs with their per-side statistics, 38 columns)
    ''' or the data-filters table (False: the 9 columns of a filter input).
    ''' </summary>
    Public Shared Sub CreateGAGenesTable(ByVal oConn As CADOConnection, ByVal sName As String, ByVal sTable As String, ByVal bStatistics As Boolean)
        Dim sSQL As String = "CREATE TABLE [" & SQLFixup(sName & sTable) & "] ([Number] INT NOT NULL, [Measurement] TEXT(255) NOT NULL, [Symbol] TEXT(255) NOT NULL, " &
            "[Timeframe] INT NOT NULL, [Dynamic] BIT NOT NULL, [Tolerance] INT NOT NULL, [Signal] INT NOT NULL, [Req] BIT NOT NULL, "
        If bStatistics Then
            sSQL &= "[PreserveGeneLong] BIT NOT NULL, [PreserveGeneShort] BIT NOT NULL, [FrequencyDomain] BIT NOT NULL, [FDFormula] TEXT(255) NOT NULL, " &
                "[FDParent] INT NOT NULL, [Type] INT NOT NULL, [DisabledLong] BIT NOT NULL, [DisabledShort] BIT NOT NULL, " &
                "[IterationsLong] INT NOT NULL, [IterationsShort] INT NOT NULL, [UsedLong] INT NOT NULL, [UsedShort] INT NOT NULL, " &
                "[RemovedLong] INT NOT NULL, [RemovedShort] INT NOT NULL"
            For Each sStat As String In New String() {"DeltaFitness", "StDev", "DeltaPPT", "StdevPPT", "DeltaHR", "StdevHR", "DeltaEC", "StdevEC"}
                sSQL &= ", [" & sStat & "Long] DOUBLE NOT NULL, [" & sStat & "Short] DOUBLE NOT NULL"
            Next
        Else
            sSQL &= "[Type] INT NOT NULL"
        End If
        oConn.ExecuteNonQuery(sSQL & ", PRIMARY KEY ([Number]))")
    End Sub

    ''' <summary>
    ''' Rules tables: the statistics and up to MAX_GENES_PER_TABLE gene bins of a rule; the genes
    ''' after those go to tables numbered 2, 3 ... (ID and, in a dynamic GA, Date join them). An
    ''' existing table is left as it is unless bDeleteExisting.
    ''' </summary>
    Public Sub CreateRulesTable(ByVal bLong As Boolean, ByVal nGenes As Integer, ByVal bDeleteExisting As Boolean)
        Dim sTable As String = msName & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)
        Dim sGenes As String = ""
        Dim nTable As Integer

        If CheckTable(sTable) AndAlso Not bDeleteExisting Then Exit Sub
        DeleteRulesTable(bLong, False, True)
        For nTable = 1 To Math.Max(1, (nGenes + MAX_GENES_PER_TABLE - 1) \ MAX_GENES_PER_TABLE)
            sGenes = ""
            For nGene As Integer = (nTable - 1) * MAX_GENES_PER_TABLE + 1 To Math.Min(nGenes, nTable * MAX_GENES_PER_TABLE)
                sGenes &= ", [Gene" & nGene & "] INT NOT NULL"
            Next
            If nTable = 1 Then
                CreateTable(sTable, "ID", "[Date] DATETIME NOT NULL, [StartDate] DATETIME NOT NULL, ",
                            "[Fitness] DOUBLE NOT NULL, [Hits] INT NOT NULL, [StDeviation] DOUBLE NOT NULL, [Profit] DOUBLE NOT NULL, [APR] DOUBLE NOT NULL, " &
                            "[SNR] DOUBLE NOT NULL, [WildersRisk] DOUBLE NOT NULL, [HitRate] DOUBLE NOT NULL, [AvgBarsInTrade] DOUBLE NOT NULL, " &
                            "[Excursion] DOUBLE NOT NULL, [NumActiveGenes] INT NOT NULL, [Uniqueness] DOUBLE NOT NULL" & sGenes)
            Else
                CreateTable(sTable & nTable, "ID", "[Date] DATETIME NOT NULL, ", sGenes.Substring(2))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Drops a side's rules table (its backup copy when bCopy), with the numbered tables after it
    ''' when bExtraTables.
    ''' </summary>
    Public Sub DeleteRulesTable(ByVal bLong As Boolean, ByVal bCopy As Boolean, ByVal bExtraTables As Boolean)
        Dim nTable As Integer = 1
        Dim sTable As String = msName & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)

        Do While DeleteTable(sTable & If(nTable > 1, nTable.ToString, "") & If(bCopy, "_Copy", "")) AndAlso bExtraTables
            nTable += 1
        Loop
        If nTable = 1 AndAlso bExtraTables Then
            ' With no base table, numbered tables left over are dropped as well.
            nTable = 2
            Do While DeleteTable(sTable & nTable & If(bCopy, "_Copy", ""))
                nTable += 1
            Loop
        End If
    End Sub

    Public Sub CreateInfoTable(ByVal bLong As Boolean)
        CreateTable(msName & If(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE), "Iteration", "[Date] DATETIME NOT NULL, ",
                    "[AvgFitness] DOUBLE NOT NULL, [RulesFound] INT NOT NULL")
    End Sub

    Public Sub DeleteInfoTable(ByVal bLong As Boolean)
        DeleteTable(msName & If(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE))
    End Sub

    Public Sub CreateGridTable(ByVal bLong As Boolean)
        Dim sBounds As String = ""
        For nBound As Integer = 0 To mnDiscretization - 2
            sBounds &= ", [Bound" & nBound & "] DOUBLE NOT NULL"
        Next
        CreateTable(msName & If(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE), "ID", "[Date] DATETIME NOT NULL, ", "[Type] INT NOT NULL" & sBounds)
    End Sub

    Public Sub DeleteGridTable(ByVal bLong As Boolean)
        DeleteTable(msName & If(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE))
    End Sub

    Public Function CheckGridTable(ByVal bLong As Boolean) As Boolean
        Return CheckTable(msName & If(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE))
    End Function

    Private Function CheckTable(ByVal sTable As String) As Boolean
        Using oConn As CADOConnection = OpenKB()
            Return oConn.TableExists(sTable)
        End Using
    End Function

    ''' <summary>
    ''' The columns in the order SaveStats inserts its values.
    ''' </summary>
    Public Sub CreateStatsTable(ByVal bLong As Boolean)
        CreateTable(msName & If(bLong, LONG_STATS_TABLE, SHORT_STATS_TABLE), "Gene", "[Date] DATETIME NOT NULL, ",
                    "[NumRules] INT NOT NULL, [Hits] DOUBLE NOT NULL, [Fitness] DOUBLE NOT NULL, [StDeviation] DOUBLE NOT NULL, [PPT] DOUBLE NOT NULL, " &
                    "[HitRate] DOUBLE NOT NULL, [APR] DOUBLE NOT NULL, [SNR] DOUBLE NOT NULL, [WildersRisk] DOUBLE NOT NULL, [Excursion] DOUBLE NOT NULL, " &
                    "[BarsInTrade] DOUBLE NOT NULL, [Uniqueness] DOUBLE NOT NULL, [Usage] DOUBLE NOT NULL")
    End Sub

    Public Sub DeleteStatsTable(ByVal bLong As Boolean)
        DeleteTable(msName & If(bLong, LONG_STATS_TABLE, SHORT_STATS_TABLE))
    End Sub

    ''' <summary>
    ''' One row a gene, in a dynamic GA one a gene and date (so no key there).
    ''' </summary>
    Public Sub CreateDisabledGenesTable(ByVal bLong As Boolean)
        CreateTable(msName & If(bLong, LONG_DISABLEDGENES_TABLE, SHORT_DISABLEDGENES_TABLE), "Gene", "[Date] DATETIME NOT NULL, ", "[Disabled] BIT NOT NULL")
    End Sub

    Public Sub CreateSymbolsTable()
        DeleteTable(msName & SYMBOLS_TABLE)
        Using oConn As CADOConnection = OpenKB()
            oConn.ExecuteNonQuery("CREATE TABLE [" & SQLFixup(msName & SYMBOLS_TABLE) & "] ([ID] INT NOT NULL, [Symbol] TEXT(255) NOT NULL, PRIMARY KEY ([ID]))")
        End Using
    End Sub

    Public Sub CreateGroupsTable()
        DeleteTable(msName & GROUPS_TABLE)
        Using oConn As CADOConnection = OpenKB()
            oConn.ExecuteNonQuery("CREATE TABLE [" & SQLFixup(msName & GROUPS_TABLE) & "] ([ID] INT NOT NULL, [Group] TEXT(255) NOT NULL, PRIMARY KEY ([ID]))")
        End Using
    End Sub

    ''' <summary>
    ''' The genes of one side (Signal 0 and 1 for longs, 0 and 2 for shorts; all with both flags).
    ''' </summary>
    Public Function GetNumGenes(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal bShort As Boolean) As Integer
        Dim sSQL As String = "SELECT COUNT(*) FROM [" & SQLFixup(msName & GENES_TABLE) & "]"

        If Not oConn.TableExists(msName & GENES_TABLE) Then Return 0
        If Not (bLong AndAlso bShort) Then sSQL &= " WHERE [Signal] = 0 OR [Signal] = " & If(bLong, "1", "2")
        Return CInt(oConn.ExecuteScalar(sSQL))
    End Function

    Public Function GetNumGenes(ByVal bLong As Boolean, ByVal bShort As Boolean) As Integer
        Using oConn As CADOConnection = OpenKB()
            Return GetNumGenes(oConn, bLong, bShort)
        End Using
    End Function

    ''' <summary>
    ''' Maps each gene's Number to its 1-based place among the genes of the side (its rules column
    ''' GeneN), in the order of the genes table.
    ''' </summary>
    Public Function GetGeneMapping(ByVal oConn As CADOConnection, ByVal bLong As Boolean) As SortedList(Of Integer, Integer)
        Dim colMapping As New SortedList(Of Integer, Integer)
        Dim sTable As String = msName & GENES_TABLE

        If oConn.TableExists(sTable) Then
            Using dt As DataTable = oConn.GetDataTable("SELECT [Number] FROM [" & SQLFixup(sTable) & "] WHERE [Signal] = 0 OR [Signal] = " & If(bLong, "1", "2") & " ORDER BY [Number]", sTable)
                For Each dr As DataRow In dt.Rows
                    colMapping.Add(CInt(dr("Number")), colMapping.Count + 1)
                Next
            End Using
        End If
        Return colMapping
    End Function

    ''' <summary>
    ''' The samples table (the columns SaveDataToTable writes, with the first MAX_GENES_PER_TABLE
    ''' genes; the others in _Data2, _Data3 ... by Rec), and the symbols and groups tables that the
    ''' samples' symbol and group genes number where they are missing.
    ''' </summary>
    Public Sub CreateDataTable(ByVal nGenes As Integer)
        Dim sGenes As String
        Dim sColumns As String = "[Symbol] TEXT(255) NOT NULL, [Date] DATETIME NOT NULL, [TargetDateLong] DATETIME NOT NULL, [TargetDateShort] DATETIME NOT NULL"

        For Each sSide As String In New String() {"Long", "Short"}
            sColumns &= ", [BarsInTrade" & sSide & "] INT NOT NULL"
            For Each sTarget As String In New String() {"Profit", "APR", "SNR", "Excursion", "WildersRisk", "VBATarget"}
                sColumns &= ", [" & sTarget & sSide & "] SINGLE NOT NULL"
            Next
        Next
        sColumns &= ", [SignalType] INT NOT NULL, [FilterLong] BIT NOT NULL, [FilterShort] BIT NOT NULL, [FilterIndexLong] INT NOT NULL, [FilterIndexShort] INT NOT NULL"
        For nTable As Integer = 1 To Math.Max(1, (nGenes + MAX_GENES_PER_TABLE - 1) \ MAX_GENES_PER_TABLE)
            sGenes = ""
            For nGene As Integer = (nTable - 1) * MAX_GENES_PER_TABLE + 1 To Math.Min(nGenes, nTable * MAX_GENES_PER_TABLE)
                sGenes &= ", [Gene" & nGene & "] SINGLE NOT NULL"
            Next
            DeleteTable(msName & DATA_TABLE & If(nTable > 1, nTable.ToString, ""))
            Using oConn As CADOConnection = OpenKB()
                oConn.ExecuteNonQuery("CREATE TABLE [" & SQLFixup(msName & DATA_TABLE & If(nTable > 1, nTable.ToString, "")) & "] ([Rec] INT NOT NULL, " &
                                      If(nTable = 1, sColumns & sGenes, sGenes.Substring(2)) & ", PRIMARY KEY ([Rec]))")
            End Using
        Next
        If Not CheckTable(msName & SYMBOLS_TABLE) Then CreateSymbolsTable()
        If Not CheckTable(msName & GROUPS_TABLE) Then CreateGroupsTable()
    End Sub

    ''' <summary>
    ''' Drops the samples tables.
    ''' </summary>
    Public Sub DeleteSamples()
        Dim nTable As Integer = 2

        DeleteTable(msName & DATA_TABLE)
        Do While DeleteTable(msName & DATA_TABLE & nTable)
            nTable += 1
        Loop
    End Sub

    ''' <summary>
    ''' Drops both sides' knowledge bases (rules, grid, statistics and disabled genes, with the
    ''' backup copies); bResetGeneStats also sets the genes' training statistics back to 0.
    ''' </summary>
    Public Sub DeleteKBs(ByVal colGenes As Collection, ByVal bResetGeneStats As Boolean)
        For Each bLong As Boolean In New Boolean() {True, False}
            DeleteRulesTable(bLong, False, True)
            DeleteRulesTable(bLong, True, True)
            DeleteGridTable(bLong)
            DeleteStatsTable(bLong)
            DeleteTable(msName & If(bLong, LONG_DISABLEDGENES_TABLE, SHORT_DISABLEDGENES_TABLE))
        Next
        DeleteBackupTables(True, True, False)
        If bResetGeneStats AndAlso CheckTable(msName & GENES_TABLE) Then
            Using oConn As CADOConnection = OpenKB()
                oConn.ExecuteNonQuery("UPDATE [" & SQLFixup(msName & GENES_TABLE) & "] SET " & String.Join(", ",
                    From sStat In New String() {"Iterations", "Used", "Removed", "DeltaFitness", "StDev", "DeltaPPT", "StdevPPT", "DeltaHR", "StdevHR", "DeltaEC", "StdevEC"}
                    From sSide In New String() {"Long", "Short"} Select "[" & sStat & sSide & "] = 0"))
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Deletes a side's rules that use any of the genes anGenes holds (their rules columns GeneN),
    ''' from every rules table of the side.
    ''' </summary>
    Public Sub DeleteRules(ByVal bLong As Boolean, ByVal anGenes As SortedList(Of Integer, Integer))
        Dim sTable As String = msName & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)
        Dim nTable As Integer

        Using oConn As CADOConnection = OpenKB()
            For Each nGene As Integer In anGenes.Values
                nTable = (nGene - 1) \ MAX_GENES_PER_TABLE + 1
                If Not oConn.TableExists(sTable & If(nTable > 1, nTable.ToString, "")) Then Continue For
                Using dtRules As DataTable = oConn.GetDataTable("SELECT * FROM [" & SQLFixup(sTable & If(nTable > 1, nTable.ToString, "")) & "] WHERE [Gene" & nGene & "] <> -1", sTable)
                    For Each dr As DataRow In dtRules.Rows
                        nTable = 1
                        Do While oConn.TableExists(sTable & If(nTable > 1, nTable.ToString, ""))
                            Using oCmd As New OleDbCommand("DELETE FROM [" & SQLFixup(sTable & If(nTable > 1, nTable.ToString, "")) & "] WHERE [ID] = ?" & If(mbDynamic, " AND [Date] = ?", ""), oConn.Connection)
                                oCmd.Parameters.AddWithValue("?", dr("ID"))
                                If mbDynamic Then oCmd.Parameters.AddWithValue("?", dr("Date"))
                                oCmd.ExecuteNonQuery()
                            End Using
                            nTable += 1
                        Loop
                    Next
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' The end dates a dynamic GA of sName was trained for (the dates of its info tables' rows), in
    ''' order; False when there is none.
    ''' </summary>
    Public Function GetTrainedDates(ByVal sName As String, ByRef adTrainedDates() As Date) As Boolean
        Dim oDates As New SortedSet(Of Date)

        Using oConn As CADOConnection = OpenKB()
            For Each sTable As String In New String() {sName & LONG_INFO_TABLE, sName & SHORT_INFO_TABLE}
                If Not oConn.TableExists(sTable) OrElse Not oConn.FieldExists(sTable, "Date") Then Continue For
                Using dt As DataTable = oConn.GetDataTable("SELECT DISTINCT [Date] FROM [" & SQLFixup(sTable) & "]", sTable)
                    For Each dr As DataRow In dt.Rows
                        oDates.Add(CDate(dr("Date")))
                    Next
                End Using
            Next
        End Using
        adTrainedDates = oDates.ToArray()
        Return adTrainedDates.Length > 0
    End Function

    ''' <summary>
    ''' Sets a gene's grid bounds of one side back to 0 (after an edit of its input), in a dynamic GA
    ''' in the grids of dCutoffDate and after.
    ''' </summary>
    Public Sub ResetGridValues(ByVal bLong As Boolean, ByVal nGene As Integer, ByVal dCutoffDate As Date)
        Dim sTable As String = msName & If(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)

        If Not CheckTable(sTable) Then Exit Sub
        Using oConn As CADOConnection = OpenKB()
            Using oCmd As New OleDbCommand("UPDATE [" & SQLFixup(sTable) & "] SET " & String.Join(", ", Enumerable.Range(0, mnDiscretization - 1).Select(Function(n) "[Bound" & n & "] = 0")) &
                                           " WHERE [ID] = ?" & If(mbDynamic, " AND [Date] >= ?", ""), oConn.Connection)
                oCmd.Parameters.AddWithValue("?", nGene)
                If mbDynamic Then oCmd.Parameters.AddWithValue("?", dCutoffDate)
                oCmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Overloads Sub CheckKBs(ByRef bLong As Boolean, ByRef bShort As Boolean)
        Dim bSamples As Boolean
        CheckKBs(bLong, bShort, bSamples)
    End Sub

#End Region

#Region "Rules"

    ''' <summary>
    ''' Writes rules to a side's rules tables with IDs after nRulesFound (and after the highest ID
    ''' of the date). bReplace first removes the rules of dEndDate (in a static GA, all rules).
    ''' </summary>
    Public Sub SaveRules(ByVal bLong As Boolean, ByVal atRules() As CChromosome, ByVal nRulesFound As Integer, ByVal nGenes As Integer,
                         ByVal dEndDate As Date, ByVal dStartDate As Date, ByVal bReplace As Boolean)
        Dim sTable As String = msName & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)
        Dim sWhere As String = AddWhereStatement(Nothing, dEndDate, False, bLong)
        Dim nTables As Integer = Math.Max(1, (nGenes + MAX_GENES_PER_TABLE - 1) \ MAX_GENES_PER_TABLE)
        Dim nID As Integer
        Dim oValue As Object

        If Not CheckTable(sTable) Then CreateRulesTable(bLong, nGenes, False)
        Using oConn As CADOConnection = OpenKB()
            If bReplace Then
                For nTable As Integer = 1 To nTables
                    oConn.ExecuteNonQuery("DELETE FROM [" & SQLFixup(sTable & If(nTable > 1, nTable.ToString, "")) & "]" & sWhere)
                Next
            End If
            oValue = oConn.ExecuteScalar("SELECT MAX([ID]) FROM [" & SQLFixup(sTable) & "]" & sWhere)
            nID = Math.Max(nRulesFound, If(IsDBNull(oValue) OrElse oValue Is Nothing, 0, CInt(oValue)))

            Using oTrans As OleDbTransaction = oConn.Connection.BeginTransaction()
                For Each oRule As CChromosome In atRules
                    nID += 1
                    oRule.RuleNumber = nID
                    For nTable As Integer = 1 To nTables
                        Dim aoValues As New List(Of Object) From {nID}
                        Dim sColumns As String = "[ID]"
                        If nTable = 1 Then
                            sColumns &= ", [Fitness], [Hits], [StDeviation], [Profit], [APR], [SNR], [WildersRisk], [HitRate], [AvgBarsInTrade], [Excursion], [NumActiveGenes], [Uniqueness]"
                            aoValues.AddRange(New Object() {oRule.Fitness, oRule.Hits, oRule.StandardDeviation, oRule.Profit, oRule.APR, oRule.SignalToNoiseRatio,
                                                            oRule.WildersRisk, oRule.HitRate, oRule.AvgBarsInTrade, oRule.Excursion, oRule.NumActiveGenes, oRule.Uniqueness})
                        End If
                        If mbDynamic Then
                            sColumns &= ", [Date]" & If(nTable = 1, ", [StartDate]", "")
                            aoValues.Add(dEndDate)
                            If nTable = 1 Then aoValues.Add(dStartDate)
                        End If
                        For nGene As Integer = (nTable - 1) * MAX_GENES_PER_TABLE To Math.Min(nGenes, nTable * MAX_GENES_PER_TABLE) - 1
                            sColumns &= ", [Gene" & (nGene + 1) & "]"
                            aoValues.Add(oRule.Genes(nGene))
                        Next
                        Using oCmd As New OleDbCommand("INSERT INTO [" & SQLFixup(sTable & If(nTable > 1, nTable.ToString, "")) & "] (" & sColumns & ") VALUES (" &
                                                       String.Join(", ", Enumerable.Repeat("?", aoValues.Count)) & ")", oConn.Connection, oTrans)
                            For Each o As Object In aoValues
                                oCmd.Parameters.AddWithValue("?", o)
                            Next
                            oCmd.ExecuteNonQuery()
                        End Using
                    Next
                Next
                oTrans.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Saves the good rules found since the last save (those after mnRulesFound) and counts them
    ''' found.
    ''' </summary>
    Public Sub SaveNewRules(ByVal bLong As Boolean, ByVal nGenes As Integer, ByVal dEndDate As Date, ByVal dStartDate As Date,
                            ByVal bFirstIteration As Boolean, ByVal colGenes As Collection)
        If matGoodRules.Length <= mnRulesFound Then Exit Sub
        SaveRules(bLong, matGoodRules.Skip(mnRulesFound).ToArray(), mnRulesFound, nGenes, dEndDate, dStartDate, False)
        mnRulesFound = matGoodRules.Length
    End Sub

    ''' <summary>
    ''' A side's rules were changed by an edit of the inputs when the backup copy that the edit
    ''' makes of its rules table is there (either side with no argument).
    ''' </summary>
    Public Function ModifiedRulesExist(Optional ByVal bLong As Boolean? = Nothing) As Boolean
        If bLong Is Nothing Then Return ModifiedRulesExist(True) OrElse ModifiedRulesExist(False)
        Return CheckTable(msName & If(bLong.Value, LONG_RULES_TABLE, SHORT_RULES_TABLE) & "_Copy")
    End Function

    ''' <summary>
    ''' Scores a side's stored rules (in a dynamic GA, those of dEndDate) again on oDataSet and keeps
    ''' those that pass the current constraints; the side's backup copies are dropped then.
    ''' </summary>
    Public Sub RecheckConstraints(ByVal bLong As Boolean, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal oDataSet As CGADataSet,
                                  ByVal nGenes As Integer, ByVal colGenes As Collection)
        Dim adtExtra() As DataTable = Nothing
        Dim aoKept As New List(Of CChromosome)

        Using dtRules As DataTable = LoadRulesFromDB(bLong, dEndDate, False, adtExtra)
            If dtRules IsNot Nothing Then
                For nRow As Integer = 0 To dtRules.Rows.Count - 1
                    Dim oRule As New CChromosome(bLong)
                    oRule.Genes = New Integer(nGenes - 1) {}
                    For nGene As Integer = 0 To nGenes - 1
                        oRule.Genes(nGene) = CInt(If(nGene < MAX_GENES_PER_TABLE, dtRules, adtExtra(nGene \ MAX_GENES_PER_TABLE - 1)).Rows(nRow)("Gene" & (nGene + 1)))
                    Next
                    oRule.Reset()
                    CalculateFitnessByIndividual(oRule, Nothing, False, True, False,
                                                 FindHits(oRule, Nothing, mbFilterInTrade, True, oDataSet, nGenes, mbDontCare, mnConstraintMinNumActiveGenes, mnDiscretization),
                                                 oDataSet, nGenes, mnECMaxPositions, False, dStartDate, dEndDate)
                    If oRule.ConstraintsOK Then aoKept.Add(oRule)
                Next
            End If
        End Using
        If aoKept.Count > 0 Then
            SaveRules(bLong, aoKept.ToArray(), 0, nGenes, dEndDate, dStartDate, True)
        Else
            CreateRulesTable(bLong, nGenes, True)
        End If
        DeleteRulesTable(bLong, True, True)
    End Sub

    ''' <summary>
    ''' Marks this side's inputs as tested in the input-tracking table.
    ''' </summary>
    Public Sub MarkAllInputsAsBeenUsed(ByVal bLong As Boolean, ByVal colGenes As Collection)
        For Each tGene As TypeInput In colGenes
            If tGene.nSignal <> If(bLong, enuAISignalType.enuShort, enuAISignalType.enuLong) Then
                CInputTracking.SetTracking_InputBeenUsed(msPath, msName, tGene.nNumber, bLong)
            End If
        Next
    End Sub

#End Region

#Region "Fitness"

    ''' <summary>
    ''' A rule meets the constraints when it has hits and every enabled constraint holds; the hit
    ''' limits are scaled to the share of the samples the data set holds (fDataSampleRatio).
    ''' </summary>
    Private Function CheckContraints(ByVal tRule As CChromosome, ByVal fDataSampleRatio As Single) As Boolean
        With tRule
            If .Hits <= 0 Then Return False
            If mbConstraintMinHitsEnabled AndAlso .Hits < CInt(mnConstraintMinHits * fDataSampleRatio) Then Return False
            If mbConstraintMaxHitsEnabled AndAlso .Hits > CInt(mnConstraintMaxHits * fDataSampleRatio) Then Return False
            If mbConstraintMinProfitEnabled AndAlso .Profit < mfConstraintMinProfit Then Return False
            If mbConstraintMinAPREnabled AndAlso .APR < mfConstraintMinAPR Then Return False
            If mbConstraintMinHitRateEnabled AndAlso .HitRate < mfConstraintMinHitRate Then Return False
            If mbConstraintMinECEnabled AndAlso .EC < mfConstraintMinEC Then Return False
            If mbConstraintMaxExcursionEnabled AndAlso .Excursion < mfConstraintMaxExcursion Then Return False
            If mbConstraintMinUniquenessEnabled AndAlso .Uniqueness < mfConstraintMinUniqueness Then Return False
            If mbDontCare AndAlso .NumActiveGenes < mnConstraintMinNumActiveGenes Then Return False
            If mbDontCare AndAlso mbConstraintMaxGenesEnabled AndAlso .NumActiveGenes > mnConstraintMaxNumActiveGenes Then Return False
        End With
        Return True
    End Function

    ''' <summary>
    ''' Tries each active gene of the candidate that is not required as a don't care: the change
    ''' in fitness, PPT, hit rate and EC is its delete effect, and with bRemove a gene whose removal
    ''' keeps the constraints and loses no more than mfGeneReduction_MinDeltaFitnessPerc of the
    ''' fitness is removed. Returns whether the candidate still meets the constraints.
    ''' </summary>
    Private Function GeneReduction(ByVal tCandidate As CChromosome, ByVal oCachedStats As SortedList(Of String, CChromosome), ByVal bAllowCacheUpdate As Boolean,
                                   ByVal nNumGenes As Integer, ByVal dEndDate As Date, ByVal dStartDate As Date, ByVal oDataSet As CGADataSet,
                                   ByVal abRequired() As Boolean, ByVal bRemove As Boolean, ByVal abGeneCanBeRemoved() As Boolean,
                                   ByVal abGeneWasRemoved() As Boolean, ByVal aoDeleteEffect() As CDeleteEffect) As Boolean
        Dim oTrial As CChromosome
        Dim oBase As New CChromosome(tCandidate)

        oBase.Reset()
        CalculateFitnessByIndividual(oBase, Nothing, False, False, True, FindHits(oBase, Nothing, mbFilterInTrade, True, oDataSet, nNumGenes, mbDontCare, mnConstraintMinNumActiveGenes, mnDiscretization),
                                     oDataSet, nNumGenes, mnECMaxPositions, False, dStartDate, dEndDate)
        For nGene As Integer = 0 To nNumGenes - 1
            If tCandidate.Genes(nGene) = -1 Then Continue For
            manGeneUsedCount(nGene) += 1
            If abRequired(nGene) OrElse oBase.NumActiveGenes <= 1 Then Continue For
            abGeneCanBeRemoved(nGene) = True
            oTrial = New CChromosome(oBase)
            oTrial.Genes(nGene) = -1
            oTrial.Reset()
            CalculateFitnessByIndividual(oTrial, Nothing, False, False, True, FindHits(oTrial, Nothing, mbFilterInTrade, True, oDataSet, nNumGenes, mbDontCare, mnConstraintMinNumActiveGenes, mnDiscretization),
                                         oDataSet, nNumGenes, mnECMaxPositions, False, dStartDate, dEndDate)
            aoDeleteEffect(nGene) = New CDeleteEffect With {.dFitness = oTrial.Fitness - oBase.Fitness, .dPPT = oTrial.Profit - oBase.Profit,
                                                            .dHR = oTrial.HitRate - oBase.HitRate, .dEC = oTrial.EC - oBase.EC}
            If malistGeneDeleteEffect(nGene) Is Nothing Then malistGeneDeleteEffect(nGene) = New List(Of CDeleteEffect)
            malistGeneDeleteEffect(nGene).Add(aoDeleteEffect(nGene))
            If bRemove AndAlso oTrial.ConstraintsOK AndAlso oTrial.Fitness - oBase.Fitness >= -mfGeneReduction_MinDeltaFitnessPerc * Math.Abs(oBase.Fitness) Then
                abGeneWasRemoved(nGene) = True
                oBase = oTrial
            End If
        Next
        If bRemove Then
            tCandidate.Initialize(oBase)
            If bAllowCacheUpdate AndAlso oCachedStats IsNot Nothing AndAlso Not oCachedStats.ContainsKey(tCandidate.GenesID) Then oCachedStats.Add(tCandidate.GenesID, oBase)
        End If
        Return oBase.ConstraintsOK
    End Function

#End Region

#Region "Grid"

    ''' <summary>
    ''' Turns each gene's values into its bins, in place, and builds the lookup of the samples in
    ''' each bin. A continuous gene gets mnDiscretization bins of equal sample counts (its grid
    ''' bounds: bin n holds Bound(n-1) &lt;= value &lt; Bound(n)); the other types hold their bin as
    ''' the value. False when the gene types of the side are not set.
    ''' </summary>
    Public Function RescaleDataSet(ByVal nGenes As Integer, ByVal nNumDataSamples As Integer, ByVal bHasSymbols As Boolean, ByVal bHasFilters As Boolean,
                                   ByVal afData()() As Single, ByVal bLong As Boolean, ByRef anLookup(,) As List(Of Integer)) As Boolean
        Dim anType() As enuGeneType = If(bLong, manTypeLong, manTypeShort)
        Dim afGrid(,) As Single
        Dim nBins As Integer = Math.Max(mnDiscretization, 3)
        Dim afSorted() As Single
        Dim nBin As Integer

        If anType Is Nothing OrElse anType.Length < nGenes OrElse nGenes = 0 Then Return False
        If bHasSymbols Then nBins = Math.Max(nBins, Math.Max(NumSymbols(), NumGroups()))
        ReDim afGrid(nGenes - 1, Math.Max(0, mnDiscretization - 2))
        ReDim anLookup(nGenes - 1, nBins - 1)
        For nGene As Integer = 0 To nGenes - 1
            For nBin = 0 To nBins - 1
                anLookup(nGene, nBin) = New List(Of Integer)
            Next
            If anType(nGene) = enuGeneType.enuContinuous Then
                afSorted = afData(nGene).Take(nNumDataSamples).OrderBy(Function(f) f).ToArray()
                For nBound As Integer = 0 To mnDiscretization - 2
                    afGrid(nGene, nBound) = afSorted(Math.Min(nNumDataSamples - 1, (nBound + 1) * nNumDataSamples \ mnDiscretization))
                Next
            End If
            For nSample As Integer = 0 To nNumDataSamples - 1
                If anType(nGene) = enuGeneType.enuContinuous Then
                    nBin = 0
                    Do While nBin < mnDiscretization - 1 AndAlso afData(nGene)(nSample) >= afGrid(nGene, nBin)
                        nBin += 1
                    Loop
                Else
                    nBin = Math.Max(0, Math.Min(nBins - 1, CInt(afData(nGene)(nSample))))
                End If
                afData(nGene)(nSample) = nBin
                anLookup(nGene, nBin).Add(nSample)
            Next
        Next
        If bLong Then mafGridLong = afGrid Else mafGridShort = afGrid
        Return True
    End Function

    ''' <summary>
    ''' The bin of a value of a side's gene (its place among the side's genes) by the grid LoadGrid
    ''' loaded: for a continuous gene the number of its bounds at or below the value, as
    ''' RescaleDataSet bins the samples; another type's value is its bin.
    ''' </summary>
    Public Function Discretize(ByVal bLong As Boolean, ByVal nGene As Integer, ByVal fValue As Single) As Integer
        Dim anType() As enuGeneType = If(bLong, manTypeLong, manTypeShort)
        Dim afGrid(,) As Single = If(bLong, mafGridLong, mafGridShort)
        Dim nBin As Integer

        If anType(nGene) <> enuGeneType.enuContinuous Then Return CInt(fValue)
        Do While nBin < mnDiscretization - 1 AndAlso fValue >= afGrid(nGene, nBin)
            nBin += 1
        Loop
        Return nBin
    End Function

    ''' <summary>
    ''' Writes a side's gene types and bounds to its grid table: the rows of dEndDate in a dynamic
    ''' GA, else all. bKeepExisting leaves a grid already saved for the date as it is.
    ''' </summary>
    Public Sub SaveGrid(ByVal nGenes As Integer, ByVal bLong As Boolean, ByVal dEndDate As Date, ByVal bKeepExisting As Boolean)
        Dim sTable As String = msName & If(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)
        Dim sWhere As String = AddWhereStatement(Nothing, dEndDate, False, bLong)
        Dim anType() As enuGeneType = If(bLong, manTypeLong, manTypeShort)
        Dim afGrid(,) As Single = If(bLong, mafGridLong, mafGridShort)

        If Not CheckTable(sTable) Then CreateGridTable(bLong)
        Using oConn As CADOConnection = OpenKB()
            If bKeepExisting AndAlso CInt(oConn.ExecuteScalar("SELECT COUNT(*) FROM [" & SQLFixup(sTable) & "]" & sWhere)) > 0 Then Exit Sub
            oConn.ExecuteNonQuery("DELETE FROM [" & SQLFixup(sTable) & "]" & sWhere)
            For nGene As Integer = 0 To nGenes - 1
                Dim sColumns As String = "[ID], [Type]" & If(mbDynamic, ", [Date]", "")
                Dim aoValues As New List(Of Object) From {nGene + 1, CInt(anType(nGene))}
                If mbDynamic Then aoValues.Add(dEndDate)
                For nBound As Integer = 0 To mnDiscretization - 2
                    sColumns &= ", [Bound" & nBound & "]"
                    aoValues.Add(CDbl(afGrid(nGene, nBound)))
                Next
                Using oCmd As New OleDbCommand("INSERT INTO [" & SQLFixup(sTable) & "] (" & sColumns & ") VALUES (" & String.Join(", ", Enumerable.Repeat("?", aoValues.Count)) & ")", oConn.Connection)
                    For Each o As Object In aoValues
                        oCmd.Parameters.AddWithValue("?", o)
                    Next
                    oCmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

#End Region

#Region "Inputs"

    ''' <summary>
    ''' Brings in new inputs (colNewInputs, each on the sides of its signal) and takes genes out of a
    ''' side (anDeleteLong, anDeleteShort: their rules columns, as GetGeneMapping numbers them): each
    ''' side's knowledge base follows the new order of its genes (RemapGenes), and the new inputs
    ''' join the input-tracking table. With colGenes (auto inputs) the genes table takes the change
    ''' too, and the caller reloads its genes from it; without (the block's input editor) the caller
    ''' keeps the genes. The run IDs, iteration and creation date the callers pass (-1, -1, 0 and any
    ''' date from the editor) are not used by the GA.
    ''' </summary>
    Public Sub ReplaceInputs(ByVal colNewInputs As SortedList(Of String, CInputTracking), ByVal colGenes As Collection,
                             ByVal nRunIDLong As Integer, ByVal nRunIDShort As Integer, ByVal nIteration As Integer,
                             ByVal anDeleteLong As SortedList(Of Integer, Integer), ByVal anDeleteShort As SortedList(Of Integer, Integer),
                             ByVal dtCreationDate As Date)
        Dim colMapping As SortedList(Of Integer, Integer)
        Dim anDelete As SortedList(Of Integer, Integer)
        Dim lOldGenes As List(Of Integer)

        For Each bLong As Boolean In New Boolean() {True, False}
            anDelete = If(bLong, anDeleteLong, anDeleteShort)
            Using oConn As CADOConnection = OpenKB()
                colMapping = GetGeneMapping(oConn, bLong)
            End Using
            lOldGenes = Enumerable.Range(1, colMapping.Count).Where(Function(n) Not anDelete.ContainsValue(n)).ToList()
            lOldGenes.AddRange(From oInput In colNewInputs.Values Where oInput.mnSignal <> If(bLong, enuAISignalType.enuShort, enuAISignalType.enuLong) Select 0)
            If lOldGenes.Count <> colMapping.Count OrElse lOldGenes.Contains(0) Then RemapGenes(bLong, lOldGenes.ToArray())

            If colGenes IsNot Nothing Then
                Using oConn As CADOConnection = OpenKB()
                    For Each nNumber As Integer In colMapping.Keys.Where(Function(n) anDelete.ContainsValue(colMapping(n)))
                        ' A gene of both sides stays on the other one
                        oConn.ExecuteNonQuery("UPDATE [" & SQLFixup(msName & GENES_TABLE) & "] SET [Signal] = " & If(bLong, "2", "1") & " WHERE [Number] = " & nNumber & " AND [Signal] = 0")
                        oConn.ExecuteNonQuery("DELETE FROM [" & SQLFixup(msName & GENES_TABLE) & "] WHERE [Number] = " & nNumber & " AND [Signal] = " & If(bLong, "1", "2"))
                    Next
                End Using
            End If
        Next

        If colNewInputs.Count > 0 Then CInputTracking.SaveServerInputs(msPath, msName, colNewInputs)
        If colGenes Is Nothing OrElse colNewInputs.Count = 0 Then Exit Sub
        Using oConn As CADOConnection = OpenKB()
            Dim oMax As Object = oConn.ExecuteScalar("SELECT MAX([Number]) FROM [" & SQLFixup(msName & GENES_TABLE) & "]")
            Dim nNumber As Integer = If(IsDBNull(oMax) OrElse oMax Is Nothing, 0, CInt(oMax))
            For Each oInput As CInputTracking In colNewInputs.Values
                nNumber += 1
                Dim asColumns As New List(Of String) From {"Number", "Measurement", "Symbol", "Timeframe", "Dynamic", "Tolerance", "Signal", "Req",
                                                           "PreserveGeneLong", "PreserveGeneShort", "FrequencyDomain", "FDFormula", "FDParent", "Type", "DisabledLong", "DisabledShort"}
                Dim aoValues As New List(Of Object) From {nNumber, oInput.msInput, oInput.msInputSymbol, 0, False, 0, CInt(oInput.mnSignal), False,
                                                          False, False, False, "", 0, CInt(oInput.mnInputType), False, False}
                For Each sStat As String In New String() {"Iterations", "Used", "Removed", "DeltaFitness", "StDev", "DeltaPPT", "StdevPPT", "DeltaHR", "StdevHR", "DeltaEC", "StdevEC"}
                    asColumns.AddRange({sStat & "Long", sStat & "Short"})
                    aoValues.AddRange({0, 0})
                Next
                InsertRow(oConn, msName & GENES_TABLE, asColumns, aoValues)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' An input's signal changed from nSignalOld to nSignalNew (its rules and grid values were
    ''' cleared by the caller): it leaves the knowledge base of a side it no longer trades and joins
    ''' that of a side it now trades, in the place its Number gives it among the side's genes.
    ''' </summary>
    Public Sub ChangeGeneSignal(ByVal nInput As Integer, ByVal tInput As TypeInput, ByVal nSignalOld As enuAISignalType,
                                ByVal nSignalNew As enuAISignalType, ByVal dCutoffDate As Date)
        Dim colMapping As SortedList(Of Integer, Integer)
        Dim lOldGenes As List(Of Integer)

        For Each bLong As Boolean In New Boolean() {True, False}
            Dim nOther As enuAISignalType = If(bLong, enuAISignalType.enuShort, enuAISignalType.enuLong)
            If (nSignalOld <> nOther) = (nSignalNew <> nOther) Then Continue For
            Using oConn As CADOConnection = OpenKB()
                colMapping = GetGeneMapping(oConn, bLong)
            End Using
            lOldGenes = Enumerable.Range(1, colMapping.Count).ToList()
            If nSignalNew = nOther Then
                If colMapping.ContainsKey(nInput) Then lOldGenes.Remove(colMapping(nInput))
            Else
                lOldGenes.Insert(colMapping.Keys.Where(Function(n) n < nInput).Count(), 0)
            End If
            RemapGenes(bLong, lOldGenes.ToArray())
        Next
    End Sub

    ''' <summary>
    ''' Auto inputs: for each side it runs, the server's inputs join the tracking table, the inputs
    ''' to try next are taken from it (AutoInputsNumInputReplacement, the ExploratoryPercent share
    ''' drawn at random, checked to compile through delValidateInput), and the side's genes past
    ''' AutoInputsMaxInputs make room for them: those that added least to the fitness go first
    ''' (with DeleteByUsedStatistic those used least); required and preserved genes stay.
    ''' </summary>
    Public Sub DoAutoInputs(ByVal colGenes As Collection, ByVal delValidateInput As CInputTracking.DelegateValidateInput)
        Dim nExploration As Integer = CInt(mnAutoInputsNumInputReplacement * mfAutoInputs_ExploratoryPercent)
        Dim colNew As SortedList(Of String, CInputTracking)
        Dim colMapping As SortedList(Of Integer, Integer)
        Dim anDelete As New SortedList(Of Integer, Integer)

        For Each bLong As Boolean In New Boolean() {True, False}
            If mnRunFor = If(bLong, enuRunFor.enuShorts, enuRunFor.enuLongs) Then Continue For
            If CGAServer.NCLubServerEnabled() Then CInputTracking.SaveServerInputs(msPath, msName, CGAServer.DownloadInputs(mnAutoInputs_DownloadTable, bLong))
            colNew = CInputTracking.GetInputsToTry(msPath, msName, bLong, colGenes, mnFitnessType, mnAutoInputsNumInputReplacement - nExploration, nExploration, delValidateInput)
            If colNew.Count = 0 Then Continue For

            Using oConn As CADOConnection = OpenKB()
                colMapping = GetGeneMapping(oConn, bLong)
            End Using
            anDelete.Clear()
            For Each tGene As TypeInput In (From t As TypeInput In colGenes
                                            Where t.nSignal <> If(bLong, enuAISignalType.enuShort, enuAISignalType.enuLong) AndAlso Not t.bRequired AndAlso
                                                  Not If(bLong, t.bPreserveLong, t.bPreserveShort) AndAlso colMapping.ContainsKey(t.nNumber)
                                            Order By If(mbAutoInputs_DeleteByUsedStatistic, CDbl(If(bLong, t.nUsedLong, t.nUsedShort)), If(bLong, t.dDeltaFitnessLong, t.dDeltaFitnessShort))).
                                            Take(CountInputs(colGenes, bLong) + colNew.Count - mnAutoInputsMaxInputs)
                anDelete.Add(colMapping(tGene.nNumber), colMapping(tGene.nNumber))
            Next
            DeleteRules(bLong, anDelete)
            ReplaceInputs(colNew, colGenes, -1, -1, 0, If(bLong, anDelete, New SortedList(Of Integer, Integer)), If(bLong, New SortedList(Of Integer, Integer), anDelete), Now)
        Next
    End Sub

    ''' <summary>
    ''' A side's genes in a new order: anOldGene(n) is the rules column the gene n + 1 had, 0 for a
    ''' gene new to the side (don't care, -1, in every rule; no grid bounds until it is trained). The
    ''' rules, grid, statistics and disabled-genes tables follow; the samples, whose columns are the
    ''' genes, are dropped (the next run collects them again).
    ''' </summary>
    Private Sub RemapGenes(ByVal bLong As Boolean, ByVal anOldGene() As Integer)
        Dim sRules As String = msName & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)
        Dim colNew As New Dictionary(Of Integer, Integer)
        Dim adtRules As New List(Of DataTable)
        Dim acolRows As New List(Of Dictionary(Of String, DataRow))
        Dim nGenes As Integer = anOldGene.Length
        Dim KeyOf = Function(dr As DataRow) CStr(dr("ID")) & If(mbDynamic, "|" & CDate(dr("Date")).ToString("o"), "")

        For n As Integer = 0 To nGenes - 1
            If anOldGene(n) > 0 Then colNew(anOldGene(n)) = n + 1
        Next
        Using oConn As CADOConnection = OpenKB()
            RenumberRows(oConn, msName & If(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE), "ID", colNew)
            RenumberRows(oConn, msName & If(bLong, LONG_STATS_TABLE, SHORT_STATS_TABLE), "Gene", colNew)
            RenumberRows(oConn, msName & If(bLong, LONG_DISABLEDGENES_TABLE, SHORT_DISABLEDGENES_TABLE), "Gene", colNew)
            Do While oConn.TableExists(sRules & If(adtRules.Count > 0, (adtRules.Count + 1).ToString, ""))
                adtRules.Add(oConn.GetDataTable("SELECT * FROM [" & SQLFixup(sRules & If(adtRules.Count > 0, (adtRules.Count + 1).ToString, "")) & "]", sRules))
                acolRows.Add(adtRules.Last.Rows.Cast(Of DataRow).ToDictionary(KeyOf))
            Loop
        End Using
        DeleteSamples()
        If adtRules.Count = 0 Then Exit Sub

        CreateRulesTable(bLong, nGenes, True)
        Using oConn As CADOConnection = OpenKB()
            For Each dr As DataRow In adtRules(0).Rows
                Dim sKey As String = KeyOf(dr)
                Dim aoGenes() As Object = anOldGene.Select(Function(nOld) If(nOld = 0, CObj(-1), acolRows((nOld - 1) \ MAX_GENES_PER_TABLE)(sKey)("Gene" & nOld))).ToArray()
                For nTable As Integer = 1 To Math.Max(1, (nGenes + MAX_GENES_PER_TABLE - 1) \ MAX_GENES_PER_TABLE)
                    Dim asColumns As New List(Of String)
                    Dim aoValues As New List(Of Object)
                    For Each oCol As DataColumn In adtRules(0).Columns
                        If oCol.ColumnName.StartsWith("Gene") OrElse (nTable > 1 AndAlso oCol.ColumnName <> "ID" AndAlso oCol.ColumnName <> "Date") Then Continue For
                        asColumns.Add(oCol.ColumnName) : aoValues.Add(dr(oCol))
                    Next
                    For nGene As Integer = (nTable - 1) * MAX_GENES_PER_TABLE To Math.Min(nGenes, nTable * MAX_GENES_PER_TABLE) - 1
                        asColumns.Add("Gene" & (nGene + 1)) : aoValues.Add(aoGenes(nGene))
                    Next
                    InsertRow(oConn, sRules & If(nTable > 1, nTable.ToString, ""), asColumns, aoValues)
                Next
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Gives each row of a table keyed by gene the gene's new number; the rows of genes not in
    ''' colNew go.
    ''' </summary>
    Private Sub RenumberRows(ByVal oConn As CADOConnection, ByVal sTable As String, ByVal sKey As String, ByVal colNew As Dictionary(Of Integer, Integer))
        If Not oConn.TableExists(sTable) Then Exit Sub
        Using dt As DataTable = oConn.GetDataTable("SELECT * FROM [" & SQLFixup(sTable) & "]", sTable)
            oConn.ExecuteNonQuery("DELETE FROM [" & SQLFixup(sTable) & "]")
            For Each dr As DataRow In dt.Rows
                If Not colNew.ContainsKey(CInt(dr(sKey))) Then Continue For
                dr(sKey) = colNew(CInt(dr(sKey)))
                InsertRow(oConn, sTable, (From c As DataColumn In dt.Columns Select c.ColumnName).ToList(), dr.ItemArray.ToList())
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Inserts one row.
    ''' </summary>
    Private Shared Sub InsertRow(ByVal oConn As CADOConnection, ByVal sTable As String, ByVal asColumns As List(Of String), ByVal aoValues As List(Of Object))
        Using oCmd As New OleDbCommand("INSERT INTO [" & SQLFixup(sTable) & "] ([" & String.Join("], [", asColumns) & "])" &
                                       " VALUES (" & String.Join(", ", Enumerable.Repeat("?", aoValues.Count)) & ")", oConn.Connection)
            For Each o As Object In aoValues
                oCmd.Parameters.AddWithValue("?", o)
            Next
            oCmd.ExecuteNonQuery()
        End Using
    End Sub

#End Region

End Class
