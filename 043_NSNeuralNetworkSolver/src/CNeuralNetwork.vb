Option Explicit On

Imports System.Runtime.Serialization
Imports PelviLix
Imports PelviLix.modMiningUtils
Imports CallaRo

''' <summary>
''' Serialization goes through the ISerializable constructor and GetObjectData rather than default
''' field handling, so a field survives serialization only when both of those members read and write
''' it under the same key.
''' </summary>
<Serializable> Public Class CNeuralNetwork
	Implements ISerializable

	''' <summary>
	''' Table names are formed by appending one of these suffixes to the caller's unique ID, so each
	''' ID owns a long and a short set of tables in the same database file; for example ID "NN7"
	''' gives "NN7_Winputhidden-L" for the long input layer.
	''' </summary>
	Public Const LONG_DATA_TABLE As String = "_Data-L"
	Public Const SHORT_DATA_TABLE As String = "_Data-S"
	Public Const LONG_INPUTLAYER_TABLE As String = "_Winputhidden-L"
	Public Const SHORT_INPUTLAYER_TABLE As String = "_Winputhidden-S"
	Public Const LONG_HIDDENLAYER_TABLE As String = "_Whiddenhidden-L"
	Public Const SHORT_HIDDENLAYER_TABLE As String = "_Whiddenhidden-S"
	Public Const LONG_OUTPUTLAYER_TABLE As String = "_Whiddenoutput-L"
	Public Const SHORT_OUTPUTLAYER_TABLE As String = "_Whiddenoutput-S"
	Public Const LONG_GRID_TABLE As String = "_Grid-L"
	Public Const SHORT_GRID_TABLE As String = "_Grid-S"
	Public Const LONG_INFO_TABLE As String = "_Certainty-L"
	Public Const SHORT_INFO_TABLE As String = "_Certainty-S"

	''' <summary>
	''' Used as the number of repeated updates per sample in PerformOnlineTrain, and separately as
	''' the epoch distance for the validation stop test and the save interval in PerformBatchTrain.
	''' </summary>
	Public Const ONLINE_TRAINING_ITERS As Integer = 10
	''' <summary>
	''' The grid keeps GRID_POINTS + 1 points per variable (Bound0 to Bound100); RescaleDataSet puts
	''' the smallest sampled value at 0 and the largest at GRID_POINTS.
	''' </summary>
	Public Const GRID_POINTS As Integer = 100

	''' <summary>
	''' These layer sizes and flags decide every array bound and table layout below; they must be
	''' set through the properties or deserialization before weights are created, loaded or saved.
	''' </summary>
	Private mbExtraLayer As Boolean
	Private mnTransferFunction As enuTransferFunction
	Private mnNumInputs As Short
	Private mlNumShorts As Integer
	Private mlNumLongs As Integer
	Private mnSamplesOutOfRange As Integer
	Private mnNumHiddenNeurons As Short
	Private mnNumHiddenNeuronsTwo As Short
	Private mnNumEpochs As Integer
	Private mnMaxSamples As Integer
	Private mnWarmUp As Integer
	Private mbDiscretize As Boolean
	Private mnNumBins As Short
	Private mbDataMining As Boolean
	Private mfLearningRate As Single
	Private mbAdaptive As Boolean
	Private mfMomentum As Single
	Private mfMaxError As Single
	Private mfOutlierStDev As Single
	''' <summary>
	''' Input-to-hidden weights indexed (input, hidden neuron); the extra row at index mnNumInputs
	''' holds each hidden neuron's bias weight.
	''' </summary>
	Private mafWih As Double(,)
	''' <summary>
	''' Weights from the first to the second hidden layer, used only with the extra layer; row
	''' mnNumHiddenNeurons holds the second layer's biases.
	''' </summary>
	Private mafWhh As Double(,)
	''' <summary>
	''' Weights into the single linear output; the last element, at the index equal to the size of
	''' the last hidden layer, is the output bias.
	''' </summary>
	Private mafWho As Double()
	''' <summary>
	''' Suffix _1 holds the weights before the latest batch update and _2 the weights before the one
	''' prior; BatchTrain takes their difference as the momentum step.
	''' </summary>
	Private mafWih_1 As Double(,)
	''' <summary>
	''' Running gradient averages and per-weight learning rates that AdaptLearningRate tunes;
	''' InitializeAdaptiveLearningRates must size them before BatchTrain reads them.
	''' </summary>
	Private mafAvgGradWih As Double(,)
	Private mafLRateih As Single(,)
	Private mafWhh_1 As Double(,)
	Private mafAvgGradWhh As Double(,)
	Private mafLRatehh As Single(,)
	Private mafWho_1 As Double()
	Private mafAvgGradWho As Double()
	Private mafLRateho As Single()
	Private mafWih_2 As Double(,)
	Private mafWhh_2 As Double(,)
	Private mafWho_2 As Double()
	''' <summary>
	''' Activations of the first and second hidden layers from the latest RunNetwork call; the
	''' backpropagation in OnlineTrain and BatchTrain reads them, so RunNetwork must run on the same
	''' sample first.
	''' </summary>
	Private mafNet As Double()
	Private mafNet2 As Double()
	''' <summary>
	''' Percentile grid per variable: rows 0 to mnNumInputs - 1 for the inputs and row mnNumInputs
	''' for the target. RunNetwork, Rescale, InvRescale and IsWithinRange return a default value
	''' while it is Nothing.
	''' </summary>
	Private mafGrid As Double(,)
	''' <summary>
	''' Per-variable flag telling whether the variable is rescaled and range-checked; binary and
	''' trinary inputs get False, so Rescale passes them through unchanged.
	''' </summary>
	Private mabPerf As Boolean()
	''' <summary>
	''' Certainty per epoch as stored in the info table; index 0 stays unused because epochs are
	''' numbered from 1.
	''' </summary>
	Private mafCertainty As Single()
	Private mafCertaintyValidation As Single()
	Private mafCertaintyGeneralization As Single()
	''' <summary>
	''' Highest epoch held in the certainty arrays; SaveNetworkData writes rows 1 to this value, and
	''' LoadNetwork sets it to -1 when no history exists.
	''' </summary>
	Private mnLastEpoch As Integer

	''' <summary>
	''' Database file used by each instance method that opens its own connection; the shared delete
	''' methods and GetNetworkInfo take the path as a parameter instead.
	''' </summary>
	Private msPath As String
	''' <summary>
	''' Stop request set by Quit or by PerformOnlineTrain on divergence, and polled by the training,
	''' partitioning and binning loops; within this class only Quit(False) clears it.
	''' </summary>
	Private mbQuit As Boolean
	''' <summary>
	''' Decides which sides train; GetNetArrays returns no keys for the side that is excluded.
	''' </summary>
	Private mnTrainFor As enuTrainFor
	''' <summary>
	''' Number of decimals to which PerformBatchTrain rounds each training certainty, which also
	''' sets how small a change still counts as progress in the stop test used without validation.
	''' </summary>
	Private mnPrecision As Integer
	'Validation Samples
	Private mbValidation As Boolean
	''' <summary>
	''' Percentage of the drawn samples that PartitionDataSet assigns to the validation set; the
	''' generalization percentage below works the same way.
	''' </summary>
	Private mfValidationSamples As Single
	'Generalization Samples
	Private mbGeneralization As Boolean
	Private mfGeneralizationSamples As Single
	'Back-Test Settings
	Private mbAutomatic As Boolean
	Private mbBackTest As Boolean
	Private mnBarsPriorTo As Integer
	Private mdLastDate As Date
	Private mbGlobal As Boolean
	Private mbDynamic As Boolean
	Private mnDynamicStep As enuDynamicStepType
	Private mbCluster As Boolean
	Private mnNumIndividuals As Integer
	Private mbManual As Boolean

	''' <summary>
	''' Per-variable statistics sized mnNumInputs + 1, so the last slot can hold the target. Z-score
	''' rescaling uses dAverage and dStandardDeviation, and data-mining mode fills the per-bin
	''' arrays.
	''' </summary>
	Public matVariableStats As tVariableStatistics()
	''' <summary>
	''' Bin count per input as chosen by SetBinArray; SaveNetworkData and CalculateStatistics loop
	''' over these counts, so SetBinArray must run before either of them in data-mining mode.
	''' </summary>
	Private manBins As Short()
	''' <summary>
	''' Largest bin count and grid-point count seen by SetBinArray; both only grow, because
	''' SetBinArray compares with the previous value instead of resetting it.
	''' </summary>
	Private mnMaxBins As Short
	Private mnGridPoints As Short
	Private mnRescaleMethod As enuRescaleMethod

	''' <summary>
	''' Raised after each online update with the record index, after each batch epoch with the epoch
	''' number and certainty history, and with progress text during long database or binning work.
	''' </summary>
	Public Event OTRun(ByVal lCurrentRecord As Integer)
	Public Event BTRun(ByVal lCurrentRecord As Integer, ByVal afCertainty As Single())
	Public Event Message(ByVal sMessage1 As String, ByVal sMessage2 As String)

	Public Sub New()

	End Sub

	''' <summary>
	''' Restores the network shape, weights, grid, certainty history and settings from the keys
	''' written by GetObjectData. The momentum snapshots, adaptive rates, hidden activation buffers,
	''' bin arrays, statistics and path are not among the keys, so they stay Nothing until the
	''' sizing or loading methods run.
	''' </summary>
	Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)

		mafWih = CType(oData.GetValue("mafWih", GetType(Double(,))), Double(,))
		mafWhh = CType(oData.GetValue("mafWhh", GetType(Double(,))), Double(,))
		mafWho = CType(oData.GetValue("mafWho", GetType(Double())), Double())
		mbExtraLayer = CType(oData.GetValue("mbExtraLayer", GetType(Boolean)), Boolean)
		mnNumInputs = CType(oData.GetValue("mnNumInputs", GetType(Short)), Short)
		mnNumHiddenNeurons = CType(oData.GetValue("mnNumHiddenNeurons", GetType(Short)), Short)
		mnNumHiddenNeuronsTwo = CType(oData.GetValue("mnNumHiddenNeuronsTwo", GetType(Short)), Short)
		mnMaxSamples = CType(oData.GetValue("mnMaxSamples", GetType(Integer)), Integer)
		mfLearningRate = CType(oData.GetValue("mfLearningRate", GetType(Single)), Single)
		mbAdaptive = CType(oData.GetValue("mbAdaptive", GetType(Boolean)), Boolean)
		mfMomentum = CType(oData.GetValue("mfMomentum", GetType(Single)), Single)
		mfMaxError = CType(oData.GetValue("mfMaxError", GetType(Single)), Single)
		mfOutlierStDev = CType(oData.GetValue("mfOutlierStDev", GetType(Single)), Single)
		mabPerf = CType(oData.GetValue("mabPerf", GetType(Boolean())), Boolean())
		mafGrid = CType(oData.GetValue("mafGrid", GetType(Double(,))), Double(,))
		mafCertainty = CType(oData.GetValue("mafCertainty", GetType(Single())), Single())
		mafCertaintyValidation = CType(oData.GetValue("mafCertaintyValidation", GetType(Single())), Single())
		mafCertaintyGeneralization = CType(oData.GetValue("mafCertaintyGeneralization", GetType(Single())), Single())
		mnLastEpoch = CType(oData.GetValue("mnLastEpoch", GetType(Integer)), Integer)
		'Back-Test Settings
		mbGlobal = CType(oData.GetValue("mbGlobal", GetType(Boolean)), Boolean)
		mbDynamic = CType(oData.GetValue("mbDynamic", GetType(Boolean)), Boolean)
		mnDynamicStep = CType(oData.GetValue("mnDynamicStep", GetType(Integer)), enuDynamicStepType)
		mbCluster = CType(oData.GetValue("mbCluster", GetType(Boolean)), Boolean)
		mnNumIndividuals = CType(oData.GetValue("mnNumIndividuals", GetType(Integer)), Integer)

		mnPrecision = CType(oData.GetValue("mnPrecision", GetType(Integer)), Integer)
		'Validation Samples
		mbValidation = CType(oData.GetValue("mbValidation", GetType(Boolean)), Boolean)
		mfValidationSamples = CType(oData.GetValue("mfValidationSamples", GetType(Single)), Single)
		'Generalization Samples
		mbGeneralization = CType(oData.GetValue("mbGeneralization", GetType(Boolean)), Boolean)
		mfGeneralizationSamples = CType(oData.GetValue("mfGeneralizationSamples", GetType(Single)), Single)
		'Back-Test Settings
		mdLastDate = CType(oData.GetValue("mdLastDate", GetType(Date)), Date)
		mnBarsPriorTo = CType(oData.GetValue("mnBarsPriorTo", GetType(Integer)), Integer)
		mbBackTest = CType(oData.GetValue("mbBackTest", GetType(Boolean)), Boolean)
		mbAutomatic = CType(oData.GetValue("mbAutomatic", GetType(Boolean)), Boolean)
		mnTrainFor = CType(oData.GetValue("mnTrainFor", GetType(Integer)), enuTrainFor)
		mnNumEpochs = CType(oData.GetValue("mnNumEpochs", GetType(Integer)), Integer)
		mnTransferFunction = CType(oData.GetValue("mnTransferFunction", GetType(Integer)), enuTransferFunction)
		mnWarmUp = CType(oData.GetValue("mnWarmUp", GetType(Integer)), Integer)
		mbDiscretize = CType(oData.GetValue("mbDiscretize", GetType(Boolean)), Boolean)
		' The bin count is stored as Integer and narrowed back to Short here.
		mnNumBins = CType(oData.GetValue("mnNumBins", GetType(Integer)), Short)
		mbDataMining = CType(oData.GetValue("mbDataMining", GetType(Boolean)), Boolean)
		mnRescaleMethod = CType(oData.GetValue("mnRescaleMethod", GetType(Integer)), enuRescaleMethod)
		mnSamplesOutOfRange = CType(oData.GetValue("mnSamplesOutOfRange", GetType(Integer)), Integer)
	End Sub

	''' <summary>
	''' Writes the persisted state under fixed string keys that must match the deserialization
	''' constructor one for one; renaming a field does not require renaming its key. The attribute
	''' demands serialization-formatter permission from callers.
	''' </summary>
	<Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData

		oData.AddValue("mafWih", mafWih, GetType(Single(,)))
		oData.AddValue("mafWhh", mafWhh, GetType(Single(,)))
		oData.AddValue("mafWho", mafWho, GetType(Single()))
		oData.AddValue("mbExtraLayer", mbExtraLayer, GetType(Boolean))
		oData.AddValue("mnNumInputs", mnNumInputs, GetType(Short))
		oData.AddValue("mnNumHiddenNeurons", mnNumHiddenNeurons, GetType(Short))
		oData.AddValue("mnNumHiddenNeuronsTwo", mnNumHiddenNeuronsTwo, GetType(Short))

		oData.AddValue("mnMaxSamples", mnMaxSamples, GetType(Integer))
		oData.AddValue("mfLearningRate", mfLearningRate, GetType(Single))
		oData.AddValue("mbAdaptive", mbAdaptive, GetType(Boolean))
		oData.AddValue("mfMomentum", mfMomentum, GetType(Single))
		oData.AddValue("mfMaxError", mfMaxError, GetType(Single))
		oData.AddValue("mfOutlierStDev", mfOutlierStDev, GetType(Single))
		oData.AddValue("mabPerf", mabPerf, GetType(Boolean()))
		oData.AddValue("mafGrid", mafGrid, GetType(Single(,)))
		oData.AddValue("mafCertainty", mafCertainty, GetType(Single()))
		oData.AddValue("mafCertaintyValidation", mafCertaintyValidation, GetType(Single()))
		oData.AddValue("mafCertaintyGeneralization", mafCertaintyGeneralization, GetType(Single()))

		oData.AddValue("mnLastEpoch", mnLastEpoch, GetType(Integer))

		'Back-Test Settings
		oData.AddValue("mbGlobal", mbGlobal, GetType(Boolean))
		oData.AddValue("mbDynamic", mbDynamic, GetType(Boolean))
		oData.AddValue("mnDynamicStep", mnDynamicStep, GetType(Integer))
		oData.AddValue("mbCluster", mbCluster, GetType(Boolean))
		oData.AddValue("mnNumIndividuals", mnNumIndividuals, GetType(Integer))

		oData.AddValue("mnPrecision", mnPrecision, GetType(Integer))
		'Validation Samples
		oData.AddValue("mbValidation", mbValidation, GetType(Boolean))
		oData.AddValue("mfValidationSamples", mfValidationSamples, GetType(Single))
		'Generalization Samples
		oData.AddValue("mbGeneralization", mbGeneralization, GetType(Boolean))
		oData.AddValue("mfGeneralizationSamples", mfGeneralizationSamples, GetType(Single))

		'Back-Test Settings
		oData.AddValue("mdLastDate", mdLastDate, GetType(Date))
		oData.AddValue("mnBarsPriorTo", mnBarsPriorTo, GetType(Integer))
		oData.AddValue("mbBackTest", mbBackTest, GetType(Boolean))
		oData.AddValue("mbAutomatic", mbAutomatic, GetType(Boolean))
		oData.AddValue("mnTrainFor", mnTrainFor, GetType(Integer))
		oData.AddValue("mnNumEpochs", mnNumEpochs, GetType(Integer))
		oData.AddValue("mnTransferFunction", mnTransferFunction, GetType(Integer))
		oData.AddValue("mnWarmUp", mnWarmUp, GetType(Integer))
		oData.AddValue("mbDiscretize", mbDiscretize, GetType(Boolean))
		oData.AddValue("mnNumBins", mnNumBins, GetType(Integer))
		oData.AddValue("mbDataMining", mbDataMining, GetType(Boolean))
		oData.AddValue("mnRescaleMethod", mnRescaleMethod, GetType(enuRescaleMethod))
		oData.AddValue("mnSamplesOutOfRange", mnSamplesOutOfRange, GetType(Integer))

	End Sub

	''' <summary>
	''' Drops the weights, their snapshots and the grid, so RunNetwork and Rescale return 0 and
	''' CheckConvergence returns False until weights are created or loaded again. Layer sizes,
	''' settings and the certainty history are kept.
	''' </summary>
	Public Sub ResetNetwork()

		mafGrid = Nothing
		mafWih = Nothing
		mafWih_1 = Nothing
		mafWih_2 = Nothing
		mafWhh = Nothing
		mafWhh_1 = Nothing
		mafWhh_2 = Nothing
		mafWho = Nothing
		mafWho_1 = Nothing
		mafWho_2 = Nothing

	End Sub

	''' <summary>
	''' Reads the whole network tables of one side into DataTables, unfiltered and ordered by ID
	''' (certainty by Epoch, statistics by Bin), so the DataTable overload of LoadNetwork can later
	''' pick one symbol, date or individual in memory. Returns False as soon as a layer or grid
	''' table comes back empty or not at all; the certainty table's result is ignored. Statistics
	''' tables are collected in both modes, and dtRegression is not filled here.
	''' </summary>
	Public Function LoadDataTables(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String, ByRef dtDataWih As DataTable, ByRef dtDataWhh As DataTable, ByRef dtDataWho As DataTable, ByRef dtDataGrid As DataTable, ByRef dtInfo As DataTable, ByRef adtStats As DataTable(), ByRef dtRegression As DataTable) As Boolean
		Dim sTableName As String

		If mbDataMining = False Then
			sTableName = sUniqueID & IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE)
			If GetDataTable(oConn, sTableName, "ID", dtDataWih) = False Then Return False

			If mbExtraLayer Then
				sTableName = sUniqueID & IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE)
				If GetDataTable(oConn, sTableName, "ID", dtDataWhh) = False Then Return False
			End If

			sTableName = sUniqueID & IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE)
			If GetDataTable(oConn, sTableName, "ID", dtDataWho) = False Then Return False

			sTableName = sUniqueID & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)
			If GetDataTable(oConn, sTableName, "ID", dtDataGrid) = False Then Return False

			sTableName = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
			GetDataTable(oConn, sTableName, "Epoch", dtInfo)
		End If

		Dim nStatCount As Integer
		nStatCount = 0
		Do
			' Statistics tables are numbered from 1 without gaps, e.g. "ID_Stats1-L",
			' "ID_Stats2-L"; the loop stops at the first number with no table, so a missing table
			' hides all higher ones.
			sTableName = sUniqueID & "_Stats" & CType(nStatCount + 1, String) & CType(IIf(bLong, "-L", "-S"), String)
			If oConn.TableExists(sTableName) = False Then Exit Do
			' Grows the ByRef array by one slot per table found, keeping earlier tables; the slot
			' index is one less than the table number.
			ReDim Preserve adtStats(nStatCount)
			GetDataTable(oConn, sTableName, "Bin", adtStats(nStatCount))
			nStatCount += 1
		Loop

		Return True

	End Function

	''' <summary>
	''' Fills the weight, grid and statistics arrays from DataTables read earlier, keeping only rows
	''' whose Symbol, Date and Individual match the arguments under the Global, Dynamic and Cluster
	''' flags. Matching rows go into consecutive slots in table order, so the tables must already be
	''' sorted by ID. Returns True only when each table read yields at least one matching row.
	''' </summary>
	Public Function LoadNetwork(ByVal dtDataWih As DataTable, ByVal dtDataWhh As DataTable, ByVal dtDataWho As DataTable, ByVal dtDataGrid As DataTable, ByVal adtStats As DataTable(), ByVal dtRegression As DataTable, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer) As Boolean
		Dim nRow As Integer
		Dim nNode As Integer
		Dim bReturn As Boolean
		Dim bIncludeRow As Boolean
		Dim nCount As Integer

		' Load tables into structure

		If mbDataMining = False Then
			ReDim mafWih(mnNumInputs, mnNumHiddenNeurons - 1)
			ReDim mafWho(mnNumHiddenNeurons)
			ReDim mafNet(mnNumHiddenNeurons - 1)
			ReDim mafGrid(mnNumInputs, 101)
			ReDim mabPerf(mnNumInputs)

			If mbExtraLayer Then
				ReDim mafWhh(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
				ReDim mafWho(mnNumHiddenNeuronsTwo)
				ReDim mafNet2(mnNumHiddenNeuronsTwo - 1)
			End If

			nCount = 0
			For nRow = 0 To dtDataWih.Rows.Count - 1
				bIncludeRow = True
				' When not global, the symbol test replaces the initial True and the date and
				' individual tests are ANDed onto it; the stored symbol is passed through SQLFixup
				' before the comparison.
				If mbGlobal = False Then bIncludeRow = (sSymbol = SQLFixup(CType(dtDataWih.Rows(nRow).Item("Symbol"), String)))
				If mbDynamic Then bIncludeRow = bIncludeRow And (dDate = CType(dtDataWih.Rows(nRow).Item("Date"), Date))
				If mbCluster Then bIncludeRow = bIncludeRow And (nIndividual = CType(dtDataWih.Rows(nRow).Item("Individual"), Integer))
				If bIncludeRow Then
					' Columns H1 to Hn map to hidden-neuron indices 0 to n - 1; the matching-row
					' counter becomes the input index, so the bias row must sort last.
					For nNode = 1 To mnNumHiddenNeurons
						mafWih(nCount, nNode - 1) = CType(dtDataWih.Rows(nRow).Item("H" & nNode), Single)
					Next nNode
					nCount += 1
				End If
			Next nRow
			' The result starts from the input layer's row count, and each later table can only
			' turn it False.
			bReturn = (nCount > 0)

			If mbExtraLayer Then
				nCount = 0
				For nRow = 0 To dtDataWhh.Rows.Count - 1
					bIncludeRow = True
					If mbGlobal = False Then bIncludeRow = (sSymbol = SQLFixup(CType(dtDataWhh.Rows(nRow).Item("Symbol"), String)))
					If mbDynamic Then bIncludeRow = bIncludeRow And (dDate = CType(dtDataWhh.Rows(nRow).Item("Date"), Date))
					If mbCluster Then bIncludeRow = bIncludeRow And (nIndividual = CType(dtDataWhh.Rows(nRow).Item("Individual"), Integer))
					If bIncludeRow Then
						For nNode = 1 To mnNumHiddenNeuronsTwo
							mafWhh(nCount, nNode - 1) = CType(dtDataWhh.Rows(nRow).Item("H" & nNode), Single)
						Next nNode
						nCount += 1
					End If
				Next nRow
				bReturn = bReturn And (nCount > 0)
			End If

			nCount = 0
			For nRow = 0 To dtDataWho.Rows.Count - 1
				bIncludeRow = True
				If mbGlobal = False Then bIncludeRow = (sSymbol = SQLFixup(CType(dtDataWho.Rows(nRow).Item("Symbol"), String)))
				If mbDynamic Then bIncludeRow = bIncludeRow And (dDate = CType(dtDataWho.Rows(nRow).Item("Date"), Date))
				If mbCluster Then bIncludeRow = bIncludeRow And (nIndividual = CType(dtDataWho.Rows(nRow).Item("Individual"), Integer))
				If bIncludeRow Then
					mafWho(nCount) = CType(dtDataWho.Rows(nRow).Item("OUT"), Single)
					nCount += 1
				End If
			Next nRow
			bReturn = bReturn And (nCount > 0)

			nCount = 0
			For nRow = 0 To dtDataGrid.Rows.Count - 1
				bIncludeRow = True
				If mbGlobal = False Then bIncludeRow = (sSymbol = SQLFixup(CType(dtDataGrid.Rows(nRow).Item("Symbol"), String)))
				If mbDynamic Then bIncludeRow = bIncludeRow And (dDate = CType(dtDataGrid.Rows(nRow).Item("Date"), Date))
				If mbCluster Then bIncludeRow = bIncludeRow And (nIndividual = CType(dtDataGrid.Rows(nRow).Item("Individual"), Integer))
				If bIncludeRow Then
					' A nonzero Perf column marks a rescaled variable; SaveNetworkData writes
					' False there for binary and trinary inputs.
					mabPerf(nCount) = (CType(dtDataGrid.Rows(nRow).Item("Perf"), Integer) <> 0)
					' GRID_POINTS is 100, so Bound0 to Bound100 fill columns 0 to 100 of the grid
					' row; column 101 keeps 0.
					For nNode = 0 To GRID_POINTS
						mafGrid(nCount, nNode) = CType(dtDataGrid.Rows(nRow).Item("Bound" & nNode), Single)
					Next nNode
					nCount += 1
				End If
			Next nRow
			bReturn = bReturn And (nCount > 0)
		End If

		' Sized mnNumInputs + 1 to line up with the target row Rescale uses; in discretize mode
		' only the average and standard deviation are filled, one matching row per variable.
		ReDim matVariableStats(mnNumInputs)
		If mbDiscretize Then
			nCount = 0
			For nRow = 0 To dtRegression.Rows.Count - 1
				bIncludeRow = True
				If mbGlobal = False Then bIncludeRow = (sSymbol = SQLFixup(CType(dtRegression.Rows(nRow).Item("Symbol"), String)))
				If mbDynamic Then bIncludeRow = bIncludeRow And (dDate = CType(dtRegression.Rows(nRow).Item("Date"), Date))
				If mbCluster Then bIncludeRow = bIncludeRow And (nIndividual = CType(dtRegression.Rows(nRow).Item("Individual"), Integer))
				If bIncludeRow Then
					matVariableStats(nCount).dAverage = CType(dtRegression.Rows(nRow).Item("Average"), Double)
					matVariableStats(nCount).dStandardDeviation = CType(dtRegression.Rows(nRow).Item("StandardDev"), Double)
					nCount += 1
				End If
			Next nRow
		End If
		' When the network tables were read and discretizing is off, nCount still holds the grid
		' loop's matching-row count, so the grid result is simply checked again.
		bReturn = bReturn And (nCount > 0)

		Return bReturn

	End Function

	''' <summary>
	''' Reads the data-mining bin statistics of one key, one table per input, with rows ordered by
	''' bin so that row n becomes bin n. It stops at the first input without a table and leaves the
	''' later inputs empty, but returns False when a table exists and has no rows for the key. Any
	''' exception is caught, and the current result is returned.
	''' </summary>
	Public Function LoadNetworkStatistics(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal dEndDate As Date, ByVal nIndividual As Integer) As Boolean
		Dim rsInfo As DataTable
		Dim nInput As Integer
		Dim nBin As Integer
		Dim lNumBins As Integer
		Dim bReturn As Boolean
		Dim sTableName As String
		Dim sSQL As String

		Try
			' Resizing discards previously loaded statistics, including the target slot at index
			' mnNumInputs, which this method does not fill.
			ReDim matVariableStats(mnNumInputs)
			bReturn = True
			For nInput = 0 To mnNumInputs - 1
				If bReturn = False Then Exit For

				sTableName = sUniqueID & "_Stats" & CType(nInput + 1, String) & CType(IIf(bLong, "-L", "-S"), String)

				If oConn.TableExists(sTableName) = False Then Exit For

				sSQL = "SELECT * FROM [" & sTableName & "]"
				' The start date has no effect here, because for network tables AddWhereStatement
				' matches Date to the end date exactly.
				sSQL = sSQL & AddWhereStatement(sSymbol, #1/1/1970#, dEndDate, nIndividual, False)
				sSQL = sSQL & " ORDER BY BIN ASC"

				rsInfo = oConn.GetDataTable(sSQL, sTableName)

				If rsInfo Is Nothing OrElse rsInfo.Rows.Count = 0 Then
					bReturn = False
					Exit For
				End If

				' The bin count comes from the stored row count rather than from NumBins, so
				' statistics saved with a different bin setting still load.
				lNumBins = rsInfo.Rows.Count
				ReDim matVariableStats(nInput).afAvg(lNumBins - 1)
				ReDim matVariableStats(nInput).afBinHigh(lNumBins - 1)
				ReDim matVariableStats(nInput).afBinLow(lNumBins - 1)
				ReDim matVariableStats(nInput).afMax(lNumBins - 1)
				ReDim matVariableStats(nInput).afMin(lNumBins - 1)
				ReDim matVariableStats(nInput).afMedian(lNumBins - 1)
				ReDim matVariableStats(nInput).afQuartileDown(lNumBins - 1)
				ReDim matVariableStats(nInput).afQuartileUp(lNumBins - 1)
				ReDim matVariableStats(nInput).afStDev(lNumBins - 1)
				ReDim matVariableStats(nInput).anSamples(lNumBins - 1)

				For nBin = 0 To lNumBins - 1
					matVariableStats(nInput).anSamples(nBin) = CType(rsInfo.Rows(nBin).Item("Samples"), Integer)
					' Bins stored with zero samples keep 0 in every other field, as CreateGrid
					' leaves empty bins.
					If matVariableStats(nInput).anSamples(nBin) > 0 Then
						matVariableStats(nInput).afAvg(nBin) = CType(rsInfo.Rows(nBin).Item("AvgTarget"), Single)
						matVariableStats(nInput).afBinHigh(nBin) = CType(rsInfo.Rows(nBin).Item("BinHigh"), Single)
						matVariableStats(nInput).afBinLow(nBin) = CType(rsInfo.Rows(nBin).Item("BinLow"), Single)
						matVariableStats(nInput).afMax(nBin) = CType(rsInfo.Rows(nBin).Item("Max"), Single)
						matVariableStats(nInput).afMin(nBin) = CType(rsInfo.Rows(nBin).Item("Min"), Single)
						matVariableStats(nInput).afMedian(nBin) = CType(rsInfo.Rows(nBin).Item("Median"), Single)
						matVariableStats(nInput).afQuartileDown(nBin) = CType(rsInfo.Rows(nBin).Item("LowerQuartile"), Single)
						matVariableStats(nInput).afQuartileUp(nBin) = CType(rsInfo.Rows(nBin).Item("UpperQuartile"), Single)
						matVariableStats(nInput).afStDev(nBin) = CType(rsInfo.Rows(nBin).Item("StDeviation"), Single)
					End If
				Next nBin

			Next nInput

			If rsInfo Is Nothing = False Then
				rsInfo.Dispose()
				rsInfo = Nothing
			End If

		Catch
		End Try
		Return bReturn

	End Function

	''' <summary>
	''' Loads one side's trained network for one key straight from the database at msPath. It resets
	''' the network and returns False when that side has neither a certainty nor a statistics table,
	''' or when the requested symbol or date has no trained row. In network mode it reads weights,
	''' certainty history and grid; in data-mining mode it only derives the rescale flags and passes
	''' the statistics result back in bRegression. bData reports whether the side's raw data table
	''' exists.
	''' </summary>
	Public Function LoadNetwork(ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer, ByVal anInputTypes As Integer(), ByRef bData As Boolean, ByRef bRegression As Boolean) As Boolean
		Dim nRow As Integer
		Dim nInput As Integer
		Dim nNode As Integer
		Dim dStartDate As Date
		Dim dEndDate As Date
		Dim bDiscont As Boolean
		Dim bLongNet As Boolean
		Dim bShortNet As Boolean
		Dim bLongStat As Boolean
		Dim bShortStat As Boolean
		Dim bLongData As Boolean
		Dim bShortData As Boolean
		Dim sTableName As String
		Dim sSQL As String
		Dim rsInfo As DataTable
		Dim oConn As CADOConnection

		' Opens a private connection to the file named by msPath, as the other database methods
		' here do, instead of sharing one connection across calls; they all use the same provider
		' settings.
		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
			"Data Source=" & (msPath))

		oConn.Open()
		' A side counts as trained when its info table exists, and as data-mined when its first
		' statistics table exists.
		CheckNetworkExistance(oConn, sUniqueID, bLongNet, bShortNet, bLongStat, bShortStat, bLongData, bShortData)
		' For a long request, the long info table or long first statistics table must exist; the
		' short request uses the short pair.
		If Not CBool(IIf(bLong, bLongNet Or bLongStat, bShortNet Or bShortStat)) Then bDiscont = True
		' IsTrainedSymbol and IsTrainedDate search the keys merged from both sides, so a key
		' trained only on the other side also passes this test.
		If mbGlobal = False AndAlso IsTrainedSymbol(oConn, sUniqueID, sSymbol) = False Then bDiscont = True
		If mbDynamic AndAlso IsTrainedDate(oConn, sUniqueID, dDate) = False Then bDiscont = True

		If bDiscont Then
			ResetNetwork()
			oConn.Close()
			oConn.Dispose()
			Return False
		End If

		bData = CBool(IIf(bLong, bLongData, bShortData))

		' The start date only fills AddWhereStatement's parameter; network-table filters use the
		' end date alone.
		dStartDate = #1/1/1970#
		dEndDate = dDate

		Try
			' mabPerf needs mnNumInputs + 1 slots (inputs plus target) before any branch below
			' writes to it.
			ReDim mabPerf(mnNumInputs)

			If mbDataMining = False Then
				' Load Tables into structures
				If bDiscont = False Then
					sTableName = sUniqueID & IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE)
					sSQL = "SELECT * FROM [" & sTableName & "]"
					sSQL = sSQL & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
					sSQL = sSQL & " ORDER BY ID ASC"

					rsInfo = oConn.GetDataTable(sSQL, sTableName)
					If rsInfo Is Nothing OrElse rsInfo.Rows.Count = 0 Then
						ResetNetwork()
						If rsInfo Is Nothing = False Then rsInfo.Dispose()
						rsInfo = Nothing
						oConn.Close()
						oConn.Dispose()
						Return False
					End If

					' Arrays are sized from the current layer settings, which must equal the shape
					' the tables were saved with; mafWho is sized a second time for the extra
					' layer's output.
					ReDim mafWih(mnNumInputs, mnNumHiddenNeurons - 1)
					ReDim mafWho(mnNumHiddenNeurons)
					ReDim mafNet(mnNumHiddenNeurons - 1)
					ReDim mafGrid(mnNumInputs, 101)

					If mbExtraLayer Then
						ReDim mafWhh(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
						ReDim mafWho(mnNumHiddenNeuronsTwo)
						ReDim mafNet2(mnNumHiddenNeuronsTwo - 1)
					End If

					' Row order equals input order because of ORDER BY ID; a key may hold at most
					' mnNumInputs + 1 rows, the number SaveNetworkData writes.
					For nRow = 0 To rsInfo.Rows.Count - 1
						For nNode = 1 To mnNumHiddenNeurons
							mafWih(nRow, nNode - 1) = CType(rsInfo.Rows(nRow).Item("H" & CType(nNode, String)), Single)
						Next nNode
					Next nRow

					rsInfo.Dispose()
					rsInfo = Nothing

					If mbExtraLayer Then
						sTableName = sUniqueID & IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE)
						sSQL = "SELECT * FROM [" & sTableName & "]"
						sSQL = sSQL & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
						sSQL = sSQL & " ORDER BY ID ASC"

						rsInfo = oConn.GetDataTable(sSQL, sTableName)
						If rsInfo Is Nothing Then Return False

						For nRow = 0 To rsInfo.Rows.Count - 1
							For nNode = 1 To mnNumHiddenNeuronsTwo
								mafWhh(nRow, nNode - 1) = CType(rsInfo.Rows(nRow).Item("H" & CType(nNode, String)), Single)
							Next nNode
						Next nRow

						rsInfo.Dispose()
						rsInfo = Nothing
					End If

					sTableName = sUniqueID & IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE)
					sSQL = "SELECT * FROM [" & sTableName & "]"
					sSQL = sSQL & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
					sSQL = sSQL & " ORDER BY ID ASC"

					rsInfo = oConn.GetDataTable(sSQL, sTableName)
					If rsInfo Is Nothing Then Return False

					For nRow = 0 To rsInfo.Rows.Count - 1
						mafWho(nRow) = CType(rsInfo.Rows(nRow).Item("OUT"), Single)
					Next nRow

					rsInfo.Dispose()
					rsInfo = Nothing

					sTableName = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
					sSQL = "SELECT * FROM [" & sTableName & "]"
					sSQL = sSQL & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
					sSQL = sSQL & " ORDER BY Epoch DESC"

					' -1 means no history, and ReDim to -1 gives empty arrays. With epochs 1 to 40
					' stored, the descending order puts 40 first, the arrays get slots 0 to 40,
					' and slot 0 stays unused.
					mnLastEpoch = -1
					rsInfo = oConn.GetDataTable(sSQL, sTableName)
					If rsInfo Is Nothing Then Return False
					If rsInfo.Rows.Count > 0 Then mnLastEpoch = CType(rsInfo.Rows(0).Item("Epoch"), Integer)

					ReDim mafCertainty(mnLastEpoch)
					If mbValidation Then ReDim mafCertaintyValidation(mnLastEpoch)
					If mbGeneralization Then ReDim mafCertaintyGeneralization(mnLastEpoch)

					' Each row goes to its own epoch index, so a gap in the numbering leaves zeros
					' rather than shifting later epochs.
					For nRow = 0 To rsInfo.Rows.Count - 1
						mafCertainty(CType(rsInfo.Rows(nRow).Item("Epoch"), Integer)) = CType(rsInfo.Rows(nRow).Item("Certainty"), Single)
						If mbValidation Then mafCertaintyValidation(CType(rsInfo.Rows(nRow).Item("Epoch"), Integer)) = CType(rsInfo.Rows(nRow).Item("ValidationCertainty"), Single)
						If mbGeneralization Then mafCertaintyGeneralization(CType(rsInfo.Rows(nRow).Item("Epoch"), Integer)) = CType(rsInfo.Rows(nRow).Item("GeneralizationCertainty"), Single)
					Next nRow

					rsInfo.Dispose()
					rsInfo = Nothing
				End If

				' A missing grid table is accepted: the rescale flags are then rebuilt from the
				' input types so binary and trinary inputs pass through unscaled, while the target
				' slot stays False.
				sTableName = sUniqueID & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)
				If oConn.TableExists(sTableName) Then
					sSQL = "SELECT * FROM [" & sTableName & "]"
					sSQL = sSQL & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
					sSQL = sSQL & " ORDER BY ID ASC"

					rsInfo = oConn.GetDataTable(sSQL, sTableName)
					If rsInfo Is Nothing Then Return False

					For nRow = 0 To rsInfo.Rows.Count - 1
						mabPerf(nRow) = (CType(rsInfo.Rows(nRow).Item("Perf"), Integer) <> 0)
						For nNode = 0 To GRID_POINTS
							mafGrid(nRow, nNode) = CType(rsInfo.Rows(nRow).Item("Bound" & CType(nNode, String)), Single)
						Next nNode
					Next nRow

					rsInfo.Dispose()
					rsInfo = Nothing
				Else
					For nInput = 0 To anInputTypes.Length - 1
						mabPerf(nInput) = (Not anInputTypes(nInput) = enuAIMeasurementType.enuBinary) And (Not anInputTypes(nInput) = enuAIMeasurementType.enuTrinary)
					Next nInput
				End If

			Else

				' Data-mining mode keeps no grid, so only the per-input rescale flags are derived
				' from the input types.
				For nInput = 0 To anInputTypes.Length - 1
					mabPerf(nInput) = (Not anInputTypes(nInput) = enuAIMeasurementType.enuBinary) And (Not anInputTypes(nInput) = enuAIMeasurementType.enuTrinary)
				Next nInput

			End If

			If mbDataMining Then bRegression = LoadNetworkStatistics(oConn, bLong, sUniqueID, sSymbol, dEndDate, nIndividual)

		Catch
		End Try

		' Any exception caught above still ends here, so a True result does not by itself show
		' that every table was read.
		oConn.Close()
		oConn.Dispose()
		Return True

	End Function

	''' <summary>
	''' Reads a whole table, unfiltered, sorted ascending on the given column; an empty or absent
	''' result becomes dtData = Nothing with a False return, so callers need only one test.
	''' </summary>
	Private Function GetDataTable(ByVal oConn As CADOConnection, ByVal sTable As String, ByVal sOrderField As String, ByRef dtData As DataTable) As Boolean
		Dim sSQL As String

		sSQL = "SELECT * FROM [" & sTable & "]"
		sSQL = sSQL & " ORDER BY " & sOrderField & " ASC"

		dtData = oConn.GetDataTable(sSQL, sTable)
		If dtData Is Nothing OrElse dtData.Rows.Count = 0 Then
			If dtData Is Nothing = False Then dtData.Dispose()
			dtData = Nothing
			Return False
		End If

		Return True

	End Function

	''' <summary>
	''' Writes one side's network for one key, choosing between a first save and an overwrite by
	''' asking GetNoOfIterations how many epochs already exist for that key. A first save creates
	''' the missing tables; an overwrite deletes the key's rows in each table before inserting. In
	''' data-mining mode no info table exists, so the count is 0 and every save takes the first-save
	''' path.
	''' </summary>
	Public Sub SaveNetwork(ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal dEndDate As Date, ByVal nIndividual As Integer)
		Dim oConn As CADOConnection
		Dim bUpdate As Boolean
		Dim nNumItems As Integer
		Dim sTable As String

		sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
		' GetNoOfIterations opens and closes its own connection before this one is opened.
		nNumItems = GetNoOfIterations(msPath, sUniqueID, bLong, sSymbol, dEndDate, nIndividual)
		bUpdate = nNumItems > 0

		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
				"Data Source=" & (msPath))

		oConn.Open()
		If bUpdate = False Then
			CreateAllTables(oConn, bLong, sUniqueID)
		End If

		SaveNetworkData(oConn, bLong, sUniqueID, sSymbol, dEndDate, nIndividual, bUpdate, nNumItems)

		oConn.Close()
		oConn.Dispose()
	End Sub

	''' <summary>
	''' Drops the five network tables of one side where they exist; statistics and data tables are
	''' left in place.
	''' </summary>
	Private Sub DeleteAllTables(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String)
		Dim sSQL As String
		Dim sTable As String

		sTable = sUniqueID & IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE)
		If oConn.TableExists(sTable) Then
			sSQL = "DROP TABLE [" & sTable & "]"
			oConn.ExecuteNonQuery(sSQL)
		End If

		sTable = sUniqueID & IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE)
		If oConn.TableExists(sTable) Then
			sSQL = "DROP TABLE [" & sTable & "]"
			oConn.ExecuteNonQuery(sSQL)
		End If

		sTable = sUniqueID & IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE)
		If oConn.TableExists(sTable) Then
			sSQL = "DROP TABLE [" & sTable & "]"
			oConn.ExecuteNonQuery(sSQL)
		End If

		sTable = sUniqueID & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)
		If oConn.TableExists(sTable) Then
			sSQL = "DROP TABLE [" & sTable & "]"
			oConn.ExecuteNonQuery(sSQL)
		End If

		sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
		If oConn.TableExists(sTable) Then
			sSQL = "DROP TABLE [" & sTable & "]"
			oConn.ExecuteNonQuery(sSQL)
		End If

	End Sub

	''' <summary>
	''' Creates either the five network tables or, in data-mining mode, one statistics table per
	''' input; each creator skips tables that already exist, so calling this again on a partial set
	''' only adds the missing ones.
	''' </summary>
	Public Sub CreateAllTables(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String)

		If mbDataMining = False Then
			CreateInputLayerTable(oConn, bLong, sUniqueID)
			CreateHiddenLayerTable(oConn, bLong, sUniqueID)
			CreateOutputLayerTable(oConn, bLong, sUniqueID)
			CreateGridTable(oConn, bLong, sUniqueID)
			CreateInfoTable(oConn, bLong, sUniqueID)
		Else
			CreateStatTables(oConn, bLong, sUniqueID)
		End If

	End Sub

	''' <summary>
	''' Builds the text that follows the first column's type in each CREATE TABLE here. With Global
	''' on and Dynamic and Cluster off, the first column alone becomes the primary key; otherwise
	''' key columns follow it and CreateConstraint declares the composite key later. Example with
	''' Global off and Dynamic on: " NOT NULL, [SYMBOL] TEXT(255) NOT NULL, [DATE] DATE NOT NULL".
	''' </summary>
	Private Function CreateNecessaryFields() As String
		Dim sNecessaryFields As String

		If mbGlobal And (mbDynamic = False) And (mbCluster = False) Then sNecessaryFields = "PRIMARY KEY"
		sNecessaryFields = sNecessaryFields & " NOT NULL"
		' Key columns come in the order symbol, date, individual; AddNecessaryFields must emit
		' values in the same order, because the INSERTs list no column names.
		If mbGlobal = False Then sNecessaryFields = sNecessaryFields & ", [SYMBOL] TEXT(255) NOT NULL"
		If mbDynamic Then sNecessaryFields = sNecessaryFields & ", [DATE] DATE NOT NULL"
		If mbCluster Then sNecessaryFields = sNecessaryFields & ", [INDIVIDUAL] INT NOT NULL"

		Return sNecessaryFields

	End Function

	''' <summary>
	''' Returns the key values for an INSERT, each followed by ", " so the first data value can be
	''' appended directly. Example with Global off, Cluster on, symbol ABC and individual 3: "'ABC',
	''' 3, ".
	''' </summary>
	Private Function AddNecessaryFields(ByVal sSymbol As String, ByVal dEndDate As Date, ByVal nIndividual As Integer) As String
		Dim sNecessaryFields As String

		sNecessaryFields = ""
		If mbGlobal = False Then sNecessaryFields = sNecessaryFields & "'" & SQLFixup(sSymbol) & "', "
		If mbDynamic Then sNecessaryFields = sNecessaryFields & "#" & DateFormatToUS(dEndDate) & "#, "
		If mbCluster Then sNecessaryFields = sNecessaryFields & CType(nIndividual, String) & ", "

		Return sNecessaryFields

	End Function

	''' <summary>
	''' Adds a composite primary key on the first column plus each active key column, e.g. ([ID],
	''' [SYMBOL], [DATE]); in the global-only layout it returns at once, because
	''' CreateNecessaryFields already made the first column the key.
	''' </summary>
	Private Sub CreateConstraint(ByVal oConn As CADOConnection, ByVal sTable As String, ByVal sFirstField As String, ByVal sConstraint As String)
		Dim sSQL As String

		If mbGlobal And (mbDynamic = False) And (mbCluster = False) Then Exit Sub

		sSQL = "ALTER TABLE [" & sTable & "] ADD CONSTRAINT " & sConstraint & " PRIMARY KEY ([" & sFirstField & "]"
		If mbGlobal = False Then sSQL = sSQL & ", [SYMBOL]"
		If mbDynamic Then sSQL = sSQL & ", [DATE]"
		If mbCluster Then sSQL = sSQL & ", [INDIVIDUAL]"

		sSQL = sSQL & ")"

		oConn.ExecuteNonQuery(sSQL)

	End Sub

	''' <summary>
	''' Input-layer weight table: one row per input plus the bias row and one FLOAT column per
	''' first-layer neuron, so its width is fixed by the neuron count at creation time.
	''' </summary>
	Private Sub CreateInputLayerTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String)
		Dim sSQL As String
		Dim nID As Short
		Dim sTable As String

		sTable = sUniqueID & IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE)
		If oConn.TableExists(sTable) = False Then
			sSQL = "CREATE TABLE [" & sTable & "] ([ID] INT " & CreateNecessaryFields()
			For nID = 1 To mnNumHiddenNeurons
				sSQL = sSQL & ", [H" & CType(nID, String) & "] FLOAT NOT NULL"
			Next nID
			sSQL = sSQL & ")"

			oConn.ExecuteNonQuery(sSQL)
			CreateConstraint(oConn, sTable, "ID", "Network")
		End If

	End Sub

	''' <summary>
	''' Created only with the extra layer: one row per first-layer neuron plus bias, and one column
	''' per second-layer neuron.
	''' </summary>
	Private Sub CreateHiddenLayerTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String)
		Dim sSQL As String
		Dim nID As Short
		Dim sTable As String

		If mbExtraLayer = True Then
			sTable = sUniqueID & IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE)
			If oConn.TableExists(sTable) = False Then
				sSQL = "CREATE TABLE [" & sTable & "] ([ID] INT " & CreateNecessaryFields()
				For nID = 1 To mnNumHiddenNeuronsTwo
					sSQL = sSQL & ", [H" & CType(nID, String) & "] FLOAT NOT NULL"
				Next nID
				sSQL = sSQL & ")"

				oConn.ExecuteNonQuery(sSQL)
				CreateConstraint(oConn, sTable, "ID", "Network")
			End If
		End If

	End Sub

	''' <summary>
	''' One row per neuron of the last hidden layer plus the bias, with the weight in column OUT.
	''' </summary>
	Private Sub CreateOutputLayerTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String)
		Dim sSQL As String
		Dim sTable As String

		sTable = sUniqueID & IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE)
		If oConn.TableExists(sTable) = False Then
			sSQL = "CREATE TABLE [" & sTable & "] ([ID] INT " & CreateNecessaryFields()
			sSQL = sSQL & ", [OUT] FLOAT NOT NULL)"

			oConn.ExecuteNonQuery(sSQL)
			CreateConstraint(oConn, sTable, "ID", "Network")
		End If

	End Sub

	''' <summary>
	''' Grid table with the Perf flag and Bound0 to Bound100; the loop leaves a trailing ", " that
	''' the Substring call removes before the closing parenthesis.
	''' </summary>
	Public Sub CreateGridTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String)
		Dim sSQL As String
		Dim nID As Short
		Dim sTable As String

		sTable = sUniqueID & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)
		If oConn.TableExists(sTable) = False Then
			sSQL = "CREATE TABLE [" & sTable & "] ([ID] INT " & CreateNecessaryFields()
			sSQL = sSQL & ", [Perf] BIT NOT NULL, "
			For nID = 0 To GRID_POINTS
				sSQL = sSQL & "[Bound" & CType(nID, String) & "] FLOAT NOT NULL, "
			Next nID
			sSQL = sSQL.Substring(0, sSQL.Length - 2) & ")"

			oConn.ExecuteNonQuery(sSQL)
			CreateConstraint(oConn, sTable, "ID", "Bounds")
		End If

	End Sub

	''' <summary>
	''' Certainty history keyed by epoch. The validation and generalization columns exist only if
	''' those flags are on at creation, and SaveNetworkData appends those values under the same
	''' flags, so the flags must not change once the table exists.
	''' </summary>
	Private Sub CreateInfoTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String)
		Dim sSQL As String
		Dim sTable As String

		sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)

		If oConn.TableExists(sTable) = False Then
			sSQL = "CREATE TABLE [" & sTable & "] ([Epoch] INT " & CreateNecessaryFields()
			sSQL = sSQL & ", [Certainty] FLOAT NOT NULL"
			If mbValidation Then sSQL = sSQL & ", [ValidationCertainty] FLOAT NOT NULL"
			If mbGeneralization Then sSQL = sSQL & ", [GeneralizationCertainty] FLOAT NOT NULL"
			sSQL = sSQL & ")"

			oConn.ExecuteNonQuery(sSQL)
			CreateConstraint(oConn, sTable, "Epoch", "Info")
		End If

	End Sub

	''' <summary>
	''' One statistics table per input, named from _Stats1 upward; its column order is the value
	''' order SaveNetworkData inserts.
	''' </summary>
	Private Sub CreateStatTables(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String)
		Dim sSQL As String
		Dim nInput As Integer
		Dim sTable As String

		For nInput = 0 To mnNumInputs - 1
			sTable = sUniqueID & "_Stats" & CType(nInput + 1, String) & CType(IIf(bLong, "-L", "-S"), String)
			If oConn.TableExists(sTable) = False Then
				sSQL = "CREATE TABLE [" & sTable & "] ([Bin] INT " & CreateNecessaryFields()
				sSQL = sSQL & ", [AvgTarget] FLOAT NOT NULL, [Max] FLOAT NOT NULL, [Min] FLOAT NOT NULL, [BinHigh] FLOAT NOT NULL, [BinLow] FLOAT NOT NULL, [Median] FLOAT NOT NULL, [LowerQuartile] FLOAT NOT NULL, [UpperQuartile] FLOAT NOT NULL, [StDeviation] FLOAT NOT NULL, [Samples] INT NOT NULL)"

				oConn.ExecuteNonQuery(sSQL)
				CreateConstraint(oConn, sTable, "Bin", "Stats")
			End If
		Next nInput

	End Sub

	''' <summary>
	''' Writes every layer, the grid and the certainty history for one key, or the bin statistics in
	''' data-mining mode. With bUpdate, the key's old rows are deleted in each table first, and the
	''' grid and statistics are written only on a first save. Numbers go through NumericToUS before
	''' being spliced into the SQL text. An exception ends the save without a report, possibly after
	''' some tables were already written.
	''' </summary>
	Private Sub SaveNetworkData(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal dEndDate As Date, ByVal nIndividual As Integer, ByVal bUpdate As Boolean, ByVal nEpoch As Integer)
		Dim sSQL As String
		Dim nLayerSize As Short
		Dim nNode As Integer
		Dim nInput As Integer
		Dim nBin As Integer
		Dim sInsert As String
		Dim sTable As String

		Try
			If mbDataMining = False Then
				'Save Input Layer
				sTable = sUniqueID & IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE)
				If bUpdate Then PrepareTableForUpdate(oConn, sTable, sSymbol, dEndDate, nIndividual)

				' Writes mnNumInputs + 1 rows, the last being the bias row. Example with 2 inputs,
				' 3 hidden neurons and the global-only layout: rows "0, w00, w01, w02", "1, w10,
				' w11, w12" and "2, b0, b1, b2".
				For nInput = 0 To mnNumInputs
					sInsert = NumericToUS(nInput) & ", " & AddNecessaryFields(sSymbol, dEndDate, nIndividual)
					For nNode = 0 To mnNumHiddenNeurons - 1
						sInsert = sInsert & NumericToUS(mafWih(nInput, nNode)) & ", "
					Next nNode
					sInsert = sInsert.Substring(0, sInsert.Length - 2)

					sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sInsert & ")"

					oConn.ExecuteNonQuery(sSQL)
				Next nInput

				'Save Hidden Layer if exists
				If mbExtraLayer Then
					sTable = sUniqueID & IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE)
					If bUpdate Then PrepareTableForUpdate(oConn, sTable, sSymbol, dEndDate, nIndividual)

					For nInput = 0 To mnNumHiddenNeurons
						sInsert = NumericToUS(nInput) & ", " & AddNecessaryFields(sSymbol, dEndDate, nIndividual)
						For nNode = 0 To mnNumHiddenNeuronsTwo - 1
							sInsert = sInsert & NumericToUS(mafWhh(nInput, nNode)) & ", "
						Next nNode
						sInsert = sInsert.Substring(0, sInsert.Length - 2)

						sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sInsert & ")"

						oConn.ExecuteNonQuery(sSQL)
					Next nInput

					' The output table's row count follows the last hidden layer's size.
					nLayerSize = mnNumHiddenNeuronsTwo
				Else
					nLayerSize = mnNumHiddenNeurons
				End If

				'Save Output Layer
				sTable = sUniqueID & IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE)
				If bUpdate Then PrepareTableForUpdate(oConn, sTable, sSymbol, dEndDate, nIndividual)

				For nNode = 0 To nLayerSize
					sInsert = NumericToUS(nNode) & ", " & AddNecessaryFields(sSymbol, dEndDate, nIndividual)

					sInsert = sInsert & NumericToUS(mafWho(nNode))

					sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sInsert & ")"
					oConn.ExecuteNonQuery(sSQL)
				Next nNode

				' The grid is inserted only on a first save; an overwrite keeps the grid rows of
				' the earlier save.
				If bUpdate = False Then
					'Save Grid
					For nInput = 0 To mnNumInputs
						sInsert = NumericToUS(nInput) & ", " & AddNecessaryFields(sSymbol, dEndDate, nIndividual)
						' The Perf flag is appended as the Boolean's string form rather than
						' through NumericToUS.
						sInsert = sInsert & mabPerf(nInput) & ", "
						For nBin = 0 To GRID_POINTS
							sInsert = sInsert & NumericToUS(mafGrid(nInput, nBin)) & ", "
						Next nBin
						sInsert = sInsert.Substring(0, sInsert.Length - 2)

						sSQL = "INSERT INTO [" & sUniqueID & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)
						sSQL = sSQL & "] VALUES(" & sInsert & ")"
						oConn.ExecuteNonQuery(sSQL)
					Next nInput
				End If
				'Save Certainties
				sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
				If bUpdate Then PrepareTableForUpdate(oConn, sTable, sSymbol, dEndDate, nIndividual)

				' Epoch rows start at 1, matching the history arrays that PerformBatchTrain fills
				' from index 1.
				For nNode = 1 To mnLastEpoch
					sInsert = NumericToUS(nNode) & ", " & AddNecessaryFields(sSymbol, dEndDate, nIndividual)
					sInsert = sInsert & NumericToUS(mafCertainty(nNode))
					If mbValidation Then sInsert = sInsert & ", " & NumericToUS(mafCertaintyValidation(nNode))
					If mbGeneralization Then sInsert = sInsert & ", " & NumericToUS(mafCertaintyGeneralization(nNode))
					sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sInsert & ")"
					oConn.ExecuteNonQuery(sSQL)
				Next nNode
			End If

			' Statistics are written only on a first save and only in data-mining mode; manBins
			' must already hold each input's bin count.
			If bUpdate = False Then
				If matVariableStats Is Nothing = False Then
					'Save Statistics
					If mbDataMining Then
						For nInput = 0 To mnNumInputs - 1
							sTable = sUniqueID & "_Stats" & CType(nInput + 1, String) & CType(IIf(bLong, "-L", "-S"), String)
							For nBin = 0 To manBins(nInput) - 1
								' Bins are stored 1-based; GetNetArrays finds trained keys through
								' their Bin = 1 row.
								sInsert = NumericToUS(nBin + 1) & ", " & AddNecessaryFields(sSymbol, dEndDate, nIndividual)
								sInsert = sInsert & NumericToUS(matVariableStats(nInput).afAvg(nBin)) & ", " & NumericToUS(matVariableStats(nInput).afMax(nBin)) & ", " & NumericToUS(matVariableStats(nInput).afMin(nBin)) & ", " & NumericToUS(matVariableStats(nInput).afBinHigh(nBin)) & ", " & NumericToUS(matVariableStats(nInput).afBinLow(nBin)) & ", " & NumericToUS(matVariableStats(nInput).afMedian(nBin)) & ", " & NumericToUS(matVariableStats(nInput).afQuartileDown(nBin)) & ", " & NumericToUS(matVariableStats(nInput).afQuartileUp(nBin)) & ", " & NumericToUS(matVariableStats(nInput).afStDev(nBin)) & ", " & matVariableStats(nInput).anSamples(nBin)
								sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sInsert & ")"
								oConn.ExecuteNonQuery(sSQL)
							Next nBin
						Next nInput
					End If
				End If
			End If

		Catch
		End Try

	End Sub

	''' <summary>
	''' Deletes one key's rows before an overwrite. The start date is ignored for network tables,
	''' and with Global on and Dynamic and Cluster off the WHERE text is empty, so the whole table
	''' is cleared.
	''' </summary>
	Private Sub PrepareTableForUpdate(ByVal oConn As CADOConnection, ByVal sTable As String, ByVal sSymbol As String, ByVal dEndDate As Date, ByVal nIndividual As Integer)
		Dim dStartDate As Date
		Dim sSQL As String

		dStartDate = #1/1/1970#
		sSQL = "DELETE FROM [" & sTable & "]" & AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, False)
		oConn.ExecuteNonQuery(sSQL)

	End Sub

	''' <summary>
	''' Removes the stored results of both the long and the short side.
	''' </summary>
	Shared Sub DeleteResults(ByVal sPath As String, ByVal sUniqueID As String, ByVal bResume As Boolean)

		DeleteNetwork(sPath, sUniqueID, True, bResume)
		DeleteNetwork(sPath, sUniqueID, False, bResume)

	End Sub

	''' <summary>
	''' Drops one side's tables from the file at sPath. The raw data table is always dropped; with
	''' bResume set, the network, grid, certainty and statistics tables are kept.
	''' </summary>
	Shared Sub DeleteNetwork(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal bResume As Boolean)
		Dim oConn As CADOConnection
		Dim sSQL As String
		Dim nStatCount As Integer
		Dim sTable As String

		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
				"Data Source=" & (sPath))

		oConn.Open()

		sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)
		If oConn.TableExists(sTable) Then
			sSQL = "DROP TABLE [" & sTable & "]"
			oConn.ExecuteNonQuery(sSQL)
		End If

		If (bResume = False) Then
			sTable = sUniqueID & IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)
			If oConn.TableExists(sTable) Then
				sSQL = "DROP TABLE [" & sTable & "]"
				oConn.ExecuteNonQuery(sSQL)
			End If

			sTable = sUniqueID & IIf(bLong, LONG_INPUTLAYER_TABLE, SHORT_INPUTLAYER_TABLE)
			If oConn.TableExists(sTable) Then
				sSQL = "DROP TABLE [" & sTable & "]"
				oConn.ExecuteNonQuery(sSQL)
			End If

			sTable = sUniqueID & IIf(bLong, LONG_HIDDENLAYER_TABLE, SHORT_HIDDENLAYER_TABLE)
			If oConn.TableExists(sTable) Then
				sSQL = "DROP TABLE [" & sTable & "]"
				oConn.ExecuteNonQuery(sSQL)
			End If

			sTable = sUniqueID & IIf(bLong, LONG_OUTPUTLAYER_TABLE, SHORT_OUTPUTLAYER_TABLE)
			If oConn.TableExists(sTable) Then
				sSQL = "DROP TABLE [" & sTable & "]"
				oConn.ExecuteNonQuery(sSQL)
			End If

			sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
			If oConn.TableExists(sTable) Then
				sSQL = "DROP TABLE [" & sTable & "]"
				oConn.ExecuteNonQuery(sSQL)
			End If

			nStatCount = 0
			' Drops _Stats1, _Stats2 and so on up to the first missing number, the same numbering
			' LoadDataTables relies on.
			Do While oConn.TableExists(sUniqueID & "_Stats" & CType(nStatCount + 1, String) & CType(IIf(bLong, "-L", "-S"), String))
				sSQL = "DROP TABLE [" & sUniqueID & "_Stats" & CType(nStatCount + 1, String) & CType(IIf(bLong, "-L", "-S"), String) & "]"
				oConn.ExecuteNonQuery(sSQL)
				nStatCount += 1
			Loop
		End If

		oConn.Close()
		oConn.Dispose()
	End Sub

	''' <summary>
	''' Reports which table kinds exist for each side without reading any rows.
	''' </summary>
	Public Sub CheckNetworkExistance(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef bLongNet As Boolean, ByRef bShortNet As Boolean, ByRef bLongStat As Boolean, ByRef bShortStat As Boolean, ByRef bLongData As Boolean, ByRef bShortData As Boolean)

		bLongNet = oConn.TableExists(sUniqueID & LONG_INFO_TABLE)
		bShortNet = oConn.TableExists(sUniqueID & SHORT_INFO_TABLE)
		bLongStat = oConn.TableExists(sUniqueID & "_Stats1-L")
		bShortStat = oConn.TableExists(sUniqueID & "_Stats1-S")
		bLongData = oConn.TableExists(sUniqueID & LONG_DATA_TABLE)
		bShortData = oConn.TableExists(sUniqueID & SHORT_DATA_TABLE)

	End Sub

	''' <summary>
	''' Builds the descriptive text for the trained networks of one ID. The long and short reports
	''' are built separately, and the shared timeframe and date-range lines are appended to the long
	''' text. Certainty figures come from the last stored epoch, settings from the stored INI
	''' section, the training time from the input-layer table's last-update stamp, and the breakeven
	''' score from the network passed in, which this method loads for the given key.
	''' </summary>
	Public Sub GetNetworkInfo(ByVal sPath As String, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer, ByRef bLong As Boolean, ByRef bShort As Boolean, ByRef sResultLong As String, ByRef sResultShort As String, ByVal oLongNN As CNeuralNetwork, ByVal oShortNN As CNeuralNetwork)
		Dim oConn As CADOConnection
		Dim lIterationsLong As Integer
		Dim lIterationsShort As Integer
		Dim sCertaintyLong As Single
		Dim sCertaintyShort As Single
		Dim sCertValLong As Single
		Dim sCertValShort As Single
		Dim sCertGenerLong As Single
		Dim sCertGenerShort As Single
		Dim oIni As CIni
		Dim dStartNetwork As Date
		Dim dEndNetwork As Date
		Dim nNumLong As Integer
		Dim nNumShort As Integer
		Dim oNetwork As CNeuralNetwork
		Dim lCertLong As Integer
		Dim lCertShort As Integer
		Dim bData As Boolean
		Dim bReg As Boolean
		Dim db As dao.Database

		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
				"Data Source=" & (sPath))

		oConn.Open()

		bLong = oConn.TableExists(sUniqueID & LONG_INFO_TABLE)
		bShort = oConn.TableExists(sUniqueID & SHORT_INFO_TABLE)

		oConn.Close()
		oConn.Dispose()

		If bLong = False And bShort = False Then
			sResultLong = TL("No networks for this NN Score block were trained yet.")
		Else
			If bLong Then GetFinalCertainty(sPath, sUniqueID, True, sSymbol, dDate, nIndividual, lIterationsLong, sCertaintyLong, sCertValLong, sCertGenerLong)
			If bShort Then GetFinalCertainty(sPath, sUniqueID, False, sSymbol, dDate, nIndividual, lIterationsShort, sCertaintyShort, sCertValShort, sCertGenerShort)

			oIni = New CIni(sPath, sUniqueID)
			Dim ePeriodicity As enuPeriodicity
			Dim nCompression As Short
			' -100 stands for a missing periodicity entry and suppresses the timeframe line
			' further down.
			ePeriodicity = CType(oIni.LoadData("Train", "Periodicity", -100), enuPeriodicity)
			nCompression = CType(oIni.LoadData("Train", "Compression", 0), Short)

			' Opens the file read-only through DAO, because only the table definitions'
			' LastUpdated stamps are needed from it.
			db = goDBEngine.OpenDatabase(sPath, False, True)

			If bLong Then
				sResultLong = TL("A neural network for longs was trained on " & CType(db.TableDefs(sUniqueID & LONG_INPUTLAYER_TABLE).LastUpdated, String)) & ". " & vbCrLf
				' A final certainty of -1 is reported as a run that did not converge.
				If CType(sCertaintyLong, String) = "-1" Then
					sResultLong = sResultLong & TL("The training process did not converge. " & vbCrLf & vbCrLf)
				Else
					' Epoch and certainty details appear only for a global network or when a
					' symbol is given.
					If mbGlobal OrElse (sSymbol IsNot Nothing AndAlso sSymbol.Length > 0) Then
						sResultLong = sResultLong & TL("Number of epochs: ") & lIterationsLong & ". " & vbCrLf
						sResultLong = sResultLong & TL("Final certainty: ") & sCertaintyLong & " %. " & vbCrLf
						If mbValidation Then sResultLong = sResultLong & TL("Validation Certainty: ") & sCertValLong & "%. " & vbCrLf
						If mbGeneralization Then sResultLong = sResultLong & TL("Generalization Certainty: ") & sCertGenerLong & "%. " & vbCrLf
						If mbGlobal Then
							nNumLong = CType(oIni.LoadData("Samples", "NumLong", 0), Integer)
							If nNumLong > 0 Then sResultLong = sResultLong & TL("Number of collected samples: ") & nNumLong & ". " & vbCrLf
						End If

						If oLongNN Is Nothing = False Then
							oNetwork = oLongNN
							oNetwork.Path = sPath
							oNetwork.LoadNetwork(True, sUniqueID, sSymbol, dDate, nIndividual, Nothing, bData, bReg)

							' Rescale on the target row (index Inputs) places a zero target on the
							' target's scale, and the result times 100 is reported as the
							' breakeven score. Example: linear method with a trimmed target range
							' of -2 to 2 gives 0.5, a score of 50.
							lCertLong = CInt(oNetwork.Rescale(0, oNetwork.Inputs) * 100)
							oNetwork = Nothing
							sResultLong = sResultLong & "Breakeven Score: " & lCertLong & ". " & vbCrLf
						End If
					End If

				End If
			End If

			If bShort Then
				sResultShort = TL("A neural network for shorts was trained on " & CType(db.TableDefs(sUniqueID & SHORT_INPUTLAYER_TABLE).LastUpdated, String)) & ". " & vbCrLf
				If CType(sCertaintyShort, String) = "-1" Then
					sResultShort = sResultShort & TL("The training process did not converge. " & vbCrLf & vbCrLf)
				Else
					If mbGlobal OrElse (sSymbol IsNot Nothing AndAlso sSymbol.Length > 0) Then
						sResultShort = sResultShort & TL("Number of epochs: ") & lIterationsShort & ". " & vbCrLf
						sResultShort = sResultShort & TL("Final certainty: ") & sCertaintyShort & " %. " & vbCrLf
						If mbValidation Then sResultShort = sResultShort & TL("Validation Certainty: ") & sCertValShort & "%. " & vbCrLf
						If mbGeneralization Then sResultShort = sResultShort & TL("Generalization Certainty: ") & sCertGenerShort & "%. " & vbCrLf
						If mbGlobal Then
							nNumShort = CType(oIni.LoadData("Samples", "NumShort", 0), Integer)
							If nNumShort > 0 Then sResultShort = sResultShort & TL("Number of collected samples: ") & nNumShort & ". " & vbCrLf
						End If

						If oShortNN Is Nothing = False Then
							oNetwork = oShortNN
							oNetwork.Path = sPath
							oNetwork.LoadNetwork(False, sUniqueID, sSymbol, dDate, nIndividual, Nothing, bData, bReg)

							lCertShort = CInt(oNetwork.Rescale(0, oNetwork.Inputs) * 100)
							oNetwork = Nothing
							sResultShort = sResultShort & "Breakeven Score: " & lCertShort & ". " & vbCrLf
						End If
					End If

				End If
			End If

			db.Close()

			If bLong = False And bShort = False Then
				sResultLong = TL("No networks for this NN Score block were trained yet.")
			Else
				dStartNetwork = oIni.LoadData("Samples", "StartDate", Today)
				dEndNetwork = oIni.LoadData("Samples", "EndDate", #1/1/1970#)

				' The timeframe line is added only when the INI held a periodicity.
				If ePeriodicity <> -100 Then
					sResultLong = sResultLong & vbCrLf & "Timeframe: " & CPeriod.GetDescription(New CPeriod(ePeriodicity, nCompression), CType(0, CPeriod.enuCPeriodDescription)) & "."
				End If
				' The date range appears only for non-dynamic networks and only when the INI
				' supplied both dates, detected by comparing them with their default values.
				If ((mbDynamic = False) AndAlso (dStartNetwork < Today)) And (dEndNetwork > #1/1/1970#) Then sResultLong = sResultLong & vbCrLf & "Data Collection Date Range: " & dStartNetwork & " to " & dEndNetwork & "." & vbCrLf & vbCrLf
				' When only a short network exists the long text holds just the shared lines, so
				' blank lines are put in front of it.
				If bLong = False Then sResultLong = vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & sResultLong
			End If

			oIni.Dispose()
		End If

	End Sub

	''' <summary>
	''' Reads the certainty history of one key in ascending epoch order and keeps the last row's
	''' epoch and certainties. Validation and generalization values are read only under the current
	''' flags, so those columns must exist in the table.
	''' </summary>
	Private Sub GetFinalCertainty(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer, ByRef nCount As Integer, ByRef fCertainty As Single, ByRef fValCertainty As Single, ByRef fGenerCertainty As Single)
		Dim oConn As CADOConnection
		Dim sTable As String
		Dim sSQL As String
		Dim rsInfo As DataTable
		Dim nRow As Integer
		Dim dStartDate As Date

		dStartDate = #1/1/1970#

		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
				"Data Source=" & (sPath))

		oConn.Open()

		If bLong Then
			sTable = sUniqueID & LONG_INFO_TABLE
		Else
			sTable = sUniqueID & SHORT_INFO_TABLE
		End If

		sSQL = "SELECT * FROM [" & sTable & "]"
		sSQL = sSQL & AddWhereStatement(sSymbol, dStartDate, dDate, nIndividual, False)
		sSQL = sSQL & " ORDER BY Epoch ASC"

		rsInfo = oConn.GetDataTable(sSQL, sTable)
		If rsInfo Is Nothing = False Then
			If rsInfo.Rows.Count = 0 Then
				bLong = False
			Else
				For nRow = 0 To rsInfo.Rows.Count - 1
					nCount = CType(rsInfo.Rows(nRow).Item("Epoch"), Integer)
					fCertainty = CType(rsInfo.Rows(nRow).Item("Certainty"), Single)
					If mbValidation Then fValCertainty = CType(rsInfo.Rows(nRow).Item("ValidationCertainty"), Single)
					If mbGeneralization Then fGenerCertainty = CType(rsInfo.Rows(nRow).Item("GeneralizationCertainty"), Single)
				Next nRow
			End If

			rsInfo.Dispose()
			rsInfo = Nothing
		End If

		oConn.Close()
		oConn.Dispose()
		oConn = Nothing

	End Sub

	''' <summary>
	''' Exact, case-sensitive match against the symbols merged from both sides; returns False when
	''' no list is found or no entry matches.
	''' </summary>
	Public Function IsTrainedSymbol(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByVal sSymbol As String) As Boolean
		Dim sSymbols As String()
		Dim sSymbolLocal As String

		If GetTrainedNets(oConn, sUniqueID, enuNetworkType.enuSymbol, sSymbols, Nothing, Nothing) Then
			For Each sSymbolLocal In sSymbols
				If sSymbolLocal = sSymbol Then
					Return True
				End If
			Next sSymbolLocal
		End If

	End Function

	Private Function IsTrainedDate(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByVal dDate As Date) As Boolean
		Dim dDates As Date()
		Dim dDateLocal As Date

		If GetTrainedNets(oConn, sUniqueID, enuNetworkType.enuDate, Nothing, dDates, Nothing) Then
			For Each dDateLocal In dDates
				If dDateLocal = dDate Then
					Return True
				End If
			Next dDateLocal
		End If

	End Function

	''' <summary>
	''' Lists the distinct symbols, dates or individuals that have a trained network on either side.
	''' Each side's list comes from GetNetArrays, and when both exist the short list is merged onto
	''' the long one without duplicates. Returns False when neither side has a network or statistics
	''' table, or when neither yields a list of the requested kind.
	''' </summary>
	Public Function GetTrainedNets(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByVal nNetworkType As enuNetworkType, ByRef asSymbols As String(), ByRef adDates As Date(), ByRef anIndividuals As Integer()) As Boolean
		Dim bLongNet As Boolean
		Dim bShortNet As Boolean
		Dim bLongStat As Boolean
		Dim bShortStat As Boolean
		Dim bLongData As Boolean
		Dim bShortData As Boolean
		Dim sSymL As String()
		Dim sSymS As String()
		Dim dDateL As Date()
		Dim dDateS As Date()
		Dim nIndL As Integer()
		Dim nIndS As Integer()
		Dim nCurrentNum As Integer
		Dim sSymbol As String
		Dim dDate As Date
		Dim nIndividual As Integer

		sSymL = Nothing
		sSymS = Nothing
		dDateL = Nothing
		dDateS = Nothing
		nIndL = Nothing
		nIndS = Nothing
		asSymbols = Nothing

		CheckNetworkExistance(oConn, sUniqueID, bLongNet, bShortNet, bLongStat, bShortStat, bLongData, bShortData)
		If (bLongNet Or bShortNet Or bLongStat Or bShortStat) = False Then
			Return False
		Else
			If bLongNet Or bLongStat Then GetNetArrays(msPath, sUniqueID, True, nNetworkType, sSymL, dDateL, nIndL)
			If bShortNet Or bShortStat Then GetNetArrays(msPath, sUniqueID, False, nNetworkType, sSymS, dDateS, nIndS)

			Select Case nNetworkType
				Case enuNetworkType.enuDate
					If dDateL Is Nothing AndAlso dDateS Is Nothing Then Return False
					If dDateS Is Nothing Then
						adDates = dDateL
					Else
						If dDateL Is Nothing Then
							adDates = dDateS
						Else
							' Example: long symbols {A, B} and short {B, C} give {A, B, C}; each
							' new entry grows the array by one with ReDim Preserve.
							adDates = dDateL
							For Each dDate In dDateS
								nCurrentNum = UBound(adDates)
								If Array.IndexOf(adDates, dDate) < 0 Then
									ReDim Preserve adDates(nCurrentNum + 1)
									adDates(nCurrentNum + 1) = dDate
								End If
							Next dDate
						End If
					End If

				Case enuNetworkType.enuSymbol
					If sSymL Is Nothing AndAlso sSymS Is Nothing Then Return False
					If sSymS Is Nothing Then
						asSymbols = sSymL
					Else
						If sSymL Is Nothing Then
							asSymbols = sSymS
						Else
							asSymbols = sSymL
							For Each sSymbol In sSymS
								nCurrentNum = UBound(asSymbols)
								If Array.IndexOf(asSymbols, sSymbol) < 0 Then
									ReDim Preserve asSymbols(nCurrentNum + 1)
									asSymbols(nCurrentNum + 1) = sSymbol
								End If
							Next sSymbol
						End If
					End If

				Case enuNetworkType.enuIndividual
					If nIndL Is Nothing AndAlso nIndS Is Nothing Then Return False
					If nIndS Is Nothing Then
						anIndividuals = nIndL
					Else
						If nIndL Is Nothing Then
							anIndividuals = nIndS
						Else
							anIndividuals = nIndL
							For Each nIndividual In nIndS
								nCurrentNum = UBound(anIndividuals)
								If Array.IndexOf(anIndividuals, nIndividual) < 0 Then
									ReDim Preserve anIndividuals(nCurrentNum + 1)
									anIndividuals(nCurrentNum + 1) = nIndividual
								End If
							Next nIndividual
						End If
					End If
			End Select
			Return True
		End If

	End Function

	''' <summary>
	''' Collects one side's distinct keys from the rows of epoch 1 (network mode) or bin 1
	''' (data-mining mode), one such row existing per trained key. The ORDER BY lists the active key
	''' columns, choosing " ORDER BY " or ", " by which part comes first, so keys come back sorted.
	''' No keys are returned for a side that TrainFor excludes.
	''' </summary>
	Private Sub GetNetArrays(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal nNetworkType As enuNetworkType, ByRef asSymbols As String(), ByRef adDates As Date(), ByRef anIndividuals As Integer())
		Dim nRow As Integer
		Dim nNumElem As Integer
		Dim sTable As String
		Dim sSymbol As String
		Dim dDate As Date
		Dim nIndividual As Integer
		Dim sSQL As String
		Dim rsInfo As DataTable
		Dim oConn As CADOConnection

		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
				"Data Source=" & (sPath))

		' The connection object is built but not opened when TrainFor excludes this side.
		If IIf(bLong, mnTrainFor = enuTrainFor.enuShort, mnTrainFor = enuTrainFor.enuLong) Then Exit Sub
		oConn.Open()

		If mbDataMining Then
			sTable = sUniqueID & IIf(bLong, "_Stats1-L", "_Stats1-S")
			sSQL = "SELECT * FROM [" & sTable & "] WHERE Bin = 1"
		Else
			sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
			sSQL = "SELECT * FROM [" & sTable & "] WHERE Epoch = 1"
		End If
		If mbGlobal = False Then sSQL = sSQL & " ORDER BY Symbol ASC"
		If mbDynamic Then sSQL = sSQL & IIf(mbGlobal, " ORDER BY ", ", ") & "Date ASC"
		If mbCluster Then sSQL = sSQL & IIf(mbGlobal And (mbDynamic = False), " ORDER BY ", ", ") & "Individual ASC"

		rsInfo = oConn.GetDataTable(sSQL, sTable)
		If rsInfo Is Nothing Then Exit Sub
		For nRow = 0 To rsInfo.Rows.Count - 1
			Select Case nNetworkType
				Case enuNetworkType.enuDate
					dDate = CType(rsInfo.Rows(nRow).Item("Date"), Date)
					' nNumElem counts kept values, and a value is added only when it is not
					' already present, so each key appears once.
					If (adDates Is Nothing) OrElse (Array.IndexOf(adDates, dDate) < 0) Then
						ReDim Preserve adDates(nNumElem)
						adDates(nNumElem) = dDate
						nNumElem += 1
					End If

				Case enuNetworkType.enuSymbol
					sSymbol = CType(rsInfo.Rows(nRow).Item("Symbol"), String)
					If (asSymbols Is Nothing) OrElse (Array.IndexOf(asSymbols, sSymbol) < 0) Then
						ReDim Preserve asSymbols(nNumElem)
						asSymbols(nNumElem) = sSymbol
						nNumElem += 1
					End If

				Case enuNetworkType.enuIndividual
					nIndividual = CType(rsInfo.Rows(nRow).Item("Individual"), Integer)
					If (anIndividuals Is Nothing) OrElse (Array.IndexOf(anIndividuals, nIndividual) < 0) Then
						ReDim Preserve anIndividuals(nNumElem)
						anIndividuals(nNumElem) = nIndividual
						nNumElem += 1
					End If
			End Select

		Next nRow

		rsInfo.Dispose()
		rsInfo = Nothing

		oConn.Close()
		oConn.Dispose()
		oConn = Nothing

	End Sub

	''' <summary>
	''' Fills per-epoch certainty arrays for both sides for one key. A side is read only when it has
	''' more than one epoch; arrays are sized to the last epoch so GetInfo can store the nth row at
	''' index n + 1, which assumes epochs numbered 1 to N without gaps.
	''' </summary>
	Public Sub GetCertainty(ByVal sPath As String, ByVal sUniqueID As String, ByVal bGlobal As Boolean, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer, ByRef nLongIterations As Integer, ByRef afCertaintyLong As Single(), ByRef afCertValLong As Single(), ByRef nShortIterations As Integer, ByRef afCertaintyShort As Single(), ByRef afCertValShort As Single())
		Dim oConn As CADOConnection

		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
				"Data Source=" & (sPath))

		oConn.Open()

		' Either side's info table lets both sides be queried; a side without its own table gets 0
		' epochs from GetNoOfIterations.
		If oConn.TableExists(sUniqueID & LONG_INFO_TABLE) Or oConn.TableExists(sUniqueID & SHORT_INFO_TABLE) Then
			nLongIterations = GetNoOfIterations(sPath, sUniqueID, True, sSymbol, dDate, nIndividual)
			If nLongIterations > 1 Then
				ReDim afCertaintyLong(nLongIterations)
				If mbValidation Then ReDim afCertValLong(nLongIterations)
				GetInfo(sPath, sUniqueID, True, sSymbol, dDate, nIndividual, afCertaintyLong, afCertValLong)
			End If

			nShortIterations = GetNoOfIterations(sPath, sUniqueID, False, sSymbol, dDate, nIndividual)
			If nShortIterations > 1 Then
				ReDim afCertaintyShort(nShortIterations)
				If mbValidation Then ReDim afCertValShort(nShortIterations)
				GetInfo(sPath, sUniqueID, False, sSymbol, dDate, nIndividual, afCertaintyShort, afCertValShort)
			End If
		Else
			nLongIterations = 0
			nShortIterations = 0
		End If

		oConn.Close()
		oConn.Dispose()

	End Sub

	''' <summary>
	''' Returns the highest epoch stored for one key: rows come ascending and the loop keeps the
	''' last Epoch value. The result is 0 when the table is missing or has no rows for the key.
	''' </summary>
	Public Function GetNoOfIterations(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer) As Integer
		Dim nRow As Integer
		Dim sSQL As String
		Dim bLayers As Boolean
		Dim dStartDate As Date
		Dim nCount As Integer
		Dim rsInfo As DataTable
		Dim oConn As CADOConnection
		Dim sTable As String

		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
				"Data Source=" & (sPath))

		oConn.Open()

		sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
		bLayers = oConn.TableExists(sTable)
		dStartDate = #1/1/1970#

		If bLayers Then
			sSQL = "SELECT * FROM [" & sTable & "]"
			sSQL = sSQL & AddWhereStatement(sSymbol, dStartDate, dDate, nIndividual, False)
			sSQL = sSQL & " ORDER BY Epoch ASC"

			rsInfo = oConn.GetDataTable(sSQL, sTable)
			If rsInfo Is Nothing Then Return 0

			For nRow = 0 To rsInfo.Rows.Count - 1
				nCount = CType(rsInfo.Rows(nRow).Item("Epoch"), Integer)
			Next nRow

			rsInfo.Dispose()
			rsInfo = Nothing
		Else
			nCount = 0
		End If

		oConn.Close()
		oConn.Dispose()

		Return nCount

	End Function

	''' <summary>
	''' Copies one key's certainty history into arrays sized by the caller, placing the nth row at
	''' index n + 1; only the validation column is read besides training certainty, under the
	''' current flag.
	''' </summary>
	Public Sub GetInfo(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dDate As Date, ByVal nIndividual As Integer, ByRef afCertainty As Single(), ByRef afCertaintyValidation As Single())
		Dim nRow As Integer
		Dim sSQL As String
		Dim dStartDate As Date
		Dim rsInfo As DataTable
		Dim oConn As CADOConnection
		Dim sTable As String

		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
				"Data Source=" & (sPath))

		dStartDate = #1/1/1970#

		oConn.Open()

		sTable = sUniqueID & IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)
		sSQL = "SELECT * FROM [" & sTable & "]"
		sSQL = sSQL & AddWhereStatement(sSymbol, dStartDate, dDate, nIndividual, False)
		sSQL = sSQL & " ORDER BY Epoch ASC"

		rsInfo = oConn.GetDataTable(sSQL, sTable)
		If rsInfo Is Nothing Then Exit Sub

		For nRow = 0 To rsInfo.Rows.Count - 1
			afCertainty(nRow + 1) = CType(rsInfo.Rows(nRow).Item("Certainty"), Single)
			If mbValidation Then afCertaintyValidation(nRow + 1) = CType(rsInfo.Rows(nRow).Item("ValidationCertainty"), Single)
		Next nRow

		rsInfo.Dispose()
		rsInfo = Nothing

		oConn.Close()
		oConn.Dispose()

	End Sub

	''' <summary>
	''' Chooses each input's bin count from its measurement type and keeps the largest bin and
	''' grid-point counts seen. Example: types binary and continuous with NumBins 10 give bins {2,
	''' 10}, mnMaxBins 10 and mnGridPoints 9 (NumBins - 1).
	''' </summary>
	Public Sub SetBinArray(ByVal anInputTypes As Integer())
		Dim nInput As Integer

		ReDim manBins(mnNumInputs - 1)
		For nInput = 0 To mnNumInputs - 1
			Select Case anInputTypes(nInput)
				Case enuAIMeasurementType.enuBinary
					manBins(nInput) = 2
					mnGridPoints = CType(Math.Max(mnGridPoints, 2), Short)
				Case enuAIMeasurementType.enuTrinary
					manBins(nInput) = 3
					mnGridPoints = CType(Math.Max(mnGridPoints, 3), Short)
				Case Else
					manBins(nInput) = mnNumBins
					mnGridPoints = CType(Math.Max(mnGridPoints, mnNumBins - 1), Short)
			End Select
			mnMaxBins = CType(Math.Max(mnMaxBins, manBins(nInput)), Short)
		Next nInput

	End Sub

	''' <summary>
	''' Restores default back-test and scope settings and derives the layer sizes, so Inputs must be
	''' set before this call.
	''' </summary>
	Public Sub InitializeSettings()

		mbAutomatic = True
		mbGlobal = False
		mbDynamic = False
		mnDynamicStep = enuDynamicStepType.enuQuarterly
		mnRescaleMethod = enuRescaleMethod.enuLinear
		mnTrainFor = enuTrainFor.enuBoth
		mbBackTest = True
		mdLastDate = Today
		mnBarsPriorTo = 1000

		SetAutomaticSettings()
	End Sub

	''' <summary>
	''' Derives the network size from the input count. Hidden neurons are 1.5 times the inputs,
	''' converted to Short with round-half-to-even, and the sample cap is 5 × hidden × (inputs + 1),
	''' at least 500. Example: 8 inputs give 12 neurons and 540 samples; 3 inputs give 4.5, rounded
	''' to 4, and 5 × 4 × 4 = 80, raised to 500.
	''' </summary>
	Public Sub SetAutomaticSettings()

		mnNumHiddenNeurons = CType(1.5 * (mnNumInputs), Short)
		mnNumHiddenNeuronsTwo = 0
		mbExtraLayer = False

		mnMaxSamples = 5 * mnNumHiddenNeurons * (mnNumInputs + 1)
		If mnMaxSamples < 500 Then mnMaxSamples = 500

		mfLearningRate = 0.05!
		mbAdaptive = True
		mfMomentum = 0.75!
		mfMaxError = 5!
		mfOutlierStDev = 5!

	End Sub

	''' <summary>
	''' Creates fresh weights uniformly in [-1, 1), with one extra row or element per layer for
	''' biases, and sizes the activation buffers. The grid is not built here, yet RunNetwork returns
	''' 0 while mafGrid is Nothing, so RescaleDataSet or a load must also run before training. The
	''' input-layer snapshots are allocated because BatchTrain clones them on every epoch.
	''' </summary>
	Public Sub InitializeNetwork()
		Dim nInput As Integer
		Dim nFromNode As Integer
		Dim nToNode As Integer

		' Load Weights into structures
		ReDim mafWih(mnNumInputs, mnNumHiddenNeurons - 1)
		ReDim mafWih_1(mnNumInputs, mnNumHiddenNeurons - 1)
		ReDim mafWih_2(mnNumInputs, mnNumHiddenNeurons - 1)
		ReDim mafNet(mnNumHiddenNeurons - 1)

		' Seeds Rnd from the system timer so each initialization starts from different weights.
		Randomize()
		For nInput = 0 To mnNumInputs
			For nFromNode = 0 To mnNumHiddenNeurons - 1
				mafWih(nInput, nFromNode) = (Rnd() * CType(2.0#, Single)) - CType(1.0#, Single)
			Next nFromNode
		Next nInput

		If mbExtraLayer = True Then
			ReDim mafWhh(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
			ReDim mafWho(mnNumHiddenNeuronsTwo)
			ReDim mafNet2(mnNumHiddenNeuronsTwo - 1)
			For nFromNode = 0 To mnNumHiddenNeurons
				For nToNode = 0 To mnNumHiddenNeuronsTwo - 1
					mafWhh(nFromNode, nToNode) = (Rnd() * CType(2.0#, Single)) - CType(1.0#, Single)
				Next nToNode
			Next nFromNode

			For nToNode = 0 To mnNumHiddenNeuronsTwo
				mafWho(nToNode) = (Rnd() * CType(2.0#, Single)) - CType(1.0#, Single)
			Next nToNode
		Else
			ReDim mafWho(mnNumHiddenNeurons)
			For nToNode = 0 To mnNumHiddenNeurons
				mafWho(nToNode) = (Rnd() * CType(2.0#, Single)) - CType(1.0#, Single)
			Next nToNode
		End If

	End Sub

	''' <summary>
	''' Returns False when the input or output weights are missing or any weight is NaN, detected
	''' through its string form; the training loops use this as their divergence test.
	''' </summary>
	Public Function CheckConvergence() As Boolean
		Dim nInput As Integer
		Dim nFromNode As Integer
		Dim nToNode As Integer

		If ((mafWih Is Nothing) Or (mafWho Is Nothing)) Then Return False

		For nInput = 0 To mnNumInputs
			For nFromNode = 0 To mnNumHiddenNeurons - 1
				If CType(mafWih(nInput, nFromNode), String) = "NaN" Then Return False
			Next nFromNode
		Next nInput

		If mbExtraLayer Then
			For nFromNode = 0 To mnNumHiddenNeurons
				For nToNode = 0 To mnNumHiddenNeuronsTwo - 1
					If CType(mafWhh(nFromNode, nToNode), String) = "NaN" Then Return False
				Next nToNode
			Next nFromNode

			For nToNode = 0 To mnNumHiddenNeuronsTwo
				If CType(mafWho(nToNode), String) = "NaN" Then Return False
			Next nToNode
		Else
			For nToNode = 0 To mnNumHiddenNeurons
				If CType(mafWho(nToNode), String) = "NaN" Then Return False
			Next nToNode
		End If

		Return True
	End Function

	''' <summary>
	''' Trains sample by sample, applying each record ONLINE_TRAINING_ITERS times in a row before
	''' moving on. A NaN weight sets mbQuit and stops at once, and a stop requested through Quit
	''' ends the run after the current record. Returns True when stopped, otherwise False after
	''' every record has been used.
	''' </summary>
	Public Function PerformOnlineTrain(ByVal afDataSet As Single(,), ByVal afTarget As Single()) As Boolean
		Dim nRec As Integer
		Dim nInput As Integer
		Dim nIter As Integer
		Dim fTarget As Single
		Dim afInputs(mnNumInputs - 1) As Single

		goProcess.PauseQueue(True)
		Try
			For nRec = 0 To afTarget.Length - 1
				For nInput = 0 To mnNumInputs - 1
					afInputs(nInput) = afDataSet(nRec, nInput)
				Next nInput

				fTarget = afTarget(nRec)

				For nIter = 1 To ONLINE_TRAINING_ITERS

					If CheckConvergence() = True Then
						OnlineTrain(afInputs, fTarget)
						RaiseEvent OTRun(nRec)
					Else
						mbQuit = True
						Exit For
					End If

				Next nIter

				If mbQuit Then
					Return True
				End If

				goProcess.DoEvents(True)

			Next nRec
		Finally
		End Try

	End Function

	''' <summary>
	''' One stochastic backpropagation step for one sample, with a linear output unit. The error is
	''' target minus output; hidden deltas use the activation derivative expressed from the stored
	''' activation, 1 - y² for tanh and y(1 - y) for the sigmoid. All deltas are computed before any
	''' weight changes, so they use the pre-update weights. Updates into a hidden layer, biases
	''' included, are divided by that layer's size.
	''' </summary>
	Public Sub OnlineTrain(ByVal afInputs As Single(), ByVal fTarget As Single)
		Dim nFromNode As Integer
		Dim nToNode As Integer
		Dim fDelta As Double
		Dim afDeltaHidden() As Double
		Dim afDeltaHiddenTwo() As Double

		ReDim afDeltaHidden(mnNumHiddenNeurons - 1)

		If mbExtraLayer Then
			ReDim afDeltaHiddenTwo(mnNumHiddenNeuronsTwo - 1)

			' RunNetwork also refreshes mafNet and mafNet2, which the deltas below read.
			fDelta = fTarget - RunNetwork(afInputs)

			For nFromNode = 0 To mnNumHiddenNeuronsTwo - 1
				Select Case mnTransferFunction
					Case enuTransferFunction.enuHyperbolicTangent
						' Example with tanh: activation 0.5, output weight 0.4 and error 0.2 give
						' (1 - 0.25) × 0.08 = 0.06.
						afDeltaHiddenTwo(nFromNode) = CType((1 - (mafNet2(nFromNode) ^ 2)) * (mafWho(nFromNode) * fDelta), Single)
					Case enuTransferFunction.enuSigmoid
						afDeltaHiddenTwo(nFromNode) = mafNet2(nFromNode) * (1 - mafNet2(nFromNode)) * (mafWho(nFromNode) * fDelta)
				End Select
			Next nFromNode

			' BP for hiddenOne layer
			For nFromNode = 0 To mnNumHiddenNeurons - 1
				' Each first-layer delta sums its weighted contributions to every second-layer
				' delta.
				For nToNode = 0 To mnNumHiddenNeuronsTwo - 1
					Select Case mnTransferFunction
						Case enuTransferFunction.enuHyperbolicTangent
							afDeltaHidden(nFromNode) = CType(afDeltaHidden(nFromNode) + (1 - (mafNet(nFromNode) ^ 2)) * (mafWhh(nFromNode, nToNode) * afDeltaHiddenTwo(nToNode)), Single)
						Case enuTransferFunction.enuSigmoid
							afDeltaHidden(nFromNode) = afDeltaHidden(nFromNode) + mafNet(nFromNode) * (1 - mafNet(nFromNode)) * (mafWhh(nFromNode, nToNode) * afDeltaHiddenTwo(nToNode))
					End Select
				Next nToNode
			Next nFromNode

			' Adjust weights to output node
			mafWho(mnNumHiddenNeuronsTwo) = mafWho(mnNumHiddenNeuronsTwo) + mfLearningRate * CType(1, Single) * fDelta 'bias
			For nFromNode = 0 To mnNumHiddenNeuronsTwo - 1
				mafWho(nFromNode) = mafWho(nFromNode) + mfLearningRate * mafNet2(nFromNode) * fDelta

				mafWhh(mnNumHiddenNeurons, nFromNode) = mafWhh(mnNumHiddenNeurons, nFromNode) + mfLearningRate * CType(1, Single) * afDeltaHiddenTwo(nFromNode) / mnNumHiddenNeuronsTwo 'bias
			Next nFromNode

			' Adjust weights for second hidden layer
			For nFromNode = 0 To mnNumHiddenNeurons - 1
				For nToNode = 0 To mnNumHiddenNeuronsTwo - 1
					mafWhh(nFromNode, nToNode) = mafWhh(nFromNode, nToNode) + mfLearningRate * mafNet(nFromNode) * afDeltaHiddenTwo(nToNode) / mnNumHiddenNeuronsTwo
				Next nToNode

				' First-layer biases are updated inside this loop, one per first-layer neuron,
				' from the deltas computed earlier.
				mafWih(mnNumInputs, nFromNode) = mafWih(mnNumInputs, nFromNode) + mfLearningRate * CType(1, Single) * afDeltaHidden(nFromNode) / mnNumHiddenNeurons 'bias
			Next nFromNode

			'Adjust weights for first hidden layer
			For nFromNode = 0 To mnNumInputs - 1
				For nToNode = 0 To mnNumHiddenNeurons - 1
					mafWih(nFromNode, nToNode) = mafWih(nFromNode, nToNode) + mfLearningRate * afInputs(nFromNode) * afDeltaHidden(nToNode) / mnNumHiddenNeurons
				Next nToNode
			Next nFromNode

		Else
			fDelta = fTarget - RunNetwork(afInputs)

			For nFromNode = 0 To mnNumHiddenNeurons - 1
				Select Case mnTransferFunction
					Case enuTransferFunction.enuHyperbolicTangent
						afDeltaHidden(nFromNode) = CType((1 - (mafNet(nFromNode) ^ 2)) * (mafWho(nFromNode) * fDelta), Single)
					Case enuTransferFunction.enuSigmoid
						afDeltaHidden(nFromNode) = mafNet(nFromNode) * (1 - mafNet(nFromNode)) * (mafWho(nFromNode) * fDelta)
				End Select
			Next nFromNode

			' Adjust weights to output node
			mafWho(mnNumHiddenNeurons) = mafWho(mnNumHiddenNeurons) + mfLearningRate * CType(1, Single) * fDelta 'bias
			For nFromNode = 0 To mnNumHiddenNeurons - 1
				mafWho(nFromNode) = mafWho(nFromNode) + mfLearningRate * mafNet(nFromNode) * fDelta

				mafWih(mnNumInputs, nFromNode) = mafWih(mnNumInputs, nFromNode) + mfLearningRate * CType(1, Single) * afDeltaHidden(nFromNode) / mnNumHiddenNeurons 'bias
			Next nFromNode

			' Adjust weights to input layer
			For nFromNode = 0 To mnNumInputs - 1
				For nToNode = 0 To mnNumHiddenNeurons - 1
					mafWih(nFromNode, nToNode) = mafWih(nFromNode, nToNode) + mfLearningRate * afInputs(nFromNode) * afDeltaHidden(nToNode) / mnNumHiddenNeurons
				Next nToNode
			Next nFromNode

		End If
	End Sub

	''' <summary>
	''' Runs full-batch epochs until mnNumEpochs, divergence, a Quit request or, when
	''' bCheckConvergence is set, the stop test. With validation, the test fires after epoch 50 once
	''' validation certainty is below its value ONLINE_TRAINING_ITERS epochs earlier; without it,
	''' once the rounded training certainty is equal for three epochs running. Histories are filled
	''' from index 1, and nLastEpoch receives the last epoch run. Returns True when stopped by Quit
	''' or divergence, otherwise False.
	''' </summary>
	Public Function PerformBatchTrain(ByVal afDataSet As Single(,), ByVal afTarget As Single(), ByVal afDataValidation As Single(,), ByVal afTargetValidation As Single(), ByVal afDataGeneralization As Single(,), ByVal afTargetGeneralization As Single(), ByRef afCertainty As Single(), ByRef afValidationCertainty As Single(), ByRef afGeneralizationCertainty As Single(), ByRef nLastEpoch As Integer, ByVal bCheckConvergence As Boolean, ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal dEndDate As Date, ByVal nIndividual As Integer) As Boolean
		Dim nRec As Integer
		Dim fMaxValidationCert As Single
		Dim bConvergence As Boolean
		Dim bPlaceHolderCondition As Boolean
		Dim bSave As Boolean
		Dim abOutlier As Boolean()

		' Tracks the best validation certainty so far; bSave marks each new best with validation
		' and every tenth epoch without it.
		fMaxValidationCert = Single.NegativeInfinity

		ReDim afCertainty(mnNumEpochs)
		If mbValidation Then ReDim afValidationCertainty(mnNumEpochs)
		If mbGeneralization Then ReDim afGeneralizationCertainty(mnNumEpochs)

		' Per-weight rates start again at LearningRate for each run, and outlier flags are taken
		' from the training targets.
		InitializeAdaptiveLearningRates()
		CalculateExtremeTargets(afTarget, afTargetValidation, afTargetGeneralization, abOutlier)

		Do
			nRec += 1

			BatchTrain(afDataSet, afTarget, abOutlier)

			' Rounding to Precision decimals makes tiny changes count as equal in the three-epoch
			' test; with 2 decimals, 87.4312 and 87.4349 both store as 87.43.
			afCertainty(nRec) = Math.Round(CalculateCertainty(afDataSet, afTarget), mnPrecision)
			If mbValidation Then afValidationCertainty(nRec) = CalculateCertainty(afDataValidation, afTargetValidation)
			If mbGeneralization Then afGeneralizationCertainty(nRec) = CalculateCertainty(afDataGeneralization, afTargetGeneralization)
			RaiseEvent BTRun(nRec, afCertainty)
			If mbValidation Then
				' Example: at epoch 60 the value is compared with epoch 50, and the test fires
				' when the newer validation certainty is lower.
				If nRec > 50 Then bConvergence = afValidationCertainty(nRec) < afValidationCertainty(nRec - ONLINE_TRAINING_ITERS)
				If (fMaxValidationCert < afValidationCertainty(nRec)) Then
					fMaxValidationCert = afValidationCertainty(nRec)
					bSave = True
				Else
					bSave = False
				End If
			Else
				If nRec > 2 Then bConvergence = ((afCertainty(nRec) = afCertainty(nRec - 1)) And (afCertainty(nRec - 1) = afCertainty(nRec - 2)))
				bSave = (nRec Mod ONLINE_TRAINING_ITERS = 0)
			End If

			If bCheckConvergence Then
				bPlaceHolderCondition = (nRec < mnNumEpochs) And bConvergence = False And (mbQuit = False) And (CheckConvergence() = True)
			Else
				bPlaceHolderCondition = (nRec < mnNumEpochs) And (mbQuit = False) And (CheckConvergence() = True)
			End If

			goProcess.DoEvents(True)

		Loop While bPlaceHolderCondition

		nLastEpoch = nRec

		If mbQuit Or (CheckConvergence() = False) Then
			Return True
		End If

	End Function

	''' <summary>
	''' Resets every per-weight learning rate to LearningRate and every gradient average to 0 for
	''' the current layer sizes. BatchTrain reads these arrays on each update, adaptive or not, so
	''' this must run before the first batch.
	''' </summary>
	Private Sub InitializeAdaptiveLearningRates()
		Dim nFromNode As Integer
		Dim nToNode As Integer

		'Set learning rates for online training convergence
		' Adapt learning rates for the input->hidden layer
		ReDim mafAvgGradWih(mnNumInputs, mnNumHiddenNeurons - 1)
		ReDim mafLRateih(mnNumInputs, mnNumHiddenNeurons - 1)
		For nFromNode = 0 To mnNumHiddenNeurons - 1
			For nToNode = 0 To mnNumInputs
				mafLRateih(nToNode, nFromNode) = mfLearningRate
			Next nToNode
		Next nFromNode

		If mbExtraLayer Then
			' Adapt learning rates for the hiddenone->hiddentwo layer
			ReDim mafAvgGradWhh(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
			ReDim mafLRatehh(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
			For nFromNode = 0 To mnNumHiddenNeurons
				For nToNode = 0 To mnNumHiddenNeuronsTwo - 1
					mafLRatehh(nFromNode, nToNode) = mfLearningRate
				Next nToNode
			Next nFromNode
		End If

		' Output arrays cover the last hidden layer plus its bias.
		ReDim mafAvgGradWho(CType(IIf(mbExtraLayer, mnNumHiddenNeuronsTwo, mnNumHiddenNeurons), Integer))
		ReDim mafLRateho(CType(IIf(mbExtraLayer, mnNumHiddenNeuronsTwo, mnNumHiddenNeurons), Integer))
		' Adapt learning rates for the hidden->output layer
		For nToNode = 0 To IIf(mbExtraLayer, mnNumHiddenNeuronsTwo, mnNumHiddenNeurons)
			mafLRateho(nToNode) = mfLearningRate
		Next nToNode

	End Sub

	''' <summary>
	''' Certainty is 100 × (1 - Σ(target - output)² / Σ target²). Example: targets 1 and -1 with
	''' outputs 0.5 and -0.5 give 100 × (1 - 0.5 / 2) = 75. It is 100 for a perfect fit, can fall
	''' below zero when errors exceed the targets, and is 0 when every target is 0.
	''' </summary>
	Public Function CalculateCertainty(ByVal afDataSet As Single(,), ByVal afTarget As Single()) As Double
		Dim nRec As Integer
		Dim nInput As Integer
		Dim fVal As Double
		Dim fTarget As Single
		Dim fNominator As Double
		Dim fDenomiator As Double
		Dim afInputs(mnNumInputs - 1) As Single

		For nRec = 0 To afTarget.Length - 1
			For nInput = 0 To mnNumInputs - 1
				afInputs(nInput) = afDataSet(nRec, nInput)
			Next nInput

			fTarget = afTarget(nRec)

			fVal = RunNetwork(afInputs)

			fNominator += (fTarget - fVal) ^ 2
			fDenomiator += fTarget ^ 2
		Next nRec

		If fDenomiator = 0 Then
			Return 0
		Else
			Return 100 * (1 - (fNominator / fDenomiator))
		End If

	End Function

	''' <summary>
	''' Builds the clipping range for outlier errors: the mean error over the training set plus and
	''' minus MaxError standard deviations, where the deviations are taken between the targets and
	''' that mean error. Example: mean error 0.1, deviation 0.2 and MaxError 5 give -0.9 to 1.1.
	''' With one record the deviation stays 0 and both bounds equal the mean error.
	''' </summary>
	Private Function CalculateExtremeErrors(ByVal afDataSet As Single(,), ByVal afTarget As Single(), ByVal nNumRecs As Integer, ByRef fMaxError As Double, ByRef fMinError As Double) As Boolean
		Dim nInput As Integer
		Dim nRec As Integer
		Dim fActual As Single
		Dim fMean As Double
		Dim fSum As Double
		Dim fStDev As Double
		Dim afInputs(mnNumInputs - 1) As Single
		Dim fError As Double

		For nRec = 0 To nNumRecs - 1
			fActual = afTarget(nRec)
			For nInput = 0 To mnNumInputs - 1
				afInputs(nInput) = afDataSet(nRec, nInput)
			Next nInput

			fError = fActual - RunNetwork(afInputs)
			fMean += fError
		Next nRec
		fMean = fMean / nNumRecs

		For nRec = 0 To nNumRecs - 1
			fSum += (afTarget(nRec) - fMean) ^ 2
		Next nRec

		If nNumRecs > 1 Then fStDev = Math.Sqrt(fSum / (nNumRecs - 1))

		fMaxError = CType(fMean + (mfMaxError * fStDev), Single)
		fMinError = CType(fMean - (mfMaxError * fStDev), Single)

		Return True

	End Function

	''' <summary>
	''' Marks targets more than OutlierStDev sample standard deviations from the mean of the
	''' training targets. Example: mean 0, deviation 1 and OutlierStDev 5 flag targets above 5 or
	''' below -5. The validation and generalization arrays are not examined. Returns False and
	''' leaves abOutlier unassigned when there are no targets.
	''' </summary>
	Private Function CalculateExtremeTargets(ByRef afTarget As Single(), ByRef afTargetVal As Single(), ByRef afTargetGen As Single(), ByRef abOutlier As Boolean()) As Boolean
		Dim nRec As Integer
		Dim fMean As Double
		Dim fSum As Double
		Dim fStDev As Double
		Dim nNumRecs As Integer
		Dim fMaxOutlier As Single
		Dim fMinOutlier As Single
		Dim nOutCount As Integer

		If afTarget Is Nothing Then Return False
		nNumRecs = afTarget.Length
		ReDim abOutlier(nNumRecs - 1)

		For nRec = 0 To nNumRecs - 1
			fMean += afTarget(nRec)
		Next nRec
		fMean = fMean / nNumRecs

		For nRec = 0 To nNumRecs - 1
			fSum += (afTarget(nRec) - fMean) ^ 2
		Next nRec

		If nNumRecs > 1 Then fStDev = Math.Sqrt(fSum / (nNumRecs - 1))

		fMaxOutlier = CType(fMean + (mfOutlierStDev * fStDev), Single)
		fMinOutlier = CType(fMean - (mfOutlierStDev * fStDev), Single)

		For nRec = 0 To nNumRecs - 1
			If afTarget(nRec) > fMaxOutlier Then
				abOutlier(nRec) = True
				nOutCount += 1
			End If

			If afTarget(nRec) < fMinOutlier Then
				abOutlier(nRec) = True
				nOutCount += 1
			End If
		Next nRec

		Return True

	End Function

	''' <summary>
	''' Adapts one weight's learning rate from the sign of its gradient against the running average:
	''' a sign change multiplies the rate by 0.8, an unchanged sign adds 0.01, and a zero product
	''' leaves it alone. The average then becomes 0.2 × gradient + 0.8 × old average, so the
	''' comparison uses the average from before this step. Example: rate 0.05 becomes 0.04 after a
	''' sign change or 0.06 after a same-sign step.
	''' </summary>
	Private Sub AdaptLearningRate(ByVal fGradW As Double, ByRef fAvgGradW As Double, ByRef fLearningRate As Single)
		Dim fAvgGrad As Double

		' Adjust learning rate, algorithm from Sarle's Neural Networks FAQ
		fAvgGrad = (1 - 0.8!) * fGradW + 0.8! * fAvgGradW

		Select Case System.Math.Sign(fAvgGradW * fGradW)

			Case -1 ' Have just stepped over a local minima.
				fLearningRate = fLearningRate * CType(0.8, Single)

			Case 1 ' Have kept going in the same direction, but are we going slow?
				fLearningRate = fLearningRate + 0.01!

			Case Else
		End Select

		fAvgGradW = fAvgGrad

	End Sub

	''' <summary>
	''' One full-batch backpropagation epoch. For each record the error is clipped only when the
	''' record was flagged as an outlier, and gradients are accumulated for every weight. After all
	''' records, each weight moves by its own rate times the mean gradient plus the momentum term,
	''' and its rate is adapted from the summed gradient. The _1 and _2 snapshots are rotated before
	''' each layer's update, so momentum sees the last two weight sets.
	''' </summary>
	Public Sub BatchTrain(ByVal afData As Single(,), ByVal afTarget As Single(), ByVal abOutlier As Boolean())
		Dim nFromNode As Integer
		Dim nToNode As Integer
		Dim nInput As Integer
		Dim nRec As Integer
		Dim fTarget As Single
		Dim fDelta As Double
		Dim afDeltaHidden() As Double
		Dim afDeltaHiddenTwo() As Double
		Dim afDeltaOutput() As Double
		Dim afDeltaGradConnHH As Double(,)
		Dim afDeltaGradConnIH As Double(,)
		Dim afInputs(mnNumInputs - 1) As Single
		Dim nNumRecs As Integer
		Dim fMaxError As Double
		Dim fMinError As Double

		ReDim afDeltaHidden(mnNumHiddenNeurons - 1)
		ReDim afDeltaGradConnIH(mnNumInputs, mnNumHiddenNeurons - 1)
		ReDim afDeltaOutput(CType(IIf(mbExtraLayer, mnNumHiddenNeuronsTwo, mnNumHiddenNeurons), Integer))
		If mbExtraLayer Then ReDim afDeltaGradConnHH(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)

		nNumRecs = afTarget.Length

		' Error bounds are recomputed at the start of each epoch from the current weights.
		CalculateExtremeErrors(afData, afTarget, nNumRecs, fMaxError, fMinError)

		For nRec = 0 To nNumRecs - 1
			fTarget = afTarget(nRec)
			For nInput = 0 To mnNumInputs - 1
				afInputs(nInput) = afData(nRec, nInput)
			Next nInput

			fDelta = fTarget - RunNetwork(afInputs)

			' Records not flagged as outliers keep their full error even when it lies outside the
			' bounds.
			If abOutlier(nRec) Then
				If fDelta > fMaxError Then fDelta = fMaxError
				If fDelta < fMinError Then fDelta = fMinError
			End If

			If mbExtraLayer Then
				' Fresh zeroed delta arrays are needed per record because the first-layer deltas
				' below are built by accumulation.
				ReDim afDeltaHidden(mnNumHiddenNeurons - 1)
				ReDim afDeltaHiddenTwo(mnNumHiddenNeuronsTwo - 1)

				For nFromNode = 0 To mnNumHiddenNeuronsTwo - 1
					Select Case mnTransferFunction
						Case enuTransferFunction.enuHyperbolicTangent
							afDeltaHiddenTwo(nFromNode) = CType((1 - (mafNet2(nFromNode) ^ 2)) * (mafWho(nFromNode) * fDelta), Single)
						Case enuTransferFunction.enuSigmoid
							afDeltaHiddenTwo(nFromNode) = mafNet2(nFromNode) * (1 - mafNet2(nFromNode)) * (mafWho(nFromNode) * fDelta)
					End Select
				Next nFromNode

				' BP for hiddenOne layer
				For nFromNode = 0 To mnNumHiddenNeurons - 1
					For nToNode = 0 To mnNumHiddenNeuronsTwo - 1
						Select Case mnTransferFunction
							Case enuTransferFunction.enuHyperbolicTangent
								afDeltaHidden(nFromNode) = CType(afDeltaHidden(nFromNode) + (1 - (mafNet(nFromNode) ^ 2)) * (mafWhh(nFromNode, nToNode) * afDeltaHiddenTwo(nToNode)), Single)
							Case enuTransferFunction.enuSigmoid
								afDeltaHidden(nFromNode) = afDeltaHidden(nFromNode) + mafNet(nFromNode) * (1 - mafNet(nFromNode)) * (mafWhh(nFromNode, nToNode) * afDeltaHiddenTwo(nToNode))
						End Select
					Next nToNode
				Next nFromNode

				' Gradient descent - Accumulate gradient values.
				' Adjust weights to output node
				afDeltaOutput(mnNumHiddenNeuronsTwo) += fDelta ' bias
				' Second-layer bias and weight gradients are scaled by 1 / mnNumHiddenNeuronsTwo,
				' the same scaling OnlineTrain applies.
				For nFromNode = 0 To mnNumHiddenNeuronsTwo - 1
					afDeltaGradConnHH(mnNumHiddenNeurons, nFromNode) += afDeltaHiddenTwo(nFromNode) * 1 / mnNumHiddenNeuronsTwo 'bias
					afDeltaOutput(nFromNode) += fDelta * mafNet2(nFromNode)

					' Adjust weights for second hidden layer
					For nToNode = 0 To mnNumHiddenNeurons - 1
						afDeltaGradConnHH(nToNode, nFromNode) += afDeltaHiddenTwo(nFromNode) * mafNet(nToNode) / mnNumHiddenNeuronsTwo
					Next nToNode
				Next nFromNode

				' Adjust weights for input layer
				For nToNode = 0 To mnNumHiddenNeurons - 1
					' First-layer gradients, bias included, are scaled by 1 / mnNumHiddenNeurons.
					afDeltaGradConnIH(mnNumInputs, nToNode) += afDeltaHidden(nToNode) * 1 / mnNumHiddenNeurons 'bias
					For nFromNode = 0 To mnNumInputs - 1
						afDeltaGradConnIH(nFromNode, nToNode) += afInputs(nFromNode) * afDeltaHidden(nToNode) / mnNumHiddenNeurons
					Next nFromNode
				Next nToNode
			Else
				' In the single-layer case deltas are assigned rather than accumulated, so the
				' array needs no reset per record.
				For nFromNode = 0 To mnNumHiddenNeurons - 1
					Select Case mnTransferFunction
						Case enuTransferFunction.enuHyperbolicTangent
							afDeltaHidden(nFromNode) = CType((1 - (mafNet(nFromNode) ^ 2)) * mafWho(nFromNode) * fDelta, Single)
						Case enuTransferFunction.enuSigmoid
							afDeltaHidden(nFromNode) = mafNet(nFromNode) * (1 - mafNet(nFromNode)) * mafWho(nFromNode) * fDelta
					End Select
				Next nFromNode

				' Adjust weights to output node
				afDeltaOutput(mnNumHiddenNeurons) += fDelta ' bias
				For nFromNode = 0 To mnNumHiddenNeurons - 1
					afDeltaGradConnIH(mnNumInputs, nFromNode) += afDeltaHidden(nFromNode) * 1 / mnNumHiddenNeurons 'bias
					afDeltaOutput(nFromNode) += fDelta * mafNet(nFromNode)

					' Adjust weights to input layer
					For nToNode = 0 To mnNumInputs - 1
						afDeltaGradConnIH(nToNode, nFromNode) += afDeltaHidden(nFromNode) * afInputs(nToNode) / mnNumHiddenNeurons
					Next nToNode
				Next nFromNode
			End If

		Next nRec

		Dim bUseMomentum As Boolean
		' Momentum starts once an earlier output snapshot exists and Momentum is positive; the
		' first batch after construction or ResetNetwork has no snapshot and so no momentum.
		bUseMomentum = ((mafWho_1 Is Nothing = False) AndAlso (mfMomentum > 0))
		If bUseMomentum Then mafWho_2 = CType(mafWho_1.Clone, Double())
		mafWho_1 = CType(mafWho.Clone, Double())
		' Perform a gradient descent for the hidden layer to output layer
		For nToNode = 0 To CType(IIf(mbExtraLayer, mnNumHiddenNeuronsTwo, mnNumHiddenNeurons), Integer)
			mafWho(nToNode) += mafLRateho(nToNode) * afDeltaOutput(nToNode) / nNumRecs
			' Momentum adds Momentum × (previous weight - the weight before that). Example:
			' Momentum 0.75 and a previous change of +0.02 add 0.015.
			If bUseMomentum Then mafWho(nToNode) += (mfMomentum * (mafWho_1(nToNode) - mafWho_2(nToNode)))
			' The adaptive rule receives the summed gradient, not the mean; only its sign matters
			' there.
			If mbAdaptive Then AdaptLearningRate(afDeltaOutput(nToNode), mafAvgGradWho(nToNode), mafLRateho(nToNode))
		Next nToNode

		If mbExtraLayer Then
			If bUseMomentum Then mafWhh_2 = CType(mafWhh_1.Clone(), Double(,))
			mafWhh_1 = CType(mafWhh.Clone(), Double(,))
			' Perform gradient descent for the hidden to hidden layer
			For nFromNode = 0 To mnNumHiddenNeurons
				For nToNode = 0 To mnNumHiddenNeuronsTwo - 1
					mafWhh(nFromNode, nToNode) += mafLRatehh(nFromNode, nToNode) * afDeltaGradConnHH(nFromNode, nToNode) / nNumRecs
					If bUseMomentum Then mafWhh(nFromNode, nToNode) += (mfMomentum * (mafWhh_1(nFromNode, nToNode) - mafWhh_2(nFromNode, nToNode)))
					If mbAdaptive Then AdaptLearningRate(afDeltaGradConnHH(nFromNode, nToNode), mafAvgGradWhh(nFromNode, nToNode), mafLRatehh(nFromNode, nToNode))
				Next nToNode
			Next nFromNode
		End If

		' The input-layer snapshots are rotated whether or not momentum applies.
		mafWih_2 = CType(mafWih_1.Clone(), Double(,))
		mafWih_1 = CType(mafWih.Clone(), Double(,))
		' Perform gradient descent for the input to hidden layer
		For nFromNode = 0 To mnNumInputs
			For nToNode = 0 To mnNumHiddenNeurons - 1
				mafWih(nFromNode, nToNode) += mafLRateih(nFromNode, nToNode) * afDeltaGradConnIH(nFromNode, nToNode) / nNumRecs
				If bUseMomentum Then mafWih(nFromNode, nToNode) += (mfMomentum * (mafWih_1(nFromNode, nToNode) - mafWih_2(nFromNode, nToNode)))
				If mbAdaptive Then AdaptLearningRate(afDeltaGradConnIH(nFromNode, nToNode), mafAvgGradWih(nFromNode, nToNode), mafLRateih(nFromNode, nToNode))
			Next nToNode
		Next nFromNode

	End Sub

	''' <summary>
	''' Forward pass: each hidden neuron starts from its bias weight, adds the weighted inputs and
	''' applies Activation, and the output is a linear sum plus its bias. Activations stay in mafNet
	''' and mafNet2 for backpropagation, and afInputs must hold at least Inputs values. Example with
	''' tanh, one input 0.5, one hidden neuron with weight 1 and bias 0, output weight 2 and output
	''' bias 0.1: tanh(0.5) ≈ 0.4621, so the output ≈ 1.024.
	''' </summary>
	Public Function RunNetwork(ByVal afInputs As Single()) As Double
		Dim nFromNode As Integer
		Dim nToNode As Integer
		Dim dRet As Double

		' The grid is required as well as the weights, so a network whose grid was never built or
		' loaded returns 0.
		If mafGrid Is Nothing = False And mafWih Is Nothing = False And mafWho Is Nothing = False Then

			For nFromNode = 0 To mnNumHiddenNeurons - 1
				'Bias
				mafNet(nFromNode) = mafWih(mnNumInputs, nFromNode)

				For nToNode = 0 To mnNumInputs - 1
					mafNet(nFromNode) = mafNet(nFromNode) + (mafWih(nToNode, nFromNode) * afInputs(nToNode))
				Next nToNode
				mafNet(nFromNode) = Activation(mafNet(nFromNode))
			Next nFromNode

			If mbExtraLayer Then
				For nToNode = 0 To mnNumHiddenNeuronsTwo - 1
					'Bias
					mafNet2(nToNode) = mafWhh(mnNumHiddenNeurons, nToNode)

					For nFromNode = 0 To mnNumHiddenNeurons - 1
						mafNet2(nToNode) = mafNet2(nToNode) + (mafWhh(nFromNode, nToNode) * mafNet(nFromNode))
					Next nFromNode
					mafNet2(nToNode) = Activation(mafNet2(nToNode))
				Next nToNode

				dRet = mafWho(mnNumHiddenNeuronsTwo) 'Bias
				For nFromNode = 0 To mnNumHiddenNeuronsTwo - 1
					dRet = dRet + (mafNet2(nFromNode) * mafWho(nFromNode))
				Next nFromNode
			Else
				dRet = mafWho(mnNumHiddenNeurons)
				For nFromNode = 0 To mnNumHiddenNeurons - 1
					dRet = dRet + (mafNet(nFromNode) * mafWho(nFromNode))
				Next nFromNode
			End If

			Return dRet
		End If

	End Function

	''' <summary>
	''' Squashes a net input with the selected transfer function after clamping it to ±100 so Exp
	''' stays finite; an unrecognised function value returns 0.
	''' </summary>
	Private Function Activation(ByVal dValue As Double) As Double
		Dim dRet As Double

		dValue = System.Math.Min(dValue, CType(100, Double))
		dValue = System.Math.Max(dValue, CType(-100, Double))
		Select Case mnTransferFunction
			Case enuTransferFunction.enuHyperbolicTangent
				' tanh written as (e^x - e^-x) / (e^x + e^-x); at the clamp the result rounds to
				' ±1.
				dRet = (System.Math.Exp(dValue) - System.Math.Exp(-dValue)) / (System.Math.Exp(dValue) + System.Math.Exp(-dValue))
			Case enuTransferFunction.enuSigmoid
				dRet = 1 / (1 + System.Math.Exp(dValue * -1))
		End Select

		Return dRet
	End Function

	''' <summary>
	''' Maps a raw value of variable nInp onto the training scale. Linear rescaling sends grid point
	''' SamplesOutOfRange to 0 and point GRID_POINTS - SamplesOutOfRange to 1, without clipping;
	''' z-score subtracts the stored mean and divides by the standard deviation. Variables not
	''' flagged in mabPerf pass through. Example: SamplesOutOfRange 5 with grid points 5 and 95 at
	''' 10 and 30 maps 20 to 0.5 and 35 to 1.25. Returns 0 when there is no grid.
	''' </summary>
	Public Function Rescale(ByVal fValue As Double, ByVal nInp As Integer) As Single

		If mafGrid Is Nothing Then
			Exit Function
		End If

		If mabPerf(nInp) Then
			Select Case mnRescaleMethod
				Case enuRescaleMethod.enuNone
					Return CType(fValue, Single)

				Case enuRescaleMethod.enuLinear
					Dim dRangeBegin As Double
					Dim dRangeEnd As Double
					dRangeBegin = mafGrid(nInp, mnSamplesOutOfRange)
					dRangeEnd = mafGrid(nInp, GRID_POINTS - mnSamplesOutOfRange)
					' A flat range would divide by zero, so the value passes through unchanged.
					If (dRangeEnd = dRangeBegin) Then Return CType(fValue, Single)
					Return CType((fValue - dRangeBegin) / (dRangeEnd - dRangeBegin), Single)

				Case enuRescaleMethod.enuZScore
					' Comparing a Double with Nothing tests for 0, so a zero deviation passes the
					' value through.
					If (matVariableStats(nInp).dStandardDeviation = Nothing) Then Return CType(fValue, Single)
					Return CType((fValue - matVariableStats(nInp).dAverage) / matVariableStats(nInp).dStandardDeviation, Single)

				Case Else
					Exit Function
			End Select
		End If

		Return CType(fValue, Single)

	End Function

	''' <summary>
	''' Inverse of Rescale using the same grid points and statistics: with the example range 10 to
	''' 30, 0.5 maps back to 20 and 1.25 to 35.
	''' </summary>
	Public Function InvRescale(ByVal fValue As Double, ByVal nInp As Integer) As Single

		If mafGrid Is Nothing Then
			Exit Function
		End If

		If mabPerf(nInp) Then
			Select Case mnRescaleMethod
				Case enuRescaleMethod.enuNone
					Return CType(fValue, Single)

				Case enuRescaleMethod.enuLinear
					Dim dRangeBegin As Double
					Dim dRangeEnd As Double
					dRangeBegin = mafGrid(nInp, mnSamplesOutOfRange)
					dRangeEnd = mafGrid(nInp, GRID_POINTS - mnSamplesOutOfRange)
					If (dRangeEnd = dRangeBegin) Then Return CType(fValue, Single)
					Return CType(dRangeBegin + ((dRangeEnd - dRangeBegin) * fValue), Single)
				Case enuRescaleMethod.enuZScore
					If (matVariableStats(nInp).dStandardDeviation = Nothing) Then Return CType(fValue, Single)
					Return CType((fValue * matVariableStats(nInp).dStandardDeviation) + matVariableStats(nInp).dAverage, Single)

				Case Else
					Exit Function
			End Select
		End If

		Return CType(fValue, Single)

	End Function

	''' <summary>
	''' Tests whether a raw value lies between grid points nBound and GRID_POINTS - nBound, both
	''' ends included; nBound 5 accepts values from the 5th to the 95th grid point. Variables
	''' without the rescale flag always pass, and with no grid the result is False.
	''' </summary>
	Public Function IsWithinRange(ByVal fValue As Double, ByVal nInp As Integer, ByVal nBound As Integer) As Boolean
		Dim dLow As Double
		Dim dHigh As Double

		If mafGrid Is Nothing Then
			Exit Function
		End If

		If mabPerf(nInp) = False Then Return True
		dLow = mafGrid(nInp, nBound)
		dHigh = mafGrid(nInp, GRID_POINTS - nBound)

		Return ((fValue >= dLow) And (fValue <= dHigh))
	End Function

	''' <summary>
	''' Chooses which collected records serve for training, validation and generalization, both in
	''' memory and in the data table's Use column (1 training, 2 validation, 3 generalization, 0
	''' unused). Records are drawn at random without replacement, and the training record count is
	''' returned. Example: 1000 samples with 10% validation and 5% generalization give 100
	''' validation, 50 generalization and 850 training records, filled in that order as draws come
	''' in.
	''' </summary>
	Public Function PartitionDataSet(ByVal afDataSetIn As Single(,), ByVal afTargetIn As Single(), ByVal anRec As Integer(), ByVal asSymbol As String(), ByVal adDates As Date(), ByRef afDataSetTraining As Single(,), ByRef afTargetTraining As Single(), ByRef afDataSetValidation As Single(,), ByRef afTargetValidation As Single(), ByRef afDataSetGeneralization As Single(,), ByRef afTargetGeneralization As Single(), ByVal nSize As Integer, ByVal nNumSamples As Integer, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer) As Integer
		Dim nNumValidation As Integer
		Dim nNumGeneral As Integer
		Dim abGridRecMarking() As Boolean
		Dim nRec As Integer
		Dim nInput As Integer
		Dim nGridRec As Integer
		Dim oConn As CADOConnection
		Dim sTable As String
		Dim sWhere As String

		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
				"Data Source=" & (msPath))

		oConn.Open()

		sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)
		sWhere = AddWhereStatement(sSymbol, dStartDate, dEndDate, 0, True)
		' Clears Use on every record of the key's date range first, so records left out of this
		' draw are not read as training rows by GetSortedData.
		oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Use] = 0" & sWhere)

		' Shortcut: with no validation or generalization and a pool less than 5% larger than the
		' request, every record trains. Example: 1040 records for 1000 samples take this path;
		' 1060 do not.
		If (mbValidation = False AndAlso mbGeneralization = False AndAlso nSize < (1.05 * nNumSamples)) Then
			afDataSetTraining = CType(afDataSetIn.Clone, Single(,))
			afTargetTraining = CType(afTargetIn.Clone, Single())
			oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Use] = 1" & sWhere)
			oConn.Close()
			oConn.Dispose()
			Return nSize
		End If

		Try
			If nNumSamples > nSize Then nNumSamples = nSize
			ReDim abGridRecMarking(nSize - 1)

			If mbValidation AndAlso Not mbDataMining Then
				' In data-mining mode no validation or generalization sets are drawn, whatever the
				' flags say.
				nNumValidation = CType(nNumSamples * mfValidationSamples / 100, Integer)
				ReDim afTargetValidation(nNumValidation - 1), afDataSetValidation(nNumValidation - 1, mnNumInputs - 1)
			End If

			If mbGeneralization AndAlso Not mbDataMining Then
				nNumGeneral = CType(nNumSamples * mfGeneralizationSamples / 100, Integer)
				ReDim afTargetGeneralization(nNumGeneral - 1), afDataSetGeneralization(nNumGeneral - 1, mnNumInputs - 1)
			End If

			' Training receives whatever remains after the two held-out sets.
			ReDim afTargetTraining(nNumSamples - nNumValidation - nNumGeneral - 1), afDataSetTraining(nNumSamples - nNumValidation - nNumGeneral - 1, mnNumInputs - 1)
			For nRec = 0 To nNumSamples - 1
				Do
					Randomize()
					nGridRec = CType(Int(nSize * Rnd()), Integer)

					' Indices already used are redrawn until a free one comes up, so each record
					' lands in exactly one set.
					If abGridRecMarking(nGridRec) = False Then
						Dim nUse As Integer

						If nRec < nNumValidation Then
							For nInput = 0 To mnNumInputs - 1
								afDataSetValidation(nRec, nInput) = afDataSetIn(nGridRec, nInput)
							Next nInput
							afTargetValidation(nRec) = afTargetIn(nGridRec)
							nUse = 2

						ElseIf nRec < (nNumValidation + nNumGeneral) Then
							For nInput = 0 To mnNumInputs - 1
								afDataSetGeneralization(nRec - nNumValidation, nInput) = afDataSetIn(nGridRec, nInput)
							Next nInput
							afTargetGeneralization(nRec - nNumValidation) = afTargetIn(nGridRec)
							nUse = 3

						Else
							For nInput = 0 To mnNumInputs - 1
								afDataSetTraining(nRec - nNumValidation - nNumGeneral, nInput) = afDataSetIn(nGridRec, nInput)
							Next nInput
							afTargetTraining(nRec - nNumValidation - nNumGeneral) = afTargetIn(nGridRec)
							nUse = 1
						End If

						' anRec maps the in-memory index back to the table's Rec key.
						oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [Use] = " & nUse & " WHERE [Rec] = " & anRec(nGridRec))
						abGridRecMarking(nGridRec) = True
						Exit Do
					End If
				Loop

				' Progress is reported as a percentage every 250 draws.
				If (nRec Mod 250) = 0 Then
					RaiseEvent Message("", TL("%1%", Format((nRec / nNumSamples) * 100, "#.00")))
					goProcess.DoEvents(True)
				End If
			Next nRec

			RaiseEvent Message("", TL("%1%", Format(GRID_POINTS, "#.00")))
			oConn.Close()
			oConn.Dispose()
			Return nNumSamples - nNumValidation - nNumGeneral

		Catch ex As System.OutOfMemoryException
			MsgBox(TL("Try collecting fewer data samples (use a smaller data collection period and/or symbol list)."), MsgBoxStyle.Exclamation, TL("Insufficient memory"))
			Throw New CException(Err.Number, Err.Description, ex)
		End Try

	End Function

	''' <summary>
	''' Subsamples a data set to nNumSamples distinct random rows, or keeps a clone of every row
	''' when the pool is smaller than or less than 5% larger than the request. Returns the number of
	''' rows produced, which in the keep-all case can differ from nNumSamples. Example: a pool of
	''' 1040 for 1000 keeps 1040; a pool of 2000 gives 1000 random rows.
	''' </summary>
	Public Function ResizeDataSet(ByVal nNumInputs As Short, ByVal afDataSetIn As Single(,), ByVal afTargetIn As Single(), ByRef afDataSetOut As Single(,), ByRef afTargetOut As Single(), ByVal nSize As Integer, ByVal nNumSamples As Integer) As Integer
		Dim nRec As Integer
		Dim nInput As Integer
		Dim nGridRec As Integer

		If nSize < (1.05 * nNumSamples) Then
			afDataSetOut = CType(afDataSetIn.Clone, Single(,))
			afTargetOut = CType(afTargetIn.Clone, Single())
			Return nSize
		Else
			Dim lEndRange As Integer
			Dim lStartRange As Integer
			Dim abUsedRows As Boolean()

			lEndRange = nSize - 1
			lStartRange = 0

			ReDim abUsedRows(lEndRange)
			ReDim afTargetOut(nNumSamples - 1), afDataSetOut(nNumSamples - 1, nNumInputs - 1)

			' Pick random rows, making sure no row is picked twice.
			For nRec = 0 To nNumSamples - 1
				Do
					Randomize()
					' Draws an integer from lStartRange to lEndRange, both included.
					nGridRec = CInt(Int((lEndRange - lStartRange + 1) * Rnd()) + lStartRange)

					If abUsedRows(nGridRec) = False Then
						For nInput = 0 To nNumInputs - 1
							afDataSetOut(nRec, nInput) = afDataSetIn(nGridRec, nInput)
						Next nInput
						afTargetOut(nRec) = afTargetIn(nGridRec)
						abUsedRows(nGridRec) = True
						Exit Do
					End If
				Loop
			Next nRec
		End If

		Return nNumSamples

	End Function

	''' <summary>
	''' In data-mining mode, discretizes each input into bins and records per-bin target figures in
	''' matVariableStats instead of a rescaling grid. Continuous inputs are cut into equal-count
	''' bins over their sorted values from the data table; binary and trinary inputs are grouped by
	''' their exact code from the in-memory data set. CalculateStatistics then adds spread and
	''' quartiles. Returns True when stopped by Quit and False otherwise; outside data-mining mode
	''' it returns False right after resetting the statistics.
	''' </summary>
	Public Function CreateGrid(ByVal afDataSet As Single(,), ByVal afTarget As Single(), ByVal lSize As Long, ByVal anInputTypes As Integer(), ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer) As Boolean
		Dim nRecs As Integer
		Dim nRec As Integer
		Dim nInput As Integer
		Dim i As Integer
		Dim nBin As Integer
		Dim nCount As Integer
		Dim fTarget As Single
		Dim fAverage As Single
		Dim mnSamplesPerBin As Integer
		Dim nRecordsSorted As Integer
		Dim fAverageTarget As Single
		Dim nRecordsAveraged As Integer
		Dim afValues As Single()
		Dim afTargetArray As Single()
		Dim fMinInput As Single
		Dim fMaxInput As Single
		Dim nBins As Integer
		Dim fCurrentMin As Single
		Dim fCurrentMax As Single

		ReDim matVariableStats(mnNumInputs)

		If mbDataMining = False Then Exit Function

		' Flags cover the inputs only; there is no target slot in this mode.
		ReDim mabPerf(mnNumInputs - 1)
		SetBinArray(anInputTypes)

		Dim afTempIn As Single(,)
		ReDim afTempIn(mnNumInputs - 1, mnMaxBins - 1)

		For nInput = 0 To mnNumInputs - 1

			RaiseEvent Message("Discretizing Data Samples for " & CType(IIf(bLong, "Long", "Short"), String) & " Network (Input " & CType(nInput + 1, String) & " of " & CType(mnNumInputs, String) & ").", "")

			nBins = manBins(nInput)

			ReDim matVariableStats(nInput).afAvg(nBins - 1)
			ReDim matVariableStats(nInput).afMedian(nBins - 1)
			ReDim matVariableStats(nInput).afMax(nBins - 1)
			ReDim matVariableStats(nInput).afMin(nBins - 1)
			ReDim matVariableStats(nInput).afBinHigh(nBins - 1)
			ReDim matVariableStats(nInput).afBinLow(nBins - 1)
			ReDim matVariableStats(nInput).anSamples(nBins - 1)
			ReDim matVariableStats(nInput).afStDev(nBins - 1)
			ReDim matVariableStats(nInput).afQuartileUp(nBins - 1)
			ReDim matVariableStats(nInput).afQuartileDown(nBins - 1)

			With matVariableStats(nInput)
				mabPerf(nInput) = (Not anInputTypes(nInput) = enuAIMeasurementType.enuBinary) And (Not anInputTypes(nInput) = enuAIMeasurementType.enuTrinary)

				If mabPerf(nInput) Then
					Dim nCurrentBin As Integer

					' Reads this input and the target of the key's training records, sorted by the
					' input, so consecutive records can be cut into bins.
					nRecs = GetSortedData(sUniqueID, afValues, afTargetArray, bLong, sSymbol, dStartDate, dEndDate, nIndividual, nInput + 1)

					If nRecs > 0 Then
						mnSamplesPerBin = nRecs

						' Record count at which the first bin closes: 1000 records and 10 bins
						' give 100.
						nRecordsSorted = CInt(mnSamplesPerBin / mnNumBins)

						nCurrentBin = 0
						nCount = 0
						fAverage = 0
						fAverageTarget = 0
						fCurrentMin = Single.PositiveInfinity
						fCurrentMax = Single.NegativeInfinity
						fMinInput = Single.PositiveInfinity
						fMaxInput = Single.NegativeInfinity

						' Within a bin, fAverage accumulates targets and fAverageTarget
						' accumulates input values; the latter ends in afMedian as the mean input,
						' while fCurrentMin/Max track targets and fMinInput/MaxInput track inputs.
						For nRec = 0 To nRecs - 1
							nCount += 1
							nRecordsAveraged += 1
							fTarget = afTargetArray(nRec)
							'Sum the values
							fAverage += fTarget
							fAverageTarget += afValues(nRec)
							fCurrentMin = Math.Min(fCurrentMin, fTarget)
							fCurrentMax = Math.Max(fCurrentMax, fTarget)
							fMinInput = Math.Min(fMinInput, afValues(nRec))
							fMaxInput = Math.Max(fMaxInput, afValues(nRec))
							'Are enough samples collected? If yes, create the bin
							If nCount >= nRecordsSorted Then
								' nCount counts records from the start of the input, so it is
								' compared with a cumulative cut. Once the cut is reached, records
								' whose input equals the last one are pulled into the same bin, so
								' equal values never straddle two bins.
								While nRec < (nRecs - 1) AndAlso (afValues(nRec + 1) = afValues(nRec))
									nRec += 1
									nCount += 1
									nRecordsAveraged += 1
									fTarget = afTargetArray(nRec)
									'Sum the values
									fAverage += fTarget
									fAverageTarget += afValues(nRec)
									fCurrentMin = Math.Min(fCurrentMin, fTarget)
									fCurrentMax = Math.Max(fCurrentMax, fTarget)
									fMinInput = Math.Min(fMinInput, afValues(nRec))
									fMaxInput = Math.Max(fMaxInput, afValues(nRec))
								End While

								'Calculate the average
								.anSamples(nCurrentBin) = nRecordsAveraged
								.afBinLow(nCurrentBin) = fMinInput
								.afBinHigh(nCurrentBin) = fMaxInput
								.afAvg(nCurrentBin) = fAverage / nRecordsAveraged
								.afMedian(nCurrentBin) = fAverageTarget / nRecordsAveraged
								.afMin(nCurrentBin) = fCurrentMin
								.afMax(nCurrentBin) = fCurrentMax

								nCurrentBin += 1

								'Start a new bin
								fAverage = 0
								fAverageTarget = 0
								nRecordsAveraged = 0
								fCurrentMin = Single.PositiveInfinity
								fCurrentMax = Single.NegativeInfinity
								fMinInput = Single.PositiveInfinity
								fMaxInput = Single.NegativeInfinity
								'This is here in case there are too many values in one bin and the remaining records cannot be divided in equal groups
								nRecordsSorted = 0
								' The next cut is the records already binned plus one average
								' share, capped at the total. Example: if the first bin grew to
								' 105 because of ties, the second cut is 205, so the extra records
								' do not shrink the bins that follow.
								For i = 0 To nCurrentBin - 1
									nRecordsSorted = nRecordsSorted + .anSamples(i)
								Next i

								nRecordsSorted = nRecordsSorted + CInt(mnSamplesPerBin / mnNumBins)
								If nRecordsSorted > mnSamplesPerBin Then nRecordsSorted = mnSamplesPerBin

								' At most NumBins bins are made; bins never reached keep zero
								' samples, which CalculateStatistics skips.
								If nCurrentBin = mnNumBins Then Exit For
							End If
						Next nRec
					End If

				Else

					Dim sMessage As String
					Dim nRow As Integer

					sMessage = TL("Creating Grid for " & CType(IIf(bLong, "Long", "Short"), String) & _
					 " Network (Input " & CType(nInput + 1, String) & " of " & CType(mnNumInputs, String) & ").")
					' Coded inputs: bin n collects the records whose value equals n exactly,
					' scanning the in-memory data set once per bin.
					For nBin = 0 To nBins - 1
						nCount = 0
						fAverageTarget = 0
						nRecordsAveraged = 0
						fCurrentMin = Single.PositiveInfinity
						fCurrentMax = Single.NegativeInfinity

						For nRow = 0 To lSize - 1
							If afDataSet(nRow, nInput) = nBin Then
								fTarget = afTarget(nRow)
								fCurrentMin = Math.Min(fCurrentMin, fTarget)
								fCurrentMax = Math.Max(fCurrentMax, fTarget)
								fAverageTarget = fAverageTarget + fTarget
								nCount += 1
							End If
							If (nRow Mod 250) = 0 Then
								RaiseEvent Message(sMessage, TL("%1%", Format(((nRow * (nBin + 1)) / (lSize * nBins)) * 100, "#.00")))
							End If
						Next nRow
						If nCount > 0 Then
							.afAvg(nBin) = CType(fAverageTarget / nCount, Single)
							.afMin(nBin) = fCurrentMin
							.afMax(nBin) = fCurrentMax
							.anSamples(nBin) = nCount
						End If

						' For coded inputs the bin's low, high and mean-input fields hold the code
						' itself, which GetSortedTargetPerBin then matches exactly.
						.afMedian(nBin) = nBin
						.afBinLow(nBin) = nBin
						.afBinHigh(nBin) = nBin
					Next nBin

				End If


				' Quit is checked after each input; an early return skips CalculateStatistics.
				goProcess.DoEvents(True)
				If mbQuit Then
					Return True
				End If
			End With
		Next nInput

		CalculateStatistics(sUniqueID, sSymbol, dStartDate, dEndDate, nIndividual, bLong)

		If mbQuit Then
			Return True
		Else
			Return False
		End If

	End Function

	''' <summary>
	''' Completes each non-empty bin by re-reading from the data table the sorted targets of
	''' training records whose input falls inside the bin's range. The standard deviation is the
	''' sample deviation around the bin mean already stored, and quartiles are picked by position in
	''' the sorted targets; bins with one record keep 0 for both. Example: 9 targets put the lower
	''' quartile at index CInt(2.25) = 2 and the upper at CInt(6.75) = 7.
	''' </summary>
	Private Sub CalculateStatistics(ByVal sUniqueID As String, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer, ByVal bLong As Boolean)
		Dim nSample As Integer
		Dim nBin As Integer
		Dim nBins As Integer

		Dim i As Integer
		Dim fAverage As Single
		Dim fSum As Single
		Dim nInput As Integer

		Dim afTargetArray() As Single
		Dim sMessage As String

		sMessage = TL("Calculating Statistics for " & CType(IIf(bLong, "Long", "Short"), String) & " Network.")
		RaiseEvent Message(sMessage, TL("%1%", Format(0, "#.00")))
		For nInput = 0 To mnNumInputs - 1
			nBins = manBins(nInput)
			With matVariableStats(nInput)
				For nBin = 0 To nBins - 1
					If .anSamples(nBin) > 0 Then
						fSum = 0
						nSample = 0
						fAverage = .afAvg(nBin)
						nSample = GetSortedTargetPerBin(sUniqueID, afTargetArray, bLong, sSymbol, dStartDate, dEndDate, nIndividual, nInput + 1, .afBinLow(nBin), .afBinHigh(nBin))

						For i = 0 To nSample - 1
							fSum += CType(Math.Pow(afTargetArray(i) - fAverage, 2), Single)
						Next i

						If nSample > 1 Then
							.afStDev(nBin) = CType(Math.Sqrt(fSum / (nSample - 1)), Single)
							.afQuartileUp(nBin) = afTargetArray(CInt(Math.Min(nSample - 1, (nSample / 4) * 3)))
							.afQuartileDown(nBin) = afTargetArray(CInt(nSample / 4))
						End If

					End If
					' Progress combines the input index and the bin index into one percentage
					' across all inputs.
					RaiseEvent Message(sMessage, TL("%1%", Format(((nInput / mnNumInputs + (nBin + 1) / (mnNumInputs * nBins))) * 100, "#.00")))
					If mbQuit Then Exit Sub
					goProcess.DoEvents(True)
				Next nBin
			End With
		Next nInput

	End Sub


	''' <summary>
	''' Returns the targets of Use = 1 rows whose input falls in [BinLow, BinHigh], sorted
	''' ascending. Equal bounds match exactly, and an infinite bound drops that side of the
	''' test.
	''' </summary>
	Private Function GetSortedTargetPerBin(ByVal sUniqueID As String, ByRef afTarget As Single(), ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer, ByVal nVariable As Integer, ByVal fBinLow As Single, ByVal fBinHigh As Single) As Integer
		Dim nNumItems As Integer
		Dim rsSortedData As DataTable
		Dim nCount As Integer
		Dim sSQL As String
		Dim sTable As String
		Dim sWhereStatement As String
		Dim oConn As CADOConnection

		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
				"Data Source=" & (msPath))

		oConn.Open()
		sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)
		sWhereStatement = AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, True)

		sSQL = "SELECT * FROM [" & sTable & "]" & sWhereStatement

		' The keyword is chosen by whether AddWhereStatement produced any clause.
		sSQL = sSQL & IIf(sWhereStatement.Length = 0, " WHERE ", " AND ") & "USE = 1"
		If fBinLow = fBinHigh Then
			sSQL = sSQL & " AND Input" & nVariable & " = " & NumericToUS(fBinHigh)
		Else
			If Not Single.IsNegativeInfinity(fBinLow) Then sSQL = sSQL & " AND Input" & nVariable & " >= " & NumericToUS(fBinLow)
			If Not Single.IsPositiveInfinity(fBinHigh) Then sSQL = sSQL & " AND Input" & nVariable & " <= " & NumericToUS(fBinHigh)
		End If

		sSQL = sSQL & " ORDER BY Target ASC"

		rsSortedData = oConn.GetDataTable(sSQL, sTable)
		If rsSortedData Is Nothing = False Then
			nNumItems = rsSortedData.Rows.Count
			ReDim afTarget(nNumItems - 1)
			For nCount = 0 To nNumItems - 1
				afTarget(nCount) = CType(rsSortedData.Rows(nCount).Item("Target"), Single)
			Next nCount

			rsSortedData.Dispose()
			rsSortedData = Nothing
		End If

		oConn.Close()
		oConn.Dispose()

		Return nNumItems

	End Function

	''' <summary>
	''' Scales the data sets in place for training. Before training (bPostTraining False) it builds
	''' the grid: each input column and the target are sorted in a copy and sampled at 101 evenly
	''' spaced ranks, the rescale flags are set, and z-score figures go into matVariableStats, which
	''' must already be sized. Every training value then passes through Rescale, as do the
	''' validation and generalization sets when they have more than one row. With bPostTraining True
	''' the existing grid and statistics are reused.
	''' </summary>
	Public Sub RescaleDataSet(ByVal nNumInputs As Integer, ByRef afDataSet As Single(,), ByRef afTarget As Single(), ByRef afDataValidation As Single(,), ByRef afTargetValidation As Single(), ByRef afDataGeneralization As Single(,), ByRef afTargetGeneralization As Single(), ByVal lSize As Long, ByVal anInputTypes As Integer(), ByVal bPostTraining As Boolean)
		Dim nInput As Integer
		Dim nRec1 As Integer
		Dim nRec2 As Integer
		Dim afDataSort As Single(,)
		Dim afTargetSort As Single()
		Dim fCurrent As Double
		Dim fSum As Double
		Dim fSum2 As Double
		Dim fStDev As Double
		Dim nRec As Integer

		If bPostTraining = False Then

			ReDim mafGrid(mnNumInputs, 100)
			ReDim mabPerf(mnNumInputs)

			afDataSort = CType(afDataSet.Clone, Single(,))
			afTargetSort = CType(afTarget.Clone, Single())

			For nInput = 0 To nNumInputs - 1

				RaiseEvent Message("Rescaling Data Samples for " & CType(IIf(True, "Long", "Short"), String) & " Network (Input " & CType(nInput + 1, String) & " of " & CType(mnNumInputs, String) & ").", " ")

				' Exchange sort over one column of the copy, quadratic in the record count.
				For nRec1 = 0 To lSize - 1
					For nRec2 = 0 To lSize - 1
						If nRec2 > nRec1 Then
							If afDataSort(nRec1, nInput) > afDataSort(nRec2, nInput) Then
								fCurrent = afDataSort(nRec2, nInput)
								afDataSort(nRec2, nInput) = afDataSort(nRec1, nInput)
								afDataSort(nRec1, nInput) = CType(fCurrent, Single)
							End If
						End If
					Next nRec2
				Next nRec1

				For nRec1 = 0 To 100
					' The rank for grid point k is k/100 × lSize, capped at the last row. Example:
					' lSize 250 puts point 40 at sorted row 100 and point 100 at row 249.
					mafGrid(nInput, nRec1) = afDataSort(CType(Math.Min(nRec1 / 100.0# * lSize, lSize - 1), Integer), nInput)
				Next nRec1

				mabPerf(nInput) = (Not anInputTypes(nInput) = enuAIMeasurementType.enuBinary) And (Not anInputTypes(nInput) = enuAIMeasurementType.enuTrinary)
			Next nInput

			RaiseEvent Message("Rescaling Data Samples for " & CType(IIf(True, "Long", "Short"), String) & " Network (Target).", " ")
			For nRec1 = 0 To lSize - 1
				For nRec2 = 0 To lSize - 1
					If nRec2 > nRec1 Then
						If afTargetSort(nRec1) > afTargetSort(nRec2) Then
							fCurrent = afTargetSort(nRec2)
							afTargetSort(nRec2) = afTargetSort(nRec1)
							afTargetSort(nRec1) = CType(fCurrent, Single)
						End If
					End If
				Next nRec2
			Next nRec1

			For nRec1 = 0 To 100
				mafGrid(nNumInputs, nRec1) = afTargetSort(CType(Math.Min(nRec1 / 100.0# * lSize, lSize - 1), Integer))
			Next nRec1

			' The target is always flagged for rescaling.
			mabPerf(nNumInputs) = True

			' Z-score figures use the sample deviation of the unscaled data; the target's figures
			' go into slot nNumInputs.
			If mnRescaleMethod = enuRescaleMethod.enuZScore Then
				For nInput = 0 To nNumInputs - 1
					fSum = 0
					fSum2 = 0
					fStDev = 0

					For nRec = 0 To lSize - 1
						fSum += afDataSet(nRec, nInput)
					Next nRec
					If lSize > 0 Then fSum = fSum / lSize

					For nRec = 0 To lSize - 1
						fSum2 += Math.Pow(afDataSet(nRec, nInput) - fSum, 2)
					Next nRec
					If (lSize > 1) Then fStDev = Math.Sqrt(fSum2 / (lSize - 1))

					matVariableStats(nInput).dAverage = fSum

					matVariableStats(nInput).dStandardDeviation = fStDev
				Next nInput

				fSum = 0
				fSum2 = 0
				fStDev = 0

				For nRec = 0 To lSize - 1
					fSum += afTarget(nRec)
				Next nRec
				If lSize > 0 Then fSum = fSum / lSize

				For nRec = 0 To lSize - 1
					fSum2 += Math.Pow(afTarget(nRec) - fSum, 2)
				Next nRec
				If (lSize > 1) Then fStDev = Math.Sqrt(fSum2 / (lSize - 1))

				matVariableStats(nNumInputs).dAverage = fSum

				matVariableStats(nNumInputs).dStandardDeviation = fStDev
			End If

		End If

		' In-place rescaling uses the grid just built, or the one already loaded when
		' bPostTraining is True.
		For nRec = 0 To lSize - 1
			For nInput = 0 To nNumInputs - 1
				afDataSet(nRec, nInput) = Rescale(afDataSet(nRec, nInput), nInput)
			Next nInput
			afTarget(nRec) = Rescale(afTarget(nRec), nNumInputs)
		Next nRec

		' UBound > 0 requires at least two rows, so a one-row held-out set is left unscaled.
		If mbValidation = True AndAlso afDataValidation Is Nothing = False AndAlso UBound(afDataValidation, 1) > 0 Then
			For nRec = 0 To UBound(afDataValidation, 1)
				For nInput = 0 To nNumInputs - 1
					afDataValidation(nRec, nInput) = Rescale(afDataValidation(nRec, nInput), nInput)
				Next nInput
				afTargetValidation(nRec) = Rescale(afTargetValidation(nRec), nNumInputs)
			Next nRec
		End If

		If mbGeneralization = True AndAlso afDataGeneralization Is Nothing = False AndAlso UBound(afDataGeneralization, 1) > 0 Then
			For nRec = 0 To UBound(afDataGeneralization, 1)
				For nInput = 0 To nNumInputs - 1
					afDataGeneralization(nRec, nInput) = Rescale(afDataGeneralization(nRec, nInput), nInput)
				Next nInput
				afTargetGeneralization(nRec) = Rescale(afTargetGeneralization(nRec), nNumInputs)
			Next nRec
		End If

	End Sub

	''' <summary>
	''' Counts the records of the key's date range in the side's data table by fetching them; 0 when
	''' the table is missing or nothing comes back.
	''' </summary>
	Public Function GetDataSetSize(ByVal sUniqueID As String, ByRef bLong As Boolean, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date) As Integer
		Dim lRowCount As Integer
		Dim bDataTable As Boolean
		Dim sSQL As String
		Dim sTable As String
		Dim rsLongData As DataTable
		Dim oConn As CADOConnection

		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
				"Data Source=" & (msPath))

		oConn.Open()
		sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)
		bDataTable = oConn.TableExists(sTable)
		If bDataTable Then
			sSQL = "SELECT * FROM [" & sTable & "]" & AddWhereStatement(sSymbol, dStartDate, dEndDate, 0, True)

			rsLongData = oConn.GetDataTable(sSQL, sTable)
			If rsLongData Is Nothing Then
				lRowCount = 0
			Else
				lRowCount = rsLongData.Rows.Count

				rsLongData.Dispose()
				rsLongData = Nothing
			End If
		End If

		oConn.Close()
		oConn.Dispose()

		Return lRowCount

	End Function

	''' <summary>
	''' Builds the WHERE clause selecting one key. For network tables it matches the symbol, Date
	''' equal to dEndDate and the individual; for data tables it matches the symbol and records with
	''' Date on or after dStartDate and TargetDate before dEndDate, with no individual test. Returns
	''' an empty string when no part applies, so callers adding their own conditions test its
	''' length. Example for a network table, Dynamic on, symbol ABC: " WHERE Symbol = 'ABC' AND Date
	''' = #...#".
	''' </summary>
	Public Function AddWhereStatement(ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer, ByVal bDataTable As Boolean) As String
		Dim sWhereStatement As String

		sWhereStatement = ""

		If mbGlobal = False Then
			sWhereStatement = sWhereStatement & " WHERE Symbol = '" & SQLFixup(sSymbol) & "'"
		End If
		If mbDynamic Then
			' The date part opens the clause only when no symbol part came before it.
			sWhereStatement = sWhereStatement & IIf(mbGlobal, " WHERE ", " AND ")
			If bDataTable Then
				sWhereStatement = sWhereStatement & "Date >= #" & DateFormatToUS(dStartDate) & "# AND TargetDate < #" & DateFormatToUS(dEndDate) & "#"
			Else
				sWhereStatement = sWhereStatement & "Date = #" & DateFormatToUS(dEndDate) & "#"
			End If
		End If
		' The individual part opens the clause only when neither a symbol nor a date part came
		' first.
		If mbCluster And (bDataTable = False) Then
			sWhereStatement = sWhereStatement & IIf((mbDynamic = False) And mbGlobal, " WHERE ", " AND ")
			sWhereStatement = sWhereStatement & "Individual = " & CType(nIndividual, String)
		End If

		Return sWhereStatement

	End Function

	''' <summary>
	''' Loads every record of the key's date range from the side's data table, whatever its Use
	''' value, with its Rec key, symbol, date, target and Input1 to InputN. Returns the record
	''' count; when the table is missing the ByRef arrays are left as they were.
	''' </summary>
	Public Function GetDataSet(ByVal sUniqueID As String, ByVal nNumInputs As Short, ByRef afData As Single(,), ByRef afTarget As Single(), ByRef anRec As Integer(), ByRef adDates As Date(), ByRef asSymbol As String(), ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date) As Integer
		Dim nNumItems As Integer
		Dim n As Integer
		Dim sSQL As String
		Dim nInput As Integer
		Dim rsLongData As DataTable
		Dim sTable As String
		Dim oConn As CADOConnection

		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
				"Data Source=" & (msPath))

		sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)


		oConn.Open()
		If oConn.TableExists(sTable) = False Then
			nNumItems = 0
		Else
			sSQL = "SELECT * FROM [" & sTable & "]" & AddWhereStatement(sSymbol, dStartDate, dEndDate, 0, True)

			rsLongData = oConn.GetDataTable(sSQL, sTable)
			If rsLongData Is Nothing = False Then
				nNumItems = rsLongData.Rows.Count
				ReDim afData(nNumItems - 1, nNumInputs - 1)
				ReDim afTarget(nNumItems - 1)
				ReDim anRec(nNumItems - 1)
				ReDim adDates(nNumItems - 1)
				ReDim asSymbol(nNumItems - 1)
				For n = 0 To nNumItems - 1
					anRec(n) = CType(rsLongData.Rows(n).Item("Rec"), Integer)
					asSymbol(n) = CType(rsLongData.Rows(n).Item("Symbol"), String)
					adDates(n) = CType(rsLongData.Rows(n).Item("Date"), Date)
					afTarget(n) = CType(rsLongData.Rows(n).Item("Target"), Single)
					For nInput = 1 To nNumInputs
						afData(n, nInput - 1) = CType(rsLongData.Rows(n).Item("Input" & CType(nInput, String)), Single)
					Next nInput
				Next n

				rsLongData.Dispose()
				rsLongData = Nothing
			End If
		End If

		oConn.Close()
		oConn.Dispose()

		Return nNumItems

	End Function

	''' <summary>
	''' Reads one input and the target of the key's training records ordered by that input, the
	''' order CreateGrid's equal-count binning depends on. The returned count is the For loop
	''' variable, which ends equal to the row count, or 0 when no table came back.
	''' </summary>
	Private Function GetSortedData(ByVal sUniqueID As String, ByRef afData As Single(), ByRef afTarget As Single(), ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer, ByVal nVariable As Integer) As Integer
		Dim nCount As Integer
		Dim rsLong As DataTable
		Dim nNumItems As Integer
		Dim sSQL As String
		Dim sTable As String
		Dim sWhereStatement As String
		Dim oConn As CADOConnection
		Dim sMessage As String
		Dim sTarget As String
		Dim sInput As String

		oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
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
				"Data Source=" & (msPath))

		sMessage = TL("Creating Grid for " & CType(IIf(bLong, "Long", "Short"), String) & " Network (Input " & CType(nVariable, String) & " of " & CType(mnNumInputs, String) & ").")
		sInput = "Input" & nVariable
		sTarget = "Target"

		oConn.Open()
		sTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)
		sWhereStatement = AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, True)

		sSQL = "SELECT " & sInput & ", " & sTarget & " FROM [" & sTable & "]" & sWhereStatement

		sSQL = sSQL & IIf(sWhereStatement.Length = 0, " WHERE ", " AND ") & "USE = 1"
		sSQL = sSQL & " ORDER BY " & sInput & " ASC"

		rsLong = oConn.GetDataTable(sSQL, sTable)
		If rsLong Is Nothing = False Then
			nNumItems = rsLong.Rows.Count
			ReDim afData(nNumItems - 1)
			ReDim afTarget(nNumItems - 1)
			For nCount = 0 To nNumItems - 1
				afTarget(nCount) = CType(rsLong.Rows(nCount).Item(sTarget), Single)
				afData(nCount) = CType(rsLong.Rows(nCount).Item(sInput), Single)
				If (nCount Mod 250) = 0 Then RaiseEvent Message(sMessage, TL("%1%", Format(((nCount / nNumItems) * 100), "#.00")))
			Next nCount
			RaiseEvent Message(sMessage, TL("%1%", Format(GRID_POINTS, "#.00")))

			rsLong.Dispose()
			rsLong = Nothing
		End If

		oConn.Close()
		oConn.Dispose()

		Return nCount

	End Function

	''' <summary>
	''' Fills one side's output series bar by bar: bars whose signal matches the side take the next
	''' sample row in order and get the network output, and other bars get 0 on that side. Example:
	''' signals long, none, long give outputs net(row 0), 0, net(row 1). afInputs must hold at least
	''' Inputs values.
	''' </summary>
	Sub CalculatePlotOutput(ByVal bLong As Boolean, ByVal lEndRec As Integer, ByRef anSignals As Short(), ByRef afInputs As Single(), ByRef afDataSetLong As Single(,), ByRef afDataSetShort As Single(,), ByRef afOutputIndiLong As Single(), ByRef afOutputIndiShort As Single())

		Dim nSampleNum As Integer
		Dim nInput As Integer
		Dim n As Integer

		For n = 0 To lEndRec
			If anSignals(n) = CType(IIf(bLong, enuSignals.enuLong, enuSignals.enuShort), Short) Then
				For nInput = 0 To mnNumInputs - 1
					afInputs(nInput) = If(bLong, afDataSetLong(nSampleNum, nInput), afDataSetShort(nSampleNum, nInput))
				Next nInput
				If bLong Then
					afOutputIndiLong(n) = CType(RunNetwork(afInputs), Single)
				Else
					afOutputIndiShort(n) = CType(RunNetwork(afInputs), Single)
				End If
				nSampleNum += 1
			Else
				If bLong Then
					afOutputIndiLong(n) = 0
				End If
				If bLong = False Then
					afOutputIndiShort(n) = 0
				End If
			End If

		Next n

	End Sub

	''' <summary>
	''' Changing Inputs after weights, grid or statistics exist leaves those arrays at their old
	''' size; the sizing methods must run again.
	''' </summary>
	Public Property Inputs() As Short
		Get
			Return mnNumInputs
		End Get
		Set(ByVal nValue As Short)
			mnNumInputs = nValue
		End Set
	End Property

	Public Property Longs() As Integer
		Get
			Return mlNumLongs
		End Get
		Set(ByVal nValue As Integer)
			mlNumLongs = nValue
		End Set
	End Property

	Public Property Shorts() As Integer
		Get
			Return mlNumShorts
		End Get
		Set(ByVal nValue As Integer)
			mlNumShorts = nValue
		End Set
	End Property

	Public Enum enuTransferFunction
		enuHyperbolicTangent
		enuSigmoid
	End Enum

	''' <summary>
	''' Grid points trimmed from each end by linear rescaling; it must stay within 0 to GRID_POINTS
	''' so both indices fall inside the grid.
	''' </summary>
	Public Property SamplesOutOfRange() As Integer
		Get
			Return mnSamplesOutOfRange
		End Get
		Set(ByVal nValue As Integer)
			mnSamplesOutOfRange = nValue
		End Set
	End Property

	''' <summary>
	''' HiddenNeurons, HiddenNeuronsTwo and ExtraLayer fix table columns and array bounds, so they
	''' must be set before InitializeNetwork, LoadNetwork or the first save.
	''' </summary>
	Public Property HiddenNeurons() As Short
		Get
			Return mnNumHiddenNeurons
		End Get
		Set(ByVal nValue As Short)
			mnNumHiddenNeurons = nValue
		End Set
	End Property

	Public Property HiddenNeuronsTwo() As Short
		Get
			Return mnNumHiddenNeuronsTwo
		End Get
		Set(ByVal nValue As Short)
			mnNumHiddenNeuronsTwo = nValue
		End Set
	End Property

	''' <summary>
	''' Upper bound for PerformBatchTrain's epoch loop and the size of its history arrays.
	''' </summary>
	Public Property Epochs() As Integer
		Get
			Return mnNumEpochs
		End Get
		Set(ByVal nValue As Integer)
			mnNumEpochs = nValue
		End Set
	End Property

	Public Property ExtraLayer() As Boolean
		Get
			Return mbExtraLayer
		End Get
		Set(ByVal nValue As Boolean)
			mbExtraLayer = nValue
		End Set
	End Property

	''' <summary>
	''' Switching it after training changes both the forward pass and the derivative used in
	''' backpropagation.
	''' </summary>
	Public Property TransferFunction() As enuTransferFunction
		Get
			Return mnTransferFunction
		End Get
		Set(ByVal nValue As enuTransferFunction)
			mnTransferFunction = nValue
		End Set
	End Property

	Public Enum enuDynamicStepType
		enuDaily
		enuWeekly
		enuMonthly
		enuQuarterly
		enuYearly
		enuBiyearly
		' Other names of the members, as 100's score block writes them
		Day = enuDaily
		Week = enuWeekly
		Month = enuMonthly
		Quarter = enuQuarterly
		Year = enuYearly
		SemiYear = enuBiyearly
	End Enum


	Public Property MaxSamples() As Integer
		Get
			Return mnMaxSamples
		End Get
		Set(ByVal nValue As Integer)
			mnMaxSamples = nValue
		End Set
	End Property

	''' <summary>
	''' Starting rate; with Adaptive on, each weight's own rate drifts from it during BatchTrain.
	''' </summary>
	Public Property LearningRate() As Single
		Get
			Return mfLearningRate
		End Get
		Set(ByVal nValue As Single)
			mfLearningRate = nValue
		End Set
	End Property

	Public Property Adaptive() As Boolean
		Get
			Return mbAdaptive
		End Get
		Set(ByVal nValue As Boolean)
			mbAdaptive = nValue
		End Set
	End Property

	''' <summary>
	''' Zero or a negative value turns the momentum term off.
	''' </summary>
	Public Property Momentum() As Single
		Get
			Return mfMomentum
		End Get
		Set(ByVal nValue As Single)
			mfMomentum = nValue
		End Set
	End Property

	''' <summary>
	''' Number of error standard deviations allowed for outlier records; OutlierStDev sets how many
	''' target deviations mark a record as an outlier.
	''' </summary>
	Public Property MaxError() As Single
		Get
			Return mfMaxError
		End Get
		Set(ByVal nValue As Single)
			mfMaxError = nValue
		End Set
	End Property

	Public Property OutlierStDev() As Single
		Get
			Return mfOutlierStDev
		End Get
		Set(ByVal nValue As Single)
			mfOutlierStDev = nValue
		End Set
	End Property

	Public Property WarmUp() As Integer
		Get
			Return mnWarmUp
		End Get
		Set(ByVal nValue As Integer)
			mnWarmUp = nValue
		End Set
	End Property

	''' <summary>
	''' Switches the class between a trained network and per-input bin statistics: table creation,
	''' saving, loading and CreateGrid all branch on it.
	''' </summary>
	Public Property DataMining() As Boolean
		Get
			Return mbDataMining
		End Get
		Set(ByVal nValue As Boolean)
			mbDataMining = nValue
		End Set
	End Property

	''' <summary>
	''' Passing True stops training, partitioning and binning at their next check; the flag stays
	''' set until called with False.
	''' </summary>
	Public Sub Quit(ByVal bStop As Boolean)
		mbQuit = bStop
	End Sub

	Public Property Path() As String
		Get
			Return msPath
		End Get
		Set(ByVal nValue As String)
			msPath = nValue
		End Set
	End Property

	Public Enum enuTrainFor
		enuBoth
		enuLong
		enuShort
		' Other names of the members, as 100's score block and its forms write them
		[Long] = enuLong
		[Short] = enuShort
		enuTrainLong = enuLong
	End Enum

	Public Property TrainFor() As enuTrainFor
		Get
			Return mnTrainFor
		End Get
		Set(ByVal nValue As enuTrainFor)
			mnTrainFor = nValue
		End Set
	End Property

	''' <summary>
	''' Decimals passed to Math.Round for training certainty; Math.Round accepts only 0 to 15.
	''' </summary>
	Public Property Precision() As Integer
		Get
			Return mnPrecision
		End Get
		Set(ByVal nValue As Integer)
			mnPrecision = nValue
		End Set
	End Property

	''' <summary>
	''' Validation and Generalization also decide the info table's columns, so they must match the
	''' flags under which that table was created.
	''' </summary>
	Public Property Validation() As Boolean
		Get
			Return mbValidation
		End Get
		Set(ByVal nValue As Boolean)
			mbValidation = nValue
		End Set
	End Property

	''' <summary>
	''' Percentage of the drawn samples, e.g. 10 for one record in ten.
	''' </summary>
	Public Property ValidationSamples() As Single
		Get
			Return mfValidationSamples
		End Get
		Set(ByVal nValue As Single)
			mfValidationSamples = nValue
		End Set
	End Property

	Public Property Generalization() As Boolean
		Get
			Return mbGeneralization
		End Get
		Set(ByVal nValue As Boolean)
			mbGeneralization = nValue
		End Set
	End Property

	Public Property GeneralizationSamples() As Single
		Get
			Return mfGeneralizationSamples
		End Get
		Set(ByVal nValue As Single)
			mfGeneralizationSamples = nValue
		End Set
	End Property

	Public Property Automatic() As Boolean
		Get
			Return mbAutomatic
		End Get
		Set(ByVal nValue As Boolean)
			mbAutomatic = nValue
		End Set
	End Property

	Public Property BackTest() As Boolean
		Get
			Return mbBackTest
		End Get
		Set(ByVal nValue As Boolean)
			mbBackTest = nValue
		End Set
	End Property
	Public Property BarsPriorTo() As Integer
		Get
			Return mnBarsPriorTo
		End Get
		Set(ByVal nValue As Integer)
			mnBarsPriorTo = nValue
		End Set
	End Property
	Public Property LastDate() As Date
		Get
			Return mdLastDate
		End Get
		Set(ByVal nValue As Date)
			mdLastDate = nValue
		End Set
	End Property

	''' <summary>
	''' Global, Dynamic and Cluster decide which key columns (symbol, date, individual) the tables
	''' carry and how each query filters; changing them against an existing database makes table
	''' layouts and queries disagree.
	''' </summary>
	Public Property [Global]() As Boolean
		Get
			Return mbGlobal
		End Get
		Set(ByVal nValue As Boolean)
			mbGlobal = nValue
		End Set
	End Property

	Public Property Dynamic() As Boolean
		Get
			Return mbDynamic
		End Get
		Set(ByVal nValue As Boolean)
			mbDynamic = nValue
		End Set
	End Property

	Public Property DynamicStep() As enuDynamicStepType
		Get
			Return mnDynamicStep
		End Get
		Set(ByVal nValue As enuDynamicStepType)
			mnDynamicStep = nValue
		End Set
	End Property

	Public Property Cluster() As Boolean
		Get
			Return mbCluster
		End Get
		Set(ByVal nValue As Boolean)
			mbCluster = nValue
		End Set
	End Property

	''' <summary>
	''' Makes the DataTable overload of LoadNetwork read each variable's average and deviation from
	''' the regression table.
	''' </summary>
	Public Property Discretize() As Boolean
		Get
			Return mbDiscretize
		End Get
		Set(ByVal nValue As Boolean)
			mbDiscretize = nValue
		End Set
	End Property

	''' <summary>
	''' Bin count for continuous inputs in data-mining mode.
	''' </summary>
	Public Property NumBins() As Short
		Get
			Return mnNumBins
		End Get
		Set(ByVal nValue As Short)
			mnNumBins = nValue
		End Set
	End Property

	Public Property NumIndividuals() As Integer
		Get
			Return mnNumIndividuals
		End Get
		Set(ByVal nValue As Integer)
			mnNumIndividuals = nValue
		End Set
	End Property

	Public Enum enuNetworkType
		enuSymbol
		enuDate
		enuIndividual
		' Other names of the members, as 100's score block and its forms write them
		Symbols = enuSymbol
		SymbolSpecific = enuSymbol
		Dates = enuDate
		Dynamic = enuDate
		Individuals = enuIndividual
		Cluster = enuIndividual
	End Enum

	''' <summary>
	''' None passes values through, Linear maps the trimmed grid range to 0 to 1, and ZScore
	''' standardises with the stored mean and deviation.
	''' </summary>
	Public Enum enuRescaleMethod
		enuNone
		enuLinear
		enuZScore
	End Enum

	Public Enum enuTargetType
		enuProfit
		enuAPR
		enuDirection
		enuSignalToNoise
		enuExcursion
		enuWildersRisk
		enuOmniLanguageFormula
		enuRange
		enuNetRange
		enuRangeSignChanges
		enuDirectionChanges
		enuHurstExponent
		enuTickProfit
		enuPositiveTickProfit
		' Other names of the members, as 100's score block writes them (CalculateTargetPerRecord)
		CumNetPl = enuProfit
		APR = enuAPR
		CumNetPlPositive = enuDirection
		SignalToNoiseRatio = enuSignalToNoise
		Excursion = enuExcursion
		WildersRisk = enuWildersRisk
		VBA = enuOmniLanguageFormula
		Range = enuRange
		NetRange = enuNetRange
		RangeSignChanges = enuRangeSignChanges
		DirectionChanges = enuDirectionChanges
		HurstExponent = enuHurstExponent
		Profit = enuTickProfit
		ProfitPositive = enuPositiveTickProfit
	End Enum

	Public Property RescaleMethod() As enuRescaleMethod
		Get
			Return mnRescaleMethod
		End Get
		Set(ByVal nValue As enuRescaleMethod)
			mnRescaleMethod = nValue
		End Set
	End Property

	Public Property Manual() As Boolean
		Get
			Return mbManual
		End Get
		Set(ByVal nValue As Boolean)
			mbManual = nValue
		End Set
	End Property

	''' <summary>
	''' Stores the history that SaveNetworkData writes; the arrays are kept by reference, and index
	''' 0 is never saved.
	''' </summary>
	Public Sub SetCertainty(ByVal nLastEpoch As Integer, ByVal afCertainty As Single(), ByVal afCertaintyVal As Single(), ByVal afCertaintyGen As Single())
		mnLastEpoch = nLastEpoch
		mafCertainty = afCertainty
		mafCertaintyValidation = afCertaintyVal
		mafCertaintyGeneralization = afCertaintyGen
	End Sub

End Class
