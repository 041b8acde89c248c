Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.FileIO
Imports System.ServiceModel
Imports System.Math

Imports PelviLix.modUtility
Imports CallaRo.modBase
Imports CallaRo.modInputs
Imports CallaRo.modOutputs
Imports PelviLix.modAlgorithmDB
Imports CallaRo.modAlgorithm
Imports PelviLix.modDBUtils
Imports CallaRo.CGADataFile
Imports CallaRo.CSignals
Imports CallaRo.CSignal

Imports System.Data.Common
Imports System.Runtime.Serialization
Imports PelviLix
Imports CallaRo

Partial Public Class CGeneticAlgorithm
  Implements ISerializable

#Region "Validations"

  ''' <summary>
  ''' Checks the schemas of the strategy tables.
  ''' </summary>
  Public Sub ValidateGATables(ByVal nGenes As Integer, _
                              ByVal nLongGenes As Integer, _
                              ByVal nShortGenes As Integer)

    ' Each check below is chained onto this flag with AndAlso, so once one check fails the later
    ' AndAlso calls are not made and the flag stays False.
    Dim bValid As Boolean = True
    ' Mode=Share Deny None opens the file without locking out other connections. The data source
    ' is msPath, so Path must be set before this method is called.
    Dim cn As CADOConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;" + _
                                                  "Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" + _
                                                  "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;" + _
                                                  "Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;" + _
                                                  "Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" + _
                                                  "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;" + _
                                                  "Persist Security Info=False;" + _
                                                  "Data Source=" + msPath)
    Dim i As Integer, n As Integer
    Dim bLongRules As Boolean, bShortRules As Boolean, bHasDataTable As Boolean, _
        bHasLongGridTable As Boolean, bHasShortGridTable As Boolean

    'Check to see which tables to validate. Must have at least one
    CheckKBs(bLongRules, bShortRules, bHasDataTable)
    ' CheckKBs and these two calls decide which tables are validated. A table found absent is
    ' skipped rather than failing validation. These run before cn is opened.
    bHasLongGridTable = CheckGridTable(True)
    bHasShortGridTable = CheckGridTable(False)
    cn.Open()

    'VB/PL
    If bHasDataTable Then
      ' The float columns of the data table may be Single or Double. ProfitLong alone decides
      ' which type every float column, and each gene column, is checked against. A file that mixes
      ' the two types fails.
      Dim bFloat As OleDbType = OleDbType.Single

      'If the ProfitLong field is a double rather than a single, check the float fields as doubles
      If Not cn.FieldTypeCheck(msName + DATA_TABLE, "ProfitLong", OleDbType.Single, 0, True, False, Nothing) AndAlso _
         cn.FieldTypeCheck(msName + DATA_TABLE, "ProfitLong", OleDbType.Double, 0, True, False, Nothing) Then
        ' The type only switches when ProfitLong is not Single but is Double. If it is neither,
        ' bFloat stays Single and the ProfitLong check below fails.
        bFloat = OleDbType.Double
      End If
      ' Symbol is the only text column and the only one checked with a size, 255. Every other call
      ' passes 0.
      bValid = bValid AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "Rec", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "Symbol", OleDbType.WChar, 255, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "Date", OleDbType.Date, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "BarsInTradeLong", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "ProfitLong", bFloat, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "APRLong", bFloat, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "SNRLong", bFloat, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "WildersRiskLong", bFloat, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "ExcursionLong", bFloat, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "VBATargetLong", bFloat, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "BarsInTradeShort", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "ProfitShort", bFloat, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "APRShort", bFloat, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "SNRShort", bFloat, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "WildersRiskShort", bFloat, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "ExcursionShort", bFloat, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "VBATargetShort", bFloat, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "SignalType", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "FilterLong", OleDbType.Boolean, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "FilterShort", OleDbType.Boolean, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "FilterIndexLong", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + DATA_TABLE, "FilterIndexShort", OleDbType.Integer, 0, True, False, Nothing)

      ' Only the first MAX_GENES_PER_TABLE gene columns are checked, named Gene1, Gene2 and so on.
      ' With nGenes of zero or less the loop does not run. Gene columns here use the float type
      ' chosen above, while the rules tables hold them as Integer.
      n = Min(nGenes, MAX_GENES_PER_TABLE)
      For i = 1 To n
        bValid = bValid AndAlso cn.FieldTypeCheck(msName + DATA_TABLE, "Gene" + CStr(i), bFloat, 0, True, False, Nothing)
      Next i

      'Check the PK
      bValid = bValid AndAlso cn.PrimaryKeyCheck(msName + DATA_TABLE, New String(0) {"Rec"})
    End If

    'Validate the Long Grid table
    If bHasLongGridTable Then
      bValid = bValid AndAlso _
        cn.FieldTypeCheck(msName + LONG_GRID_TABLE, "ID", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_GRID_TABLE, "Type", OleDbType.Integer, 0, True, False, Nothing)
      ' Dynamic runs add a Date column to the grid table and skip the primary key check on ID.
      If mbDynamic Then
        bValid = bValid AndAlso _
          cn.FieldTypeCheck(msName + LONG_GRID_TABLE, "Date", OleDbType.Date, 0, True, False, Nothing)
      End If
      ' There is one Bound column fewer than mnDiscretization, numbered from 0. With
      ' Discretization 5 that is Bound0 to Bound3. With 1 or less, no bound column is expected.
      For i = 0 To mnDiscretization - 2
        bValid = bValid AndAlso _
          cn.FieldTypeCheck(msName + LONG_GRID_TABLE, "Bound" & i, OleDbType.Double, 0, True, False, Nothing)
      Next i
      If Not mbDynamic Then
        bValid = bValid AndAlso cn.PrimaryKeyCheck(msName + LONG_GRID_TABLE, New String(0) {"ID"})
      End If
      ' The table must have exactly this many columns. Example: Discretization 5 gives 4 bounds +
      ' ID + Type = 6 fields, or 7 when dynamic.
      n = (mnDiscretization - 1) + 2  'Bounds, ID, and type
      If mbDynamic Then n += 1  'Date
      bValid = bValid AndAlso cn.NumFieldCheck(msName + LONG_GRID_TABLE, n)
    End If

    'Validate the Short Grid table
    If bHasShortGridTable Then
      ' Same layout and rules as the long grid table. Keep both blocks in step when the grid
      ' schema changes.
      bValid = bValid AndAlso _
        cn.FieldTypeCheck(msName + SHORT_GRID_TABLE, "ID", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_GRID_TABLE, "Type", OleDbType.Integer, 0, True, False, Nothing)
      If mbDynamic Then
        bValid = bValid AndAlso _
          cn.FieldTypeCheck(msName + SHORT_GRID_TABLE, "Date", OleDbType.Date, 0, True, False, Nothing)
      End If
      For i = 0 To mnDiscretization - 2
        bValid = bValid AndAlso _
          cn.FieldTypeCheck(msName + SHORT_GRID_TABLE, "Bound" & i, OleDbType.Double, 0, True, False, Nothing)
      Next i
      If Not mbDynamic Then
        bValid = bValid AndAlso cn.PrimaryKeyCheck(msName + SHORT_GRID_TABLE, New String(0) {"ID"})
      End If
      n = (mnDiscretization - 1) + 2  'Bounds, ID, and type
      If mbDynamic Then n += 1  'Date
      bValid = bValid AndAlso cn.NumFieldCheck(msName + SHORT_GRID_TABLE, n)
    End If

    'Validate the Long Rules table
    If bLongRules Then
      ' These 13 fixed columns are what the +13 in the field count below stands for. Adding or
      ' removing one here means changing that number too.
      bValid = bValid AndAlso _
        cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "ID", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "Fitness", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "Hits", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "StDeviation", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "Profit", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "APR", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "SNR", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "WildersRisk", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "HitRate", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "AvgBarsInTrade", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "Excursion", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "NumActiveGenes", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "Uniqueness", OleDbType.Double, 0, True, False, Nothing)
      ' Dynamic rules tables carry both Date and StartDate, which the field count covers with +2.
      If mbDynamic Then
        bValid = bValid AndAlso cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "Date", OleDbType.Date, 0, True, False, Nothing)
        bValid = bValid AndAlso cn.FieldTypeCheck(msName + LONG_RULES_TABLE, "StartDate", OleDbType.Date, 0, True, False, Nothing)
      End If
      ' Rules tables store genes as Integer, whereas the data table stores them as floats.
      n = Min(nLongGenes, MAX_GENES_PER_TABLE)
      For i = 1 To n
        bValid = bValid AndAlso cn.FieldTypeCheck(msName + LONG_RULES_TABLE, _
                                                  "Gene" + CStr(i), OleDbType.Integer, 0, True, False, Nothing)
      Next i
      If Not mbDynamic Then
        bValid = bValid AndAlso cn.PrimaryKeyCheck(msName + LONG_RULES_TABLE, New String(0) {"ID"})
      End If
      ' Example: 10 long genes below the cap give 10 + 13 = 23 fields, or 25 when dynamic. The
      ' gene count is capped the same way as in the loop above, so the two stay in step.
      n = Min(nLongGenes, MAX_GENES_PER_TABLE) + 13
      If mbDynamic Then n += 2
      bValid = bValid AndAlso cn.NumFieldCheck(msName + LONG_RULES_TABLE, n)

      'LongRulesInfo
      bValid = bValid AndAlso cn.FieldTypeCheck(msName + LONG_INFO_TABLE, "Iteration", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_INFO_TABLE, "AvgFitness", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + LONG_INFO_TABLE, "RulesFound", OleDbType.Integer, 0, True, False, Nothing)
      If mbDynamic Then
        bValid = bValid AndAlso _
          cn.FieldTypeCheck(msName + LONG_INFO_TABLE, "Date", OleDbType.Date, 0, True, False, Nothing)
      End If
      If Not mbDynamic Then
        bValid = bValid AndAlso cn.PrimaryKeyCheck(msName + LONG_INFO_TABLE, _
                                                      New String(0) {"Iteration"})
      End If
      ' The fields are Iteration, AvgFitness and RulesFound, plus Date when dynamic.
      n = 3 'Num fields
      If mbDynamic Then n += 1
      bValid = bValid AndAlso cn.NumFieldCheck(msName + LONG_INFO_TABLE, n)
    End If

    'Validate the Short Rules table
    If bShortRules Then
      ' Mirrors the long rules checks. Keep both sides in step when the rules schema changes.
      bValid = bValid AndAlso _
        cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "ID", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "Fitness", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "Hits", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "StDeviation", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "Profit", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "APR", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "SNR", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "WildersRisk", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "HitRate", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "AvgBarsInTrade", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "Excursion", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "NumActiveGenes", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "Uniqueness", OleDbType.Double, 0, True, False, Nothing)
      If mbDynamic Then
        bValid = bValid AndAlso cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "Date", OleDbType.Date, 0, True, False, Nothing)
        bValid = bValid AndAlso cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, "StartDate", OleDbType.Date, 0, True, False, Nothing)
      End If
      n = Min(nShortGenes, MAX_GENES_PER_TABLE)
      For i = 1 To n
        bValid = bValid AndAlso cn.FieldTypeCheck(msName + SHORT_RULES_TABLE, _
                                                     "Gene" + CStr(i), OleDbType.Integer, 0, True, False, Nothing)
      Next i
      If Not mbDynamic Then
        bValid = bValid AndAlso cn.PrimaryKeyCheck(msName + SHORT_RULES_TABLE, New String(0) {"ID"})
      End If
      ' Same 13 fixed columns as the long rules table, plus Date and StartDate when dynamic.
      n = Min(nShortGenes, MAX_GENES_PER_TABLE) + 13
      If mbDynamic Then n += 2
      bValid = bValid And cn.NumFieldCheck(msName + SHORT_RULES_TABLE, n)

      'ShortRulesInfo
      bValid = bValid AndAlso cn.FieldTypeCheck(msName + SHORT_INFO_TABLE, "Iteration", OleDbType.Integer, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_INFO_TABLE, "AvgFitness", OleDbType.Double, 0, True, False, Nothing) AndAlso _
        cn.FieldTypeCheck(msName + SHORT_INFO_TABLE, "RulesFound", OleDbType.Integer, 0, True, False, Nothing)
      If mbDynamic Then
        bValid = bValid AndAlso _
          cn.FieldTypeCheck(msName + SHORT_INFO_TABLE, "Date", OleDbType.Date, 0, True, False, Nothing)
      End If
      If Not mbDynamic Then
        bValid = bValid AndAlso cn.PrimaryKeyCheck(msName + SHORT_INFO_TABLE, _
                                                      New String(0) {"Iteration"})
      End If
      n = 3 'Num fields
      If mbDynamic Then n += 1
      bValid = bValid AndAlso cn.NumFieldCheck(msName + SHORT_INFO_TABLE, n)
    End If
    ' The connection is closed before the error is raised, so an invalid schema does not leave it
    ' open.
    cn.Close()
    cn.Dispose()

    ' Failure is reported only by raising, since the method returns nothing. Callers must catch
    ' the exception. The message does not say which table or field failed.
    If Not bValid Then _
      Err.Raise(-1, "CBlockGASignals.ValidateTables", "The strategy database has an incorrect " & _
                "schema, and cannot be loaded!")
  End Sub

#End Region

#Region "Properties"

  ''' <summary>
  ''' This is the prefix of every strategy table name. ValidateGATables appends the table suffixes
  ''' to it.
  ''' </summary>
  Public Property Name() As String
    Get
      Return (msName)
    End Get

    Set(ByVal Value As String)
      msName = Value

    End Set
  End Property

  ''' <summary>
  ''' ValidateGATables takes its gene counts as parameters and does not read this value.
  ''' </summary>
  Public Property Genes() As Short
    Get
      Return (mnNumGenes)
    End Get

    Set(ByVal Value As Short)
      ' Like the other setters here, the value is stored without any range check.
      mnNumGenes = Value
    End Set
  End Property

  Public Property NoOfRules() As Short
    Get
      Return (mnNoOfRules)
    End Get
    Set(ByVal Value As Short)
      mnNoOfRules = Value

    End Set
  End Property

  ReadOnly Property NumRulesFound() As Integer
    Get
      Return mnRulesFound
    End Get
  End Property

  ''' <summary>
  ''' This sets the expected grid schema: ValidateGATables requires Discretization - 1 Bound columns
  ''' in each grid table.
  ''' </summary>
  Public Property Discretization() As Short
    Get
      Return (mnDiscretization)
    End Get
    Set(ByVal Value As Short)
      mnDiscretization = Value
    End Set
  End Property

  Public Property Manual() As Boolean
    Get
      Return (mbManual)
    End Get
    Set(ByVal Value As Boolean)
      mbManual = Value
    End Set
  End Property

  Public Property PopulationSize() As Short
    Get
      Return (mnPopulationSize)
    End Get
    Set(ByVal Value As Short)
      mnPopulationSize = Value
    End Set
  End Property

  Public Property Iterations() As Integer
    Get
      Return (mnIterations)
    End Get
    Set(ByVal Value As Integer)
      mnIterations = Value
    End Set
  End Property

  Public Property Reinitialize() As Integer
    Get
      Return (mnReinitialize)
    End Get
    Set(ByVal Value As Integer)
      mnReinitialize = Value
    End Set
  End Property

  Public Property FrequencyDomain() As Boolean
    Get
      Return mbFrequencyDomain
    End Get
    Set(ByVal value As Boolean)
      mbFrequencyDomain = value
    End Set
  End Property

  ''' <summary>
  ''' ValidateGATables uses this as the Jet Data Source when it opens the database.
  ''' </summary>
  Public Property Path() As String
    Get
      Return (msPath)
    End Get
    Set(ByVal Value As String)
      msPath = Value
    End Set
  End Property

  Public Property RunFor() As enuRunFor
    Get
      Return (mnRunFor)
    End Get
    Set(ByVal Value As enuRunFor)
      mnRunFor = Value
    End Set
  End Property

  ''' <summary>
  ''' This changes the schema ValidateGATables expects. Date columns are required, the rules tables
  ''' also need StartDate, and the primary key checks are skipped.
  ''' </summary>
  Public Property Dynamic() As Boolean
    Get
      Return (mbDynamic)
    End Get

    Set(ByVal Value As Boolean)
      mbDynamic = Value
    End Set
  End Property

  Public Property DynamicStep() As enuDynamicStepType
    Get
      Return mnDynamicStep
    End Get
    Set(ByVal Value As enuDynamicStepType)
      mnDynamicStep = Value
    End Set
  End Property

  Public Property DynamicLockTrainedPeriods() As Boolean
    Get
      Return mbDynamicLockTrainedPeriods
    End Get
    Set(ByVal Value As Boolean)
      mbDynamicLockTrainedPeriods = Value
    End Set
  End Property

  Public Property DontCare() As Boolean
    Get
      Return (mbDontCare)
    End Get
    Set(ByVal Value As Boolean)
      mbDontCare = Value
    End Set
  End Property

  Public Property Automatic() As Boolean
    Get
      Return (mbAutomatic)
    End Get
    Set(ByVal Value As Boolean)
      mbAutomatic = Value
    End Set
  End Property

  Public Property AutomaticConstraintTuning() As Boolean
    Get
      Return (mbAutomaticConstraintTuning)
    End Get
    Set(ByVal Value As Boolean)
      mbAutomaticConstraintTuning = Value
    End Set
  End Property

  Public Property ECMaxPositions() As Integer
    Get
      Return (mnECMaxPositions)
    End Get
    Set(ByVal Value As Integer)
      mnECMaxPositions = Value
    End Set
  End Property

  Public Property DataPeriod() As Boolean
    Get
      Return (mbDataPeriod)
    End Get
    Set(ByVal Value As Boolean)
      mbDataPeriod = Value
    End Set
  End Property

  Public Property BarsPriorTo() As Integer
    Get
      Return mnBarsPriorTo
    End Get
    Set(ByVal Value As Integer)
      mnBarsPriorTo = Value
    End Set
  End Property

  Public Property LastDate() As Date
    Get
      Return mdLastDate
    End Get
    Set(ByVal Value As Date)
      mdLastDate = Value
    End Set
  End Property

  Public Property MutationRate() As Short
    Get
      Return (mnMutationRate)
    End Get
    Set(ByVal Value As Short)
      mnMutationRate = Value
    End Set
  End Property

  Public Property CombineHits() As Boolean
    Get
      Return (mbCombineHits)
    End Get
    Set(ByVal Value As Boolean)
      mbCombineHits = Value
    End Set
  End Property


  Public Property ConsecutiveBars() As Integer
    Get
      Return (mnConsecutiveBars)
    End Get
    Set(ByVal Value As Integer)
      mnConsecutiveBars = Value
    End Set
  End Property

  Public Property CombineUpToExit() As Boolean
    Get
      Return mbCombineUpToExit
    End Get
    Set(ByVal value As Boolean)
      mbCombineUpToExit = value
    End Set
  End Property


  Public Property UploadInputStatsEnabled() As Boolean
    Get
      Return (mbUploadInputStats)
    End Get
    Set(ByVal Value As Boolean)
      mbUploadInputStats = Value
    End Set
  End Property

  Public Property AutoInputs() As Boolean
    Get
      Return (mbAutoInputs)
    End Get
    Set(ByVal Value As Boolean)
      mbAutoInputs = Value
    End Set
  End Property

  Public Property AutoInputsMaxInputs() As Integer
    Get
      Return (mnAutoInputsMaxInputs)
    End Get
    Set(ByVal Value As Integer)
      mnAutoInputsMaxInputs = Value
    End Set
  End Property

  Public Property AutoInputsNumInputReplacement() As Integer
    Get
      Return (mnAutoInputsNumInputReplacement)
    End Get
    Set(ByVal Value As Integer)
      mnAutoInputsNumInputReplacement = Value
    End Set
  End Property

  Public Property ConstraintMinProfit() As Single
    Get
      Return (mfConstraintMinProfit)
    End Get
    Set(ByVal Value As Single)
      mfConstraintMinProfit = Value
    End Set
  End Property

  Public Property ConstraintMinProfitEnabled() As Boolean
    Get
      Return (mbConstraintMinProfitEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbConstraintMinProfitEnabled = Value
    End Set
  End Property

  Public Property ConstraintMinAPR() As Single
    Get
      Return (mfConstraintMinAPR)
    End Get
    Set(ByVal Value As Single)
      mfConstraintMinAPR = Value
    End Set
  End Property

  Public Property ConstraintMinHRProfit() As Single
    Get
      Return (mfConstraintMinHRProfit)
    End Get
    Set(ByVal Value As Single)
      mfConstraintMinHRProfit = Value
    End Set
  End Property

  Public Property ConstraintMinAPREnabled() As Boolean
    Get
      Return (mbConstraintMinAPREnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbConstraintMinAPREnabled = Value
    End Set
  End Property

  Public Property ConstraintMinRewardRisk() As Single
    Get
      Return (mfConstraintMinRewardRisk)
    End Get
    Set(ByVal Value As Single)
      mfConstraintMinRewardRisk = Value
    End Set
  End Property

  Public Property ConstraintMinHitsAdjusted() As Integer
    Get
      Return (mnConstraintMinHitsAdjusted)
    End Get
    Set(ByVal Value As Integer)
      mnConstraintMinHitsAdjusted = Value
    End Set
  End Property

  Public Property ConstraintMinHits() As Integer
    Get
      Return (mnConstraintMinHits)
    End Get
    Set(ByVal Value As Integer)
      mnConstraintMinHits = Value
    End Set
  End Property

  Public Property ConstraintMinHitsEnabled() As Boolean
    Get
      Return (mbConstraintMinHitsEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbConstraintMinHitsEnabled = Value
    End Set
  End Property

  Public Property ConstraintMaxHitsAdjusted() As Integer
    Get
      Return (mnConstraintMaxHitsAdjusted)
    End Get
    Set(ByVal Value As Integer)
      mnConstraintMaxHitsAdjusted = Value
    End Set
  End Property

  Public Property ConstraintMaxHits() As Integer
    Get
      Return (mnConstraintMaxHits)
    End Get
    Set(ByVal Value As Integer)
      mnConstraintMaxHits = Value
    End Set
  End Property

  Public Property ConstraintMaxHitsEnabled() As Boolean
    Get
      Return (mbConstraintMaxHitsEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbConstraintMaxHitsEnabled = Value
    End Set
  End Property

  Public Property ConstraintMaxGenesEnabled() As Boolean
    Get
      Return (mbConstraintMaxGenesEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbConstraintMaxGenesEnabled = Value
    End Set
  End Property

  Public Property ConstraintMinUniqueness() As Single
    Get
      Return mfConstraintMinUniqueness
    End Get
    Set(ByVal Value As Single)
      mfConstraintMinUniqueness = Value
    End Set
  End Property

  Public Property ConstraintMinUniquenessEnabled() As Boolean
    Get
      Return mbConstraintMinUniquenessEnabled
    End Get
    Set(ByVal Value As Boolean)
      mbConstraintMinUniquenessEnabled = Value
    End Set
  End Property

  Public Property ConstraintMinHitRate() As Single
    Get
      Return (mfConstraintMinHitRate)
    End Get
    Set(ByVal Value As Single)
      mfConstraintMinHitRate = Value
    End Set
  End Property

  Public Property ConstraintMinHitRateEnabled() As Boolean
    Get
      Return (mbConstraintMinHitRateEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbConstraintMinHitRateEnabled = Value
    End Set
  End Property

  Public Property ConstraintMaxExcursion() As Single
    Get
      Return mfConstraintMaxExcursion
    End Get
    Set(ByVal Value As Single)
      mfConstraintMaxExcursion = Value
    End Set
  End Property

  Public Property ConstraintMaxExcursionEnabled() As Boolean
    Get
      Return mbConstraintMaxExcursionEnabled
    End Get
    Set(ByVal Value As Boolean)
      mbConstraintMaxExcursionEnabled = Value
    End Set
  End Property

  Public Property ConstraintMinEC() As Single
    Get
      Return mfConstraintMinEC
    End Get
    Set(ByVal Value As Single)
      mfConstraintMinEC = Value
    End Set
  End Property

  Public Property ConstraintMinECEnabled() As Boolean
    Get
      Return mbConstraintMinECEnabled
    End Get
    Set(ByVal Value As Boolean)
      mbConstraintMinECEnabled = Value
    End Set
  End Property


  Public Property ConstraintMinNumActiveGenes() As Integer
    Get
      Return mnConstraintMinNumActiveGenes
    End Get
    Set(ByVal Value As Integer)
      mnConstraintMinNumActiveGenes = Value
    End Set
  End Property

  Public Property ConstraintMaxNumActiveGenes() As Integer
    Get
      Return mnConstraintMaxNumActiveGenes
    End Get
    Set(ByVal Value As Integer)
      mnConstraintMaxNumActiveGenes = Value
    End Set
  End Property

  Public Property AutoDisableGenes() As Boolean
    Get
      Return (mbAutoDisableGenes)
    End Get
    Set(ByVal Value As Boolean)
      mbAutoDisableGenes = Value
    End Set
  End Property

  Public Property AutoDisablePercent() As Single
    Get
      Return (mfAutoDisablePercent)
    End Get
    Set(ByVal Value As Single)
      mfAutoDisablePercent = Value
    End Set
  End Property

  Public Property AutoDisableHighest() As Boolean
    Get
      Return (mbAutoDisableHighest)
    End Get
    Set(ByVal Value As Boolean)
      mbAutoDisableHighest = Value
    End Set
  End Property

  ''' <summary>
  ''' Flag indicating that the form should show disabled genes for long rules, checked for short.
  ''' </summary>
  Public Property ShowDisableLong() As Boolean
    Get
      Return mbShowDisableLong
    End Get
    Set(ByVal value As Boolean)
      mbShowDisableLong = value
    End Set
  End Property

  Public Property AutoDisableMetric() As Integer
    Get
      Return (mnAutoDisableMetric)
    End Get
    Set(ByVal Value As Integer)
      mnAutoDisableMetric = Value
    End Set
  End Property

  Public Property FitnessType() As enuFitnessType
    Get
      Return mnFitnessType
    End Get
    Set(value As enuFitnessType)
      ' Negative values fall back to profit fitness. Any other value, even one outside the enum,
      ' is stored as given.
      If value < 0 Then value = enuFitnessType.enuProfit
      mnFitnessType = value
    End Set
  End Property

  Public Property RecencyWeighting() As Boolean
    Get
      Return mbRecencyWeighting
    End Get
    Set(ByVal Value As Boolean)
      mbRecencyWeighting = Value
    End Set
  End Property

  Public Property WeightingCoefficient() As Single
    Get
      Return mfWeightingCoefficient
    End Get
    Set(ByVal Value As Single)
      mfWeightingCoefficient = Value
    End Set
  End Property

  Public Property PenaltyFunction() As Boolean
    Get
      Return (mbPenaltyFunction)
    End Get
    Set(ByVal Value As Boolean)
      mbPenaltyFunction = Value
    End Set
  End Property

  Public Property PenaltyMultiplier() As Single
    Get
      Return (mfPenaltyMultiplier)
    End Get
    Set(ByVal Value As Single)
      mfPenaltyMultiplier = Value
    End Set
  End Property

  Public Property ReRun() As Boolean
    Get
      Return mbRerun
    End Get
    Set(ByVal value As Boolean)
      mbRerun = value
    End Set
  End Property

  Public Property ORFilters() As Boolean
    Get
      Return (mbORFilters)
    End Get
    Set(ByVal Value As Boolean)
      mbORFilters = Value
    End Set
  End Property

  Public Property FilterProfit() As Single
    Get
      Return (mfFilterProfit)
    End Get
    Set(ByVal Value As Single)
      mfFilterProfit = Value
    End Set
  End Property

  Public Property FilterProfitEnabled() As Boolean
    Get
      Return (mbFilterProfitEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbFilterProfitEnabled = Value
    End Set
  End Property

  Public Property FilterAPR() As Single
    Get
      Return (mfFilterAPR)
    End Get
    Set(ByVal Value As Single)
      mfFilterAPR = Value
    End Set
  End Property

  Public Property FilterAPREnabled() As Boolean
    Get
      Return mbFilterAPREnabled
    End Get
    Set(ByVal Value As Boolean)
      mbFilterAPREnabled = Value
    End Set
  End Property

  Public Property FilterStdDev() As Single
    Get
      Return mfFilterStdDev
    End Get
    Set(value As Single)
      mfFilterStdDev = value
    End Set
  End Property

  Public Property FilterStdDevEnabled() As Boolean
    Get
      Return (mbFilterStdDevEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbFilterStdDevEnabled = Value
    End Set
  End Property

  Public Property FilterHits() As Integer
    Get
      Return (mnFilterHits)
    End Get
    Set(ByVal Value As Integer)
      mnFilterHits = Value
    End Set
  End Property

  Public Property FilterHitsEnabled() As Boolean
    Get
      Return (mbFilterHitsEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbFilterHitsEnabled = Value
    End Set
  End Property

  Public Property FilterHitRate() As Single
    Get
      Return (mfFilterHitRate)
    End Get
    Set(ByVal Value As Single)
      mfFilterHitRate = Value
    End Set
  End Property

  Public Property FilterHitRateEnabled() As Boolean
    Get
      Return (mbFilterHitRateEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbFilterHitRateEnabled = Value
    End Set
  End Property

  Public Property FilterRuleNumber() As Integer
    Get
      Return (mnFilterRuleNumber)
    End Get
    Set(ByVal Value As Integer)
      mnFilterRuleNumber = Value
    End Set
  End Property

  Public Property FilterRuleNumberEnabled() As Boolean
    Get
      Return (mbFilterRuleNumberEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbFilterRuleNumberEnabled = Value
    End Set
  End Property


  Public Property FilterMinNumActiveGenes() As Integer
    Get
      Return mnFilterMinNumActiveGenes
    End Get
    Set(ByVal Value As Integer)
      mnFilterMinNumActiveGenes = Value
    End Set
  End Property

  Public Property FilterMaxNumActiveGenes() As Integer
    Get
      Return mnFilterMaxNumActiveGenes
    End Get
    Set(ByVal Value As Integer)
      mnFilterMaxNumActiveGenes = Value
    End Set
  End Property

  Public Property FilterMinNumActiveGenesEnabled() As Boolean
    Get
      Return mbFilterMinNumActiveGenesEnabled
    End Get
    Set(ByVal Value As Boolean)
      mbFilterMinNumActiveGenesEnabled = Value
    End Set
  End Property

  Public Property FilterMaxNumActiveGenesEnabled() As Boolean
    Get
      Return mbFilterMaxNumActiveGenesEnabled
    End Get
    Set(ByVal Value As Boolean)
      mbFilterMaxNumActiveGenesEnabled = Value
    End Set
  End Property

  Public Property FilterMinSNR() As Single
    Get
      Return (mfFilterMinSNR)
    End Get
    Set(ByVal Value As Single)
      mfFilterMinSNR = Value
    End Set
  End Property

  Public Property FilterMinSNREnabled() As Boolean
    Get
      Return (mbFilterMinSNREnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbFilterMinSNREnabled = Value
    End Set
  End Property

  Public Property FilterMinExcursion() As Single
    Get
      Return (mfFilterMinExcursion)
    End Get
    Set(ByVal Value As Single)
      mfFilterMinExcursion = Value
    End Set
  End Property

  Public Property FilterMinExcursionEnabled() As Boolean
    Get
      Return (mbFilterMinExcursionEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbFilterMinExcursionEnabled = Value
    End Set
  End Property

  Public Property FilterMinWildersRisk() As Single
    Get
      Return (mfFilterMinWildersRisk)
    End Get
    Set(ByVal Value As Single)
      mfFilterMinWildersRisk = Value
    End Set
  End Property

  Public Property FilterMinWildersRiskEnabled() As Boolean
    Get
      Return (mbFilterMinWildersRiskEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbFilterMinWildersRiskEnabled = Value
    End Set
  End Property

  Public Property FilterMinBarsInTrade() As Single
    Get
      Return (mfFilterMinBarsInTrade)
    End Get
    Set(ByVal Value As Single)
      mfFilterMinBarsInTrade = Value
    End Set
  End Property

  Public Property FilterMinBarsInTradeEnabled() As Boolean
    Get
      Return (mbFilterMinBarsInTradeEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbFilterMinBarsInTradeEnabled = Value
    End Set
  End Property

  Public Property FilterMaxBarsInTrade() As Single
    Get
      Return (mfFilterMaxBarsInTrade)
    End Get
    Set(ByVal Value As Single)
      mfFilterMaxBarsInTrade = Value
    End Set
  End Property

  Public Property FilterMaxBarsInTradeEnabled() As Boolean
    Get
      Return (mbFilterMaxBarsInTradeEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbFilterMaxBarsInTradeEnabled = Value
    End Set
  End Property

  Public Property FilterMinUniqueness() As Single
    Get
      Return (mfFilterMinUniqueness)
    End Get
    Set(ByVal Value As Single)
      mfFilterMinUniqueness = Value
    End Set
  End Property

  Public Property FilterMinUniquenessEnabled() As Boolean
    Get
      Return (mbFilterMinUniquenessEnabled)
    End Get
    Set(ByVal Value As Boolean)
      mbFilterMinUniquenessEnabled = Value
    End Set
  End Property

  Public Property DesiredSignals() As Single
    Get
      Return (mfDesiredSignals)
    End Get
    Set(ByVal Value As Single)
      mfDesiredSignals = Value
    End Set
  End Property

  Public Property AutomaticAdjustment() As Boolean
    Get
      Return (mbAutomaticAdjustment)
    End Get
    Set(ByVal Value As Boolean)
      mbAutomaticAdjustment = Value
    End Set
  End Property

  Public Property AutomaticMetric() As enuGALookupType
    Get
      Return (mnAutomaticMetric)
    End Get
    Set(ByVal Value As enuGALookupType)
      mnAutomaticMetric = Value
    End Set
  End Property

#End Region

  ''' <summary>
  ''' Returns the numeric ID stored for a symbol name.
  ''' </summary>
  Public Function SymbolID(ByVal sSymbol As String) As Integer
    ' Keys are matched after SQLFixup, so names stored in mlistSymbols must be in the same
    ' fixed-up form or the lookup misses.
    sSymbol = SQLFixup(sSymbol)
    If Not mlistSymbols.ContainsKey(sSymbol) Then
      ' An unknown symbol raises no error and is not added. It gets the current count, which
      ' changes whenever the list grows.
      Return mlistSymbols.Count
    Else
      Return mlistSymbols(sSymbol)
    End If
  End Function

End Class
