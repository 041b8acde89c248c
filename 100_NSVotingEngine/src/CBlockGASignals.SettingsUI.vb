' Handles the settings dialog and stored data for a genetic-algorithm signal block.
' InitializeSettingsUI saves a snapshot of the current settings in moIniUIIni and builds a working
' CGeneticAlgorithm and form. TerminateSettingsUI must run after it, because it compares a fresh
' snapshot against moIniUIIni to decide whether the block is dirty. DeleteSettings drops the
' block's tables from a Jet database, then deletes results and scripts. SetTimeFrames and
' GetParameterList publish the block's timeframes and tunable parameter names.
Option Strict On

Imports CallaRo.NSConstants
Imports CallaRo.NSEnums
Imports CallaRo.CBaseUtils
Imports CallaRo.NSInterface

Imports PrilaVikStoreAPI.CDS
Imports PrilaVikStoreAPI.CDS.enuAggregateTypes
Imports PrilaVikStoreAPI.CDS.clsDataStore
Imports PrilaVikStoreAPI.CDS.enuSort
Imports PrilaVikStoreAPI.CDS.enuProcType

Imports PelviLix.modUtilityMain
Imports CallaRo.CDBLookup
Imports PelviLix.CDBLookupFactory

Imports NSIndicators.CIndicator
Imports NSIndicators.CAbstractIndicators
Imports NSIndicators.modIndProcessing
Imports NSIndicators.CIndicators

Imports System.Data
Imports PelviLix
Imports PelviLix.CPeriod
Imports DaldeVex
Imports CallaRo

Imports PelviLix.CError
Imports EvmeRen
Imports NorriVo
Imports NorriVo.CStopBase
Imports NorriVo.CStopNBar
Imports NorriVo.CStopNPP
Imports NorriVo.CStopAIArbitrage
Imports DaldeVex.CGenes
Imports DaldeVex.CGeneOptimizer
Imports DaldeVex.CGene

Partial Public Class CBlockGASignals
    Inherits CStrategyBlockBase

    ''' <summary>
    ''' Suffixes appended to msUniqueID to name this block's tables, so an ID of "B1" gives
    ''' "B1_GAGenes". The DROP statements in DeleteSettings write these suffixes out literally, so a
    ''' rename must change both places.
    ''' </summary>
    Private Const GENES_TABLE As String = "_GAGenes"
    Private Const FILTERS_TABLE As String = "_DataFilters"
    Private Const SYSTEMPARAMS_TABLE As String = "_SystemParams"
    Private Const FILTERSPARAMS_TABLE As String = "_FilterParams"

    'Strategy Path
    Private t As Boolean
    ' The settings as the settings UI opened; the form edits the stops in place before OK.
    Private moIniUIIni As CIni

    ''' <summary>
    ''' Builds the form and a working GA and returns them through the ByRef arguments. The only path
    ''' returns True. The form is left open for the caller, who must later pass both objects to
    ''' TerminateSettingsUI.
    ''' </summary>
    Private Function InitializeSettingsUI(ByVal sPath As String, _
                                          ByVal delAddParam As DelegateAddStrategyFinderParameter, _
                                          ByVal delAddBlock As DelegateAddStrategyMakerBlock, _
                                    ByRef oGA As CGeneticAlgorithm, _
                                    ByRef oFrm As frmBlockGA) As Boolean


        Dim oIniSettings As New CIni

        'Create new Settings Form
        oFrm = New frmBlockGA

        mdelAddParam = delAddParam
        oFrm.BlockReadOnly = MyBase.BlockReadOnly

        ' This snapshot stays in moIniUIIni so that TerminateSettingsUI can later tell whether
        ' anything changed while the dialog was open.
        SaveINISettings(oIniSettings)
        moIniUIIni = oIniSettings

        ' The form works on this new GA object, built from the block's genes and strategy path,
        ' rather than on moGeneticAlgorithm. InitGA applies the snapshot settings to it.
        oGA = New CGeneticAlgorithm(MyBase.msUniqueID, moGeneticAlgorithm.Genes, msStrategyPath)
        InitGA(oIniSettings, oGA)
        ' Gives the form a separate array holding the same elements. Edited values come back into
        ' matCannedSettings through GetValues. An empty source gives ReDim(-1), which is a
        ' zero-length array.
        Dim tCannedSettings() As CGeneticAlgorithm.TypeGALookup
        ReDim tCannedSettings(matCannedSettings.Length - 1)
        matCannedSettings.CopyTo(tCannedSettings, 0)

        Dim sStrategyName As String

        sStrategyName = System.IO.Path.GetFileNameWithoutExtension(sPath)

        ' With the file "MyStrat" and the ID "B1", the text passed to ScriptNameFix is
        ' "MyStrat_B1_". TerminateSettingsUI builds its script names from this root.
        msVBARootName = CALMEVIA.CIDE.ScriptNameFix(sStrategyName & "_" & msUniqueID & "_")
        Dim delSFParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter
        ' delSFParam stays Nothing unless the caller supplied a parameter delegate, so the form
        ' only receives the base-class method when one was given.
        If delAddParam IsNot Nothing Then
            delSFParam = AddressOf MyBase.AddStrategyFinderParameters
        End If

        oFrm.Initialize(sPath, msUniqueID, mnCannedSetting, tCannedSettings, _
                        mtSymbolFilter, mcolGenes, mcolDataFilters, moStopNBar, moStopNPP, oGA, _
                        msVBARootName, msVBATargetLong, msVBATargetShort, mdSelectedDate, delSFParam)

        Return True
    End Function

    ''' <summary>
    ''' On save, pulls the form's values back into the block fields, updates the data tables and
    ''' works out whether anything changed. Whether or not it saves, it rechecks the knowledge bases
    ''' and disposes the form.
    ''' </summary>
    Private Sub TerminateSettingsUI(ByVal oGA As CGeneticAlgorithm, _
                                    ByVal oFrm As frmBlockGA, _
                                    ByVal bSaveSettings As Boolean)
        Dim sStrategyName As String
        Dim oIniSettings As New CIni

        ' Both SaveInputScripts calls share this one set, which compares names without regard to
        ' case.
        Dim hsetInputScripts As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' The name comes from msStrategyPath, not the path given to InitializeSettingsUI.
        sStrategyName = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)

        If bSaveSettings = True Then
            oFrm.GetValues(mnCannedSetting, _
                           matCannedSettings, _
                           mtSymbolFilter, _
                           mcolGenes, _
                           mcolDataFilters, _
                           moStopNBar, _
                           moStopNPP, _
                           moGeneticAlgorithm, _
                           msVBATargetLong, _
                           msVBATargetShort, _
                           mdSelectedDate)

            ' The Boolean is False for genes and True for filters. The same values appear as the
            ' second-to-last argument to SaveInputScripts.
            UpdateAIDataTables(mcolGenes, enuAIType.enuGeneticAlgorithm, False, _
                               mdtGAGenes, mdtSystemParams)
            UpdateAIDataTables(mcolDataFilters, enuAIType.enuGeneticAlgorithm, True, _
                               mdtFilters, mdtFiltersParams)

            ' A block that is already dirty stays dirty. Otherwise each check below runs only
            ' while no change has been found yet, starting with the settings snapshot compared
            ' against the one taken when the dialog opened.
            If mbDirty = False Then
                'Check to see if the indicators section has changed
                SaveINISettings(oIniSettings)
                'Check to see if the user settings have been changed
                mbDirty = moIniUIIni.CompareTo(oIniSettings) <> 0
            End If

            ' DataTable and DataSet GetChanges return Nothing when there are no added, modified or
            ' deleted rows, so any pending edit marks the block dirty.
            If mbDirty = False Then mbDirty = mdtGAGenes.GetChanges IsNot Nothing
            If mbDirty = False Then mbDirty = mdtSystemParams.GetChanges IsNot Nothing
            If mbDirty = False Then mbDirty = mdsData.GetChanges IsNot Nothing
            If mbDirty = False Then mbDirty = mdtFilters.GetChanges IsNot Nothing
            If mbDirty = False Then mbDirty = mdtFiltersParams.GetChanges IsNot Nothing
            If mbDirty = False Then mbDirty = mdsFiltersData.GetChanges IsNot Nothing

            ' Changed settings evict this block's cached GA signals for the strategy. Unchanged
            ' settings lead to a GetRules call instead.
            If mbDirty = True Then
                goGlobals.Utility.RemoveGASignalsFromCache(MyBase.msUniqueID, sStrategyName)
            Else
                GetRules(Nothing)
            End If


        End If

        ' This check runs even when the dialog was cancelled. Data collection stays marked
        ' complete only if the working GA reports an optimized knowledge base.
        If mbDataCollectionComplete = True Then
            Dim bHasTrainingSetKB As Boolean
            Dim bHasAIInputKB As Boolean
            Dim bHasOptimizedKB As Boolean
            'Check Kbs
            oGA.CheckKBs(bHasTrainingSetKB, bHasAIInputKB, bHasOptimizedKB)
            If bHasOptimizedKB = False Then
                mbDataCollectionComplete = False
            End If
        End If

        ' Gene scripts use the root plus "Gene", so "MyStrat_B1_" becomes "MyStrat_B1_Gene", and
        ' they get the long and short targets. Filter scripts use the root plus "Filter" with
        ' empty targets.
        If bSaveSettings = True Then

            'Save the scripts
            SaveInputScripts(mdtGAGenes, msVBATargetLong, msVBATargetShort, _
                              msVBARootName, msVBARootName & "Gene", sStrategyName, _
                              enuAIType.enuGeneticAlgorithm, True, False, hsetInputScripts)
            SaveInputScripts(mdtFilters, "", "", _
                              msVBARootName, msVBARootName & "Filter", sStrategyName, _
                              enuAIType.enuGeneticAlgorithm, True, True, hsetInputScripts)
        End If

        ' The form is disposed on both paths, so the caller must not touch it afterwards.
        oFrm.Dispose()
    End Sub


    ''' <summary>
    ''' Opens the Jet database at sPath and drops up to five tables named from msUniqueID, each only
    ''' if it exists. It then points moGeneticAlgorithm at that path and ID before DeleteResults
    ''' runs, and removes the block's scripts.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Const JET_OLEDB As String = "Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                    "Jet OLEDB:Engine Type=5;" & _
                                    "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                    "Jet OLEDB:Create System Database=False;" & _
                                    "Jet OLEDB:Database Locking Mode=1;" & _
                                    "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                    "Jet OLEDB:Encrypt Database=False;" & _
                                    "Jet OLEDB:Global Bulk Transactions=1;" & _
                                    "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                    "Jet OLEDB:Registry Path=;" & _
                                    "Jet OLEDB:SFP=False;" & _
                                    "Jet OLEDB:System database=;" & _
                                    "Extended Properties=;" & _
                                    "Mode=Share Deny None;" & _
                                    "Persist Security Info=False;" & _
                                    "Data Source="

        'Open Our Ado connection
        Dim oAdo As New CADOConnection(JET_OLEDB & sPath)
        ' Open sits outside the Try, so if it throws, the Finally block is never entered.
        oAdo.Open()
        Try
        'Delete the Blocks Table
        If oAdo.TableExists(msUniqueID & GENES_TABLE) Then
            oAdo.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_GAGenes]")
        End If
        If oAdo.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) Then
            oAdo.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_SystemParams]")
        End If

        If oAdo.TableExists(msUniqueID & FILTERS_TABLE) Then
            oAdo.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_DataFilters]")
        End If
        If oAdo.TableExists(msUniqueID & FILTERSPARAMS_TABLE) Then
            oAdo.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_FilterParams]")
        End If
        ' The table named exactly msUniqueID, with no suffix, is dropped last.
        If oAdo.TableExists(msUniqueID) Then oAdo.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")

        Finally
        oAdo.Close()
        oAdo.Dispose()
        oAdo = Nothing
        End Try
        moGeneticAlgorithm.Path = sPath
        moGeneticAlgorithm.Name = msUniqueID

        DeleteResults()

        'Clean Scripts
        Dim sStrategyName As String

        sStrategyName = System.IO.Path.GetFileNameWithoutExtension(sPath)

        ' Repeats the root-name formula from InitializeSettingsUI so that DeleteScriptsOfThisBlock
        ' receives a root built the same way as the one used when scripts were saved.
        msVBARootName = CALMEVIA.CIDE.ScriptNameFix(sStrategyName & "_" & msUniqueID & "_")

        CStrategyManager.DeleteScriptsOfThisBlock(sStrategyName, msVBARootName, Nothing)
    End Sub

    ''' <summary>
    ''' Replaces the timeframe list with nNumPCs periods, reading entries 0 to nNumPCs-1 from both
    ''' arrays, which must hold at least that many entries. A CPeriod instance serves as the
    ''' comparer. Adding the same period twice makes SortedList.Add throw, and nNumPCs of 0 leaves
    ''' the list empty.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim lPeriodCount As Integer
        Dim oPeriod As CPeriod

        mcolTimeframes = New SortedList(New CPeriod, nNumPCs)

        For lPeriodCount = 0 To nNumPCs - 1

            oPeriod = New CPeriod(CType(anPeriodicity.GetValue(lPeriodCount), enuPeriodicity), CShort(anCompression.GetValue(lPeriodCount)))

            mcolTimeframes.Add(oPeriod, oPeriod)
        Next

    End Sub

    ''' <summary>
    ''' Adds fixed parameter names with their field types, then one Boolean entry per gene numbered
    ''' from 1, so three genes add "Gene 1" to "Gene 3". colList is a SortedList, so any name
    ''' already present makes Add throw, and entries end up in key order rather than the order
    ''' added.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        Dim nGene As Integer

        colList.Add("AutoDisable", enuFieldType.FieldBoolean)
        colList.Add("PercentDisabled", enuFieldType.FieldSingle)
        colList.Add("AutoDisableLowest", enuFieldType.FieldBoolean)
        colList.Add("AutoDisableMetric", enuFieldType.FieldLong)
        colList.Add("CannedLevel", enuFieldType.FieldLong)
        colList.Add("FilterPPT", enuFieldType.FieldSingle)
        colList.Add("FilterHitRate", enuFieldType.FieldSingle)
        colList.Add("FilterAPR", enuFieldType.FieldSingle)


        colList.Add("FilterHits", enuFieldType.FieldSingle)
        colList.Add("FilterStDeviation", enuFieldType.FieldSingle)
        colList.Add("FilterUniqueness", enuFieldType.FieldSingle)


        colList.Add("FilterSNR", enuFieldType.FieldSingle)
        colList.Add("FilterExcursion", enuFieldType.FieldSingle)
        colList.Add("FilterWildersRisk", enuFieldType.FieldSingle)

        colList.Add("FilterMinActiveGenes", enuFieldType.FieldSingle)
        colList.Add("FilterMaxActiveGenes", enuFieldType.FieldSingle)
        colList.Add("FilterMinBarsInTrade", enuFieldType.FieldSingle)
        colList.Add("FilterMaxBarsInTrade", enuFieldType.FieldSingle)
        colList.Add("FilterAutoAdjust", enuFieldType.FieldBoolean)
        colList.Add("FilterMetric", enuFieldType.FieldLong)
        colList.Add("FilterDesiredSignals", enuFieldType.FieldSingle)


        For nGene = 1 To mcolGenes.Count
            colList.Add("Gene " & nGene, enuFieldType.FieldBoolean)
        Next
    End Sub

End Class
