Imports System.IO
Imports CallaRo
Imports NSNeuralNetworkSolver
Imports Xunit

' 043_NSNeuralNetworkSolver: the network of 100's "NN Score" block, as the block runs it: samples in the strategy
' database's <ID>_Data-L table, trained through frmNNRun.Run (partition, grid, rescale, online then batch training,
' saved per strategy and symbol), loaded back and run on rescaled inputs for a score (CBlockScoring.AssignScore).
Public Class NSNeuralNetworkSolverTests
    Implements IDisposable

    Private Const ID As String = "NN"
    Private ReadOnly msPath As String = Path.Combine(Path.GetTempPath(), "NSNeuralNetworkSolverTests" & Guid.NewGuid().ToString("N") & ".otd")
    ' Two continuous inputs (098's enuAIMeasurementType)
    Private Shared ReadOnly manTypes() As Integer = {3, 3}

    Public Sub New()
        ' The platform's process status, which the host hands the libraries (CBaseLib.InitError)
        modMain.goProcess = New PelviLix.CBusy
        PelviLix.modUtility.goDBEngine().CreateDatabase(msPath, "").Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(msPath)
    End Sub

    Private Function Connection() As PelviLix.CADOConnection
        Dim oConn As New PelviLix.CADOConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & msPath)
        oConn.Open()
        Return oConn
    End Function

    ' The samples table as CBlockScoring.CreateDataTable makes it and SaveDataToTable fills it; afData(0, n) is the
    ' target of sample n, afData(1.., n) its inputs
    Private Sub WriteSamples(ByVal sSymbol As String, ByVal afData(,) As Single)
        Dim sTable As String = ID & CNeuralNetwork.LONG_DATA_TABLE
        Dim oConn As PelviLix.CADOConnection = Connection()
        Dim sSQL As String
        If Not oConn.TableExists(sTable) Then
            sSQL = "CREATE TABLE [" & sTable & "] ([Rec] INT NOT NULL, [Symbol] TEXT(255) NOT NULL, [Date] DATE NOT NULL, [TargetDate] DATE NOT NULL, [Target] FLOAT NOT NULL, "
            For x As Integer = 1 To UBound(afData, 1)
                sSQL &= "[Input" & x & "] FLOAT NOT NULL, "
            Next
            oConn.ExecuteNonQuery(sSQL & "[Use] INT NOT NULL, Primary Key ([Rec]))")
        End If
        Dim nRec As Integer = oConn.GetDataTable("SELECT * FROM [" & sTable & "]", sTable).Rows.Count
        For n As Integer = 0 To UBound(afData, 2)
            sSQL = "INSERT INTO [" & sTable & "] VALUES (" & (nRec + n + 1) & ", '" & sSymbol & "', #1/2/2024#, #1/3/2024#"
            For x As Integer = 0 To UBound(afData, 1)
                sSQL &= ", " & PelviLix.NumericToUS(afData(x, n))
            Next
            oConn.ExecuteNonQuery(sSQL & ", 0)")
        Next
        oConn.Close()
    End Sub

    ' A 10 x 10 grid of two inputs in (0, 1), its target 1 where the rule holds, else 0
    Private Shared Function Samples(ByVal fnRule As Func(Of Single, Single, Boolean)) As Single(,)
        Dim afData(2, 99) As Single
        For n As Integer = 0 To 99
            afData(1, n) = 0.05F + (n Mod 10) / 10.0F
            afData(2, n) = 0.05F + (n \ 10) / 10.0F
            afData(0, n) = If(fnRule(afData(1, n), afData(2, n)), 1, 0)
        Next
        Return afData
    End Function

    ' A network as 100's block sets one up for its inputs (CBlockScoring.LoadINISettings, ctlNNSettings's automatic
    ' settings): global, linear rescaling, 10 % of the samples outside the rescaling range
    Private Function Network(ByVal bGlobal As Boolean) As CNeuralNetwork
        Dim oNN As New CNeuralNetwork With {.Inputs = 2}
        oNN.InitializeSettings()
        oNN.Global = bGlobal
        oNN.TrainFor = CNeuralNetwork.enuTrainFor.enuLong
        oNN.SamplesOutOfRange = 10
        oNN.Epochs = 300
        oNN.Precision = 2
        oNN.NumBins = 10
        oNN.Path = msPath
        Return oNN
    End Function

    ' As CBlockScoring.TrainPerSymbol / Train: the run form shown, then its Run
    Private Sub Train(ByVal oLongNN As CNeuralNetwork, ByVal sSymbol As String)
        Using oRun As New frmNNRun
            oRun.Show()
            oRun.Run(ID, sSymbol, Nothing, oLongNN, Network(oLongNN.Global), manTypes, manTypes, True)
        End Using
    End Sub

    ' As CBlockScoring.AssignScore: each input rescaled with its grid row, the output times 100
    Private Shared Function Score(ByVal oNN As CNeuralNetwork, ByVal fInput1 As Single, ByVal fInput2 As Single) As Single
        Return CSng(oNN.RunNetwork({oNN.Rescale(fInput1, 0), oNN.Rescale(fInput2, 1), 0}) * 100)
    End Function

    <Fact>
    Public Sub TrainedNetworkScoresTheClassesApart()
        WriteSamples("MSFT", Samples(Function(a, b) a + b > 1))
        Dim oNN As CNeuralNetwork = Network(True)

        Train(oNN, Nothing)

        Dim bData, bRegression As Boolean
        Assert.True(oNN.LoadNetwork(True, ID, Nothing, Today, 0, manTypes, bData, bRegression))
        Assert.True(bData)
        ' (the weights start at random, so the points stand well away from the rule's line)
        Dim afHigh() As Single = {Score(oNN, 0.9, 0.8), Score(oNN, 0.8, 0.9), Score(oNN, 0.85, 0.85)}
        Dim afLow() As Single = {Score(oNN, 0.1, 0.2), Score(oNN, 0.2, 0.1), Score(oNN, 0.15, 0.15)}
        Assert.True(afHigh.Min() > afLow.Max(), String.Join(",", afHigh) & " / " & String.Join(",", afLow))
        Assert.True(afHigh.Average() > 50 AndAlso afLow.Average() < 50, String.Join(",", afHigh) & " / " & String.Join(",", afLow))
        ' Its certainty per epoch is kept; the last is the training set's fit (100 less the squared error in % of the
        ' squared targets)
        Dim nEpochs As Integer = oNN.GetNoOfIterations(msPath, ID, True, Nothing, Today, 0)
        Dim afCertainty(nEpochs) As Single
        oNN.GetInfo(msPath, ID, True, Nothing, Today, 0, afCertainty, Nothing)
        Assert.InRange(nEpochs, 3, 300)
        Assert.True(afCertainty(nEpochs) > 60)
    End Sub

    ' The samples as arrays: afSamples(n, x) the inputs of sample n, afTarget(n) its target
    Private Shared Sub Split(ByVal afData(,) As Single, ByRef afSamples(,) As Single, ByRef afTarget() As Single)
        ReDim afSamples(UBound(afData, 2), UBound(afData, 1) - 1), afTarget(UBound(afData, 2))
        For n As Integer = 0 To UBound(afData, 2)
            afTarget(n) = afData(0, n)
            For x As Integer = 1 To UBound(afData, 1)
                afSamples(n, x - 1) = afData(x, n)
            Next
        Next
    End Sub

    ' What frmNNRun.Run does with a network's samples: its grid and rescaling, then online training at a low
    ' learning rate and batch training to convergence (frmNNRun.RunNetwork), without the form
    Private Shared Sub TrainDirect(ByVal oNN As CNeuralNetwork, ByVal afData(,) As Single)
        Dim afSamples(,) As Single = Nothing, afTarget() As Single = Nothing, afCertainty() As Single = Nothing, nEpochs As Integer
        Split(afData, afSamples, afTarget)
        oNN.CreateGrid(afSamples, afTarget, afTarget.Length, manTypes, ID, True, Nothing, Today, Today, 0)
        oNN.RescaleDataSet(oNN.Inputs, afSamples, afTarget, Nothing, Nothing, Nothing, Nothing, afTarget.Length, manTypes, False)
        oNN.InitializeNetwork()
        Dim fLearningRate As Single = oNN.LearningRate
        oNN.LearningRate = 0.01F
        Assert.False(oNN.PerformOnlineTrain(afSamples, afTarget))
        oNN.LearningRate = fLearningRate
        Assert.False(oNN.PerformBatchTrain(afSamples, afTarget, Nothing, Nothing, Nothing, Nothing, afCertainty, Nothing, Nothing, nEpochs, True, True, ID, Nothing, Today, 0))
        oNN.SetCertainty(nEpochs, afCertainty, Nothing, Nothing)
    End Sub

    Private Shared ReadOnly mafPoints()() As Single = {New Single() {0.9, 0.8}, New Single() {0.2, 0.7}, New Single() {0.6, 0.1}, New Single() {0.15, 0.25}}

    <Fact>
    Public Sub SavedNetworksLoadBackPerSymbolWithTheSameScores()
        ' One network a symbol (not global), trained on opposite rules
        Dim oMSFT As CNeuralNetwork = Network(False), oIBM As CNeuralNetwork = Network(False)
        TrainDirect(oMSFT, Samples(Function(a, b) a > b))
        TrainDirect(oIBM, Samples(Function(a, b) a < b))
        Dim afMSFT() As Single = mafPoints.Select(Function(p) Score(oMSFT, p(0), p(1))).ToArray()
        Dim afIBM() As Single = mafPoints.Select(Function(p) Score(oIBM, p(0), p(1))).ToArray()
        Assert.True(afMSFT(2) > 60 AndAlso afMSFT(1) < 40 AndAlso afIBM(1) > 60 AndAlso afIBM(2) < 40)

        oMSFT.SaveNetwork(True, ID, "MSFT", Today, 0)
        oIBM.SaveNetwork(True, ID, "IBM", Today, 0)

        Dim oConn As PelviLix.CADOConnection = Connection()
        Dim oNN As CNeuralNetwork = Network(False)
        Dim asSymbols() As String = Nothing
        Assert.True(oNN.GetTrainedNets(oConn, ID, CNeuralNetwork.enuNetworkType.enuSymbol, asSymbols, Nothing, Nothing))
        Assert.Equal({"IBM", "MSFT"}, asSymbols)
        Assert.True(oNN.IsTrainedSymbol(oConn, ID, "IBM"))
        Assert.False(oNN.IsTrainedSymbol(oConn, ID, "AAPL"))

        ' Loaded back the way 100's block scores (its tables read once, each symbol's network picked from them) and
        ' the way its forms do (one symbol's rows read from the database)
        Dim dtWih As DataTable = Nothing, dtWhh As DataTable = Nothing, dtWho As DataTable = Nothing, dtGrid As DataTable = Nothing
        Dim dtInfo As DataTable = Nothing, adtStats() As DataTable = Nothing, dtRegression As DataTable = Nothing
        Assert.True(oNN.LoadDataTables(oConn, True, ID, dtWih, dtWhh, dtWho, dtGrid, dtInfo, adtStats, dtRegression))
        oConn.Close()
        For Each sSymbol As String In {"MSFT", "IBM"}
            Dim afSaved() As Single = If(sSymbol = "MSFT", afMSFT, afIBM)
            Dim oTables As CNeuralNetwork = Network(False), oDatabase As CNeuralNetwork = Network(False)
            Assert.True(oTables.LoadNetwork(dtWih, dtWhh, dtWho, dtGrid, adtStats, dtRegression, sSymbol, Today, 0))
            Assert.True(oDatabase.LoadNetwork(True, ID, sSymbol, Today, 0, manTypes, False, False))
            For n As Integer = 0 To mafPoints.Length - 1
                Assert.Equal(afSaved(n), Score(oTables, mafPoints(n)(0), mafPoints(n)(1)), 2)
                Assert.Equal(afSaved(n), Score(oDatabase, mafPoints(n)(0), mafPoints(n)(1)), 2)
            Next
        Next
        Assert.False(Network(False).LoadNetwork(True, ID, "AAPL", Today, 0, manTypes, False, False))

        ' Deleted as 100's block resets them: resuming drops only the samples, else the networks go too
        WriteSamples("MSFT", Samples(Function(a, b) a > b))
        CNeuralNetwork.DeleteNetwork(msPath, ID, True, True)
        Dim bData As Boolean = True
        Assert.True(Network(False).LoadNetwork(True, ID, "MSFT", Today, 0, manTypes, bData, False))
        Assert.False(bData)
        CNeuralNetwork.DeleteResults(msPath, ID, False)
        Assert.False(Network(False).LoadNetwork(True, ID, "MSFT", Today, 0, manTypes, False, False))
    End Sub

    Private Function UseCounts() As Integer()
        Dim oConn As PelviLix.CADOConnection = Connection()
        Dim anCount(3) As Integer
        For Each oRow As DataRow In oConn.GetDataTable("SELECT [Use] FROM [NN_Data-L]", "NN_Data-L").Rows
            anCount(CInt(oRow("Use"))) += 1
        Next
        oConn.Close()
        Return anCount
    End Function

    <Fact>
    Public Sub PartitionDrawsTrainingValidationAndGeneralizationSetsAndMarksTheirSamples()
        WriteSamples("MSFT", Samples(Function(a, b) a > b))
        Dim oNN As CNeuralNetwork = Network(True)
        Dim afData(,) As Single = Nothing, afTarget() As Single = Nothing, anRec() As Integer = Nothing, adDates() As Date = Nothing, asSymbols() As String = Nothing
        Dim afTrain(,) As Single = Nothing, afTrainTarget() As Single = Nothing, afVal(,) As Single = Nothing, afValTarget() As Single = Nothing
        Dim afGen(,) As Single = Nothing, afGenTarget() As Single = Nothing
        Assert.Equal(100, oNN.GetDataSet(ID, 2, afData, afTarget, anRec, adDates, asSymbols, True, Nothing, #1/1/1970#, Today))

        ' 20 % validation and 10 % generalization of 100 samples: 70 left for training, each sample in one set
        oNN.Validation = True : oNN.ValidationSamples = 20 : oNN.Generalization = True : oNN.GeneralizationSamples = 10
        Assert.Equal(70, oNN.PartitionDataSet(afData, afTarget, anRec, asSymbols, adDates, afTrain, afTrainTarget, afVal, afValTarget, afGen, afGenTarget, 100, 100, ID, True, Nothing, #1/1/1970#, Today, 1))
        Assert.Equal({0, 70, 20, 10}, UseCounts())
        Assert.Equal({70, 20, 10}, {afTrainTarget.Length, afValTarget.Length, afGenTarget.Length})
        Dim oAll As New HashSet(Of String)
        For Each oSet As Tuple(Of Single(,), Single()) In {Tuple.Create(afTrain, afTrainTarget), Tuple.Create(afVal, afValTarget), Tuple.Create(afGen, afGenTarget)}
            For n As Integer = 0 To oSet.Item2.Length - 1
                Assert.Equal(If(oSet.Item1(n, 0) > oSet.Item1(n, 1), 1.0F, 0.0F), oSet.Item2(n))
                oAll.Add(oSet.Item1(n, 0) & "," & oSet.Item1(n, 1))
            Next
        Next
        Assert.Equal(100, oAll.Count)

        ' Without holdout sets, a data set much larger than the samples asked for gives a random part of it...
        oNN.Validation = False : oNN.Generalization = False
        Assert.Equal(40, oNN.PartitionDataSet(afData, afTarget, anRec, asSymbols, adDates, afTrain, afTrainTarget, afVal, afValTarget, afGen, afGenTarget, 100, 40, ID, True, Nothing, #1/1/1970#, Today, 1))
        Assert.Equal({60, 40, 0, 0}, UseCounts())
        ' ...and one less than 5 % larger is taken whole
        Assert.Equal(100, oNN.PartitionDataSet(afData, afTarget, anRec, asSymbols, adDates, afTrain, afTrainTarget, afVal, afValTarget, afGen, afGenTarget, 100, 96, ID, True, Nothing, #1/1/1970#, Today, 1))
        Assert.Equal({0, 100, 0, 0}, UseCounts())
        Assert.Equal(100, afTrainTarget.Length)
    End Sub

    <Fact>
    Public Sub RescalingMapsTheGridRangeOntoZeroToOneAndLeavesCodedInputs()
        ' Input 1 a binary code (not rescaled), input 2 the values 0 to 99, the target twice input 2
        Dim anTypes() As Integer = {1, 3}
        Dim afData(99, 1) As Single, afTarget(99) As Single
        For n As Integer = 0 To 99
            afData(n, 0) = n Mod 2 : afData(n, 1) = 99 - n : afTarget(n) = 2 * (99 - n)
        Next
        Dim oNN As CNeuralNetwork = Network(True)
        oNN.CreateGrid(afData, afTarget, 100, anTypes, ID, True, Nothing, Today, Today, 0)
        oNN.RescaleDataSet(2, afData, afTarget, Nothing, Nothing, Nothing, Nothing, 100, anTypes, False)

        ' Linear with 10 % outside the range: the 10th percentile (10) gives 0, the 90th (90) gives 1
        For n As Integer = 0 To 99
            Assert.Equal(n Mod 2, afData(n, 0))
            Assert.Equal((99 - n - 10) / 80.0F, afData(n, 1), 5)
            Assert.Equal((2 * (99 - n) - 20) / 160.0F, afTarget(n), 5)
        Next
        Assert.Equal(50.0F, oNN.InvRescale(0.5, 1), 4)
        Assert.Equal(100.0F, oNN.InvRescale(0.5, 2), 4)
        Assert.False(oNN.IsWithinRange(5, 1, 10))
        Assert.True(oNN.IsWithinRange(50, 1, 10))
        Assert.True(oNN.IsWithinRange(5, 0, 10))

        ' Z scores: input 2's mean 49.5 and sample deviation 29.01
        For n As Integer = 0 To 99
            afData(n, 1) = n : afTarget(n) = 2 * n
        Next
        oNN.RescaleMethod = CNeuralNetwork.enuRescaleMethod.enuZScore
        oNN.RescaleDataSet(2, afData, afTarget, Nothing, Nothing, Nothing, Nothing, 100, anTypes, False)
        Assert.Equal(0.0F, afData(49, 1) + afData(50, 1), 5)
        Assert.Equal((99 - 49.5F) / 29.0115F, afData(99, 1), 3)
        Assert.Equal(99.0F, oNN.InvRescale(afData(99, 1), 1), 3)
    End Sub

    ' One weight table of the shape the network saves (ID, then the columns named), its rows the values given
    Private Shared Function Table(ByVal asColumns() As String, ParamArray aafRows()() As Double) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("ID", GetType(Integer))
        For Each sColumn As String In asColumns
            dt.Columns.Add(sColumn, If(sColumn = "Perf", GetType(Integer), GetType(Double)))
        Next
        For n As Integer = 0 To aafRows.Length - 1
            Dim oRow As DataRow = dt.Rows.Add(n)
            For x As Integer = 0 To asColumns.Length - 1
                oRow(x + 1) = aafRows(n)(Math.Min(x, aafRows(n).Length - 1))
            Next
        Next
        Return dt
    End Function

    <Fact>
    Public Sub TransferFunctionIsTheHyperbolicTangentOrTheSigmoid()
        ' One input, one hidden neuron: net = 2 x - 1, output = 1.5 f(net) + 0.25; no rescaling (Perf 0)
        Dim asGrid() As String = {"Perf"}.Concat(Enumerable.Range(0, CNeuralNetwork.GRID_POINTS + 1).Select(Function(n) "Bound" & n)).ToArray()
        Dim dtWih As DataTable = Table({"H1"}, {2}, {-1}), dtWho As DataTable = Table({"OUT"}, {1.5}, {0.25})
        Dim dtGrid As DataTable = Table(asGrid, {0, 0}, {0, 0})
        For Each nFunction As CNeuralNetwork.enuTransferFunction In {CNeuralNetwork.enuTransferFunction.enuHyperbolicTangent, CNeuralNetwork.enuTransferFunction.enuSigmoid}
            Dim oNN As New CNeuralNetwork With {.Inputs = 1, .HiddenNeurons = 1, .Global = True, .TransferFunction = nFunction}
            Assert.True(oNN.LoadNetwork(dtWih, Nothing, dtWho, dtGrid, Nothing, Nothing, Nothing, Today, 0))
            Assert.Equal(0.25 + 1.5 * If(nFunction = CNeuralNetwork.enuTransferFunction.enuSigmoid, 1 / (1 + Math.Exp(-0.5)), Math.Tanh(0.5)), oNN.RunNetwork({0.75F, 0}), 6)
        Next

        ' Trained with the sigmoid (its own derivative in the back propagation), the network learns the rule as well
        Dim oSigmoid As CNeuralNetwork = Network(True)
        oSigmoid.TransferFunction = CNeuralNetwork.enuTransferFunction.enuSigmoid
        oSigmoid.Precision = 3
        TrainDirect(oSigmoid, Samples(Function(a, b) a > b))
        Assert.True(Score(oSigmoid, 0.6, 0.1) > 60 AndAlso Score(oSigmoid, 0.2, 0.7) < 40)
    End Sub

    <Fact>
    Public Sub PlotOutputOfTheLongsNeedsNoShortSamples()
        ' One input, one hidden neuron, the hyperbolic tangent: output = 1.5 tanh(2 x - 1) + 0.25 on each long bar, 0 elsewhere
        Dim asGrid() As String = {"Perf"}.Concat(Enumerable.Range(0, CNeuralNetwork.GRID_POINTS + 1).Select(Function(n) "Bound" & n)).ToArray()
        Dim oNN As New CNeuralNetwork With {.Inputs = 1, .HiddenNeurons = 1, .Global = True}
        Assert.True(oNN.LoadNetwork(Table({"H1"}, {2}, {-1}), Nothing, Table({"OUT"}, {1.5}, {0.25}), Table(asGrid, {0, 0}, {0, 0}), Nothing, Nothing, Nothing, Today, 0))
        Dim afOutput(2) As Single
        oNN.CalculatePlotOutput(True, 2, {CShort(enuSignals.enuSignalsLong), 0, CShort(enuSignals.enuSignalsLong)}, {0, 0}, {{0.75F}, {0.25F}}, Nothing, afOutput, Nothing)
        Assert.Equal({CSng(0.25 + 1.5 * Math.Tanh(0.5)), 0, CSng(0.25 + 1.5 * Math.Tanh(-0.5))}, afOutput)
    End Sub

    <Fact>
    Public Sub ExtraLayerBatchStepTakesEveryRecordAlike()
        ' Two inputs, two hidden layers of two neurons, fixed weights; one batch epoch over two samples gives the
        ' same network whichever sample comes first
        Dim asGrid() As String = {"Perf"}.Concat(Enumerable.Range(0, CNeuralNetwork.GRID_POINTS + 1).Select(Function(n) "Bound" & n)).ToArray()
        Dim fnTrained = Function(afData(,) As Single, afTarget() As Single) As Double
                            Dim oNN As New CNeuralNetwork With {.Inputs = 2, .HiddenNeurons = 2, .HiddenNeuronsTwo = 2, .ExtraLayer = True, .Global = True,
                                .Epochs = 1, .LearningRate = 0.5, .Adaptive = False, .Momentum = 0, .MaxError = 5, .OutlierStDev = 5}
                            oNN.InitializeNetwork()
                            Assert.True(oNN.LoadNetwork(Table({"H1", "H2"}, {0.5, -0.3}, {0.2, 0.8}, {0.1, -0.2}), Table({"H1", "H2"}, {0.7, -0.4}, {-0.6, 0.9}, {0.05, 0.1}),
                                                        Table({"OUT"}, {1.2}, {-0.8}, {0.3}), Table(asGrid, {0, 0}, {0, 0}, {0, 0}), Nothing, Nothing, Nothing, Today, 0))
                            Dim afCertainty() As Single = Nothing, nEpochs As Integer
                            Assert.False(oNN.PerformBatchTrain(afData, afTarget, Nothing, Nothing, Nothing, Nothing, afCertainty, Nothing, Nothing, nEpochs, False, True, ID, Nothing, Today, 0))
                            Return oNN.RunNetwork({0.5F, 0.5F, 0})
                        End Function
        Assert.Equal(fnTrained({{0.2F, 0.9F}, {0.8F, 0.3F}}, {1, 0}), fnTrained({{0.8F, 0.3F}, {0.2F, 0.9F}}, {0, 1}), 6)
    End Sub

    <Fact>
    Public Sub BatchTrainingStopsAtConvergenceOnlyWhereAskedTo()
        Dim afSamples(,) As Single = Nothing, afTarget() As Single = Nothing
        Split(Samples(Function(a, b) a > b), afSamples, afTarget)
        ' A learning rate of 0 leaves the weights, so the certainty stays the same from epoch to epoch
        Dim fnRun = Function(bValidation As Boolean, bCheckConvergence As Boolean) As Integer
                        Dim oNN As CNeuralNetwork = Network(True)
                        oNN.Epochs = 60 : oNN.LearningRate = 0 : oNN.Adaptive = False : oNN.Momentum = 0 : oNN.Validation = bValidation
                        Dim afData(,) As Single = CType(afSamples.Clone(), Single(,)), afTargets() As Single = CType(afTarget.Clone(), Single())
                        Dim afCertainty() As Single = Nothing, afValidation() As Single = Nothing, nEpochs As Integer
                        oNN.CreateGrid(afData, afTargets, 100, manTypes, ID, True, Nothing, Today, Today, 0)
                        oNN.RescaleDataSet(2, afData, afTargets, Nothing, Nothing, Nothing, Nothing, 100, manTypes, False)
                        oNN.InitializeNetwork()
                        Assert.False(oNN.PerformBatchTrain(afData, afTargets, afData, afTargets, Nothing, Nothing, afCertainty, afValidation, Nothing, nEpochs, bCheckConvergence, True, ID, Nothing, Today, 0))
                        Assert.Equal(afCertainty(1), afCertainty(nEpochs))
                        Return nEpochs
                    End Function
        ' Three equal certainties in a row stop it at epoch 3; without the check it runs all its epochs
        Assert.Equal(3, fnRun(False, True))
        Assert.Equal(60, fnRun(False, False))
        ' With a validation set it stops only where the validation certainty fell from 10 epochs before
        Assert.Equal(60, fnRun(True, True))
    End Sub

    <Fact>
    Public Sub DataMiningBinsTheTargetsOfEachInput()
        ' Input 1 a binary code, input 2 the values 0 to 99; the target 1 where the code is 0, 3 where it is 1
        Dim afData(2, 99) As Single
        For n As Integer = 0 To 99
            afData(1, n) = n Mod 2 : afData(2, n) = n : afData(0, n) = 1 + 2 * (n Mod 2)
        Next
        WriteSamples("MSFT", afData)
        Dim oNN As CNeuralNetwork = Network(True)
        oNN.DataMining = True
        Dim anTypes() As Integer = {1, 3}
        ' Trained and saved under a locale that writes a decimal comma
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Using oRun As New frmNNRun
                oRun.Show()
                oRun.Run(ID, Nothing, Nothing, oNN, Network(True), anTypes, anTypes, True)
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oCulture
        End Try

        Dim bData, bRegression As Boolean
        Assert.True(oNN.LoadNetwork(True, ID, Nothing, Today, 0, anTypes, bData, bRegression))
        Assert.True(bRegression)
        ' The code's two bins: their samples and average target
        With oNN.matVariableStats(0)
            Assert.Equal({50, 50}, .anSamples)
            Assert.Equal({1.0F, 3.0F}, .afAvg)
        End With
        ' Input 2 in 10 bins of 10 samples each (0 to 9, 10 to 19 ...), each averaging 2, their targets 1 to 3
        With oNN.matVariableStats(1)
            Assert.Equal(Enumerable.Repeat(10, 10).ToArray(), .anSamples)
            Assert.Equal({0.0F, 9.0F, 2.0F, 1.0F, 3.0F}, {.afBinLow(0), .afBinHigh(0), .afAvg(0), .afMin(0), .afMax(0)})
            ' its deviation taken over all its 10 samples, the one at its low bound (0) too
            Assert.Equal(CSng(Math.Sqrt(10 / 9)), .afStDev(0), 5)
            Assert.Equal({90.0F, 99.0F}, {.afBinLow(9), .afBinHigh(9)})
        End With
    End Sub

End Class
