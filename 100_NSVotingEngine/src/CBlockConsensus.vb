' Scores each bar for long and short trades by passing measurement inputs through consensus
' matrices, then turns the scores into vote signals or filters the orders a child block produced.
' Settings live in tables named from msUniqueID plus an INI store. LoadSettings has to run first:
' it loads the input tables, builds mcolInputs, creates moLongMatrix and moShortMatrix and loads
' any trained per-symbol matrices into matMatrix. Training moves through Analyze passes:
' collection setup, per-symbol sample collection into the _Data-L and _Data-S tables, then matrix
' training and cleanup. Scoring passes call Score, which uploads inputs, runs AssignScore per side
' and applies the cutoffs. SaveSettings, serialization and SetBlocks copy the same input and
' matrix tables between strategy databases.
Option Strict Off
Option Explicit On

Imports System.Runtime.Serialization
Imports CallaRo
Imports NSConsensusMatrixSolver.CMatrix

<System.Serializable()> Public Class CBlockConsensus
   Inherits CallaRo.CStrategyBlockBase
   Implements ISerializable, IDisposable

   'Consensus scorer. 
   'Category - Signal Analysis. 

   Private Const INPUTS_TABLE As String = "_Variables"                                       'Name of inputs table
   ''' <summary>
   ''' Both suffixes are appended to msUniqueID, so each block instance owns its own pair of tables;
   ''' an ID of B1 gives B1_Variables and B1_SystemParams. Several SQL strings spell the suffixes
   ''' out literally, so a rename has to touch those strings as well as these constants.
   ''' </summary>
   Private Const SYSTEMPARAMS_TABLE As String = "_SystemParams"                              'Name of parameters table

   ''' <summary>
   ''' Every new connection in this class opens this path. LoadSettings takes it from the DAO
   ''' database name when both handles are supplied, and from the path argument otherwise. SetBlocks
   ''' swaps it for the duration of a load and then restores it.
   ''' </summary>
   Private msStrategyPath As String                                                             'Path to parent strategy
   ''' <summary>
   ''' Built as the strategy file name, an underscore, the unique ID and an underscore, then passed
   ''' through ScriptNameFix. The input script name is this prefix followed by Input, and script
   ''' deletion works on the same prefix.
   ''' </summary>
   Private msVBARootName As String                                                              'Common base name of scripts
   ''' <summary>
   ''' Read back from the INI only when the long matrix is not global (see LoadINISettings), but
   ''' SaveINISettings writes it in every case, as an empty string when it is Nothing.
   ''' </summary>
   Private msSelectedSymbol As String = ""                                                      'Symbol: long analysis screen
   Private mdSelectedDate As Date                                                               'Date: long analysis screen
   Private mnSelectedIndividual As Integer                                                      'Individual selected: long analysis screen

   ''' <summary>
   ''' One-based Collection of TypeInput items that InitInputs rebuilds from the two input tables.
   ''' Its Count and its items decide the per-side input counts of the matrices, the symbol list in
   ''' SymbolEx, and several early exits in Analyze and Trainable.
   ''' </summary>
   Private mcolInputs As Collection                                                             'Exported input datatable
   Private moStops As CBlockStops                                                               'Stops block
   Private moTradePlans As CBlockTradePlans                                                     'Trade Plans block
   ''' <summary>
   ''' Set by InitStops. It decides whether target orders come from the trade plan block or the
   ''' stops, and it sets the exit method Description reports when neither stop is enabled.
   ''' </summary>
   Private mbTradePlan As Boolean                                                               'True to use trade plan

   ''' <summary>
   ''' Training window. When no samples exist, InitializeDataCollection resets the start to today
   ''' and the end to an early sentinel, so the window starts out empty and PerformDataCollection
   ''' can only widen it, never shrink it.
   ''' </summary>
   Private mdTrainDateStart As Date                                                             'Start of data collection
   Private mdTrainDateEnd As Date                                                               'End of data collection
   ''' <summary>
   ''' Row counts of the _Data-L and _Data-S sample tables as last reported by CountSamples;
   ''' SaveDataToTable numbers newly inserted rows after these counts.
   ''' </summary>
   Private mnLongSamples As Integer                                                             'Number of buy samples
   Private mnShortSamples As Integer                                                            'Number of short samples
   ''' <summary>
   ''' Main periodicity and compression captured when collection starts and saved to the INI;
   ''' PerformDataCollection ignores any data provider whose timeframe differs from this pair.
   ''' </summary>
   Private mnTrainPeriodicity As enuPeriodicity                                                 'Training periodicity
   Private mnTrainCompression As Short                                                          'Traning compression
   Private mfLongCutOff As Single                                                               'U/I: Cut-off score: buy
   Private mfShortCutoff As Single                                                              'U/I: Cut-off score: short
   ''' <summary>
   ''' When False, Analyze turns a final-train pass into no pass and both training routines exit at
   ''' once; PerformFinalTasks switches it off after a successful run.
   ''' </summary>
   Private mbRetrain As Boolean                                                                 'U/I: True to retrain network
   Private mnTargetType As enuTargetType                                                        'U/I: network target
   Private mbShowLongSettings As Boolean                                                        'U/I: Show long settings
   Private mbLogScore As Boolean                                                                'U/I: Log score data
   Private mfTargetParameter As Single                                                          'U/I: Target parameter
   Private msVBATargetLong As String                                                            'U/I: Local VBA script: target long
   Private msVBATargetshort As String                                                           'U/I: Local VBA script: target short
   ''' <summary>
   ''' When True, the cutoffs are compared with the raw matrix prediction instead of the 0..100
   ''' score, and AssignScore does not clamp the score to that range.
   ''' </summary>
   Private mbTargetCutoff As Boolean                                                            'U/I: True to compare target
   ''' <summary>
   ''' Set by the completion pass in Analyze. EditSettingsEx clears it when the strategy no longer
   ''' holds the collected data, and Trainable needs it before it can report training as complete.
   ''' </summary>
   Private mbDataCollectionComplete As Boolean                                                  'U/I: True when data collection complete
   ''' <summary>
   ''' When True, a new collection run keeps the existing matrix results instead of deleting them,
   ''' and Analyze accepts training passes even with retraining off.
   ''' </summary>
   Private mbCollect As Boolean                                                                 'U/I: True to collect more data

   '*** Intermediate "database" variables
   Private mdtNNInputs As DataTable                                                             'Connected datatable
   ''' <summary>
   ''' mdtNNInputs and mdtSystemParams mirror the _Variables and _SystemParams tables; mdsData
   ''' relates the two on Number. EditSettingsEx checks all three for pending changes when it
   ''' decides whether the block is dirty.
   ''' </summary>
   Private mdtSystemParams As DataTable                                                         'Connected datatable
   Private mdsData As DataSet                                                                   'Connected datasource
   ''' <summary>
   ''' Cached matrix result tables, one of each kind per side (L long, S short). GetObjectData,
   ''' SaveSettings and SetBlocks fill them from disk, and CopyMatrices writes back only those that
   ''' are not Nothing.
   ''' </summary>
   Private mdtMatrixL As DataTable                                                              'Matrix data table
   Private mdtMatrixS As DataTable                                                              'Matrix data table
   Private mdtGridL As DataTable                                                                'Grid values
   Private mdtGridS As DataTable                                                                'Grid values
   Private mdtCertaintyL As DataTable                                                           'Certainty values
   Private mdtCertaintyS As DataTable                                                           'Certainty values
   Private mdtOutputGridL As DataTable                                                          'Denormalized grid values
   Private mdtOutputGridS As DataTable                                                          'Denormalized grid values
   ''' <summary>
   ''' One stats table per input: index 0 holds the table numbered _Stats1, index 1 _Stats2, and so
   ''' on. The arrays grow with ReDim Preserve as tables are found.
   ''' </summary>
   Private madtStatsL() As DataTable                                                            'Stats tables.
   Private madtStatsS() As DataTable                                                            'Stats tables.

   '*** Blocks
   Private moStopNBar As CallaRo.CStopBase                                                       'Stop N-Bar block
   ''' <summary>
   ''' Stop blocks set up by InitStops. Description reports the N-Bar stop first, then the pivot
   ''' stop, then the trade plan, and plain orders when none of them applies.
   ''' </summary>
   Private moStopNPP As CallaRo.CStopBase                                                        'Stop NPP block
   ''' <summary>
   ''' Besides the long matrix, this object carries the settings the code reads for both sides
   ''' (Global, TrainFor, LastDate, BarsPriorTo, BackTest and WarmUp). When per-symbol matrices
   ''' load, it is replaced by the long matrix of the last symbol loaded.
   ''' </summary>
   Private moLongMatrix As NSConsensusMatrixSolver.CMatrix                                      'Matrix
   Private moShortMatrix As NSConsensusMatrixSolver.CMatrix                                     'Matrix solver
   ''' <summary>
   ''' Holds one entry per trained symbol when matrices are per symbol, or a single entry with no
   ''' symbol otherwise. LoadLocalMatrix searches it by symbol, and EditSettingsEx clears it when
   ''' the matrices are reset.
   ''' </summary>
   Private matMatrix() As NSConsensusMatrixSolver.CSymbolMatrix                                 'Matrix solver array

   '*** Transient variables
   Private mcolLongScoreValues As New Dictionary(Of String, Short())                            'Score values by key (symbol;periodicity;comp.)
   ''' <summary>
   ''' Score cache that Analyze uses only when no signals object is passed. The long, short and
   ''' last-date dictionaries share one key built from symbol, periodicity value and compression,
   ''' such as XYZ;2;1. An entry is reused only while the stored last date still matches the data.
   ''' </summary>
   Private mcolShortScoreValues As New Dictionary(Of String, Short())                           'Score values by key (symbol;periodicity;comp.)
   Private mcolScoreLastDate As New Dictionary(Of String, Date)                                 'Last date scored for every case.
   ''' <summary>
   ''' Set in LoadSettings from the decrypted INI security entry. It widens AnalysisAuthorized and
   ''' chooses which not-authorized message EditSettingsEx shows.
   ''' </summary>
   Private mbSecurityVBX3CB As Boolean                                                          '<TRANSIENT> True to enable at VBX3CB level

   '*** System variables
   Public Enum enuClusterMethod                                                                 'Clustering methods
      enuAverage = 0
      enuMinimum = 1
      enuMaximum = 2
   End Enum

   Private Enum enuMAType                                                                       'Moving average methods (from CPrimitiveMovingAverage2)
      enuExponential = 0
      enuSimple = 1
      enuTriangular = 2
      enuWeighted = 3
   End Enum

#Region " Construction/Destruction "

   ''' <summary>
   ''' Default construction: the unique ID starts as the full type name, the block is marked dirty,
   ''' and the timeframe list is an empty SortedList ordered by a CPeriod comparer with initial room
   ''' for five entries.
   ''' </summary>
   Public Sub New()
      MyBase.New()
      msUniqueID = Me.GetType.ToString
      mbDirty = True
      mcolTimeframes = New SortedList(New PelviLix.CPeriod, 5)

   End Sub

   ''' <summary>
   ''' Rebuilds a block from serialized data. The input tables have to be restored before
   ''' ApplySettings, because InitInputs rebuilds mcolInputs from them, and InitMatrices then counts
   ''' the inputs per side from that collection. The matrices come back from the stream and are only
   ''' refreshed by InitMatrices, not recreated.
   ''' </summary>
   Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)

      Me.New()
      mbDirty = True
      ' A deserialized block is marked dirty and stamped with the current time, whatever date the
      ' serialized INI held; ApplySettings does not read SettingsDate back.
      mdSettingsDate = Now

      mdtNNInputs = DirectCast(oData.GetValue("mdtNNInputs", GetType(System.Data.DataTable)), System.Data.DataTable)
      mdtSystemParams = DirectCast(oData.GetValue("mdtSystemParams", GetType(System.Data.DataTable)), System.Data.DataTable)
      ' The relation between the two input tables is not part of the stream, so it is rebuilt here
      ' on the Number column, just as LoadInputs does.
      mdsData = PelviLix.CADOConnection.ConnectTables("Parameters", mdtNNInputs, "Number", mdtSystemParams, "Number")

      moLongMatrix = DirectCast(oData.GetValue("moLongMatrix", GetType(NSConsensusMatrixSolver.CMatrix)), NSConsensusMatrixSolver.CMatrix)
      moShortMatrix = DirectCast(oData.GetValue("moShortMatrix", GetType(NSConsensusMatrixSolver.CMatrix)), NSConsensusMatrixSolver.CMatrix)
      mdtMatrixL = DirectCast(oData.GetValue("mdtMatrixL", GetType(System.Data.DataTable)), System.Data.DataTable)
      mdtMatrixS = DirectCast(oData.GetValue("mdtMatrixS", GetType(System.Data.DataTable)), System.Data.DataTable)
      mdtGridL = DirectCast(oData.GetValue("mdtGridL", GetType(System.Data.DataTable)), System.Data.DataTable)
      mdtGridS = DirectCast(oData.GetValue("mdtGridS", GetType(System.Data.DataTable)), System.Data.DataTable)
      mdtOutputGridL = DirectCast(oData.GetValue("mdtOutputGridL", GetType(System.Data.DataTable)), System.Data.DataTable)
      mdtOutputGridS = DirectCast(oData.GetValue("mdtOutputGridS", GetType(System.Data.DataTable)), System.Data.DataTable)
      mdtCertaintyL = DirectCast(oData.GetValue("mdtCertaintyL", GetType(System.Data.DataTable)), System.Data.DataTable)
      mdtCertaintyS = DirectCast(oData.GetValue("mdtCertaintyS", GetType(System.Data.DataTable)), System.Data.DataTable)
      ' Either stats array, and every other table of its side, arrives as Nothing when
      ' GetObjectData found no matrix table for that side.
      madtStatsL = DirectCast(oData.GetValue("madtStatsL", GetType(System.Data.DataTable())), System.Data.DataTable())
      madtStatsS = DirectCast(oData.GetValue("madtStatsS", GetType(System.Data.DataTable())), System.Data.DataTable())

      ' The INI snapshot that GetObjectData wrote through SaveINISettings supplies all
      ' user-interface, stop and matrix settings; stops are initialised with the bInitStops flag
      ' False.
      Dim oIni As PelviLix.CIni = DirectCast(oData.GetValue("oIni", GetType(PelviLix.CIni)), PelviLix.CIni)
      ApplySettings(oIni, False)
      InitMatrices(msStrategyPath, oIni)

   End Sub

   ''' <summary>
   ''' Serializes the block. The input tables, both matrices and an INI snapshot are always written.
   ''' The matrix result tables are first re-read from the strategy database at msStrategyPath, so
   ''' the stream carries what is on disk rather than older cached copies. The whole long group is
   ''' written only when the _Matrix-L table exists and is written as Nothing otherwise; the short
   ''' group follows _Matrix-S the same way. The deserializing constructor reads exactly these value
   ''' names.
   ''' </summary>
   <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
   Protected Sub GetObjectData(ByVal oData As SerializationInfo, _
                               ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData

      Dim oIni As New PelviLix.CIni
      Dim oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)

      oData.AddValue("mdtNNInputs", mdtNNInputs, GetType(System.Data.DataTable))
      oData.AddValue("mdtSystemParams", mdtSystemParams, GetType(System.Data.DataTable))
      oData.AddValue("moLongMatrix", moLongMatrix, GetType(NSConsensusMatrixSolver.CMatrix))
      oData.AddValue("moShortMatrix", moShortMatrix, GetType(NSConsensusMatrixSolver.CMatrix))

      Dim bLongTableExists, bShortTableExists As Boolean
      Const PART1 As String = "SELECT * FROM ["
      Const PART2A As String = "] ORDER BY ID ASC"
      Const PART2B As String = "] ORDER BY Epoch ASC"
      Const PART2C As String = "] ORDER BY Bin ASC"
      Dim sTableName As String, sSQL As String

      ' Each table is re-read only when it exists; a missing table leaves its cached field, and
      ' any table already held there, unchanged.
      oConn.Open()
      sTableName = msUniqueID & "_Matrix-L"
      bLongTableExists = oConn.TableExists(sTableName)
      If bLongTableExists Then
         If (mdtMatrixL IsNot Nothing) Then mdtMatrixL.Dispose()
         ' With per-symbol matrices, EditOrderStatement appends a Symbol sort, giving for example
         ' SELECT * FROM [B1_Matrix-L] ORDER BY ID ASC, Symbol ASC; global matrices keep only the
         ' ID order.
         sSQL = PART1 & sTableName & PART2A & EditOrderStatement()
         mdtMatrixL = oConn.GetDataTable(sSQL, sTableName)
      End If

      sTableName = msUniqueID & "_Matrix-S"
      bShortTableExists = oConn.TableExists(sTableName)
      If bShortTableExists Then
         If (mdtMatrixS IsNot Nothing) Then mdtMatrixS.Dispose()
         sSQL = PART1 & sTableName & PART2A & EditOrderStatement()
         mdtMatrixS = oConn.GetDataTable(sSQL, sTableName)
      End If

      sTableName = msUniqueID & "_Grid-L"
      If oConn.TableExists(sTableName) Then
         If (mdtGridL IsNot Nothing) Then mdtGridL.Dispose()
         sSQL = PART1 & sTableName & PART2A & EditOrderStatement()
         mdtGridL = oConn.GetDataTable(sSQL, sTableName)
      End If

      sTableName = msUniqueID & "_Grid-S"
      If oConn.TableExists(sTableName) Then
         If (mdtGridS IsNot Nothing) Then mdtGridS.Dispose()
         sSQL = PART1 & sTableName & PART2A & EditOrderStatement()
         mdtGridS = oConn.GetDataTable(sSQL, sTableName)
      End If

      sTableName = msUniqueID & "_OutputGrid-L"
      If oConn.TableExists(sTableName) Then
         If (mdtOutputGridL IsNot Nothing) Then mdtOutputGridL.Dispose()
         sSQL = PART1 & sTableName & PART2A & EditOrderStatement()
         mdtOutputGridL = oConn.GetDataTable(sSQL, sTableName)
      End If

      sTableName = msUniqueID & "_OutputGrid-S"
      If oConn.TableExists(sTableName) Then
         If (mdtOutputGridS IsNot Nothing) Then mdtOutputGridS.Dispose()
         sSQL = PART1 & sTableName & PART2A & EditOrderStatement()
         mdtOutputGridS = oConn.GetDataTable(sSQL, sTableName)
      End If

      sTableName = msUniqueID & "_Certainty-L"
      If oConn.TableExists(sTableName) Then
         If (mdtCertaintyL IsNot Nothing) Then mdtCertaintyL.Dispose()
         ' Certainty tables are ordered by Epoch, while matrix, grid and output grid tables use ID
         ' and stats tables use Bin.
         sSQL = PART1 & sTableName & PART2B & EditOrderStatement()
         mdtCertaintyL = oConn.GetDataTable(sSQL, sTableName)
      End If

      sTableName = msUniqueID & "_Certainty-S"
      If oConn.TableExists(sTableName) Then
         If (mdtCertaintyS IsNot Nothing) Then mdtCertaintyS.Dispose()
         sSQL = PART1 & sTableName & PART2B & EditOrderStatement()
         mdtCertaintyS = oConn.GetDataTable(sSQL, sTableName)
      End If

      Dim nInput As Integer
      ' Stats tables are numbered from 1 per input, so input n maps to _Stats{n}-L and array slot
      ' n-1. ReDim Preserve grows the array to that slot and keeps earlier tables; a table missing
      ' from disk leaves its slot as it was.
      If mcolInputs IsNot Nothing Then
         For nInput = 1 To mcolInputs.Count
            sTableName = msUniqueID & "_Stats" & CStr(nInput) & "-L"
            If oConn.TableExists(sTableName) Then
               sSQL = PART1 & sTableName & PART2C & EditOrderStatement()
               ReDim Preserve madtStatsL(nInput - 1)
               If (madtStatsL(nInput - 1) IsNot Nothing) Then madtStatsL(nInput - 1).Dispose()
               madtStatsL(nInput - 1) = oConn.GetDataTable(sSQL, sTableName)
            End If
         Next nInput
         For nInput = 1 To mcolInputs.Count
            sTableName = msUniqueID & "_Stats" & CStr(nInput) & "-S"
            If oConn.TableExists(sTableName) Then
               sSQL = PART1 & sTableName & PART2C & EditOrderStatement()
               ReDim Preserve madtStatsS(nInput - 1)
               If (madtStatsS(nInput - 1) IsNot Nothing) Then madtStatsS(nInput - 1).Dispose()
               madtStatsS(nInput - 1) = oConn.GetDataTable(sSQL, sTableName)
            End If
         Next nInput
      End If

      ' IIf evaluates both branches, but only the chosen one is stored. Grid, output grid,
      ' certainty and stats of a side all follow the existence of that side's matrix table alone.
      oData.AddValue("mdtMatrixL", IIf(bLongTableExists, mdtMatrixL, Nothing), GetType(System.Data.DataTable))
      oData.AddValue("mdtGridL", IIf(bLongTableExists, mdtGridL, Nothing), GetType(System.Data.DataTable))
      oData.AddValue("mdtOutputGridL", IIf(bLongTableExists, mdtOutputGridL, Nothing), GetType(System.Data.DataTable))
      oData.AddValue("mdtCertaintyL", IIf(bLongTableExists, mdtCertaintyL, Nothing), GetType(System.Data.DataTable))
      oData.AddValue("madtStatsL", IIf(bLongTableExists, madtStatsL, Nothing), GetType(System.Data.DataTable()))

      oData.AddValue("mdtMatrixS", IIf(bShortTableExists, mdtMatrixS, Nothing), GetType(System.Data.DataTable))
      oData.AddValue("mdtGridS", IIf(bShortTableExists, mdtGridS, Nothing), GetType(System.Data.DataTable))
      oData.AddValue("mdtOutputGridS", IIf(bShortTableExists, mdtOutputGridS, Nothing), GetType(System.Data.DataTable))
      oData.AddValue("mdtCertaintyS", IIf(bShortTableExists, mdtCertaintyS, Nothing), GetType(System.Data.DataTable))
      oData.AddValue("madtStatsS", IIf(bShortTableExists, madtStatsS, Nothing), GetType(System.Data.DataTable()))

      oConn.Close()
      oConn.Dispose()
      oConn = Nothing

      ' SaveINISettings reads the shared matrix settings from moLongMatrix, so the long matrix has
      ' to exist by the time a block is serialized.
      SaveINISettings(oIni)
      oData.AddValue("oIni", oIni, GetType(PelviLix.CIni))

   End Sub

#End Region

   ''' <summary>Set block name</summary>
   ''' <remarks>Cannot be hidden - used in serialization</remarks>
   Public Overrides Function Name() As String
      ' VBAScriptNotifyName returns this same string.
      Return "Consensus"
   End Function

   ''' <summary>Returns a brief description of what this block does</summary>
   ''' <remarks></remarks>
   Public Overrides Function Description() As String

      ' Builds two lines: the trained status, then either Not Configured or the input count
      ' followed by the exit method. Trained means at least one matrix table exists in the
      ' strategy database; with no strategy path both flags stay False and the text begins Not
      ' Trained. Example: three inputs with the N-Bar stop enabled give Trained, 3 Inputs, N-Bar.
      ' The finished text is passed through TL for localization.
      Dim sText As String
      Dim bLong, bShort As Boolean

      If msStrategyPath IsNot Nothing Then
         Dim oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
         oConn.Open()
         moLongMatrix.CheckMatrixExistance(oConn, msUniqueID, bLong, bShort)
         oConn.Close()
         oConn.Dispose()
      End If

      sText = IIf(bLong Or bShort, "", "Not ") & "Trained" & vbCrLf
      If mcolInputs Is Nothing OrElse mcolInputs.Count = 0 Then
         sText &= "Not Configured"
      Else
         ' The plural s is added only for more than one input: one input reads 1 Input, two read 2
         ' Inputs.
         sText &= mcolInputs.Count & " Input" & IIf(mcolInputs.Count > 1, "s", "") & vbCrLf
         ' Priority order: an enabled N-Bar stop wins over an enabled pivot stop, either wins over
         ' the trade plan, and plain orders is the fallback.
         If moStopNBar.Enabled Then
            sText &= "N-Bar"
         ElseIf moStopNPP.Enabled Then
            sText &= "Next Pivot Point"
         ElseIf mbTradePlan Then
            sText &= "Trade Plan"
         Else
            sText &= "Orders"
         End If
      End If

      Return CallaRo.modLocalize.TL(sText)

   End Function

   ''' <summary>Returns a narrative description of what this block does</summary>
   ''' <remarks></remarks>
   Public Overrides Function LongDescription() As String
      Return "Generates or filter signals using consesus of measurements"
   End Function

   Public Overrides ReadOnly Property Symbol() As String
      Get
         Return ""
      End Get
   End Property

   ''' <summary>
   ''' Joins the distinct non-empty input symbols with a pipe, in order of first appearance.
   ''' Example: inputs with symbols A, empty, B, A give A|B. The first A seeds both the array and
   ''' the string, the empty symbol is skipped, B is new and appended, and the second A is already
   ''' in the array. The result is empty when there are no inputs or none names a symbol.
   ''' </summary>
   Friend ReadOnly Property SymbolEx() As String
      Get
         Dim nInput As Integer
         Dim oInput As PelviLix.modAITypes.TypeInput
         Dim sSymbol As String = ""
         Dim asSymbols() As String

         If mcolInputs Is Nothing Then Return ""
         For nInput = 1 To mcolInputs.Count
            oInput = DirectCast(mcolInputs.Item(nInput), PelviLix.modAITypes.TypeInput)
            If oInput.sSymbol.Length > 0 Then
               If sSymbol.Length = 0 Then
                  ReDim asSymbols(0)
                  asSymbols(0) = oInput.sSymbol
                  sSymbol = oInput.sSymbol
               End If
               ' Right after seeding, the first symbol is found in the array, so it is not
               ' appended a second time.
               If Not asSymbols.Contains(oInput.sSymbol) Then
                  ReDim Preserve asSymbols(asSymbols.Length)
                  asSymbols(asSymbols.Length - 1) = oInput.sSymbol
                  sSymbol &= "|" & oInput.sSymbol
               End If
            End If
         Next nInput
         Return sSymbol

      End Get
   End Property

   Public Overrides ReadOnly Property Timeframe() As Integer
      Get
         Return 0
      End Get
   End Property

   Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
      Get
         Return False
      End Get
   End Property

   Public Overrides ReadOnly Property HasTracks() As Boolean
      Get
         Return False
      End Get
   End Property

   Public Overrides ReadOnly Property HasVote() As Boolean
      Get
         Return True
      End Get
   End Property

   Public Overrides ReadOnly Property HasFilters() As Boolean
      Get
         Return False
      End Get
   End Property

   ''' <summary>Resturn true if this object can be the last object in an analysis</summary>
   ''' <remarks>Return false to prevent the last-block-in-a-strategy designation</remarks>
   Public Overrides ReadOnly Property AllowedAsLastBlock() As Boolean
      Get
         Return True
      End Get
   End Property

   ''' <summary>
   ''' Returns NotNeeded unless retraining or collecting is on and there are at least two inputs.
   ''' With no long matrix it returns Pending. It returns Complete only for global matrices whose
   ''' collection finished, whose data check passes and where no further collecting was requested;
   ''' every other case is Pending. Example: retrain on, three inputs, global, collected, data
   ''' present and collect off gives Complete.
   ''' </summary>
   Public Overrides ReadOnly Property Trainable() As CallaRo.enuAITrain

      Get
         ' mcolInputs is read without a Nothing check, so this property expects LoadSettings or
         ' deserialization to have run first.
         If (mbRetrain Or mbCollect) And (mcolInputs.Count > 1) Then
            If moLongMatrix Is Nothing Then
               Return CallaRo.enuAITrain.enuTrainPending
            Else
               ' Only global matrices can report Complete; per-symbol matrices always fall through
               ' to Pending while training is requested.
               If mbDataCollectionComplete And moLongMatrix.Global Then
                  Dim bLong As Boolean
                  Dim oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)

                  oConn.Open()
                  bLong = moLongMatrix.CheckDataExistance(oConn, msUniqueID, False, False)
                  oConn.Close()
                  oConn.Dispose()

                  If bLong And (mbCollect = False) Then
                     'Already trained, collected and not asked for more data
                     Return CallaRo.enuAITrain.enuTrainComplete
                  End If
               End If
               Return CallaRo.enuAITrain.enuTrainPending
            End If
         Else
            Return CallaRo.enuAITrain.enuTrainNotNeeded
         End If

      End Get
   End Property

   '***********************************************************************************************************
   'Block activities
   '***********************************************************************************************************

   Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, _
                                     ByVal sProfilePath As String, _
                                     ByVal sResultsPath As String, _
                                     ByVal sStrategyPassWord As String)

      ' No DAO or ADO handles are passed, so the full overload works from the path and opens its
      ' own connections.
      LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)

   End Sub

   ''' <summary>
   ''' Loads the block from a strategy database and brings it to a usable state. Order matters: the
   ''' schema is upgraded and created before validation, LoadInputs has to fill the input tables
   ''' before ApplySettings builds mcolInputs from them, InitMatrices then sizes both matrices from
   ''' that collection, and InitializeNetworksFromDB needs the matrices InitMatrices created. Any
   ''' failure closes the connection and the INI and rethrows; success clears mbDirty.
   ''' </summary>
   Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, _
                                     ByVal sProfilePath As String, _
                                     ByVal sResultsPath As String, _
                                     ByVal sStrategyPassWord As String, _
                                     ByVal oDB As DAO.Database, _
                                     ByVal oADOConn As OleDb.OleDbConnection)
      '*** Inportant note - if the DAO and ADO connection return a NULL object,
      '*** then all access to the database happens through the path variable
      '*** and creation of new database connections. If this happens from
      '*** within Excel, then the database connections will not share the
      '*** excel DAO and ADO context. This may result in table locking of the
      '*** strategy and result databases.
      If oDB Is Nothing Or oADOConn Is Nothing Then
         ' The caller's database is reused only when both handles are given; with either one
         ' missing, the block falls back to the path and creates its own connections.
         msStrategyPath = sStrategyPath
      Else
         msStrategyPath = oDB.Name
      End If
      ' The score caches are replaced, so no score computed before this load is ever reused
      ' afterwards.
      mcolLongScoreValues = New Dictionary(Of String, Short())
      mcolShortScoreValues = New Dictionary(Of String, Short())
      mcolScoreLastDate = New Dictionary(Of String, Date)

      Dim sStrategy = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)
      ' Example: strategy file Alpha.ots and unique ID B1 give a root built from Alpha_B1_; the
      ' input script name adds Input to it.
      msVBARootName = CALMEVIA.CIDE.ScriptNameFix(sStrategy & "_" & msUniqueID & "_")
      Dim sInputScriptName = msVBARootName & "Input"
      CallaRo.modMain.goProcess.ProcessMajor = CallaRo.modLocalize.TL("Loading: %1: %2", System.IO.Path.GetFileNameWithoutExtension(msStrategyPath), msUniqueID)

      Dim oIni As New PelviLix.CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)

      ' The INI keeps the security entry Base64-encoded and encrypted. It is decoded, decrypted
      ' and compared case-sensitively with a fixed token, and the flag is set only on an exact
      ' match.
      Dim s As String = PelviLix.DecryptTripleDES(Convert.FromBase64String(oIni.LoadData("General", "Security", "")))
      mbSecurityVBX3CB = (String.Compare(s, "SECURITY_TOKEN_PLACEHOLDER", False) = 0)

      Dim oConn As PelviLix.CADOConnection
      ' The same both-handles rule picks the connection: a new one from the path and password, or
      ' a wrapper around the caller's ADO connection, which is opened only if it is still closed.
      If oDB Is Nothing Or oADOConn Is Nothing Then
         oConn = New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath, sStrategyPassWord)
      Else
         oConn = New PelviLix.CADOConnection(oADOConn)
      End If
      If oConn.State = ConnectionState.Closed Then oConn.Open()

      Try
      ' Version conversion runs before table creation and validation, so tables from older
      ' strategies are brought to the current layout before anything reads them.
      CheckVersion(oIni, oConn)
      CreateAllTables(oConn, oIni)
      ValidateTables(oConn)
      UpdateMeasurements(oConn, msUniqueID, PelviLix.modAITypes.enuAIType.enuAIConsensus)

      LoadInputs(oConn)
      ApplySettings(oIni, True)
      InitMatrices(msStrategyPath, oIni)
      InitializeNetworksFromDB(oIni)

      ' A settings date still equal to the default means none was ever saved; the current time is
      ' then stored so later loads see a fixed date.
      mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1980#)
      If mdSettingsDate = #1/1/1980# Then
         mdSettingsDate = Now
         oIni.SaveData("General", "SettingsDate", mdSettingsDate)
      End If
      Catch
         oConn.Close()
         oConn.Dispose()
         oIni.Dispose()
         Throw
      End Try

      oIni.Dispose()
      oConn.Close()
      oConn.Dispose()
      oConn = Nothing
      oIni.Dispose()
      oIni = Nothing
      mbDirty = False

   End Sub

   ''' <summary>
   ''' Writes the block to the strategy database at sPath. A full save (bReSave) creates missing
   ''' tables, stores the version string, copies both input tables, makes sure the matrix result
   ''' tables are cached, points both matrices at sPath and writes the tables with CopyMatrices
   ''' before saving the INI values. A quick save only rewrites the two input tables, saves the INI
   ''' values and reapplies them, leaving the trained matrices as they are. A dirty block gets a new
   ''' settings date first, and mbDirty is cleared at the end.
   ''' </summary>
   Public Overrides Sub SaveSettings(ByVal sPath As String, _
                                     ByVal bReSave As Boolean)

      Dim sSQL As String
      Dim dt As DataTable
      Dim bLongExist, bShortExist As Boolean

      Dim oIni As New PelviLix.CIni(sPath, msUniqueID)
      Dim oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

      CallaRo.modMain.goProcess.ProcessMajor = CallaRo.modLocalize.TL("Saving: %1: %2", System.IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)
      If mbDirty Then mdSettingsDate = Now

      If bReSave Then

         'Save complete descriptions - create places
         oConn.Open()
         CreateAllTables(oConn, oIni)
         oIni.SaveData("General", "StrategyVersion", "2006 R1")
         oConn.Close()

         'Input table
         sSQL = "SELECT * FROM [" & msUniqueID & "_Variables] ORDER BY Number ASC"
         dt = PelviLix.CADOConnection.CopyAdd(mdtNNInputs)
         oConn.Update(dt, sSQL)
         dt.Dispose()
         dt = Nothing

         'System Params table
         sSQL = "SELECT * FROM [" & msUniqueID & "_SystemParams] ORDER BY Number ASC, Parameter ASC"
         dt = PelviLix.CADOConnection.CopyAdd(mdtSystemParams)
         oConn.Update(dt, sSQL)
         dt.Dispose()
         dt = Nothing

         'Save matrices
         If msStrategyPath IsNot Nothing AndAlso msStrategyPath.Length > 0 Then
            ' When neither certainty table is cached, the result tables are read from the current
            ' strategy path, which may differ from sPath, so they can be copied there; a side with
            ' no matrix table on disk is skipped.
            If mdtCertaintyL Is Nothing AndAlso mdtCertaintyS Is Nothing Then
               'Matrix results are not cached - get them from disc.
               oConn.Dispose()
               oConn = New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
               oConn.Open()
               moLongMatrix.CheckMatrixExistance(oConn, msUniqueID, bLongExist, bShortExist)
               If bLongExist Then moLongMatrix.LoadDataTables(oConn, True, msUniqueID, mdtMatrixL, mdtGridL, mdtOutputGridL, mdtCertaintyL, madtStatsL)
               If bShortExist Then moShortMatrix.LoadDataTables(oConn, False, msUniqueID, mdtMatrixS, mdtGridS, mdtOutputGridS, mdtCertaintyS, madtStatsS)
               oConn.Close()
               oConn.Dispose()
            End If
         End If
         ' Both matrices are repointed at the target file before CopyMatrices, which asks them to
         ' create their tables there.
         moLongMatrix.Path = sPath
         moShortMatrix.Path = sPath
         oConn.Dispose()

         oConn = New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

         'Save matrix tables
         CopyMatrices(oConn)
         oConn.Dispose()

         'Save user interface values
         SaveINISettings(oIni)

      Else

         'Save input values - minimum save to avoid re-re-training scoring agent

         'Delete table
         sSQL = "DELETE * FROM [" & msUniqueID & "_Variables]"
         ' The quick save keeps the trained matrices, so only the input definitions are rewritten:
         ' existing rows are deleted first and the cached rows are then written back through
         ' Update.
         oConn.Open()
         oConn.ExecuteNonQuery(sSQL)
         oConn.Close()

         'Input table
         sSQL = "SELECT * FROM [" & msUniqueID & "_Variables] ORDER BY Number ASC"
         dt = PelviLix.CADOConnection.CopyAdd(mdtNNInputs)
         oConn.Update(dt, sSQL)
         dt.Dispose()
         dt = Nothing

         'Delete table
         sSQL = "DELETE * FROM [" & msUniqueID & "_SystemParams]"
         oConn.Open()
         oConn.ExecuteNonQuery(sSQL)
         oConn.Close()

         'System Params Table
         sSQL = "SELECT * FROM [" & msUniqueID & "_SystemParams] ORDER BY Number ASC, Parameter ASC"
         dt = PelviLix.CADOConnection.CopyAdd(mdtSystemParams)
         oConn.Update(dt, sSQL)
         dt.Dispose()
         dt = Nothing

         'Save user interface values
         SaveINISettings(oIni)

         'Latch changes
         ApplySettings(oIni, True)

      End If

      oConn.Dispose()
      oConn = Nothing
      oIni.Dispose()
      oIni = Nothing
      mbDirty = False

   End Sub

   ''' <summary>
   ''' Forwards to EditSettingsEx with no parameter or block delegates.
   ''' </summary>
   Public Overrides Function EditSettings(ByVal sProfileName As String, _
                                          ByVal sStrategyPath As String, _
                                          ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

      Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)

   End Function

   ''' <summary>
   ''' Shows the settings dialog and applies its values. An INI snapshot taken before the dialog
   ''' lets an unchanged session leave mbDirty False: after OK, the block becomes dirty when a new
   ''' snapshot differs or either input table or the dataset holds changes. Matrix resets requested
   ''' in the dialog apply even when it is cancelled, and after the security check the input scripts
   ''' are saved and compiled on every exit. Returns True only when the dialog ends with OK.
   ''' </summary>
   Public Overrides Function EditSettingsEx(ByVal sProfileName As String, _
                                            ByVal sPath As String, _
                                            ByVal delAddParam As DelegateAddStrategyFinderParameter, _
                                            ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

      Dim frm As New frmBlockConsensus
      Dim oIniInitial As New PelviLix.CIni
      Dim oIniCurrent As New PelviLix.CIni
      Dim bOK As Boolean
      Dim sStrategy As String
      Dim oConn As PelviLix.CADOConnection

      'Security check
      If Not (goSecurity.AuthorizedARM4Stocks() Or goSecurity.AuthorizedARM4Futures() _
         Or goSecurity.AuthorizedARM4Funds()) Then
         ' Both branches refuse without opening the dialog; the block's security flag only decides
         ' which message is shown.
         If mbSecurityVBX3CB Then
            MsgBox(CallaRo.modLocalize.TL("You must be a Dalriza Club member to edit AI components. To find out more about joining the club call 1-800-555-0100."), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Not Authorized"))
            Return False
         Else
            MsgBox(CallaRo.modLocalize.TL("You're not authorized to use the Consensus block."), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Not Authorized"))
            Return False
         End If
      End If

      mdelAddParam = delAddParam
      frm.BlockReadOnly = Me.BlockReadOnly

      'Check blocks and get INI settings
      SaveINISettings(oIniInitial)
      ' InitMatrices creates the matrices if they are missing, since the dialog receives and edits
      ' them directly.
      InitMatrices(sPath, oIniInitial)

      'Call the dialog
      sStrategy = System.IO.Path.GetFileNameWithoutExtension(sPath)
      ' When a parameter delegate was given, the dialog gets this block's
      ' AddStrategyFinderParameters wrapper instead, and the original delegate is kept in
      ' mdelAddParam.
      If mdelAddParam IsNot Nothing Then delAddParam = AddressOf AddStrategyFinderParameters
      frm.Initialize(sPath, _
                     msUniqueID, _
                     mcolInputs, _
                     moStopNBar, _
                     moStopNPP, _
                     mnTargetType, _
                     mbRetrain, _
                     mfLongCutOff, _
                     mfShortCutoff, _
                     moLongMatrix, _
                     moShortMatrix, _
                     msVBARootName, _
                     msSelectedSymbol, _
                     mbLogScore, _
                     mfTargetParameter, _
                     msVBATargetLong, _
                     msVBATargetshort, _
                     mbTargetCutoff, _
                     goSecurity.AuthorizedDalrizaInternal(), _
                     mbCollect, _
                     delAddParam)
      bOK = (frm.ShowDialog = Windows.Forms.DialogResult.OK)
      ' A reset of either side clears both matrices and drops the per-symbol entries, so
      ' LoadLocalMatrix returns Nothing until matrices are loaded again.
      If frm.ResetLong Or frm.ResetShort Then
         moLongMatrix.ResetMatrix()
         moShortMatrix.ResetMatrix()
         matMatrix = Nothing
      End If

      'Apply the new settings
      If bOK Then

         frm.GetValues(mcolInputs, _
                       moStopNBar, _
                       moStopNPP, _
                       mnTargetType, _
                       mbRetrain, _
                       mfLongCutOff, _
                       mfShortCutoff, _
                       moLongMatrix, _
                       moShortMatrix, _
                       msSelectedSymbol, _
                       msVBATargetLong, _
                       msVBATargetshort, _
                       mbTargetCutoff, _
                       mbCollect)

         ' Writes the edited inputs back into the cached input tables, so the change checks below
         ' and a later SaveSettings see them.
         UpdateAIDataTables(mcolInputs, _
                            PelviLix.modAITypes.enuAIType.enuAIConsensus, _
                            False, mdtNNInputs, mdtSystemParams)

         'Compare filename to initial
         If mbDirty = False Then
            ' Dirtiness from the INI is found by comparing snapshots of all saved values before
            ' and after the dialog.
            SaveINISettings(oIniCurrent)
            mbDirty = (oIniInitial.CompareTo(oIniCurrent) <> 0)
         End If

         'Compare tracked datatables
         If mbDirty = False Then mbDirty = (mdtNNInputs.GetChanges IsNot Nothing)
         ' Any pending change in either tracked table or the dataset also marks the block dirty.
         If mbDirty = False Then mbDirty = (mdtSystemParams.GetChanges IsNot Nothing)
         If mbDirty = False Then mbDirty = (mdsData.GetChanges IsNot Nothing)

      End If

      'Check training limits
      If mbDataCollectionComplete Then
         ' A collection marked complete is cleared when the strategy at sPath no longer holds the
         ' collected data, so Trainable reports Pending again.
         oConn = New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
         oConn.Open()
         If Not moLongMatrix.CheckDataExistance(oConn, msUniqueID) Then mbDataCollectionComplete = False
         oConn.Close()
         oConn.Dispose()
      End If

      'Update the compiled scripts
      Compile(sStrategy, True)

      oIniInitial.Dispose()
      oIniInitial = Nothing
      oIniCurrent.Dispose()
      oIniCurrent = Nothing
      frm.Dispose()
      Return bOK

   End Function

   ''' <summary>
   ''' Removes what this block stores in the database at sPath: the input and parameter tables, a
   ''' table named after the bare unique ID, all matrix results, and the scripts under this block's
   ''' name prefix. Each table is dropped only when present, so a repeated or partial delete does
   ''' not fail. msVBARootName is rebuilt from sPath first, so the scripts deleted are those of that
   ''' strategy.
   ''' </summary>
   Public Overrides Sub DeleteSettings(ByVal sPath As String)

      Dim oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)

      oConn.Open()
      If (oConn.TableExists(msUniqueID & INPUTS_TABLE)) Then
         oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Variables]")
      End If
      If (oConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE)) Then
         oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_SystemParams]")
      End If
      If (oConn.TableExists(msUniqueID)) Then
         oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
      End If
      oConn.Close()
      oConn.Dispose()
      oConn = Nothing

      NSConsensusMatrixSolver.CMatrix.DeleteResults(sPath, msUniqueID, False)

      Dim sStrategyName As String = System.IO.Path.GetFileNameWithoutExtension(sPath)
      msVBARootName = CALMEVIA.CIDE.ScriptNameFix(sStrategyName & "_" & msUniqueID & "_")
      CStrategyManager.DeleteScriptsOfThisBlock(sStrategyName, msVBARootName, Nothing)

   End Sub

   ''' <summary>
   ''' Saves the input scripts for both targets and collects the saved names in a case-insensitive
   ''' set, then passes this block's prefix and that set to DeleteScriptsOfThisBlock. Always returns
   ''' True.
   ''' </summary>
   Public Function SaveScripts(ByVal sStrategyName As String) As Boolean

      Dim hsSavedScripts As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

      SaveInputScripts(mdtNNInputs, msVBATargetLong, msVBATargetshort, _
                       msVBARootName, msVBARootName & "Input", sStrategyName, _
                       PelviLix.modAITypes.enuAIType.enuAIConsensus, True, False, _
                       hsSavedScripts)

      CStrategyManager.DeleteScriptsOfThisBlock(sStrategyName, msVBARootName, hsSavedScripts)
      Return True

   End Function

   ''' <summary>
   ''' Optionally saves the scripts, then compiles the input scripts. sError is never assigned in
   ''' this method, so the result is True in every case.
   ''' </summary>
   Public Function Compile(ByVal sStrategyName As String, ByVal bSaveScripts As Boolean) As Boolean
      Dim sError As String

      If (bSaveScripts) Then SaveScripts(sStrategyName)

      CompileInputScripts(sStrategyName, True)

      If (sError Is Nothing) Then
         Return True
      Else
         Return False
      End If

   End Function

   ''' <summary>
   ''' Replaces the timeframe list with nNumPCs entries built from the parallel periodicity and
   ''' compression arrays, each CPeriod serving as both key and value. Entries are ordered by the
   ''' CPeriod comparer, and SortedList.Add throws on a key that compares equal to one already
   ''' added. UploadData later receives this list for every upload.
   ''' </summary>
   Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, _
                                      ByRef anPeriodicity() As enuPeriodicity, _
                                      ByRef anCompression() As Short)

      Dim oTimeframe As PelviLix.CPeriod
      Dim nIndex As Integer

      mcolTimeframes = New SortedList(New PelviLix.CPeriod, nNumPCs)
      For nIndex = 0 To nNumPCs - 1
         oTimeframe = New PelviLix.CPeriod(CType(anPeriodicity.GetValue(nIndex), enuPeriodicity), CType(anCompression.GetValue(nIndex), Short))
         mcolTimeframes.Add(oTimeframe, oTimeframe)
      Next nIndex

   End Sub

   '***********************************************************************************************************
   'Parameters
   '***********************************************************************************************************

   Public Overrides Sub GetParameterList(ByVal colList As SortedList)

      ' Exposes three optimizable parameters; their names have to match the keys SetParameters
      ' looks up.
      colList.Add("Long Cutoff", enuFieldType.enuSingle)
      colList.Add("Short Cutoff", enuFieldType.enuSingle)
      colList.Add("Filter Type", enuFieldType.enuBoolean) ': True to use score, false for target for filtering

   End Sub

   ''' <summary>
   ''' Applies only the keys that are present; a missing key leaves its value as it was, and the
   ''' settings date is stamped even when no key matches. Filter Type True makes the cutoffs compare
   ''' against the raw prediction.
   ''' </summary>
   Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, ByVal bResetTraining As Boolean)

      If colList.Contains("Long Cutoff") Then mfLongCutOff = CType(colList("Long Cutoff"), Single)
      If colList.Contains("Short Cutoff") Then mfShortCutoff = CType(colList("Short Cutoff"), Single)
      If colList.Contains("Filter Type") Then mbTargetCutoff = CType(colList("Filter Type"), Boolean)
      mdSettingsDate = Now

   End Sub

   '***********************************************************************************************************
   'Build tools
   '***********************************************************************************************************

   Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, _
                                  ByVal asBaseUniqueID() As String, _
                                  ByVal asStrategy() As String, _
                                  ByVal asUniqueID() As String, _
                                  ByVal nIndex As Integer, _
                                  ByVal bSaveSettings As Boolean)

      ' Loads this block's settings from another strategy and unique ID and, when bSaveSettings is
      ' set, writes them into the base strategy under this block's own ID. With no strategy list,
      ' the source is the base strategy with the ID at nIndex of asBaseUniqueID; otherwise both
      ' come from asStrategy and asUniqueID. msUniqueID and msStrategyPath are switched to the
      ' source while loading and restored afterwards, because every loader and table name reads
      ' those fields.
      Dim sStrategy As String
      Dim sUniqueID As String
      Dim sStrategyPath As String
      Dim sSaveUniqueID As String
      Dim sSaveStrategyPath As String
      Dim oConn As PelviLix.CADOConnection
      Dim oIni As PelviLix.CIni
      Dim sInputScriptName As String
      Dim bLongExist, bShortExist As Boolean
      Dim hsSavedScripts As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

      If asStrategy Is Nothing Then
         sStrategy = sBaseStrategy
         sUniqueID = asBaseUniqueID(nIndex)
      Else
         sStrategy = asStrategy(nIndex)
         sUniqueID = asUniqueID(nIndex)
      End If

      'Redim all blocks
      sStrategyPath = PelviLix.UserAppPath() & "\Strategies\" & sStrategy & ".ots"
      sSaveUniqueID = msUniqueID
      sSaveStrategyPath = msStrategyPath
      msUniqueID = sUniqueID
      msStrategyPath = sStrategyPath
      oConn = New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sStrategyPath, "")
      oConn.Open()
      LoadInputs(oConn)
      oConn.Close()
      oConn.Dispose()
      oIni = New PelviLix.CIni(sStrategyPath, msUniqueID, "", Nothing)
      ApplySettings(oIni, False)
      InitMatrices(sStrategyPath, oIni)
      InitializeNetworksFromDB(oIni)
      oIni.Dispose()

      'Script names
      sInputScriptName = msVBARootName & "Input"

      ' The scripts are saved and compiled under the base strategy name, while the loaded settings
      ' still belong to the source.
      Compile(sBaseStrategy, True)

      If bSaveSettings Then

         'Save matrix results
         oConn = New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
         ' With the source identity still in place, its matrix result tables are cached here.
         ' Because a certainty table is then cached, the later SaveSettings skips its own reload
         ' and copies these tables.
         oConn.Open()
         moLongMatrix.CheckMatrixExistance(oConn, msUniqueID, bLongExist, bShortExist)
         If (bLongExist) Then moLongMatrix.LoadDataTables(oConn, True, msUniqueID, mdtMatrixL, mdtGridL, mdtOutputGridL, mdtCertaintyL, madtStatsL)
         If (bShortExist) Then moShortMatrix.LoadDataTables(oConn, False, msUniqueID, mdtMatrixS, mdtGridS, mdtOutputGridS, mdtCertaintyS, madtStatsS)
         oConn.Close()
         oConn.Dispose()

      End If

      'Restore unique ID
      msUniqueID = sSaveUniqueID
      ' From here on every table name again uses this block's own ID and strategy path.
      msStrategyPath = sSaveStrategyPath

      If bSaveSettings Then
         sStrategyPath = PelviLix.UserAppPath() & "\Strategies\" & sBaseStrategy & ".ots"
         ' The base strategy's existing tables, results and scripts for this ID are removed before
         ' the full save recreates them from the loaded state.
         DeleteSettings(sStrategyPath)
         SaveSettings(sStrategyPath, True)
      End If

   End Sub

   '***********************************************************************************************************
   'Screen Activities
   '***********************************************************************************************************

   ''' <summary>Plot each chart system</summary>
   Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, _
                             ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                             ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As LandeBex, _
                             ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, _
                             ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, _
                             ByRef tSettings As CallaRo.TypeAnalyzeSettings)

      ' Draws the long score in green and the short score in red as pane indicators, for the sides
      ' TrainFor allows, each inside a band from its lowest to its highest score. Only pane plots
      ' are handled. No voted arrays are passed, and AssignScore uses those only for logging, so
      ' the plotted scores depend only on the inputs and the matrices.
      If oPlot.PlotType <> enuPlotType.enuPlotPane Then Exit Sub

      Dim anInvalid(), anNull() As Integer
      Dim afData As Single(,)
      Dim abData As Boolean(,)
      ' The arrays span record 0 to the last record of the window, matching the range AssignScore
      ' ReDims, so they can be indexed by absolute record.
      Dim anScoringLong(0 To nStartRec + nNumRec - 1) As Short
      Dim anScoringShort(0 To nStartRec + nNumRec - 1) As Short
      Dim afPredictionLong(0 To nStartRec + nNumRec - 1) As Single
      Dim afPredictionShort(0 To nStartRec + nNumRec - 1) As Single
      Dim bPlotLong As Boolean = (moLongMatrix.TrainFor <> enuTrainFor.enuTrainForShortOnly)
      Dim bPlotShort As Boolean = (moLongMatrix.TrainFor <> enuTrainFor.enuTrainForLongOnly)

      'Upload data
      UploadData(mcolInputs, msStrategyPath, oDP, nStartRec, nNumRec, msVBARootName & "Input", afData, abData, PelviLix.modAITypes.enuAIType.enuAIConsensus, False, mcolTimeframes)

      'Assign score
      If bPlotLong Then
         If Not afData Is Nothing Then
            AssignScore(True, oDP, nStartRec, nNumRec, anInvalid, anNull, _
                        anScoringLong, afPredictionLong, _
                        afData, abData, oSymbol, Nothing, _
                        New TypeAnalyzeSettings)
            Dim afLongPlot(0 To nStartRec + nNumRec - 1) As Single
            Dim afSignalZeros(0 To nStartRec + nNumRec - 1) As Single
            Dim afSignalFonds(0 To nStartRec + nNumRec - 1) As Single
            ' The band bounds start inverted (minimum 100, maximum 0), so the first score sets
            ' both. The loops run from record 0, so any records before nStartRec add their zero
            ' score. Example: scores 20, 70 and 45 from record 0 give a band from 20 to 70.
            Dim fMin As Single = 100
            Dim fMax As Single = 0
            For nInput As Integer = 0 To nStartRec + nNumRec - 1
               afLongPlot(nInput) = anScoringLong(nInput)
               fMin = Math.Min(fMin, anScoringLong(nInput))
               fMax = Math.Max(fMax, anScoringLong(nInput))
            Next nInput
            For nInput As Integer = 0 To nStartRec + nNumRec - 1
               afSignalZeros(nInput) = fMin
               afSignalFonds(nInput) = fMax
            Next nInput
            oPlot.PlotFullIndicator(nStartRec, nStartRec + nNumRec - 1, _
                                    afLongPlot, _
                                    ColorTranslator.ToOle(Color.Green), enuLineStyle.enuSolid, 1, _
                                    afSignalZeros, afSignalFonds)
         End If
      End If
      If bPlotShort Then
         If Not afData Is Nothing Then
            AssignScore(False, oDP, nStartRec, nNumRec, anInvalid, anNull, _
                        anScoringShort, afPredictionShort, _
                        afData, abData, oSymbol, Nothing, _
                        New TypeAnalyzeSettings)
            Dim afShortPlot(0 To nStartRec + nNumRec - 1) As Single
            Dim afSignalZeros(0 To nStartRec + nNumRec - 1) As Single
            Dim afSignalFonds(0 To nStartRec + nNumRec - 1) As Single
            Dim fMin As Single = 100
            Dim fMax As Single = 0
            For nInput As Integer = 0 To nStartRec + nNumRec - 1
               afShortPlot(nInput) = anScoringShort(nInput)
               fMin = Math.Min(fMin, anScoringShort(nInput))
               fMax = Math.Max(fMax, anScoringShort(nInput))
            Next nInput
            For nInput As Integer = 0 To nStartRec + nNumRec - 1
               afSignalZeros(nInput) = fMin
               afSignalFonds(nInput) = fMax
            Next nInput
            oPlot.PlotFullIndicator(nStartRec, nStartRec + nNumRec - 1, _
                                    afShortPlot, _
                                    ColorTranslator.ToOle(Color.Red), enuLineStyle.enuSolid, 1, _
                                    afSignalZeros, afSignalFonds)
         End If
      End If
   End Sub

   ''' <summary>
   ''' A left click alone calls DoAssistant; a shift-left-click opens the vote probe for record
   ''' lRec. Any other button or shift combination is ignored.
   ''' </summary>
   Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, _
                                  ByVal sStrategyID As String, ByVal sBlockID As String, _
                                  ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, _
                                  ByRef tSettings As CallaRo.TypeAnalyzeSettings, _
                                  ByVal oSymbol As LandeBex, _
                                  ByVal nPeriodicity As CallaRo.enuPeriodicity, _
                                  ByVal nCompression As Short, _
                                  ByVal lRec As Integer, _
                                  ByVal sStrategyPath As String)

      If nButton = 1 And nShift = 0 Then DoAssistant(oDP, oResult)
      If nButton = 1 And nShift = 1 Then DoVoteProbe(oDP, oSignals, lRec, oSymbol, oResult)

   End Sub

   Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, _
                                   ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, _
                                   ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As CallaRo.TypeAnalyzeSettings, _
                                   ByVal sName As String, ByVal nType As enuTrackType)

   End Sub

   ''' <summary>
   ''' Disposes only the two input tables and their dataset; the matrix result tables and matrices
   ''' are not touched here.
   ''' </summary>
   Public Sub Dispose() Implements IDisposable.Dispose
      If mdtNNInputs IsNot Nothing Then mdtNNInputs.Dispose()
      If mdtSystemParams IsNot Nothing Then mdtSystemParams.Dispose()
      If mdsData IsNot Nothing Then mdsData.Dispose()
   End Sub

   '*********************************************************************************************************************************************
   '*********************************************************************************************************************************************

   ''' <summary>Execute the analysis algorithm</summary>
   ''' <param name="oDP">Datprovider to scan</param>
   ''' <param name="nStartRec">Start analysis on this record</param>
   ''' <param name="nNumRec">Number of records to process</param>
   ''' <param name="tSettings">Input/output settings block</param>
   ''' <param name="oSignals">Output: Signals</param>
   ''' <remarks>
   ''' </remarks>
   Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, _
                                ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                ByVal bOptimize As Boolean, _
                                ByRef tSettings As TypeAnalyzeSettings, _
                                ByVal oSymbol As LandeBex, _
                                ByVal oResult As CVotingResultBase, _
                                ByRef oSignals As CVotingSignalsBase, _
                                ByRef anScoreLong() As Short, _
                                ByRef anScoreShort() As Short)

      ' Runs one pass of the training or scoring cycle, chosen by tSettings.nPass. The collection
      ' passes prepare and then fill the sample tables per symbol, the completion pass logs the
      ' elapsed time, and the final-train and final-adaptation passes build the global or
      ' per-symbol matrices. The score pass fills anScoreLong and anScoreShort and, through Score,
      ' the vote line.
      Dim nPass As enuNeuralNetworkPass
      Dim sKey As String
      Dim bValid As Boolean
      ' A Static local keeps its value between calls, one per instance; it is set when collection
      ' starts and read when the completion pass logs the elapsed seconds.
      Static dStartTime As Date

      'Check for hijacked pass
      nPass = tSettings.nPass
      ' With collecting off and retraining off, a final-train pass is turned into no pass, so a
      ' block that is already trained does not train again.
      If mbCollect = False Then
         If (mbRetrain = False) And (nPass = enuNeuralNetworkPass.enuNNFinalTrain) Then nPass = enuNeuralNetworkPass.enuNNNoPass
      End If
      ' AndAlso binds tighter than OrElse. The call therefore ends when there are no inputs, or
      ' when neither collecting nor retraining is on and the pass value is non-zero, which leaves
      ' only a zero-valued pass to run in that case.
      If mcolInputs.Count < 1 OrElse (mbCollect = False And mbRetrain = False) AndAlso CBool(nPass) Then Exit Sub

      Select Case nPass
         Case enuNeuralNetworkPass.enuNNDataCollection
            InitializeDataCollection()
            dStartTime = DateAndTime.Now
         Case enuNeuralNetworkPass.enuNNFinalAdaptation
            TrainPerSymbol(oSymbol)
         Case enuNeuralNetworkPass.enuNNNoPass
            'No pass required at this stage
         Case enuNeuralNetworkPass.enuNNPerformDataCollection
            PerformDataCollection(oDP, lStartRec, lNumRec, tSettings, oSymbol, oResult, oSignals)
         Case enuNeuralNetworkPass.enuNNDataCollectionComplete
            mbDataCollectionComplete = True
            CallaRo.modOTError.Log(CallaRo.modLocalize.TL("Data collection complete: %1 sec.", CStr(CInt(DateAndTime.Now.Subtract(dStartTime).TotalSeconds))))
         Case enuNeuralNetworkPass.enuNNFinalTrain
            Train()
         Case enuNeuralNetworkPass.enuNNScore
            If oSignals Is Nothing Then
               ' Example key: symbol XYZ, periodicity value 2 and compression 1 give XYZ;2;1, so
               ' each timeframe of a symbol has its own cache entry.
               sKey = oDP.Symbol & ";" & CInt(nPeriodicity) & ";" & nCompression.ToString
               ' An entry counts only if all three dictionaries hold the key and the stored date
               ' equals the date at record lNumRec - 1; a new bar changes that date and forces a
               ' rescore.
               bValid = (mcolLongScoreValues.ContainsKey(sKey) _
                         AndAlso mcolShortScoreValues.ContainsKey(sKey) _
                         AndAlso mcolScoreLastDate.ContainsKey(sKey) _
                         AndAlso mcolScoreLastDate(sKey) = oDP.Date(lNumRec - 1))
               If bValid Then
                  ' The cached arrays themselves are returned, not copies, so a caller writing
                  ' into them changes the cache too.
                  anScoreLong = mcolLongScoreValues(sKey)
                  anScoreShort = mcolShortScoreValues(sKey)
               End If
            End If
            ' When signals are passed, sKey stays Nothing and bValid False, so scoring always runs
            ' and the cache is left untouched.
            If bValid = False Then

               Dim nProbeSignal As enuSignals
               Dim nProbeScore As Integer
               Dim fPrediction As Single
               Dim oProbe As PelviLix.CAIProbe = Nothing

               Score(oDP, lStartRec, lNumRec, tSettings, oSignals, nPeriodicity, oSymbol, _
                     nProbeSignal, nProbeScore, fPrediction, oProbe, anScoreLong, anScoreShort)
               If oSignals Is Nothing Then
                  ' Existing entries are removed before Add, since Dictionary.Add throws on a
                  ' duplicate key.
                  If mcolLongScoreValues.ContainsKey(sKey) Then mcolLongScoreValues.Remove(sKey)
                  mcolLongScoreValues.Add(sKey, anScoreLong)
                  If mcolShortScoreValues.ContainsKey(sKey) Then mcolShortScoreValues.Remove(sKey)
                  mcolShortScoreValues.Add(sKey, anScoreShort)
                  If mcolScoreLastDate.ContainsKey(sKey) Then mcolScoreLastDate.Remove(sKey)
                  mcolScoreLastDate.Add(sKey, oDP.Date(lNumRec - 1))
               End If
            End If
         Case Else

      End Select

   End Sub

   '*********************************************************************************************************************************************
   'Write scripts to work folder
   '*********************************************************************************************************************************************

   Public Overrides ReadOnly Property VBAScriptNotifyName() As String
      Get
         Return Name()
      End Get
   End Property

   Public Overrides ReadOnly Property VBAScriptNotifyPriority() As CallaRo.enumNotifyPriority
      Get
         Return CallaRo.enumNotifyPriority.enumNormalPriority
      End Get
   End Property

   Public Overrides Sub VBAScriptDeleted(ByVal nType As CallaRo.enumVBAScriptType, ByVal sProgID As String)

   End Sub

   Public Overrides Sub VBAScriptChanged(ByRef anType() As CallaRo.enumVBAScriptType, ByRef asProgID() As String)

   End Sub

   Public Overrides Sub VBAScriptChangedFinalCall()

   End Sub

#Region " Private Functions "

#Region " Settings "

   ''' <summary>
   ''' Rebuilds the working state from the INI and the input tables: stops through InitStops,
   ''' mcolInputs through InitInputs, then the user-interface values. Both cutoffs fall back to an
   ''' older shared ScoreCutoff value; an INI with ScoreCutoff 60 and no LongCutoff entry gives a
   ''' long cutoff of 60. The date defaults put the start after the end, so the training window is
   ''' empty until collection widens it.
   ''' </summary>
   Private Sub ApplySettings(ByVal oIni As PelviLix.CIni, ByVal bInitStops As Boolean)

      'Stops: Create and clear if not designated to use
      InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, bInitStops)
      InitInputs(mdtNNInputs, mdtSystemParams, PelviLix.modAITypes.enuAIType.enuAIConsensus, False, mcolInputs)

      'User interface values only
      Dim fCutoff As Single
      fCutoff = oIni.LoadData("ScoreCutoff", "Value", 0.0)
      mfLongCutOff = oIni.LoadData("LongCutoff", "Value", fCutoff)
      mfShortCutoff = oIni.LoadData("ShortCutoff", "Value", fCutoff)
      mbTargetCutoff = oIni.LoadData("TargetCutoff", "Value", False)

      ' With no Train entry the block asks to train, so a new block trains on its first run.
      mbRetrain = oIni.LoadData("Train", "Value", True)                            'U/I: True to retrain network
      mnTargetType = CType(oIni.LoadData("TargetType", "Value", 0), enuTargetType)
      mdTrainDateStart = oIni.LoadData("Samples", "StartDate", DateTime.Today)
      mdTrainDateEnd = oIni.LoadData("Samples", "EndDate", #1/1/1970#)            'End date for training samples
      mbShowLongSettings = oIni.LoadData("Settings", "ShowLong", True)             'Default settings.
      mfTargetParameter = oIni.LoadData("Settings", "TargetParameter", 20)         'U/I: Parameter for target accuracy
      msVBATargetLong = oIni.LoadData("Settings", "VBATargetLong", "")
      msVBATargetshort = oIni.LoadData("Settings", "VBATargetShort", "")
      mbCollect = oIni.LoadData("Samples", "Collect", False)
      mbDataCollectionComplete = oIni.LoadData("Samples", "Collected", False)

   End Sub

   ''' <summary>
   ''' Checks that both input tables have the fields, types, sizes, primary keys and field counts
   ''' that CreateVariableTable and CreateSystemParamsTable produce: nine fields keyed on Number,
   ''' and four fields keyed on Number plus Parameter. Any mismatch raises an error, which
   ''' LoadSettings passes on after closing its connection.
   ''' </summary>
   Private Sub ValidateTables(ByVal oConn As PelviLix.CADOConnection)

      Dim bValid As Boolean

      'Input table
      bValid = oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, _
                                    "Number", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
            And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, _
                                     "Measurement", OleDb.OleDbType.WChar, 255, True, False, Nothing) _
            And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, _
                                    "Condition", OleDb.OleDbType.WChar, 255, True, False, Nothing) _
            And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, _
                                        "Symbol", OleDb.OleDbType.WChar, 255, True, False, Nothing) _
               And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, _
                                        "Timeframe", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
               And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, _
                                        "Dynamic", OleDb.OleDbType.Boolean, 0, True, False, Nothing) _
               And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, _
                                        "Tolerance", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
               And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, _
                                        "Signal", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
               And oConn.FieldTypeCheck(msUniqueID & INPUTS_TABLE, _
                                        "Type", OleDb.OleDbType.Integer, 0, True, False, Nothing)
      bValid = bValid And oConn.PrimaryKeyCheck(msUniqueID & INPUTS_TABLE, _
                                                New String() {"Number"})
      ' The field count has to match exactly, so an extra column fails validation just as a
      ' missing one does.
      bValid = bValid And oConn.NumFieldCheck(msUniqueID & INPUTS_TABLE, 9)

      'SYSTEMPARAMS table
      bValid = bValid And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, _
                                               "Number", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                   And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, _
                                            "Parameter", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                   And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, _
                                            "ParameterName", OleDb.OleDbType.WChar, 255, True, False, Nothing) _
                   And oConn.FieldTypeCheck(msUniqueID & SYSTEMPARAMS_TABLE, _
                                            "Value", OleDb.OleDbType.Single, 0, True, False, Nothing)
      bValid = bValid And oConn.PrimaryKeyCheck(msUniqueID & SYSTEMPARAMS_TABLE, _
                                                New String() {"Number", "Parameter"})
      bValid = bValid And oConn.NumFieldCheck(msUniqueID & SYSTEMPARAMS_TABLE, 4)

      If Not bValid Then
         Err.Raise(-1, "CBlockScoring.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
         Exit Sub
      End If

   End Sub

   ''' <summary>
   ''' Only missing tables are created, so existing data survives both LoadSettings and a full
   ''' SaveSettings.
   ''' </summary>
   Private Sub CreateAllTables(ByVal oConn As PelviLix.CADOConnection, ByVal oIni As PelviLix.CIni)

      'Special tables
      If Not oConn.TableExists(msUniqueID & INPUTS_TABLE) Then CreateVariableTable(oConn)
      If Not oConn.TableExists(msUniqueID & SYSTEMPARAMS_TABLE) Then CreateSystemParamsTable(oConn)

   End Sub

   '*********************************************************************************************************************************************
   'User management
   '*********************************************************************************************************************************************

   Private Sub CreateDataTable(ByVal nNumInputs As Integer, _
                               ByVal bLong As Boolean)

      ' Creates the sample table _Data-L or _Data-S with the fixed columns Rec, Symbol, Date,
      ' TargetDate and Target, then one InputN column and one ConditionN bit per input, then Use;
      ' Rec is the primary key. Example: two inputs give Input1, Input2, Condition1, Condition2
      ' after Target. SaveDataToTable builds its INSERT column list in the same pattern, so the
      ' two have to change together.
      Dim sSQL As String, n As Integer
      Dim sDataTable As String
      Dim oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)

      'Build the table
      sDataTable = msUniqueID & IIf(bLong, "_Data-L", "_Data-S")
      sSQL = "CREATE TABLE [" & sDataTable
      sSQL = sSQL & "] ([Rec]                  INT NOT NULL, "
      sSQL = sSQL & "[Symbol]                TEXT(255) NOT NULL, "
      sSQL = sSQL & "[Date]                  DATE NOT NULL, "
      sSQL = sSQL & "[TargetDate]            DATE NOT NULL, "
      sSQL = sSQL & "[Target]                FLOAT NOT NULL, "
      ' nNumInputs is the per-side count from CountInputs, so the long and short tables can have
      ' different widths.
      For n = 1 To nNumInputs
         sSQL = sSQL & "[" & "Input" & CStr(n) & "]   FLOAT NOT NULL, "
      Next n
      For n = 1 To nNumInputs
         sSQL = sSQL & "[" & "Condition" & CStr(n) & "]   BIT NOT NULL, "
      Next n
      sSQL = sSQL & "[Use]   BIT NOT NULL, "
      sSQL = sSQL & "Primary Key ([Rec]))"

      oConn.Open()
      oConn.ExecuteNonQuery(sSQL)
      oConn.Close()
      oConn.Dispose()
      oConn = Nothing

   End Sub

   Private Sub CreateVariableTable(ByVal oConn As PelviLix.CADOConnection)

      Dim sSQL As String

      ' The nine columns and the Number key have to stay in step with the checks in
      ' ValidateTables.
      sSQL = "CREATE TABLE [" & msUniqueID & "_Variables] ([Number]             INT NOT NULL, " & _
                                                         "[Measurement]         TEXT(255) NOT NULL, " & _
                                                         "[Condition]           TEXT(255) NOT NULL, " & _
                                                         "[Symbol]              TEXT(255) NOT NULL, " & _
                                                         "[Timeframe]           INT NOT NULL, " & _
                                                         "[Dynamic]             BIT NOT NULL, " & _
                                                         "[Tolerance]           INT NOT NULL, " & _
                                                         "[Signal]              INT NOT NULL, " & _
                                                         "[Type]                INT NOT NULL, " & _
             "Primary Key ([Number]))"
      oConn.ExecuteNonQuery(sSQL)

   End Sub

   Private Sub CreateSystemParamsTable(ByVal oConn As PelviLix.CADOConnection)

      Dim sSQL As String
      ' The four columns and the compound key have to stay in step with the checks in
      ' ValidateTables.
      sSQL = "CREATE TABLE [" & msUniqueID & "_SystemParams] ([Number]             INT NOT NULL, " & _
                                                            "[Parameter]           INT NOT NULL, " & _
                                                            "[ParameterName]       TEXT(255) NOT NULL, " & _
                                                            "[Value]               SINGLE NOT NULL, " & _
                                                            "Primary Key ([Number], [Parameter]))"
      oConn.ExecuteNonQuery(sSQL)

   End Sub

   '*********************************************************************************************************************************************
   'Data management: Database updates
   '*********************************************************************************************************************************************

   Private Sub AddInputParameter(ByVal oConnection As PelviLix.CADOConnection, _
                                 ByVal oIndicator As INSPlottable, _
                                 ByVal sName As String)

      Dim sSQL As String
      Dim n As Integer, fValue As Single

      ' Replaces the stored parameters of one named indicator: its existing rows in the
      ' _Parameters table are deleted, then one row per indicator parameter is inserted with its
      ' index, name and value. Text passes through SQLFixup and the value through NumericToUS
      ' before it is spliced into the SQL.
      sSQL = "DELETE FROM [" & msUniqueID & "_Parameters] WHERE [Name]='" & PelviLix.modDBUtils.SQLFixup(sName) & "'"
      oConnection.ExecuteNonQuery(sSQL)
      For n = 0 To oIndicator.NumParameters - 1
         fValue = oIndicator.ParameterValue(CType(n, Short))
         sSQL = "INSERT INTO [" & msUniqueID & "_Parameters] ([Name], [Parameter], [ParameterName], [Value]) VALUES ('" & PelviLix.modDBUtils.SQLFixup(sName) & "', " & CStr(n) & ", '" & PelviLix.modDBUtils.SQLFixup(oIndicator.ParameterName(CType(n, Short))) & "', " & PelviLix.modDBUtils.NumericToUS(fValue) & ")"
         oConnection.ExecuteNonQuery(sSQL)
      Next n

   End Sub

   '*********************************************************************************************************************************************
   'Physical INPUT/OUTPUT
   '*********************************************************************************************************************************************

   Private Sub LoadInputs(ByVal oConnection As PelviLix.CADOConnection)

      ' The old tables and dataset are disposed before the fresh reads, so nothing else should
      ' still hold references to them.
      If mdtNNInputs IsNot Nothing Then mdtNNInputs.Dispose()
      If mdtSystemParams IsNot Nothing Then mdtSystemParams.Dispose()
      If mdsData IsNot Nothing Then mdsData.Dispose()

      mdtNNInputs = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Variables] ORDER BY Number ASC", msUniqueID & INPUTS_TABLE)
      mdtSystemParams = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_SystemParams] ORDER BY Number ASC, Parameter ASC", msUniqueID & SYSTEMPARAMS_TABLE)
      ' The two tables are read sorted by Number (and Parameter) and then related on Number, as in
      ' the deserializing constructor.
      mdsData = PelviLix.CADOConnection.ConnectTables("Parameters", mdtNNInputs, "Number", mdtSystemParams, "Number")

   End Sub

   '*********************************************************************************************************************************************
   'Matrices
   '*********************************************************************************************************************************************

   Private Sub InitMatrices(ByVal sPath As String, ByVal oIni As PelviLix.CIni)

      ' Each matrix is created only when missing, so matrices that are already loaded or trained
      ' survive. Every call still repoints them at msStrategyPath, resets their input counts for
      ' the current inputs and reloads their INI settings. The long matrix counts the inputs
      ' usable for long, the short one those usable for short.
      If moLongMatrix Is Nothing Then moLongMatrix = New NSConsensusMatrixSolver.CMatrix
      moLongMatrix.Path = msStrategyPath
      moLongMatrix.Inputs = PelviLix.CountInputs(mcolInputs, True)
      LoadINISettings(moLongMatrix, oIni)

      If moShortMatrix Is Nothing Then moShortMatrix = New NSConsensusMatrixSolver.CMatrix
      moShortMatrix.Path = msStrategyPath
      moShortMatrix.Inputs = PelviLix.CountInputs(mcolInputs, False)
      LoadINISettings(moShortMatrix, oIni)

   End Sub

#End Region

   ''' <summary>
   ''' Reads the matrix settings from the INI into one matrix. Both matrices read the same keys, so
   ''' long and short always get the same settings, which matches SaveINISettings writing them from
   ''' the long matrix alone. It also refreshes the log flag and both VBA target script names, and
   ''' the shown symbol only for per-symbol matrices.
   ''' </summary>
   Public Sub LoadINISettings(ByRef oMatrix As NSConsensusMatrixSolver.CMatrix, ByVal oIni As PelviLix.CIni)

      ' The number of bins is stored under the key Order, with 10 as the default.
      oMatrix.NumBins = CShort(oIni.LoadData("Settings", "Order", 10)) 'U/I: Number of bins used to train network
      oMatrix.Automatic = oIni.LoadData("Settings", "Automatic", True)
      oMatrix.Population = CInt(oIni.LoadData("Settings", "Population", 100))
      oMatrix.Survivors = CShort(oIni.LoadData("Settings", "Survivors", 5))
      oMatrix.MutationRate = CShort(oIni.LoadData("Settings", "Mutation", 10))
      oMatrix.MaxSamples = CInt(oIni.LoadData("Settings", "MaxSamples", 10000))
      oMatrix.Epochs = CInt(oIni.LoadData("Convergence", "Epochs", 1000))
      oMatrix.ConvergenceStop = CInt(oIni.LoadData("Convergence", "ConvergenceStop", 100))
      oMatrix.DataMining = oIni.LoadData("Convergence", "DataMining", False)
      oMatrix.TrainFor = CType(oIni.LoadData("Settings", "TrainFor", 0), enuTrainFor)
      oMatrix.BackTest = oIni.LoadData("TrainPeriod", "BackTest", True)
      oMatrix.BarsPriorTo = CInt(oIni.LoadData("TrainPeriod", "NumBars", 1000))
      oMatrix.LastDate = oIni.LoadData("TrainPeriod", "LastDate", DateTime.Today)
      oMatrix.Global = oIni.LoadData("Settings", "Global", True)
      oMatrix.Manual = oIni.LoadData("Settings", "Manual", False)
      If Not oMatrix.Global Then msSelectedSymbol = oIni.LoadData("Settings", "ShowSymbol", "")

      mbLogScore = oIni.LoadData("Settings", "LogScore", False)
      msVBATargetLong = oIni.LoadData("Settings", "VBATargetLong", "")
      msVBATargetshort = oIni.LoadData("Settings", "VBATargetShort", "")

   End Sub

   ''' <summary>
   ''' Writes the stops, the block values and the long matrix's settings to the INI; moLongMatrix
   ''' has to exist. The collection flags and the settings date are written as well, so a snapshot
   ''' taken here captures every value ApplySettings and LoadINISettings read back.
   ''' </summary>
   Friend Sub SaveINISettings(ByVal oIni As PelviLix.CIni)

      'Stops
      SaveStop(oIni, moStopNBar)
      SaveStop(oIni, moStopNPP)

      'Save block values.
      oIni.SaveData("LongCutoff", "Value", mfLongCutOff)
      oIni.SaveData("ShortCutoff", "Value", mfShortCutoff)
      oIni.SaveData("TargetCutoff", "Value", mbTargetCutoff)
      oIni.SaveData("Train", "Value", mbRetrain)
      oIni.SaveData("TargetType", "Value", CInt(mnTargetType))
      oIni.SaveData("Samples", "StartDate", mdTrainDateStart)
      oIni.SaveData("Samples", "EndDate", mdTrainDateEnd)

      oIni.SaveData("Settings", "ShowLong", mbShowLongSettings)
      oIni.SaveData("Settings", "ShowSymbol", CStr(IIf(msSelectedSymbol Is Nothing, "", msSelectedSymbol)))
      oIni.SaveData("Settings", "ShowDate", mdSelectedDate)
      oIni.SaveData("Settings", "ShowIndividual", mnSelectedIndividual)
      oIni.SaveData("Settings", "TargetParameter", mfTargetParameter)
      oIni.SaveData("Settings", "InputsLong", PelviLix.CountInputs(mcolInputs, True))
      oIni.SaveData("Settings", "InputsShort", PelviLix.CountInputs(mcolInputs, False))
      oIni.SaveData("Settings", "Automatic", moLongMatrix.Automatic)
      oIni.SaveData("Settings", "TrainFor", CInt(moLongMatrix.TrainFor))
      oIni.SaveData("Settings", "Order", CInt(moLongMatrix.NumBins))
      oIni.SaveData("Settings", "Automatic", moLongMatrix.Automatic)
      oIni.SaveData("Settings", "Population", moLongMatrix.Population)
      oIni.SaveData("Settings", "Survivors", CInt(moLongMatrix.Survivors))
      oIni.SaveData("Settings", "Mutation", CInt(moLongMatrix.MutationRate))
      oIni.SaveData("Settings", "MaxSamples", moLongMatrix.MaxSamples)
      oIni.SaveData("Convergence", "Epochs", moLongMatrix.Epochs)
      oIni.SaveData("Convergence", "ConvergenceStop", moLongMatrix.ConvergenceStop)
      oIni.SaveData("Convergence", "DataMining", moLongMatrix.DataMining)
      oIni.SaveData("TrainPeriod", "BackTest", moLongMatrix.BackTest)
      oIni.SaveData("TrainPeriod", "NumBars", moLongMatrix.BarsPriorTo)
      oIni.SaveData("TrainPeriod", "LastDate", moLongMatrix.LastDate)
      oIni.SaveData("Settings", "Global", moLongMatrix.Global)
      oIni.SaveData("Settings", "LogScore", mbLogScore)
      oIni.SaveData("Settings", "VBATargetLong", msVBATargetLong)
      oIni.SaveData("Settings", "VBATargetShort", msVBATargetshort)
      oIni.SaveData("Samples", "Collected", mbDataCollectionComplete)
      oIni.SaveData("Samples", "Collect", mbCollect)

      oIni.SaveData("General", "SettingsDate", mdSettingsDate)

   End Sub

   '*********************************************************************************************************************************************
   'Matrix tables from/to disc refresh
   '*********************************************************************************************************************************************

   Private Sub CopyMatrices(ByVal oConn As PelviLix.CADOConnection)

      ' Writes every cached matrix result table to the database behind oConn, each through a
      ' SELECT that fixes its table and order. Before the matrix tables are written, each side's
      ' matrix gets its bin layout from the input types and creates its tables. Tables that are
      ' Nothing are skipped, so a side that has no cached result is not written.
      Const PART1 As String = "SELECT * FROM ["
      Const PART2A As String = "] ORDER BY ID ASC"
      Const PART2B As String = "] ORDER BY Epoch ASC"
      Const PART2C As String = "] ORDER BY Bin ASC"
      Dim sSQL As String
      Dim sTableName As String
      Dim sOrderby As String
      Dim dt As DataTable

      'Save matrix definitions
      If mdtMatrixL IsNot Nothing Then
         moLongMatrix.SetBinArray(GetInputTypes(mcolInputs, True))
         oConn.Open()
         moLongMatrix.CreateAllTables(oConn, True, msUniqueID, True)
         oConn.Close()
         sTableName = msUniqueID & "_Matrix-L"
         sOrderby = EditOrderStatement()
         sSQL = PART1 & sTableName & PART2A & sOrderby
         dt = PelviLix.CADOConnection.CopyAdd(mdtMatrixL)
         oConn.Update(dt, sSQL)
         If dt IsNot Nothing Then
            dt.Dispose()
            dt = Nothing
         End If
      End If

      'Save matrix definitions
      If mdtMatrixS IsNot Nothing Then
         moShortMatrix.SetBinArray(GetInputTypes(mcolInputs, False))
         oConn.Open()
         moShortMatrix.CreateAllTables(oConn, False, msUniqueID, True)
         oConn.Close()
         sTableName = msUniqueID & "_Matrix-S"
         sOrderby = EditOrderStatement()
         sSQL = PART1 & sTableName & PART2A & sOrderby
         dt = PelviLix.CADOConnection.CopyAdd(mdtMatrixS)
         oConn.Update(dt, sSQL)
         If dt IsNot Nothing Then
            dt.Dispose()
            dt = Nothing
         End If
      End If

      'Long datatables
      If mdtGridL IsNot Nothing Then
         sTableName = msUniqueID & "_Grid-L"
         sOrderby = EditOrderStatement()
         sSQL = PART1 & sTableName & PART2A & sOrderby
         dt = PelviLix.CADOConnection.CopyAdd(mdtGridL)
         oConn.Update(dt, sSQL)
         If dt IsNot Nothing Then
            dt.Dispose()
            dt = Nothing
         End If
      End If

      'Short datatables
      If mdtGridS IsNot Nothing Then
         sTableName = msUniqueID & "_Grid-S"
         sOrderby = EditOrderStatement()
         sSQL = PART1 & sTableName & PART2A & sOrderby
         dt = PelviLix.CADOConnection.CopyAdd(mdtGridS)
         oConn.Update(dt, sSQL)
         If dt IsNot Nothing Then
            dt.Dispose()
            dt = Nothing
         End If
      End If

      'Long datatables
      If mdtOutputGridL IsNot Nothing Then
         sTableName = msUniqueID & "_OutputGrid-L"
         sOrderby = EditOrderStatement()
         sSQL = PART1 & sTableName & PART2A & sOrderby
         dt = PelviLix.CADOConnection.CopyAdd(mdtOutputGridL)
         oConn.Update(dt, sSQL)
         If dt IsNot Nothing Then
            dt.Dispose()
            dt = Nothing
         End If
      End If

      'Short datatables
      If mdtOutputGridS IsNot Nothing Then
         sTableName = msUniqueID & "_OutputGrid-S"
         sOrderby = EditOrderStatement()
         sSQL = PART1 & sTableName & PART2A & sOrderby
         dt = PelviLix.CADOConnection.CopyAdd(mdtOutputGridS)
         oConn.Update(dt, sSQL)
         If dt IsNot Nothing Then
            dt.Dispose()
            dt = Nothing
         End If
      End If

      'Long datatables
      If mdtCertaintyL IsNot Nothing Then
         sTableName = msUniqueID & "_Certainty-L"
         sOrderby = EditOrderStatement()
         sSQL = PART1 & sTableName & PART2B & sOrderby
         dt = PelviLix.CADOConnection.CopyAdd(mdtCertaintyL)
         oConn.Update(dt, sSQL)
         If dt IsNot Nothing Then
            dt.Dispose()
            dt = Nothing
         End If
      End If

      'Short datatables
      If mdtCertaintyS IsNot Nothing Then
         sTableName = msUniqueID & "_Certainty-S"
         sOrderby = EditOrderStatement()
         sSQL = PART1 & sTableName & PART2B & sOrderby
         dt = PelviLix.CADOConnection.CopyAdd(mdtCertaintyS)
         oConn.Update(dt, sSQL)
         If dt IsNot Nothing Then
            dt.Dispose()
            dt = Nothing
         End If
      End If

      'Long stats tables
      If (madtStatsL IsNot Nothing) Then
         Dim nTable As Integer
         ' Stats tables are written as _Stats1 to _StatsN for array slots 0 to N-1, the same
         ' numbering GetObjectData reads them with.
         For nTable = 1 To madtStatsL.Length
            sTableName = msUniqueID & "_Stats" & CStr(nTable) & "-L"
            sOrderby = EditOrderStatement()
            sSQL = PART1 & sTableName & PART2C & sOrderby
            dt = PelviLix.CADOConnection.CopyAdd(madtStatsL(nTable - 1))
            oConn.Update(dt, sSQL)
            If dt IsNot Nothing Then
               dt.Dispose()
               dt = Nothing
            End If
         Next nTable
      End If

      'Short stats tables
      If (madtStatsS IsNot Nothing) Then
         Dim nTable As Integer
         For nTable = 1 To madtStatsS.Length
            sTableName = msUniqueID & "_Stats" & CStr(nTable) & "-S"
            sOrderby = EditOrderStatement()
            sSQL = PART1 & sTableName & PART2C & sOrderby
            dt = PelviLix.CADOConnection.CopyAdd(madtStatsS(nTable - 1))
            oConn.Update(dt, sSQL)
            If dt IsNot Nothing Then
               dt.Dispose()
               dt = Nothing
            End If
         Next nTable
      End If

   End Sub

   ''' <summary>
   ''' Adds a Symbol sort when matrices are per symbol, so the rows of each symbol stay grouped
   ''' after the main order. Example: per-symbol matrices give ORDER BY ID ASC, Symbol ASC, while
   ''' global ones leave ORDER BY ID ASC.
   ''' </summary>
   Private Function EditOrderStatement() As String

      Dim sOrder As String = ""

      If moLongMatrix.Global = False Then sOrder &= ", Symbol ASC"
      Return sOrder

   End Function

   '*********************************************************************************************************************************************
   'Data management
   '*********************************************************************************************************************************************

   Private Function CountSamples(ByVal bLong As Boolean, _
                                 ByRef nSamples As Integer) As Boolean

      ' Counts the rows of one side's sample table into nSamples. The return value means the table
      ' has to be created: it is True only when the side is trained and its table is missing. A
      ' side excluded by TrainFor gives 0 and False, so no table is made for it, and an existing
      ' table gives its row count and False. Example: long enabled and _Data-L missing return True
      ' with 0.
      Dim sSQL As String
      Dim rs As DAO.Recordset
      Dim db As DAO.Database
      Dim sDataTable As String

      If bLong Then
         ' The long side consults the long matrix's TrainFor and the short side the short
         ' matrix's; LoadINISettings gives both the same value.
         If moLongMatrix.TrainFor = enuTrainFor.enuTrainForShortOnly Then
            nSamples = 0
            Return False
         End If
         sDataTable = msUniqueID & "_Data-L"
      Else
         If moShortMatrix.TrainFor = enuTrainFor.enuTrainForLongOnly Then
            nSamples = 0
            Return False
         End If
         sDataTable = msUniqueID & "_Data-S"
      End If

      'Check for existance
      Dim bExists As Boolean
      Dim oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)

      oConn.Open()
      bExists = oConn.TableExists(sDataTable)
      oConn.Close()
      oConn.Dispose()
      oConn = Nothing

      If Not bExists Then
         nSamples = 0
         Return True
      End If

      ' The count itself runs through a DAO recordset on the same file rather than the ADO wrapper
      ' used for the existence check.
      db = PelviLix.modUtility.goDBEngine().OpenDatabase(msStrategyPath, False, False)
      sSQL = "SELECT COUNT(*) AS RecNum FROM [" & sDataTable & "]"
      rs = db.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenDynaset)
      nSamples = CInt(rs.Fields("RecNum").Value)
      rs.Close()
      db.Close()
      db = Nothing

      Return False

   End Function

   Private Sub RemoveEmptyTables()

      ' Runs the check for long and then short; each side decides on its own whether its table
      ' goes.
      RemoveEmptyDataTable(True)
      RemoveEmptyDataTable(False)

   End Sub

   ''' <summary>
   ''' Drops a side's sample table when it exists but CountSamples reports no rows. A side excluded
   ''' by TrainFor also reports 0, so its table is dropped as well.
   ''' </summary>
   Private Sub RemoveEmptyDataTable(ByVal bLong As Boolean)

      Dim nSamples As Integer, bExists As Boolean
      Dim sTableName As String = msUniqueID & IIf(bLong, "_Data-L", "_Data-S")
      Dim oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)

      oConn.Open()
      bExists = oConn.TableExists(sTableName)
      oConn.Close()
      If bExists Then
         CountSamples(bLong, nSamples)
         If nSamples <= 0 Then
            oConn.Open()
            oConn.ExecuteNonQuery("DROP TABLE [" & sTableName & "]")
            oConn.Close()
         End If
      End If
      oConn.Dispose()

   End Sub

#Region " Network Operations "

   '*********************************************************************************************************************************************
   'Matrix
   '*********************************************************************************************************************************************

   Private Sub InitializeNetworksFromDB(ByVal oIni As PelviLix.CIni)
      ' Refreshes both matrices' settings and then loads the trained matrices. Both matrices have
      ' to exist already; each caller here runs InitMatrices first.
      LoadINISettings(moLongMatrix, oIni)
      LoadINISettings(moShortMatrix, oIni)
      LoadNetworksFromDB(oIni)
   End Sub

   ''' <summary>
   ''' Loads trained matrices into matMatrix. Global matrices give one entry with no symbol;
   ''' otherwise GetTrainedNets lists the trained symbols and each gets its own entry. The result
   ''' tables are read once into locals, and each symbol's matrices are built from them by
   ''' LoadMatrix with that symbol. If no matrix table exists or a load fails, matMatrix is left as
   ''' it was. Afterwards moLongMatrix and moShortMatrix are the matrices of the last entry.
   ''' </summary>
   Public Sub LoadNetworksFromDB(ByVal oIni As PelviLix.CIni)

      Dim n, nNumMatrix As Integer, nSymbolIndex As Integer
      Dim asTrainedSymbol() As String
      Dim sCurrentSymbol As String
      Dim bLongTableExists, bShortTableExists, bLoad As Boolean
      Dim bSpecificMatrix As Boolean
      Dim oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
      Dim mdtLocalMatrixL, mdtLocalGridL, mdtLocalOutputGridL, mdtLocalCertaintyL As DataTable
      Dim mdtLocalMatrixS, mdtLocalGridS, mdtLocalOutputGridS, mdtLocalCertaintyS As DataTable
      Dim madtLocalStatsL(), madtLocalStatsS() As DataTable

      ' One entry is the default; only a per-symbol list from GetTrainedNets raises the count.
      nNumMatrix = 1
      oConn.Open()
      moLongMatrix.CheckMatrixExistance(oConn, msUniqueID, bLongTableExists, bShortTableExists)
      bLoad = bLongTableExists Or bShortTableExists
      ' The symbol list is requested only for per-symbol matrices. When none is reported,
      ' bSpecificMatrix stays False and a single entry with no symbol is built.
      If bLoad And Not moLongMatrix.Global Then
         bSpecificMatrix = moLongMatrix.GetTrainedNets(oConn, msUniqueID, asTrainedSymbol)
         If bSpecificMatrix Then nNumMatrix = asTrainedSymbol.Length
      End If

      If bLoad Then
         If bLongTableExists Then
            If moLongMatrix.LoadDataTables(oConn, True, msUniqueID, _
                                           mdtLocalMatrixL, mdtLocalGridL, mdtLocalOutputGridL, _
                                           mdtLocalCertaintyL, madtLocalStatsL) = False Then _
                                           bLoad = False
         End If
      End If

      If bLoad Then
         If bShortTableExists Then
            If moLongMatrix.LoadDataTables(oConn, False, msUniqueID, _
                                           mdtLocalMatrixS, mdtLocalGridS, mdtLocalOutputGridS, _
                                           mdtLocalCertaintyS, madtLocalStatsS) = False Then _
                                           bLoad = False
         End If
      End If
      ' Without a complete table load, the loop is skipped and the connection closed, leaving
      ' matMatrix unchanged.
      If Not bLoad Then GoTo NoLoadNet

      ' nSymbolIndex advances together with n, so entry n holds the matrices of symbol n.
      ReDim matMatrix(nNumMatrix - 1)
      For n = 0 To nNumMatrix - 1
         If bSpecificMatrix Then sCurrentSymbol = asTrainedSymbol(n)
         matMatrix(nSymbolIndex) = New NSConsensusMatrixSolver.CSymbolMatrix

         'Load values
         If bLongTableExists Then
            ' A new matrix per entry keeps entries from sharing one object; its settings and input
            ' count are set before LoadMatrix reads that symbol's rows.
            moLongMatrix = New NSConsensusMatrixSolver.CMatrix
            LoadINISettings(moLongMatrix, oIni)
            moLongMatrix.Inputs = PelviLix.CountInputs(mcolInputs, True)
            moLongMatrix.LoadMatrix(mdtLocalMatrixL, _
                                    mdtLocalGridL, _
                                    mdtLocalCertaintyL, _
                                    sCurrentSymbol, _
                                    GetInputTypes(mcolInputs, True))
            moLongMatrix.SetBinArray(GetInputTypes(mcolInputs, True))
            matMatrix(nSymbolIndex).LongMatrix = New NSConsensusMatrixSolver.CMatrix
            matMatrix(nSymbolIndex).LongMatrix = moLongMatrix
         End If
         If bShortTableExists Then
            moShortMatrix = New NSConsensusMatrixSolver.CMatrix
            LoadINISettings(moShortMatrix, oIni)
            moShortMatrix.Inputs = PelviLix.CountInputs(mcolInputs, False)
            moShortMatrix.LoadMatrix(mdtLocalMatrixS, _
                                     mdtLocalGridS, _
                                     mdtLocalCertaintyS, _
                                     sCurrentSymbol, _
                                     GetInputTypes(mcolInputs, False))
            moShortMatrix.SetBinArray(GetInputTypes(mcolInputs, False))
            matMatrix(nSymbolIndex).ShortMatrix = New NSConsensusMatrixSolver.CMatrix
            matMatrix(nSymbolIndex).ShortMatrix = moShortMatrix
         End If

         matMatrix(nSymbolIndex).Symbol = sCurrentSymbol
         nSymbolIndex += 1

      Next n

NoLoadNet:
      oConn.Close()
      oConn.Dispose()

   End Sub

#End Region

#End Region

   '*********************************************************************************************************************************************
   'Train (simulation)
   '*********************************************************************************************************************************************

#Region " Training Activities "

   ''' <summary>
   ''' Starts a collection run. The main periodicity and compression become the training timeframe
   ''' and are saved to the INI, stops are rebuilt, and all matrix results are deleted unless more
   ''' data is being collected. When neither sample table has rows, collection is marked incomplete
   ''' and the window reset to start today and end at an early sentinel, so PerformDataCollection
   ''' can widen it in both directions.
   ''' </summary>
   Private Sub InitializeDataCollection()

      '--------------------- Activities at the beginning of training process ----------------------------------------------------------------------------
      '*** Determine the training periodicity and compression.
      mnTrainPeriodicity = PelviLix.modUtilityMain.goGlobals.MainPeriodicity
      mnTrainCompression = PelviLix.modUtilityMain.goGlobals.MainCompression
      '*** INI file values
      Dim oIni As PelviLix.CIni = New PelviLix.CIni(msStrategyPath, msUniqueID)
      InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, True)
      oIni.SaveData("Train", "Periodicity", CInt(mnTrainPeriodicity))
      oIni.SaveData("Train", "Compression", CInt(mnTrainCompression))
      oIni.Dispose()
      oIni = Nothing
      '*** Delete all matrix results
      If mbCollect = False Then NSConsensusMatrixSolver.CMatrix.DeleteResults(msStrategyPath, msUniqueID, False) 'Not needed if collecting
      '*** Check for number of samples
      CountSamples(True, mnLongSamples)
      CountSamples(False, mnShortSamples)
      If mnLongSamples = 0 And mnShortSamples = 0 Then
         mbDataCollectionComplete = False
         mdTrainDateStart = Date.Today
         mdTrainDateEnd = #1/1/1970#
      End If

   End Sub

   ''' <summary>
   ''' Collects samples for one symbol. A data provider on a timeframe other than the one saved by
   ''' InitializeDataCollection is ignored. Missing sample tables are created from the per-side
   ''' input counts; CountSamples also refreshes the counts that SaveDataToTable numbers new rows
   ''' from. Then the data is collected and the window widened to this symbol's training period.
   ''' Example: a window starting today and a symbol whose period starts earlier move the start back
   ''' to that earlier date.
   ''' </summary>
   Private Sub PerformDataCollection(ByVal oDP As CNSDPBase, _
                                     ByVal lStartRec As Integer, _
                                     ByVal lNumRec As Integer, _
                                     ByVal tSettings As CallaRo.TypeAnalyzeSettings, _
                                     ByVal oSymbol As LandeBex, _
                                     ByVal oResult As CVotingResultBase, _
                                     ByVal oSignals As CVotingSignalsBase)

      '--------------------- Data collection pass activities ----------------------------------------------------------------------------
      '*** Collect the data into one temporary table
      '*** Check training periodicity
      If oDP.Periodicity <> mnTrainPeriodicity Then Exit Sub
      If oDP.Compression <> mnTrainCompression Then Exit Sub
      If CountSamples(True, mnLongSamples) Then CreateDataTable(PelviLix.CountInputs(mcolInputs, True), True)
      If CountSamples(False, mnShortSamples) Then CreateDataTable(PelviLix.CountInputs(mcolInputs, False), False)
      CollectData(oDP, oSymbol, lStartRec, lNumRec, tSettings, oSignals, oResult)
      Dim nTrainStart, nTrainNumRec As Integer
      GetTrainingPeriod(moLongMatrix.LastDate, moLongMatrix.BarsPriorTo, moLongMatrix.BackTest, oDP, lStartRec, lNumRec, tSettings, moLongMatrix.WarmUp, nTrainStart, nTrainNumRec)
      If oDP.Date(nTrainStart) < mdTrainDateStart Then mdTrainDateStart = oDP.Date(nTrainStart)
      ' The end is moved only when the period has at least one record, since an empty period would
      ' index before its start.
      If nTrainNumRec > 0 AndAlso oDP.Date(nTrainStart + nTrainNumRec - 1) > mdTrainDateEnd Then mdTrainDateEnd = oDP.Date(nTrainStart + nTrainNumRec - 1)

   End Sub

   ''' <summary>
   ''' Trains the current symbol's matrices when matrices are per symbol, retraining is on and the
   ''' symbol type is authorised. Commodities are named by their Commodity string, as in
   ''' LoadLocalMatrix and FormatData, so trained and looked-up names agree. A symbol the database
   ''' already lists as trained is skipped. After the run the window is saved and the sample counts
   ''' in the INI are reset to 0.
   ''' </summary>
   Private Sub TrainPerSymbol(ByVal oSymbol As LandeBex)

      If mbRetrain = False Then Exit Sub
      If Not goSecurity.AuthorizedARM4(oSymbol.SymbolType) Then Exit Sub
      If Not moLongMatrix.Global Then

         Dim sCurrentSymbol As String, oIni As PelviLix.CIni
         Dim frm As NSConsensusMatrixSolver.frmMatrixRun

         'Config symbol
         sCurrentSymbol = oSymbol.Symbol
         If oSymbol.SymbolType = enuSymbolType.enuCommodity Then sCurrentSymbol = oSymbol.GetString("Commodity")

         'Check for existance
         Dim bLoad As Boolean
         Dim oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
         oConn.Open()
         bLoad = moLongMatrix.IsTrainedSymbol(oConn, msUniqueID, sCurrentSymbol)
         oConn.Close()
         oConn.Dispose()
         If bLoad Then Exit Sub

         '*** INI file values.
         oIni = New PelviLix.CIni(msStrategyPath, msUniqueID)

         '*** Run matricies
         InitMatrices(msStrategyPath, oIni)
         frm = New NSConsensusMatrixSolver.frmMatrixRun
         frm.Show()
         ' The last argument is the expression mbLogScore = False, so the form receives True when
         ' score logging is off.
         frm.Run(msUniqueID, sCurrentSymbol, _
                                 moLongMatrix, moShortMatrix, _
                                 GetInputTypes(mcolInputs, True), GetInputTypes(mcolInputs, False), _
                                 mbLogScore = False)
         frm.Dispose()

         oIni.SaveData("Samples", "StartDate", mdTrainDateStart)
         oIni.SaveData("Samples", "EndDate", mdTrainDateEnd)
         oIni.SaveData("Samples", "NumLong", 0)
         oIni.SaveData("Samples", "NumShort", 0)
         oIni.Dispose()
         oIni = Nothing

      End If

   End Sub

   ''' <summary>
   ''' Runs training when matrices are global and then always finishes with PerformFinalTasks;
   ''' per-symbol matrices are trained by TrainPerSymbol instead. Retraining has to be on and the
   ''' user authorised for at least one of the three markets.
   ''' </summary>
   Private Sub Train()

      Dim frm As NSConsensusMatrixSolver.frmMatrixRun, oIni As PelviLix.CIni

      If mbRetrain = False Then Exit Sub
      If Not (goSecurity.AuthorizedARM4Funds() Or goSecurity.AuthorizedARM4Stocks() Or goSecurity.AuthorizedARM4Futures()) Then Exit Sub
      If moLongMatrix.Global Then

         '*** INI file values
         oIni = New PelviLix.CIni(msStrategyPath, msUniqueID)
         InitMatrices(msStrategyPath, oIni)
         oIni.Dispose()
         oIni = Nothing

         frm = New NSConsensusMatrixSolver.frmMatrixRun
         frm.Show()
         frm.Run(msUniqueID, Nothing, _
                                 moLongMatrix, moShortMatrix, _
                                 GetInputTypes(mcolInputs, True), GetInputTypes(mcolInputs, False), _
                                 mbLogScore = False)
         frm.Dispose()

      End If

      PerformFinalTasks()


   End Sub

   ''' <summary>
   ''' Closes a training run. When any matrix table exists, the matrices are rebuilt from the INI,
   ''' the sample counts refreshed, retraining switched off and saved with the window and counts,
   ''' and the trained matrices reloaded. Empty sample tables are dropped and the database compacted
   ''' in every case.
   ''' </summary>
   Private Sub PerformFinalTasks()
      Dim bLongExist, bShortExist As Boolean

      '*** cleanup
      Dim oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
      oConn.Open()
      moLongMatrix.CheckMatrixExistance(oConn, msUniqueID, bLongExist, bShortExist)
      oConn.Close()
      oConn.Dispose()
      Dim oIni As New PelviLix.CIni(msStrategyPath, msUniqueID)
      If bLongExist Or bShortExist Then
         '*** INI file values
         InitMatrices(msStrategyPath, oIni)
         If bLongExist Then CountSamples(True, mnLongSamples)
         If bShortExist Then CountSamples(False, mnShortSamples)
         ' Switching retraining off here makes later runs score with the stored matrices unless
         ' the user asks to retrain.
         mbRetrain = False
         oIni.SaveData("Train", "Value", mbRetrain)
         oIni.SaveData("Samples", "StartDate", mdTrainDateStart)
         oIni.SaveData("Samples", "EndDate", mdTrainDateEnd)
         oIni.SaveData("Samples", "NumLong", mnLongSamples)
         oIni.SaveData("Samples", "NumShort", mnShortSamples)
         InitializeNetworksFromDB(oIni)
      End If
      oIni.Dispose()
      oIni = Nothing

      RemoveEmptyTables()
      PelviLix.modDBUtils.DBCompact(msStrategyPath)

   End Sub

   ''' <summary>
   ''' Fills afTarget and anBarsInTrade for records nStartRec to nStartRec + nNumRec - 1, one record
   ''' at a time. Both arrays start at 0 so they can be indexed by absolute record; records before
   ''' the window stay 0.
   ''' </summary>
   Private Sub CalculateTarget(ByVal bLong As Boolean, ByVal oDP As COTDPBase, ByVal oSymbol As LandeBex, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                               ByRef afTarget() As Single, ByRef anBarsInTrade() As Integer, _
                               ByVal tSettings As CallaRo.TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, _
                               ByVal anLongScore() As Short, ByVal anShortScore() As Short)

      Dim n As Integer, anSignal(oDP.NumRec - 1) As Integer

      ReDim anBarsInTrade(0 To nStartRec + nNumRec - 1)
      ReDim afTarget(0 To nStartRec + nNumRec - 1)

      For n = nStartRec To nStartRec + nNumRec - 1
         CalculateTargetPerRecord(bLong, oDP, oSymbol, n, anBarsInTrade, afTarget, tSettings, oResult, anLongScore, anShortScore)
      Next n

   End Sub

   ''' <summary>
   ''' Computes one record's training target from the trade GetTargetOrders would take at that
   ''' record. When no order is found the target is NaN, which FormatData treats as invalid. The
   ''' target type then picks the value; a type not listed leaves the slot as it was.
   ''' </summary>
   Private Sub CalculateTargetPerRecord(ByVal bLong As Boolean, ByVal oDP As COTDPBase, ByVal oSymbol As LandeBex, _
                                        ByVal nRec As Integer, _
                                        ByRef anBarsInTrade() As Integer, ByRef afTarget() As Single, _
                                        ByVal tSettings As CallaRo.TypeAnalyzeSettings, ByVal oResult As CVotingResultBase, _
                                        ByVal anLongScore() As Short, ByVal anShortScore() As Short)

      Dim nClosingPrice As Single, nInitialPrice As Single
      Dim nBarsInTrade As Integer
      Dim oOrder As COrderStrategy
      Dim sStrategy As String

      'Grab the target order.
      sStrategy = System.IO.Path.GetFileNameWithoutExtension(msStrategyPath)
      If GetTargetOrders(bLong, nRec, _
                         oDP, oSymbol, mbTradePlan, moTradePlans, moStops, _
                         tSettings, oResult, _
                         anLongScore, anShortScore, _
                         msUniqueID, sStrategy, _
                         nBarsInTrade, oOrder) = False Then
         afTarget(nRec) = Single.NaN
         Exit Sub
      End If

      'Transfer information
      anBarsInTrade(nRec) = nBarsInTrade
      ' Despite the names, nClosingPrice holds the order's gross profit percent and nInitialPrice
      ' its APR.
      nClosingPrice = oOrder.fProfitPctGross
      nInitialPrice = oOrder.fAPR

      'Calculate target value
      Select Case mnTargetType

         Case enuTargetType.enuProfitPct
            afTarget(nRec) = nClosingPrice

         Case enuTargetType.enuAPR
            afTarget(nRec) = nInitialPrice

         ' Example: a gross profit of 2.5 percent gives 1, and minus 0.3 percent or exactly 0
         ' gives 0.
         Case enuTargetType.enuProfitGreaterThanZero
            afTarget(nRec) = IIf(nClosingPrice > 0, 1, 0)

         Case enuTargetType.ENuSignalToNoiseRatio
            afTarget(nRec) = SignalToNoiseRatio(bLong, nRec, nBarsInTrade, oDP)

         Case enuTargetType.enuExcursion
            afTarget(nRec) = Excursion(bLong, nRec, nBarsInTrade, nClosingPrice, oDP)

         Case enuTargetType.enuWildersRisk
            afTarget(nRec) = WildersRisk(bLong, nRec, nBarsInTrade, oDP)

         Case enuTargetType.enuTargetVBA
            afTarget(nRec) = VBATarget(bLong, nRec, nBarsInTrade, oDP, msVBARootName)
      End Select

   End Sub

   ''' <summary>
   ''' Scores every record in the window for one side and returns the raw matrix prediction and the
   ''' score. Without a matrix, without its grid, or with an infinite or NaN input, a record scores
   ''' 0. Otherwise the prediction is rescaled, NaN becomes 0, and unless mbTargetCutoff is set the
   ''' value is clamped to 0..100 before conversion to Short. Example: a rescaled 112.4 gives 100,
   ''' and minus 5 gives 0.
   ''' </summary>
   Private Sub AssignScore(ByVal bLong As Boolean, ByVal oDP As CallaRo.INSDP, _
                           ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                           ByVal anVotedSig As System.Array, ByVal anVotedRec As System.Array, _
                           ByRef anScore() As Short, ByRef afPrediction() As Single, _
                           ByVal afData(,) As Single, ByVal abData(,) As Boolean, _
                           ByVal oSymbol As LandeBex, _
                           ByRef oSignals As CallaRo.INSVotingSignals, _
                           ByVal tSettings As CallaRo.TypeAnalyzeSettings)

      Dim n As Integer
      Dim afInputs(PelviLix.CountInputs(mcolInputs, bLong) - 1) As Single
      Dim abInputs(PelviLix.CountInputs(mcolInputs, bLong) - 1) As Boolean
      Dim fScore, fTarget As Single
      Dim oFuzzyLogic As NSConsensusMatrixSolver.CMatrix
      Dim anSignalTypes() As System.Int32 = PelviLix.modMiningUtils.GetSignalTypes(mcolInputs)
      Dim bChildSignals As Boolean = True
      If oSignals IsNot Nothing Then bChildSignals = (oSignals.NumChildSignals <= 0)

      ReDim afPrediction(0 To nStartRec + nNumRec - 1)
      ReDim anScore(0 To nStartRec + nNumRec - 1)

      'Get the actual score
      Dim anActualScore() As Short, afActualTarget(), afActualValue() As Single
      ' For logging, CalculateActualScore fills afActualValue with the raw actual target and the
      ' array named afActualTarget with its rescaled score.
      If mbLogScore Then _
          CalculateActualScore(oDP, nStartRec + nNumRec - 1, oSymbol, tSettings, Nothing, bLong, anScore, afActualValue, afActualTarget)

      'Assign score
      oFuzzyLogic = LoadLocalMatrix(bLong, oSymbol)
      For n = nStartRec To nStartRec + nNumRec - 1

         fScore = 0
         If oFuzzyLogic IsNot Nothing AndAlso oFuzzyLogic.CheckGridExistance Then
            anScore(n) = 0
            If PerformRescale(oFuzzyLogic, afData, abData, _
                         bLong, n, afInputs, abInputs) Then
               afPrediction(n) = oFuzzyLogic.RunFuzzyLogic(afInputs, abInputs)
               fTarget = oFuzzyLogic.RescaleScore(afPrediction(n))
               If Single.IsNaN(fTarget) Then
                  fTarget = 0
               Else
                  If Not mbTargetCutoff Then
                     fTarget = Math.Max(0, Math.Min(100, fTarget))
                  End If
               End If
               fScore = fTarget
            End If
         End If
         ' CShort rounds halves to even: 63.7 gives 64, 63.5 gives 64 and 62.5 gives 62.
         anScore(n) = CShort(fScore)
         ' LogScore's columns receive, in order, the rescaled score, the raw prediction, the
         ' rescaled actual score, the raw actual target and the voted flag.
         If mbLogScore Then LogScore(bLong, oDP, n, fTarget, afPrediction(n), _
                                     afActualTarget(n), afActualValue(n), _
                                     IsVotedRec(n, anVotedSig, anVotedRec, bLong))

      Next n

   End Sub

   '*********************************************************************************************************************************************
   'Rescale
   '*********************************************************************************************************************************************

   Private Function PerformRescale(ByVal oFL As NSConsensusMatrixSolver.CMatrix, _
                                   ByVal afData(,) As Single, _
                                   ByVal abData(,) As Boolean, _
                                   ByVal bLong As Boolean, _
                                   ByVal nRec As Integer, _
                                   ByRef afInputs() As Single, _
                                   ByRef abInputs() As Boolean) As Boolean

      ' Gathers one side's inputs at record nRec from afData into afInputs and abInputs in input
      ' order, taking inputs with no signal type and those of this side. It returns False at the
      ' first infinite or NaN value and leaves later slots unfilled. Example: inputs typed none,
      ' long, short give rows 1 and 2 for long and rows 1 and 3 for short; row 0 of afData holds
      ' no input. The output arrays have to hold at least the number of inputs taken.
      Static anSignalTypes() As System.Int32
      Dim n As Integer, nInputs As Integer, i As Integer

      anSignalTypes = PelviLix.modMiningUtils.GetSignalTypes(mcolInputs)
      PerformRescale = True
      nInputs = 0
      For n = 1 To mcolInputs.Count
         If anSignalTypes(n) = PelviLix.modAITypes.enuAISignalType.enuAINoSignal Or _
            CBool(IIf(bLong, anSignalTypes(n) = PelviLix.modAITypes.enuAISignalType.enuAILongSignal, anSignalTypes(n) = PelviLix.modAITypes.enuAISignalType.enuAIShortSignal)) Then
            afInputs(nInputs) = afData(n, nRec)
            If Single.IsNegativeInfinity(afInputs(nInputs)) Or Single.IsPositiveInfinity(afInputs(nInputs)) Or Single.IsNaN(afInputs(nInputs)) Then
               PerformRescale = False
               Exit Function
            End If
            abInputs(nInputs) = abData(n, nRec)
            nInputs = nInputs + 1
         End If
      Next n

   End Function

   ''' <summary>
   ''' Appends one CSV line per record to a text file next to the strategy, named from the strategy
   ''' file, the unique ID and -L or -S; Alpha.ots with ID B1 gives Alpha_B1-L.txt for long. The
   ''' heading is written only when the file does not exist yet, and the file is opened with shared
   ''' read and write access.
   ''' </summary>
   Private Sub LogScore(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal nRec As Integer, _
                        ByVal fNNScore As Single, ByVal fNNTarget As Single, _
                        ByVal fActualScore As Single, ByVal fActualTarget As Single, ByVal bIsVotedRec As Boolean)

      Dim oFile As System.IO.StreamWriter
      Dim sPath As String = System.IO.Path.GetDirectoryName(msStrategyPath) & "\" & System.IO.Path.GetFileNameWithoutExtension(msStrategyPath) & "_" & msUniqueID & IIf(bLong, "-L.txt", "-S.txt")
      Dim sHeading As String
      Dim sLine As String
      Dim bWriteHeading As Boolean

      sHeading = "Symbol, Date, NN Score, NN Target, Actual Score, Actual Target, Voted Rec"
      If Not PelviLix.modAppUtils.FileExists(sPath) Then bWriteHeading = True
      oFile = New System.IO.StreamWriter(New System.IO.FileStream(sPath, System.IO.FileMode.Append, System.IO.FileAccess.Write, IO.FileShare.ReadWrite))
      sLine = oDP.Symbol & ", " & _
              CStr(oDP.ArrDate(nRec)) & ", " & _
              CStr(fNNScore) & ", " & CStr(fNNTarget) & ", " & _
              CStr(fActualScore) & ", " & CStr(fActualTarget) & ", " & _
              CStr(CSng(bIsVotedRec))
      oFile.AutoFlush = True
      If bWriteHeading Then oFile.WriteLine(sHeading)
      oFile.WriteLine(sLine)
      oFile.Close()

   End Sub

   ''' <summary>
   ''' Picks the matrix to score with: the shared long or short matrix when matrices are global;
   ''' otherwise the matMatrix entry whose symbol matches, with commodities named by their Commodity
   ''' string. Returns Nothing when per-symbol matrices are not loaded or the symbol has none, and
   ''' AssignScore then scores 0.
   ''' </summary>
   Private Function LoadLocalMatrix(ByVal bLong As Boolean, ByVal oSymbol As LandeBex) As NSConsensusMatrixSolver.CMatrix

      Dim sCurrentSymbol As String
      Dim bFound As Boolean
      Dim n As Integer

      If moLongMatrix.Global Then
         If bLong Then
            Return moLongMatrix
         Else
            Return moShortMatrix
         End If
      Else
         If matMatrix Is Nothing Then Return Nothing
         For n = 0 To matMatrix.Length - 1
            bFound = True
            If bFound And Not moLongMatrix.Global Then
               'Get symbol
               sCurrentSymbol = oSymbol.Symbol
               If oSymbol.SymbolType = enuSymbolType.enuCommodity Then sCurrentSymbol = oSymbol.GetString("Commodity")
               If sCurrentSymbol <> matMatrix(n).Symbol Then bFound = False
            End If
            If bFound Then
               If bLong Then
                  Return matMatrix(n).LongMatrix
               Else
                  Return matMatrix(n).ShortMatrix
               End If
            End If
         Next n
         Return Nothing
      End If

   End Function

#End Region

   ''' <summary>
   ''' Packs one side's training rows into compact arrays for SaveDataToTable. A record is used when
   ''' there is no voted list or it is voted for this side, and its trade closes inside the window.
   ''' Row 0 of each column is the target, the following rows are the inputs not of the opposite
   ''' side, and asInfo holds symbol, entry date and exit date. Returns False when nothing was kept;
   ''' otherwise the arrays are trimmed to the kept count.
   ''' </summary>
   Private Function FormatData(ByVal bLong As Boolean, ByVal oDP As CallaRo.INSDP, ByVal oSymbol As LandeBex, _
                               ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                               ByVal anVotedSig As System.Array, ByVal anVotedRec As System.Array, _
                               ByVal afData(,) As Single, ByVal abData(,) As Boolean, _
                               ByVal afTarget() As Single, ByVal anBarsInTrade() As Integer, _
                               ByRef afFormatData(,) As Single, ByRef abFormatData(,) As Boolean, ByRef asInfo(,) As String) As Boolean

      Dim nInput As Integer, nRec As Integer, nFmtRec As Integer
      Dim oInput As PelviLix.modAITypes.TypeInput
      Dim bTargetZero As Boolean
      Dim bVotedSig As Boolean = (anVotedSig Is Nothing)
      Dim nNumInputs, nNumRawInputs As Integer, nPointer As Integer

      nNumInputs = mcolInputs.Count
      nNumRawInputs = PelviLix.CountInputs(mcolInputs, bLong)
      ' Sized to the full window as an upper bound and trimmed at the end.
      ReDim afFormatData(0 To nNumRawInputs, 0 To nStartRec + nNumRec)
      ReDim abFormatData(0 To nNumRawInputs, 0 To nStartRec + nNumRec)
      ReDim asInfo(0 To 2, 0 To nStartRec + nNumRec)

      Dim sCurrentSymbol As String = oSymbol.Symbol
      If oSymbol.SymbolType = enuSymbolType.enuCommodity Then sCurrentSymbol = oSymbol.GetString("Commodity")

      For nRec = nStartRec To nStartRec + nNumRec - 1
         If bVotedSig OrElse IsVotedRec(nRec, anVotedSig, anVotedRec, bLong) Then
            ' Example: with a window of records 0 to 99, record 95 with 3 bars ends at 98 and is
            ' kept, while record 97 with 5 bars would end at 102 and is dropped.
            If nRec + anBarsInTrade(nRec) < nStartRec + nNumRec Then
               bTargetZero = Single.IsNaN(afTarget(nRec)) Or afTarget(nRec) <= Single.MinValue Or afTarget(nRec) >= Single.MaxValue
               ' The target is also written into row 0 of the caller's afData array.
               afData(0, nRec) = afTarget(nRec)
               afFormatData(0, nFmtRec) = afData(0, nRec)
               nPointer = 0
               For nInput = 1 To nNumInputs
                  oInput = CType(mcolInputs.Item(nInput), PelviLix.modAITypes.TypeInput)
                  If oInput.nSignal <> CType(IIf(bLong, PelviLix.modAITypes.enuAISignalType.enuAIShortSignal, PelviLix.modAITypes.enuAISignalType.enuAILongSignal), Short) Then
                     nPointer = nPointer + 1
                     afFormatData(nPointer, nFmtRec) = afData(nInput, nRec)
                     abFormatData(nPointer, nFmtRec) = abData(nInput, nRec)
                     If afData(nInput, nRec) <= Single.MinValue Or afData(nInput, nRec) >= Single.MaxValue Or Single.IsNaN(afData(nInput, nRec)) Then bTargetZero = True
                  End If
               Next nInput

               asInfo(0, nFmtRec) = sCurrentSymbol
               asInfo(1, nFmtRec) = PelviLix.modDBUtils.DateFormatToUS(oDP.Date(nRec))
               asInfo(2, nFmtRec) = PelviLix.modDBUtils.DateFormatToUS(oDP.Date(nRec + anBarsInTrade(nRec)))

               ' A column with a non-finite or extreme target or input is written but the pointer
               ' is not advanced, so the next kept record overwrites it.
               If Not bTargetZero Then nFmtRec = nFmtRec + 1
            End If
         End If
      Next nRec

      If nFmtRec = 0 Then
         Return False
      Else
         ReDim Preserve afFormatData(0 To nNumRawInputs, 0 To nFmtRec - 1)
         ReDim Preserve abFormatData(0 To nNumRawInputs, 0 To nFmtRec - 1)
         ReDim Preserve asInfo(0 To 2, 0 To nFmtRec - 1)
         Return True
      End If

   End Function

   ''' <summary>
   ''' Inserts each packed column as one row of the side's sample table. The column list follows the
   ''' layout CreateDataTable gives the table, with the input count taken from the upper bound of
   ''' afData's first dimension. Rec continues after the existing rows: with 250 long samples
   ''' already stored, three new rows get Rec 251, 252 and 253. Use is written False for every row.
   ''' </summary>
   Private Sub SaveDataToTable(ByVal bLong As Boolean, ByVal afData(,) As Single, ByVal abData(,) As Boolean, _
                               ByVal asInfo(,) As String)

      Dim oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
      Dim sSQL As String, sLineSQL As String
      Dim nNumSamples As Integer
      Dim nRec, nInput, nNumRec, nNumInput As Integer
      nNumSamples = CType(IIf(bLong, mnLongSamples, mnShortSamples), Integer)

      'SQL
      Dim sDataTable As String
      sDataTable = msUniqueID & IIf(bLong, "_Data-L", "_Data-S")
      sSQL = "INSERT INTO [" & sDataTable & "]"
      nNumInput = UBound(afData, 1)
      nNumRec = UBound(afData, 2)
      sSQL = sSQL & " ([Rec], [Symbol], [Date], [TargetDate], [Target]"
      For nInput = 1 To nNumInput
         sSQL = sSQL & ", [" & "Input" & CStr(nInput) & "]"
      Next nInput
      For nInput = 1 To nNumInput
         sSQL = sSQL & ", [" & "Condition" & CStr(nInput) & "]"
      Next nInput
      sSQL = sSQL & ", [Use]"
      sSQL = sSQL & ") VALUES ('"

      'Write
      oConn.Open()
      For nRec = 0 To nNumRec
         sLineSQL = sSQL & CStr(nNumSamples + nRec + 1) & "', '" & _
                           PelviLix.modDBUtils.SQLFixup(asInfo(0, nRec)) & "', '" & _
                           PelviLix.modDBUtils.SQLFixup(asInfo(1, nRec)) & "', '" & _
                           PelviLix.modDBUtils.SQLFixup(asInfo(2, nRec)) & "'"
         ' The value loop starts at 0, so the Target comes first and the inputs follow, matching
         ' the column list.
         For nInput = 0 To nNumInput
            sLineSQL = sLineSQL & ", " & PelviLix.modDBUtils.NumericToUS(afData(nInput, nRec))
         Next nInput
         For nInput = 1 To nNumInput
            sLineSQL = sLineSQL & ", " & CStr(abData(nInput, nRec))
         Next nInput
         sLineSQL = sLineSQL & ", " & CStr(False)
         sLineSQL = sLineSQL & ")"
         oConn.ExecuteNonQuery(sLineSQL)
      Next nRec
      oConn.Close()
      oConn.Dispose()
      oConn = Nothing

   End Sub

#Region " Active Code "

   '******************************************************************************************************************************************
   'Sub: Analysis: Determines if the simulation is authorized by the security level.
   '******************************************************************************************************************************************

   Private Function AnalysisAuthorized(ByVal nSymbolType As enuSymbolType) As Boolean

      ' Allows analysis when the user is authorised for this symbol type, or when both the block's
      ' security flag and the matching user authorisation are set.
      If goSecurity.AuthorizedARM4(nSymbolType) Then
         Return True
      ElseIf mbSecurityVBX3CB AndAlso goSecurity.AuthorizedVBX3CB Then
         Return True
      Else
         Return False
      End If

   End Function

   '******************************************************************************************************************************************
   'Sub to score
   '******************************************************************************************************************************************

   Private Sub Score(ByVal oDP As CNSDPBase, _
                     ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                     ByVal tSettings As TypeAnalyzeSettings, _
                     ByVal oSignals As INSVotingSignals, _
                     ByVal nPeriodicity As enuPeriodicity, ByVal oSymbol As LandeBex, _
                     ByRef nSignalProbe As enuSignals, ByRef nScoreProbe As Integer, ByRef fPrediction As Single, _
                     ByRef oProbe As PelviLix.CAIProbe, _
                     ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)

      '--------------------- Score the matrix ----------------------------------------------------------------------------
      Dim nIndex As Integer

      '*** Set variables
      Dim afData(,) As Single, abData(,) As Boolean, anVotedSig(), anVotedRec() As Integer        'Arrays of data - EDITED - defined to include static for the frame work simulator
      ' Score computes both sides' scores for the window and turns them into vote signals. Without
      ' authorisation it sets an empty vote line. Otherwise it reads the child's voted records and
      ' orders, uploads the inputs and runs AssignScore for each side TrainFor allows. With child
      ' orders, each order that passes FilterByOrder keeps its signals and is copied with its
      ' entry score; without orders, records are compared with the cutoffs. A given probe stops
      ' the scan at its record and receives that record's data.
      Dim afPredictionLong(), afPredictionShort() As Single               'Predictions by long and short traders
      Dim bChildSignals As Boolean                                        'Child may not have signals for the cycle regarding concensus signal
      Dim bForecastLong, bForecastShort As Boolean
      Dim anSignals() As Integer
                                                                          '<ZERO-based array>
      Dim anTemp() As Integer
      Dim nTempPointer As Integer
      Dim bLongSig As Boolean
      Dim oCurrentOrder As COrderStrategy
      Dim astrNewOrders() As COrderStrategy = Nothing
      Dim nOrderPointer As Integer
      Dim bLongFirst As Boolean
      Dim astrOrders() As COrderStrategy = Nothing

      '*** Score signals. Length of afSignals() is only nStartRec + nNumRec -1 to
      '*** support the data source in the mining toolkit
      ReDim anScoreLong(0 To nStartRec + nNumRec - 1)
      ReDim anScoreShort(0 To nStartRec + nNumRec - 1)
      ReDim afPredictionLong(0 To nStartRec + nNumRec - 1)
      ReDim afPredictionShort(0 To nStartRec + nNumRec - 1)

      '*** Check score
      '--------------------- Check if the symbol has been authorized to run, if not exit the routine  ----------------------------------------
      If AnalysisAuthorized(oDP.SymbolType) = False Then
         ' Unauthorised symbols get an empty vote line and zero scores.
         If oSignals IsNot Nothing Then oSignals.SetVoteLine(nPeriodicity, oDP.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
      Else
         '--------------------- Acquire Data ----------------------------------------------------------------------------
         If oSignals Is Nothing Then bChildSignals = True Else bChildSignals = (oSignals.NumChildSignals <= 0)
         If oSignals Is Nothing Then
         Else
            oSignals.VotedSignals(nPeriodicity, oDP.Compression, anVotedSig, anVotedRec, Nothing, Nothing, Nothing)
            oSignals.GetOrders(nPeriodicity, oDP.Compression, astrOrders)
         End If

         '--------------------- Score long and short if applicable -------------------------------------------------------------------
         bForecastLong = (moLongMatrix.TrainFor <> enuTrainFor.enuTrainForShortOnly)
         bForecastShort = (moLongMatrix.TrainFor <> enuTrainFor.enuTrainForLongOnly)
         ' A child that has signals but reports no voted records leaves the scores at zero and the
         ' vote line unset.
         If Not bChildSignals And anVotedRec Is Nothing Then Exit Sub
         UploadData(mcolInputs, msStrategyPath, oDP, nStartRec, nNumRec, msVBARootName & "Input", afData, abData, PelviLix.modAITypes.enuAIType.enuAIConsensus, False, mcolTimeframes)
         If bForecastLong Then
            If Not afData Is Nothing Then
               AssignScore(True, oDP, nStartRec, nNumRec, anVotedSig, anVotedRec, anScoreLong, afPredictionLong, afData, abData, oSymbol, oSignals, tSettings)
            End If
         End If
         If bForecastShort Then
            If Not afData Is Nothing Then
               AssignScore(False, oDP, nStartRec, nNumRec, anVotedSig, anVotedRec, anScoreShort, afPredictionShort, afData, abData, oSymbol, oSignals, tSettings)
            End If
         End If

         '--------------------- Assign long and short signals if applicable if not -------------------------------------------------------------------
         '*** Build consensus from voted line
         If astrOrders IsNot Nothing Then
            For Each oCurrentOrder In astrOrders
               ' Each order kept adds its entry signal plus signals at its entry and exit records,
               ' taking execution details from the child's voted arrays.
               If FilterByOrder(oCurrentOrder, afPredictionLong, anScoreLong, afPredictionShort, anScoreShort, mbTargetCutoff, mfLongCutOff, mfShortCutoff) Then
                  AddSignal(oCurrentOrder.nSigEntryRec, oCurrentOrder.bLong, anTemp, anSignals, nTempPointer)
                  AddSignalFromOrder(anVotedRec, anVotedSig, oCurrentOrder.nEntryRec, oCurrentOrder.nEntryExecution, anTemp, anSignals, nTempPointer)
                  AddSignalFromOrder(anVotedRec, anVotedSig, oCurrentOrder.nSigExitRec, oCurrentOrder.nExitExecution, anTemp, anSignals, nTempPointer)
                  ' An exit record that differs from the exit signal record adds a second exit
                  ' signal.
                  If oCurrentOrder.nSigExitRec <> oCurrentOrder.nExitRec Then AddSignalFromOrder(anVotedRec, anVotedSig, oCurrentOrder.nExitRec, oCurrentOrder.nExitExecution, anTemp, anSignals, nTempPointer)

                  ReDim Preserve astrNewOrders(nOrderPointer)
                  astrNewOrders(nOrderPointer) = oCurrentOrder
                  ' The copied order's nADV receives the score of its own side at the signal entry
                  ' record, e.g. a long order entered at record 40 with a long score of 72 gets
                  ' 72.
                  If oCurrentOrder.bLong Then astrNewOrders(nOrderPointer).nADV = anScoreLong(oCurrentOrder.nSigEntryRec) Else astrNewOrders(nOrderPointer).nADV = anScoreShort(oCurrentOrder.nSigEntryRec)
                  nOrderPointer = nOrderPointer + 1

                  ' Stopping at the probed record means a probing run's signals and orders end
                  ' with that record.
                  If oProbe IsNot Nothing AndAlso oProbe.Rec = oCurrentOrder.nSigEntryRec Then
                     bLongFirst = oCurrentOrder.bLong
                     Exit For
                  End If
               End If
            Next oCurrentOrder

         Else

            'Draw the score on the indicators
            For nIndex = nStartRec To nStartRec + nNumRec - 1
               ' Without child signals every record is judged on this block's own cutoffs,
               ' comparing predictions when mbTargetCutoff is set and scores otherwise. Long wins
               ' when it passes and either short fails or long is at least as high. Example with
               ' both cutoffs at 60: long 70 and short 65 give long; long 55 and short 65 give
               ' short; equal passing values give long.
               If bChildSignals Then 'Use our own threashold indicator for signals
                  bLongSig = bForecastLong AndAlso CSng(IIf(mbTargetCutoff, afPredictionLong(nIndex), anScoreLong(nIndex))) >= mfLongCutOff
                  Dim bShortSig As Boolean = bForecastShort AndAlso CSng(IIf(mbTargetCutoff, afPredictionShort(nIndex), anScoreShort(nIndex))) >= mfShortCutoff
                  If bLongSig AndAlso ((Not bShortSig) OrElse CBool(IIf(mbTargetCutoff, afPredictionLong(nIndex) >= afPredictionShort(nIndex), anScoreLong(nIndex) >= anScoreShort(nIndex)))) Then
                     AddSignal(nIndex, True, anTemp, anSignals, nTempPointer)
                     If oProbe IsNot Nothing AndAlso oProbe.Rec = nIndex Then
                        bLongFirst = True
                        Exit For
                     End If
                  ElseIf bShortSig Then
                     AddSignal(nIndex, False, anTemp, anSignals, nTempPointer)
                     If oProbe IsNot Nothing AndAlso oProbe.Rec = nIndex Then
                        Exit For
                     End If
                  End If
               Else 'Use only voted signal
                  ' With child signals, only voted records are checked; a record voted long is
                  ' never checked for short.
                  If IsVotedRec(nIndex, anVotedSig, anVotedRec, True) Then
                     If bForecastLong AndAlso CSng(IIf(mbTargetCutoff, afPredictionLong(nIndex), anScoreLong(nIndex))) >= mfLongCutOff Then
                        AddSignal(nIndex, True, anTemp, anSignals, nTempPointer)
                        If oProbe IsNot Nothing AndAlso oProbe.Rec = nIndex Then
                           bLongFirst = True
                           Exit For
                        End If
                     End If
                  ElseIf IsVotedRec(nIndex, anVotedSig, anVotedRec, False) Then
                     If bForecastShort AndAlso CSng(IIf(mbTargetCutoff, afPredictionShort(nIndex), anScoreShort(nIndex))) >= mfShortCutoff Then
                        AddSignal(nIndex, False, anTemp, anSignals, nTempPointer)
                        If oProbe IsNot Nothing AndAlso oProbe.Rec = nIndex Then
                           Exit For
                        End If
                     End If
                  Else

                  End If
               End If
            Next nIndex
         End If

         '--------------------- Populate signals -----------------------------------------------------------------------------------------------  
         If oSignals Is Nothing Then Return
         ' No signals found gives an empty vote line; otherwise the vote line gets the signals,
         ' and the kept orders are stored when there are any.
         If anSignals Is Nothing Then
            oSignals.SetVoteLine(nPeriodicity, oDP.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
         Else
            oSignals.SetVoteLine(nPeriodicity, oDP.Compression, oDP.NumRec, anSignals.Length, anTemp, anSignals, Nothing, anScoreLong, anScoreShort)
            If astrNewOrders IsNot Nothing Then oSignals.SetOrders(nPeriodicity, oDP.Compression, astrNewOrders.Length, astrNewOrders)

            'Populate signals
            If oProbe IsNot Nothing Then
               ' The probe is filled only when its record holds a signal on the side found first;
               ' that side's inputs, prediction and score are copied into it.
               If IsVotedRec(oProbe.Rec, anTemp, anSignals, bLongFirst) Then
                  oProbe.LongSig = bLongFirst
                  nSignalProbe = CType(IIf(oProbe.LongSig, enuSignals.enuBuySignal, enuSignals.enuShortSignal), enuSignals)
                  '*** The probe takes the inputs of its side at the probed record, as the matrix scored them
                  Dim afInputs(PelviLix.CountInputs(mcolInputs, oProbe.LongSig) - 1) As Single
                  Dim abInputs(PelviLix.CountInputs(mcolInputs, oProbe.LongSig) - 1) As Boolean
                  If afData IsNot Nothing AndAlso PerformRescale(Nothing, afData, abData, oProbe.LongSig, oProbe.Rec, afInputs, abInputs) Then
                     For nIndex = 0 To afInputs.Length - 1
                        oProbe.AIResults.Add(False, afInputs(nIndex), abInputs(nIndex))
                     Next nIndex
                  End If
                  If bForecastLong AndAlso oProbe.LongSig Then
                     fPrediction = afPredictionLong(oProbe.Rec)
                     nScoreProbe = CInt(anScoreLong.GetValue(oProbe.Rec))
                  ElseIf bForecastShort Then
                     fPrediction = afPredictionShort(oProbe.Rec)
                     nScoreProbe = CInt(anScoreShort.GetValue(oProbe.Rec))
                  End If
               End If
            End If
         End If
      End If

   End Sub

   ''' <summary>
   ''' Collects one symbol's training rows for each side TrainFor allows: targets are computed from
   ''' the child's voted scores and orders, packed by FormatData and stored by SaveDataToTable.
   ''' oSignals is dereferenced, so collection needs a signals object. A failed upload ends the call
   ''' without writing anything.
   ''' </summary>
   Private Sub CollectData(ByVal oDP As COTDPBase, _
                           ByVal oSymbol As LandeBex, _
                           ByVal lStartRec As Integer, _
                           ByVal lNumRec As Integer, _
                           ByVal tSettings As TypeAnalyzeSettings, _
                           ByVal oSignals As INSVotingSignals, _
                           ByVal oResult As CVotingResultBase)

      Dim anVotedSig(), anVotedRec() As Integer        'Arrays of data
      Dim anBarsInTrade(), anBarsInTradeShort() As Integer
      Dim anLongScoreValues(), anShortScoreValues() As Short
      Dim afData(,) As Single, abData(,) As Boolean
      Dim afTargetLong() As Single, afTargetShort() As Single
      Dim afFmtData(,) As Single, abFmtData(,) As Boolean
      Dim asInfo(,) As String
      Dim lTrainStart, lTrainNumRec As Integer

      ' Collection uses the training period derived from the long matrix's date, bar count,
      ' back-test and warm-up settings, not the full analysed window.
      GetTrainingPeriod(moLongMatrix.LastDate, moLongMatrix.BarsPriorTo, moLongMatrix.BackTest, oDP, lStartRec, lNumRec, tSettings, moLongMatrix.WarmUp, lTrainStart, lTrainNumRec)

      'Upload voted signals and scores
      oSignals.VotedSignals(oDP.Periodicity, oDP.Compression, anVotedSig, anVotedRec, Nothing, anLongScoreValues, anShortScoreValues)

      'Upload data
      If UploadData(mcolInputs, msStrategyPath, oDP, lTrainStart, lTrainNumRec, msVBARootName & "Input", _
                    afData, abData, PelviLix.modAITypes.enuAIType.enuAIConsensus, False, mcolTimeframes) = False Then Exit Sub

      'Collect the data on disc
      If moLongMatrix.TrainFor <> enuTrainFor.enuTrainForShortOnly Then
         CalculateTarget(True, oDP, oSymbol, lTrainStart, lTrainNumRec, afTargetLong, anBarsInTrade, tSettings, oResult, anLongScoreValues, anShortScoreValues)
         If FormatData(True, oDP, oSymbol, lTrainStart, lTrainNumRec, anVotedSig, anVotedRec, afData, abData, afTargetLong, anBarsInTrade, _
                       afFmtData, abFmtData, asInfo) Then
            SaveDataToTable(True, afFmtData, abFmtData, asInfo)
         End If
      End If

      If moLongMatrix.TrainFor <> enuTrainFor.enuTrainForLongOnly Then
         CalculateTarget(False, oDP, oSymbol, lTrainStart, lTrainNumRec, afTargetShort, anBarsInTradeShort, tSettings, oResult, anLongScoreValues, anShortScoreValues)
         If FormatData(False, oDP, oSymbol, lTrainStart, lTrainNumRec, anVotedSig, anVotedRec, afData, abData, afTargetShort, anBarsInTradeShort, _
                       afFmtData, abFmtData, asInfo) Then
            SaveDataToTable(False, afFmtData, abFmtData, asInfo)
         End If
      End If

   End Sub

   ''' <summary>
   ''' For every record from 0 to nEndRec, computes the target the record actually earned and its
   ''' score rescaled by the side's matrix. Without a matrix, or with a NaN target, the score stays
   ''' 0. Stops are rebuilt from the INI first, so the targets use the saved exit rules.
   ''' </summary>
   Private Sub CalculateActualScore(ByVal oDP As CallaRo.INSDP, ByVal nEndRec As Integer, ByVal oSymbol As LandeBex, ByVal tSettings As TypeAnalyzeSettings, _
                                    ByVal oResult As CVotingResultBase, _
                                    ByVal bLong As Boolean, ByVal anScore() As Short, ByRef afActualValue() As Single, ByRef afActualScore() As Single)

      Dim oFuzzyLogic As NSConsensusMatrixSolver.CMatrix
      Dim asActualTarget(nEndRec) As Single
      Dim anNegativeBarsInTrade(nEndRec) As Integer
      Dim nRec As Integer
      Dim oIni As PelviLix.CIni

      ReDim afActualValue(0 To nEndRec)
      ReDim afActualScore(0 To nEndRec)

      'Change default settings
      tSettings.bOptimized = True

      'INI
      oIni = New PelviLix.CIni(msStrategyPath, msUniqueID)

      'Set trade plan or stops
      InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, True)
      oIni.Dispose()
      oIni = Nothing

      For nRec = 0 To nEndRec
         oFuzzyLogic = LoadLocalMatrix(bLong, oSymbol)
         If Not oFuzzyLogic Is Nothing Then
            'Target computations.
            CalculateTargetPerRecord(bLong, oDP, oSymbol, nRec, anNegativeBarsInTrade, afActualValue, tSettings, oResult, anScore, anScore)

            'Score
            If Not Single.IsNaN(afActualValue(nRec)) Then afActualScore(nRec) = oFuzzyLogic.RescaleScore(afActualValue(nRec))
         End If
      Next nRec

   End Sub

   '*********************************************************************************************************************************************
   'Generate assistant output (test)
   '*********************************************************************************************************************************************

   Public Sub DoAssistant(ByVal oDP As CallaRo.INSDP, ByVal oResult As CVotingResultBase)

   End Sub

   '*********************************************************************************************************************************************
   'Generate probe pane values (test)
   '*********************************************************************************************************************************************

   Private Sub DoVoteProbe(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer, _
                           ByVal oSymbol As LandeBex, ByVal oResult As CallaRo.CVotingResultBase)

      ' Opens the probe dialog for record nRec and ignores records outside the data. It checks
      ' that a matrix exists, scores the whole series with a probe on that record, marks boolean
      ' inputs for display, then computes the actual target and score on the probe's side before
      ' showing the form.
      If nRec > (oDP.NumRec - 1) Or nRec < 0 Then Exit Sub

      '+++++++++++++++++++++++ Data Acquisition ++++++++++++++++++++++++++++++++++++++++++++++++
      Dim oFrm As frmBlockConsensusProbe
      Dim bLongMatrix, bShortMatrix As Boolean
      Dim sMatrixSymbol, sMatrixDate As String
      Dim nSignal As enuSignals
      Dim nScore As Integer
      Dim fPrediction As Single
      Dim oProbe As PelviLix.CAIProbe
      Dim fActualScore(), fActualValue() As Single
      Dim tSettings As New TypeAnalyzeSettings
      Dim anScoreLong(), anScoreShort() As Short
      Dim anInvalid(), anNull() As Integer
      Dim oDataConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)

      oDataConn.Open()
      moLongMatrix.CheckMatrixExistance(oDataConn, msUniqueID, bLongMatrix, bShortMatrix)
      oDataConn.Close()
      oDataConn.Dispose()
      oDataConn = Nothing

      If bLongMatrix = False And bShortMatrix = False Then
         MsgBox(CallaRo.modLocalize.TL("No trained matrix!"), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Consensus Probe"))
         Exit Sub
      End If

      '+++++++++++++++++++++++ SCORING +++++++++++++++++++++++++++++++++++++++++++++++++++++++++
      '*** Calculate score
      oProbe = New PelviLix.CAIProbe
      oProbe.Rec = nRec
      Score(oDP, 0, oDP.NumRec, New TypeAnalyzeSettings, oSignals, oDP.Periodicity, oSymbol, _
            nSignal, nScore, fPrediction, oProbe, anScoreLong, anScoreShort)
      ' The probe's side follows the signal Score reported; anything other than a buy signal is
      ' treated as short.
      oProbe.LongSig = CBool(IIf(nSignal = enuSignals.enuBuySignal, True, False))
      '*** No AIResults - Discard
      If oProbe.AIResults.Count = 0 Then Exit Sub
      '*** Update the type and tolerance for display purposes
      Dim n, nInput As Integer
      Dim oInput As PelviLix.modAITypes.TypeInput
      ' The inputs of the probe's side map to consecutive AIResults entries, in the order
      ' PerformRescale added them.
      For n = 0 To mcolInputs.Count - 1
         oInput = CType(mcolInputs(n + 1), PelviLix.modAITypes.TypeInput)
         If (oProbe.LongSig And Not (oInput.nSignal = PelviLix.modAITypes.enuAISignalType.enuAIShortSignal)) Or (Not oProbe.LongSig And Not (oInput.nSignal = PelviLix.modAITypes.enuAISignalType.enuAILongSignal)) Then
            If (oInput.nType = PelviLix.modAITypes.enuAIMeasurementType.enuAIBooleanType) Then
               oProbe.AIResults(nInput).BoolOperator = True
            Else
               oProbe.AIResults(nInput).BoolOperator = False
            End If
            nInput = nInput + 1
         End If
      Next n

      ' The child's voted scores replace the arrays Score filled, before the actual scores are
      ' computed from them.
      oSignals.VotedSignals(oDP.Periodicity, oDP.Compression, anInvalid, anNull, Nothing, anScoreLong, anScoreShort)

      '*** Calculate actual score and display
      If nSignal = enuSignals.enuBuySignal Then
         CalculateActualScore(oDP, nRec, oSymbol, tSettings, oResult, True, anScoreLong, fActualValue, fActualScore)
         If LoadLocalMatrix(True, oSymbol) Is Nothing Then
            MsgBox(CallaRo.modLocalize.TL("No trained matrix!"), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Consensus Probe"))
            Exit Sub
         End If

         moLongMatrix.GetNetworkInfo(msStrategyPath, msUniqueID, oDP.Symbol, sMatrixDate, sMatrixSymbol)
         moLongMatrix.Path = msStrategyPath
         oFrm = New frmBlockConsensusProbe(nSignal, nScore, mcolInputs, sMatrixDate, mnTargetType, moStopNBar, moStopNPP, oProbe, fPrediction, fActualValue(nRec), CInt(fActualScore(nRec)), moLongMatrix, msUniqueID)
      Else
         CalculateActualScore(oDP, nRec, oSymbol, tSettings, oResult, False, anScoreShort, fActualValue, fActualScore)
         If LoadLocalMatrix(False, oSymbol) Is Nothing Then
            MsgBox(CallaRo.modLocalize.TL("No trained matrix!"), MsgBoxStyle.Exclamation, CallaRo.modLocalize.TL("Consensus Probe"))
            Exit Sub
         End If
         moShortMatrix.GetNetworkInfo(msStrategyPath, msUniqueID, oDP.Symbol, sMatrixSymbol, sMatrixDate)
         moShortMatrix.Path = msStrategyPath
         oFrm = New frmBlockConsensusProbe(nSignal, nScore, mcolInputs, sMatrixDate, mnTargetType, moStopNBar, moStopNPP, oProbe, fPrediction, fActualValue(nRec), CInt(fActualScore(nRec)), moShortMatrix, msUniqueID)
      End If

      oFrm.ShowDialog()
      oFrm.Dispose()

   End Sub

#End Region

#Region " Strategy Conversion "

   'When the version was upgraded some data tables may need to have their attributes changed, new 
   'tables created, etc. Here is the code to do so.

   '*********************************************************************************************************
   'Update of strategy version
   '*********************************************************************************************************

   Private Sub CheckVersion(ByVal oIni As PelviLix.CIni, ByVal oConn As PelviLix.CADOConnection)

      ' Upgrades stored tables step by step. A version whose first four characters are not a
      ' number, or whose year is before 2011, is converted to 2011 R2I first, and a 2011 R2I
      ' strategy then goes on to 2011 R3G; each step is saved to the INI. Example: 2006 R1 passes
      ' both steps in one call, while 2011 R3G passes neither.
      Dim sVersion, Str4 As String
      UpdateVersion(oIni)
      sVersion = oIni.LoadData("General", "StrategyVersion", "")
      Str4 = sVersion.Substring(0, 4)
      If Not IsNumeric(Str4) OrElse CInt(Str4) < 2011 Then
         ConvertFrom2005R1to2011R2I(oConn)
         sVersion = "2011 R2I"
         oIni.SaveData("General", "StrategyVersion", sVersion)
      End If

      If String.Compare(sVersion, "2011 R2I", True) = 0 Then
         ConvertTo2011R3G(oConn, msUniqueID & INPUTS_TABLE)
         sVersion = "2011 R3G"
         oIni.SaveData("General", "StrategyVersion", sVersion)
      End If

   End Sub

   ''' <summary>
   ''' Adds a Median column, filled with 0, to every long and then short stats table that lacks one.
   ''' Tables are probed as _Stats1, _Stats2 and onward, and the scan of each side stops at the
   ''' first missing number, so tables after a gap are not visited.
   ''' </summary>
   Private Sub ConvertFrom2005R1to2011R2I(ByVal oConn As PelviLix.CADOConnection)

      Dim sStatsTable As String, nTable As Integer = 0, bValid As Boolean

      'New input
      Do
         nTable = nTable + 1
         sStatsTable = msUniqueID & "_Stats" & CStr(nTable) & "-L"
         bValid = oConn.TableExists(sStatsTable)
         If bValid Then
            If Not oConn.FieldExists(sStatsTable, "Median") Then
               oConn.ExecuteNonQuery("ALTER TABLE [" & sStatsTable & "] ADD [Median] FLOAT NOT NULL")
               oConn.ExecuteNonQuery("UPDATE [" & sStatsTable & "] SET [Median] = 0")
            End If
         End If
      Loop While bValid

      'New input
      nTable = 0
      Do
         nTable = nTable + 1
         sStatsTable = msUniqueID & "_Stats" & CStr(nTable) & "-S"
         bValid = oConn.TableExists(sStatsTable)
         If bValid Then
            If Not oConn.FieldExists(sStatsTable, "Median") Then
               oConn.ExecuteNonQuery("ALTER TABLE [" & sStatsTable & "] ADD [Median] FLOAT NOT NULL")
               oConn.ExecuteNonQuery("UPDATE [" & sStatsTable & "] SET [Median] = 0")
            End If
         End If
      Loop While bValid

   End Sub

#End Region

End Class
