' Upgrades the per-strategy tables of this signal block, step by step, to newer layouts, each
' table's name being msUniqueID plus a suffix, and holds the symbol-filter settings structure and
' the enums the upgrades rely on. Each ConvertFrom step works on one open CADOConnection, and most
' first probe with TableExists or FieldExists so that a repeated run leaves an upgraded table
' alone. Several steps delete the genetic algorithm samples and clear mbDataCollectionComplete, so
' data must be collected again after the new columns, which start at zero, are added. enuMAType's
' order is part of the stored data, since its integer values are written to and read back from the
' parameters table.
Imports System.IO
Imports PelviLix.modGlobals
Imports PelviLix.modStrategyUtils
Imports PelviLix.modDBUtils
Imports PelviLix.modFileUtils
Imports PelviLix.modAppUtils
Imports PelviLix.modStringUtils
Imports PelviLix.modNumberUtils
Imports PelviLix.modColorUtils
Imports PelviLix.modDateTimeUtils
Imports PelviLix.modArrayUtils
Imports PelviLix.modFinanceUtils
Imports CallaRo.modGlobals
Imports DaldeVex
Imports PelviLix
Imports NSIndicators

Partial Public Class CBlockGASignals
    Inherits CallaRo.CStrategyBlockBase

#Region "Conversion Code"

    ''' <summary>
    ''' Adds three NOT NULL columns to the long and short rules tables and fills them with 0.
    ''' AvgBarsInTrade alone is tested as the marker for all three, so a table that has it is taken
    ''' as already upgraded.
    ''' </summary>
    Private Sub ConvertFrom2004R2to2004R5(ByVal oConn As CADOConnection)
        Dim sTable As String

        sTable = msUniqueID & "_Rules-L"
        If oConn.TableExists(sTable) Then
            If oConn.FieldExists(sTable, "AvgBarsInTrade") = False Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [AvgBarsInTrade] FLOAT NOT NULL, [MaxExcursion] FLOAT NOT NULL, [NumActiveGenes] INT NOT NULL")
                ' The columns are NOT NULL, so every existing row is set explicitly to 0 right
                ' after ALTER TABLE adds them.
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [AvgBarsInTrade]=0, [MaxExcursion]=0, [NumActiveGenes]=0")
            End If
        End If

        sTable = msUniqueID & "_Rules-S"
        If oConn.TableExists(sTable) Then
            If oConn.FieldExists(sTable, "AvgBarsInTrade") = False Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [AvgBarsInTrade] FLOAT NOT NULL, [MaxExcursion] FLOAT NOT NULL, [NumActiveGenes] INT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [AvgBarsInTrade]=0, [MaxExcursion]=0, [NumActiveGenes]=0")
            End If
        End If

        ' Existing samples lack the new columns' meaning, so they are discarded and the collection
        ' flag reset to force fresh data collection.
        moGeneticAlgorithm.DeleteSamples()
        mbDataCollectionComplete = False
    End Sub

    ''' <summary>
    ''' Folds the four typed moving-average measurements into one 'Moving Average' measurement that
    ''' carries its type as a parameter, then renames three data measurements by dropping the word
    ''' 'Indicator'.
    ''' </summary>
    Private Sub ConvertFrom2004R5to2005R1(ByVal oConn As CADOConnection)
        Dim dtData As DataTable
        Dim sSQL As String
        Dim nType As Integer, i As Integer
        Dim sMeasurement As String, sNewMeasurement As String
        ' avsOldMeasurements and anNewTypes are parallel: index 1, "Moving Average (Simple)", maps
        ' to enuSimple, whose stored value is 1.
        Dim avsOldMeasurements() As String = {"Moving Average (Exponential)", "Moving Average (Simple)", "Moving Average (Triangular)", "Moving Average (Weighted)"}
        Dim anNewTypes() As enuMAType = {enuMAType.enuExponential, enuMAType.enuSimple, enuMAType.enuTriangular, enuMAType.enuWeighted}
        Dim avsOldDataMeasurements() As String = {"Highest High Price Indicator", "Highest Volume Indicator", "Lowest Low Price Indicator"}
        Dim avsNewDataMeasurements() As String = {"Highest High Price", "Highest Volume", "Lowest Low Price"}
        Dim nNewType As enuMAType
        Dim sParameters As String, sMeasurements As String
        Dim sName As String

        sMeasurements = msUniqueID & "_Measurements"
        sParameters = msUniqueID & "_Parameters"
        For nType = 0 To avsOldMeasurements.Length - 1
            sSQL = "SELECT * FROM [" & sMeasurements & "] WHERE Measurement='" & SQLFixup(avsOldMeasurements(nType)) & "'"
            dtData = oConn.GetDataTable(sSQL, sMeasurements)
            If dtData.Rows.Count > 0 Then
                For i = 0 To dtData.Rows.Count - 1
                    sName = CStr(dtData.Rows(i).Item("Name"))

                    ' The existing Periods parameter moves to position 1 so that the new Type
                    ' parameter can take position 0.
                    sSQL = "UPDATE [" & sParameters & "] SET Parameter = 1 WHERE Name='" & SQLFixup(sName) & "' AND ParameterName='Periods'"
                    oConn.ExecuteNonQuery(sSQL)

                    nNewType = anNewTypes(nType)
                    ' The enum value is stored as a number; for "Moving Average (Weighted)" the
                    ' row gets Value 3.
                    sSQL = "INSERT INTO [" & sParameters & "] ([Name], [Parameter], [ParameterName], [Value]) VALUES ('" & SQLFixup(sName) & "', 0, '" & SQLFixup("Type") & "', " & NumericToUS(CInt(nNewType)) & ")"
                    oConn.ExecuteNonQuery(sSQL)
                Next i

                ' The rename happens only after every matching row's parameters are rewritten,
                ' because the SELECT above finds rows by their old name.
                sSQL = "UPDATE [" & sMeasurements & "] SET Measurement = 'Moving Average' WHERE Measurement='" & SQLFixup(avsOldMeasurements(nType)) & "'"
                oConn.ExecuteNonQuery(sSQL)
            End If
        Next nType

        For nType = 0 To avsOldDataMeasurements.Length - 1
            sSQL = "SELECT * FROM [" & sMeasurements & "] WHERE Measurement='" & SQLFixup(avsOldDataMeasurements(nType)) & "'"
            dtData = oConn.GetDataTable(sSQL, sMeasurements)
            If dtData.Rows.Count > 0 Then
                For i = 0 To dtData.Rows.Count - 1
                    sMeasurement = SQLFixup(avsOldDataMeasurements(nType))
                    sNewMeasurement = SQLFixup(avsNewDataMeasurements(nType))
                    ' One UPDATE renames every row with the old name, so once the first pass of
                    ' the inner loop runs, later passes match no rows.
                    sSQL = "UPDATE [" & sMeasurements & "] SET [" & _
                        sMeasurements & "].[Measurement] = '" & sNewMeasurement & "' WHERE ((([" & sMeasurements & "].[Measurement])='" & _
                        sMeasurement & "'));"
                    oConn.ExecuteNonQuery(sSQL)
                Next i
            End If
        Next nType
    End Sub

    ''' <summary>
    ''' Splits the single grid table into a long copy and a short copy, gives each a primary key and
    ''' NOT NULL column types, then drops the original.
    ''' </summary>
    Private Sub ConvertFrom2005R1to2005R2(ByVal oConn As CADOConnection, ByVal oIni As CIni)
        Dim sTable As String
        Dim sTableL As String
        Dim sTableS As String
        Dim sSQL As String
        Dim nNumBounds As Short
        Dim nType As Short

        sTable = msUniqueID & "_Grid"
        sTableL = msUniqueID & "_Grid-L"
        sTableS = msUniqueID & "_Grid-S"

        moGeneticAlgorithm.DeleteSamples()

        ' The number of Bound columns follows from the Discretization setting: with the default 8,
        ' nNumBounds is 6 and the loops below alter Bound0 through Bound6, seven columns.
        nNumBounds = CShort(oIni.LoadData("GASettings", "Discretization", 8) - 2)
        If oConn.TableExists(sTable) Then
            ' SELECT INTO copies the rows but not the key or NOT NULL constraints, which is why
            ' the ALTER statements that follow add them again.
            sSQL = "SELECT * INTO [" & sTableL & "] FROM [" & sTable & "]"
            oConn.ExecuteNonQuery(sSQL)

            sSQL = "ALTER TABLE [" & sTableL & "] ADD PRIMARY KEY ([ID])"
            oConn.ExecuteNonQuery(sSQL)

            sSQL = "ALTER TABLE [" & sTableL & "] ALTER [ID] INT NOT NULL"
            oConn.ExecuteNonQuery(sSQL)

            sSQL = "ALTER TABLE [" & sTableL & "] ALTER [Type] INT NOT NULL"
            oConn.ExecuteNonQuery(sSQL)

            For nType = 0 To nNumBounds
                sSQL = "ALTER TABLE [" & sTableL & "] ALTER [Bound" & CStr(nType) & "] FLOAT NOT NULL"
                oConn.ExecuteNonQuery(sSQL)
            Next nType

            sSQL = "SELECT * INTO [" & sTableS & "] FROM [" & sTable & "]"
            oConn.ExecuteNonQuery(sSQL)

            sSQL = "ALTER TABLE [" & sTableS & "] ADD PRIMARY KEY ([ID])"
            oConn.ExecuteNonQuery(sSQL)

            sSQL = "ALTER TABLE [" & sTableS & "] ALTER [ID] INT NOT NULL"
            oConn.ExecuteNonQuery(sSQL)

            sSQL = "ALTER TABLE [" & sTableS & "] ALTER [Type] INT NOT NULL"
            oConn.ExecuteNonQuery(sSQL)

            For nType = 0 To nNumBounds
                sSQL = "ALTER TABLE [" & sTableS & "] ALTER [Bound" & CStr(nType) & "] FLOAT NOT NULL"
                oConn.ExecuteNonQuery(sSQL)
            Next nType

            ' The source table is dropped only after both copies are made, since each SELECT INTO
            ' reads from it.
            sSQL = "DROP TABLE [" & sTable & "]"
            oConn.ExecuteNonQuery(sSQL)
        End If
    End Sub

    ''' <summary>
    ''' Reverses the moving-average folding: each 'Moving Average' measurement gets back its typed
    ''' name, its Type parameter is removed and Periods returns to position 0.
    ''' </summary>
    Private Sub ConvertFrom2005R2to2005R2E(ByVal oConn As CADOConnection)
        Dim dtMeasurements As DataTable
        Dim sSQL As String
        Dim sName As String, sParameters As String
        Dim avsOldMeasurements() As String = {"Moving Average (Exponential)", "Moving Average (Simple)", "Moving Average (Triangular)", "Moving Average (Weighted)"}
        Dim sMeasurements As String, dtParameters As DataTable
        Dim nType As Integer

        sMeasurements = msUniqueID & "_Measurements"
        sParameters = msUniqueID & "_Parameters"

        If oConn.TableExists(sMeasurements) Then
            sSQL = "SELECT * FROM [" & sMeasurements & "] WHERE [Measurement]='Moving Average'"
            dtMeasurements = oConn.GetDataTable(sSQL, sMeasurements)
            If dtMeasurements.Rows.Count > 0 Then
                Dim i As Integer
                For i = 0 To dtMeasurements.Rows.Count - 1
                    sName = CStr(dtMeasurements.Rows(i).Item("Name"))

                    sSQL = "SELECT * FROM [" & sParameters & "] WHERE [Name] = '" & SQLFixup(sName) & "' AND ParameterName = 'Type'"
                    dtParameters = oConn.GetDataTable(sSQL, sParameters)
                    If dtParameters.Rows.Count > 0 Then
                        ' Only the first Type row is read; its value indexes avsOldMeasurements,
                        ' so Type 2 becomes "Moving Average (Triangular)" and a value outside 0 to
                        ' 3 raises an index error.
                        nType = CInt(dtParameters.Rows(0).Item("Value"))

                        sSQL = "DELETE * FROM [" & sParameters & "] WHERE [Name] = '" & _
                            SQLFixup(sName) & "' AND [ParameterName] = 'Type'"
                        oConn.ExecuteNonQuery(sSQL)

                        sSQL = "UPDATE [" & sParameters & "] SET Parameter = 0 WHERE Name='" & SQLFixup(sName) & "' AND ParameterName='Periods'"
                        oConn.ExecuteNonQuery(sSQL)

                        sSQL = "UPDATE [" & sMeasurements & "] SET [Measurement] = '" & SQLFixup(avsOldMeasurements(nType)) & "' WHERE Name='" & SQLFixup(sName) & "'"
                        oConn.ExecuteNonQuery(sSQL)
                    End If
                Next i
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a SignalType column, set to 0, to the data table when it is missing, then discards
    ''' samples so data is collected again.
    ''' </summary>
    Private Sub ConvertFrom2005R2Eto2005R3(ByVal oConn As CADOConnection)
        Dim sTable As String

        sTable = msUniqueID & "_Data"
        If oConn.TableExists(sTable) Then
            If oConn.FieldExists(sTable, "SignalType") = False Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [SignalType] INT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [SignalType]=0")
            End If
        End If

        moGeneticAlgorithm.DeleteSamples()
        mbDataCollectionComplete = False
    End Sub

    ''' <summary>
    ''' Ensures the genes and system parameters tables exist before handing the database, ID and
    ''' strategy path to modAIUtils.ConvertToOT2006, then resets the samples and collection flag.
    ''' </summary>
    Private Sub ConvertFrom2005R3to2006R1(ByVal oConn As CADOConnection, ByVal oIni As CIni)
        If oConn.TableExists(msUniqueID & GENES_TABLE) = False Then
            CreateGAGenesTable2006(oConn)
        End If

        If oConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) = False Then
            CreateSystemParamsTable(oConn, SYSTEMPARAMS_TABLE)
        End If

        modAIUtils.ConvertToOT2006(oConn, msUniqueID, True, msStrategyPath)

        moGeneticAlgorithm.DeleteSamples()
        mbDataCollectionComplete = False
    End Sub

    ''' <summary>
    ''' Adds disable flags and iteration counts to the genes table, each guarded by FieldExists so
    ''' that a rerun adds nothing twice.
    ''' </summary>
    Private Sub ConvertFrom2006R1to2006R2E(ByVal oConn As CADOConnection)
        Dim sTable As String
        Dim nIterations As Integer
        Dim sTableInfo As String
        Dim oGA As New CGeneticAlgorithm

        ' The helper GA is pointed at this strategy's path and ID so that GetNoOfIterations reads
        ' this block's own counts.
        oGA.Path = msStrategyPath
        oGA.Name = msUniqueID

        sTable = msUniqueID & GENES_TABLE
        If oConn.TableExists(sTable) Then
            If oConn.FieldExists(sTable, "DisabledLong") = False Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [DisabledLong] BIT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [DisabledLong] = False")
            End If

            If oConn.FieldExists(sTable, "DisabledShort") = False Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [DisabledShort] BIT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [DisabledShort] = False")
            End If

            If oConn.FieldExists(sTable, "IterationsLong") = False Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [IterationsLong] INT NOT NULL")

                sTableInfo = msUniqueID & "_Info-L"
                If oConn.TableExists(sTableInfo) Then
                    ' One count per direction is fetched and written to every gene row alike;
                    ' without an info table for that direction the count is 0.
                    oGA.GetNoOfIterations(True, DateTime.MinValue, nIterations)
                Else
                    nIterations = 0
                End If

                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [IterationsLong] = " & CStr(nIterations))
            End If

            If oConn.FieldExists(sTable, "IterationsShort") = False Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [IterationsShort] INT NOT NULL")
                sTableInfo = msUniqueID & "_Info-S"
                If oConn.TableExists(sTableInfo) Then
                    oGA.GetNoOfIterations(False, DateTime.MinValue, nIterations)
                Else
                    nIterations = 0
                End If

                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [IterationsShort] = " & CStr(nIterations))
            End If
        End If

        oGA = Nothing
    End Sub

    ''' <summary>
    ''' Replaces RewardRisk with WildersRisk and MaxExcursion with Excursion, and adds SNR columns,
    ''' in the data and rules tables. The old values are not carried over: each new column starts at
    ''' 0 before the old one is dropped.
    ''' </summary>
    Private Sub ConvertFrom2006R2Eto2006R5C(ByVal oConn As CADOConnection)
        Dim sTable As String

        sTable = msUniqueID & "_Data"
        If oConn.TableExists(sTable) Then
            ' Here the test is on the old column being present, so once it is dropped a rerun
            ' skips the replacement.
            If oConn.FieldExists(sTable, "RewardRiskLong") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [WildersRiskLong] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [WildersRiskLong] = 0")
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP [RewardRiskLong]")
            End If

            If oConn.FieldExists(sTable, "RewardRiskShort") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [WildersRiskShort] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [WildersRiskShort] = 0")
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP [RewardRiskShort]")
            End If

            If oConn.FieldExists(sTable, "SNRLong") = False Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [SNRLong] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [SNRLong] = 0")
            End If

            If oConn.FieldExists(sTable, "SNRShort") = False Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [SNRShort] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [SNRShort] = 0")
            End If
        End If

        sTable = msUniqueID & "_Rules-L"
        If oConn.TableExists(sTable) Then
            If oConn.FieldExists(sTable, "RewardRisk") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [WildersRisk] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [WildersRisk] = 0")
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP [RewardRisk]")
            End If

            If oConn.FieldExists(sTable, "MaxExcursion") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Excursion] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Excursion] = 0")
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP [MaxExcursion]")
            End If

            If oConn.FieldExists(sTable, "SNR") = False Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [SNR] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [SNR] = 0")
            End If
        End If

        sTable = msUniqueID & "_Rules-S"
        If oConn.TableExists(sTable) Then
            If oConn.FieldExists(sTable, "RewardRisk") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [WildersRisk] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [WildersRisk] = 0")
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP [RewardRisk]")
            End If

            If oConn.FieldExists(sTable, "MaxExcursion") Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [Excursion] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Excursion] = 0")
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP [MaxExcursion]")
            End If

            If oConn.FieldExists(sTable, "SNR") = False Then
                oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [SNR] FLOAT NOT NULL")
                oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [SNR] = 0")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds long and short VBA target columns, set to 0, to the data table. Unlike the other steps,
    ''' no FieldExists check guards them, so this step expects a data table without these columns.
    ''' </summary>
    Private Sub ConvertFrom2007R3Ato2008R2C(ByVal oConn As CADOConnection)
        Dim sTable As String

        sTable = msUniqueID & "_Data"
        If oConn.TableExists(sTable) Then
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [VBATargetLong] FLOAT NOT NULL")
            oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [VBATargetLong] = 0")
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [VBATargetShort] FLOAT NOT NULL")
            oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [VBATargetShort] = 0")
        End If
    End Sub
    ''' <summary>
    ''' Creates the genes table with Number as primary key. It already has the disable and iteration
    ''' columns, so ConvertFrom2006R1to2006R2E finds them and adds nothing to a table made here.
    ''' </summary>
    Private Sub CreateGAGenesTable2006(ByVal oConn As CADOConnection)
        Dim sSQL As String

        sSQL = "CREATE TABLE [" & msUniqueID & "_GAGenes] (" & _
            "[Number]             INT NOT NULL, " & _
            "[Measurement]         TEXT(255) NOT NULL, " & _
            "[Symbol]              TEXT(255) NOT NULL, " & _
            "[Tolerance]           INT NOT NULL, " & _
            "[Signal]              INT NOT NULL, " & _
            "[Type]                INT NOT NULL, " & _
            "[DisabledLong]        BIT NOT NULL, " & _
            "[DisabledShort]       BIT NOT NULL, " & _
            "[IterationsLong]      INT NOT NULL, " & _
            "[IterationsShort]     INT NOT NULL, " & _
            "Primary Key ([Number]))"

        oConn.ExecuteNonQuery(sSQL)
    End Sub

#End Region

    ''' <summary>
    ''' Symbol filter settings kept in one INI section: the filter mode, a commodity group and an
    ''' explicit list whose length is stored alongside it.
    ''' </summary>
    Public Structure TypeSymbolFilter
        Public nFilter As enuSymbolFilter
        Public sCommodityGroup As String
        Public asCommodities() As String
        Public nNumCommodities As Integer

        Friend Sub Load(ByVal oIni As CIni, ByVal sSection As String)
            ' A missing key gives 0, which is enuSymbolFilterAll.
            nFilter = CType(oIni.LoadData(sSection, "SymbolFilter", 0), enuSymbolFilter)
            sCommodityGroup = oIni.LoadData(sSection, "CommodityGroup", "")
            nNumCommodities = oIni.LoadData(sSection, "NumCommodities", 0)
            ' With a count of 0 the bounds are 0 To -1, giving an empty array, so the loop and the
            ' sort do nothing.
            ReDim asCommodities(0 To nNumCommodities - 1)
            Dim i As Integer
            For i = 0 To nNumCommodities - 1
                ' Entries are trimmed and upper-cased; the key spelling must match the one Save
                ' uses or saved entries load as empty strings.
                asCommodities(i) = oIni.LoadData(sSection, "Commoditiy_" & i.ToString, "").Trim.ToUpper
            Next i
            ' The list is sorted after loading, so its order in memory can differ from the order
            ' in the file, and a later Save writes it back sorted.
            Array.Sort(asCommodities)
        End Sub

        ''' <summary>
        ''' Writes nNumCommodities entries, so the array must hold at least that many items or
        ''' indexing fails.
        ''' </summary>
        Friend Sub Save(ByVal oIni As CIni, ByVal sSection As String)
            oIni.SaveData(sSection, "SymbolFilter", CInt(nFilter))
            oIni.SaveData(sSection, "CommodityGroup", sCommodityGroup)
            oIni.SaveData(sSection, "NumCommodities", nNumCommodities)
            Dim i As Integer
            For i = 0 To nNumCommodities - 1
                oIni.SaveData(sSection, "Commoditiy_" & i.ToString, asCommodities(i))
            Next i
        End Sub
    End Structure

    ''' <summary>
    ''' The order sets the stored values 0 to 3, which must keep matching avsOldMeasurements in both
    ''' moving-average conversions.
    ''' </summary>
    Private Enum enuMAType
        enuExponential
        enuSimple
        enuTriangular
        enuWeighted
    End Enum

    Public Enum enuSymbolFilter
        enuSymbolFilterAll
        enuSymbolFilterCommodityGroup
        enuSymbolFilterSymbolList
    End Enum

    ''' <summary>
    ''' enuCANDefault is an alias of enuCustom (0); enuLow, enuMedium and enuHigh follow as 1, 2 and
    ''' 3.
    ''' </summary>
    Friend Enum enuCannedAccuracy
        enuCustom
        enuCANDefault = enuCustom
        enuLow
        enuMedium
        enuHigh
    End Enum

End Class
