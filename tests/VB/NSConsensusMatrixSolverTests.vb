Imports System.IO
Imports CallaRo
Imports NSConsensusMatrixSolver
Imports Xunit

' 065_NSConsensusMatrixSolver: the matrix of 100's "Consensus" block, as the block runs it: samples in the strategy
' database's <ID>_Data-L/-S tables, trained through frmMatrixRun.Run (samples drawn, inputs binned, a coefficient a bin
' evolved, saved per strategy and symbol), loaded back and run on inputs for a score (CBlockConsensus.AssignScore).
Public Class NSConsensusMatrixSolverTests
    Implements IDisposable

    Private Const ID As String = "CM"
    Private ReadOnly msPath As String = Path.Combine(Path.GetTempPath(), "NSConsensusMatrixSolverTests" & Guid.NewGuid().ToString("N") & ".otd")
    ' Two continuous inputs (any type but the binary 1 and trinary 2 codes)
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

    ' The samples table as CBlockConsensus.CreateDataTable makes it and SaveDataToTable fills it; afData(0, n) is the
    ' target of sample n, afData(1.., n) its inputs, abCondition(x, n) the condition of input x (all true if Nothing)
    Private Sub WriteSamples(ByVal bLong As Boolean, ByVal sSymbol As String, ByVal afData(,) As Single, Optional ByVal abCondition(,) As Boolean = Nothing)
        Dim sTable As String = ID & If(bLong, CMatrix.LONG_DATA_TABLE, CMatrix.SHORT_DATA_TABLE)
        Dim oConn As PelviLix.CADOConnection = Connection()
        Dim sSQL As String
        Dim nInputs As Integer = UBound(afData, 1)
        If Not oConn.TableExists(sTable) Then
            sSQL = "CREATE TABLE [" & sTable & "] ([Rec] INT NOT NULL, [Symbol] TEXT(255) NOT NULL, [Date] DATE NOT NULL, [TargetDate] DATE NOT NULL, [Target] FLOAT NOT NULL, "
            For x As Integer = 1 To nInputs
                sSQL &= "[Input" & x & "] FLOAT NOT NULL, "
            Next
            For x As Integer = 1 To nInputs
                sSQL &= "[Condition" & x & "] BIT NOT NULL, "
            Next
            oConn.ExecuteNonQuery(sSQL & "[Use] BIT NOT NULL, Primary Key ([Rec]))")
        End If
        Dim nRec As Integer = oConn.GetDataTable("SELECT * FROM [" & sTable & "]", sTable).Rows.Count
        For n As Integer = 0 To UBound(afData, 2)
            sSQL = "INSERT INTO [" & sTable & "] VALUES (" & (nRec + n + 1) & ", '" & sSymbol & "', #1/2/2024#, #1/3/2024#"
            For x As Integer = 0 To nInputs
                sSQL &= ", " & PelviLix.NumericToUS(afData(x, n))
            Next
            For x As Integer = 1 To nInputs
                sSQL &= ", " & (abCondition Is Nothing OrElse abCondition(x, n))
            Next
            oConn.ExecuteNonQuery(sSQL & ", False)")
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

    ' A matrix as 100's block sets one up for its inputs (CBlockConsensus.LoadINISettings, ctlMatrixSettings's
    ' automatic search settings), with fewer bins and iterations
    Private Function Matrix(ByVal bGlobal As Boolean, ByVal nTrainFor As CMatrix.enuTrainFor) As CMatrix
        Return New CMatrix With {.Inputs = 2, .NumBins = 5, .Population = 100, .Survivors = 5, .MutationRate = 10, .MaxSamples = 10000,
                                 .Epochs = 100, .ConvergenceStop = 50, .Global = bGlobal, .TrainFor = nTrainFor, .Path = msPath}
    End Function

    ' As CBlockConsensus.Train / TrainPerSymbol: the run form shown, then its Run
    Private Shared Sub Train(ByVal sSymbol As String, ByVal oLong As CMatrix, ByVal oShort As CMatrix, Optional ByVal anTypes() As Integer = Nothing)
        Using oRun As New frmMatrixRun
            oRun.Show()
            oRun.Run(ID, sSymbol, oLong, oShort, If(anTypes, manTypes), If(anTypes, manTypes), True)
        End Using
    End Sub

    ' As CBlockConsensus.LoadNetworksFromDB: the side's tables read once, the symbol's matrix picked from them
    Private Function LoadAsTheBlock(ByVal bLong As Boolean, ByVal sSymbol As String, ByVal bGlobal As Boolean) As CMatrix
        Dim oConn As PelviLix.CADOConnection = Connection()
        Dim dtMatrix As DataTable = Nothing, dtGrid As DataTable = Nothing, dtOutputGrid As DataTable = Nothing, dtInfo As DataTable = Nothing
        Dim adtStats() As DataTable = Nothing
        Dim oMatrix As CMatrix = Matrix(bGlobal, CMatrix.enuTrainFor.enuBoth)
        Assert.True(oMatrix.LoadDataTables(oConn, bLong, ID, dtMatrix, dtGrid, dtOutputGrid, dtInfo, adtStats))
        oConn.Close()
        Assert.True(oMatrix.LoadMatrix(dtMatrix, dtGrid, dtOutputGrid, sSymbol, manTypes))
        oMatrix.SetBinArray(manTypes)
        Return oMatrix
    End Function

    ' As CBlockConsensus.AssignScore: the consensus of the inputs whose condition holds, rescaled onto 0 to 100
    Private Shared Function Score(ByVal oMatrix As CMatrix, ByVal fInput1 As Single, ByVal fInput2 As Single) As Single
        Assert.True(oMatrix.CheckGridExistance())
        Return oMatrix.RescaleScore(oMatrix.RunFuzzyLogic({fInput1, fInput2}, {True, True}))
    End Function

    <Fact>
    Public Sub TrainedMatrixScoresHighWhereTheTargetIsHigh()
        WriteSamples(True, "MSFT", Samples(Function(a, b) a + b > 1))
        Dim oLong As CMatrix = Matrix(True, CMatrix.enuTrainFor.enuLong)

        Train(Nothing, oLong, Matrix(True, CMatrix.enuTrainFor.enuLong))

        Dim oMatrix As CMatrix = LoadAsTheBlock(True, Nothing, True)
        For Each afPoint As Single() In {New Single() {0.9, 0.8}, New Single() {0.7, 0.6}, New Single() {0.85, 0.45}}
            Assert.True(Score(oMatrix, afPoint(0), afPoint(1)) > 60, String.Join(",", afPoint))
        Next
        For Each afPoint As Single() In {New Single() {0.1, 0.2}, New Single() {0.3, 0.2}, New Single() {0.05, 0.5}}
            Assert.True(Score(oMatrix, afPoint(0), afPoint(1)) < 40, String.Join(",", afPoint))
        Next
        ' An input whose condition does not hold has no say; with none the consensus is 0
        Assert.Equal(oMatrix.RunFuzzyLogic({0.9, 0.9}, {True, False}), oMatrix.RunFuzzyLogic({0.9, 0.1}, {True, False}))
        Assert.Equal(0.0F, oMatrix.RunFuzzyLogic({0.9, 0.9}, {False, False}))

        ' Its certainty (100 less the root mean square error) per iteration is kept; only the long side was trained
        Dim nIterations As Integer = oLong.GetNoOfIterations(msPath, ID, True, Nothing)
        Dim afCertainty(nIterations) As Single
        oLong.GetInfo(msPath, ID, True, Nothing, afCertainty)
        Assert.InRange(nIterations, 2, 100)
        Assert.InRange(afCertainty(nIterations), 99.5F, 100.0F)
        Dim bLong, bShort As Boolean
        Dim oConn As PelviLix.CADOConnection = Connection()
        Assert.True(oLong.CheckMatrixExistance(oConn, ID, bLong, bShort))
        oConn.Close()
        Assert.True(bLong)
        Assert.False(bShort)
    End Sub

    <Fact>
    Public Sub LongAndShortAreTrainedSeparately()
        WriteSamples(True, "MSFT", Samples(Function(a, b) a > b))
        WriteSamples(False, "MSFT", Samples(Function(a, b) a < b))

        Train(Nothing, Matrix(True, CMatrix.enuTrainFor.enuBoth), Matrix(True, CMatrix.enuTrainFor.enuBoth))

        Dim oLong As CMatrix = LoadAsTheBlock(True, Nothing, True), oShort As CMatrix = LoadAsTheBlock(False, Nothing, True)
        Assert.True(Score(oLong, 0.9, 0.1) > 60 AndAlso Score(oLong, 0.1, 0.9) < 40)
        Assert.True(Score(oShort, 0.1, 0.9) > 60 AndAlso Score(oShort, 0.9, 0.1) < 40)
    End Sub

    ' What frmMatrixRun.Run does with one side's samples, without the form: drawn, binned and mined, then evolved
    Private Shared Sub TrainDirect(ByVal oMatrix As CMatrix, ByVal sSymbol As String, ByVal anTypes() As Integer)
        Dim afData(,) As Single = Nothing, abCondition(,) As Boolean = Nothing, afTarget() As Single = Nothing
        Dim afUsed(,) As Single = Nothing, abUsed(,) As Boolean = Nothing, afUsedTarget() As Single = Nothing
        Dim afCertainty() As Single = Nothing, nIterations As Integer
        Dim nSamples As Integer = oMatrix.GetDataSet(ID, afData, abCondition, afTarget, True, sSymbol)
        Dim nCases As Integer = oMatrix.ResizeDataSet(afData, abCondition, afTarget, afUsed, abUsed, afUsedTarget, nSamples, oMatrix.MaxSamples, ID, True)
        oMatrix.CreateGrid(afUsed, afUsedTarget, abUsed, nCases, anTypes, ID, True, sSymbol)
        Assert.False(oMatrix.PerformTraining(afUsed, abUsed, afUsedTarget, afCertainty, nIterations, True, anTypes))
        oMatrix.SetCertainty(nIterations, afCertainty)
    End Sub

    Private Shared ReadOnly mafPoints()() As Single = {New Single() {0.9, 0.8}, New Single() {0.2, 0.7}, New Single() {0.6, 0.1}, New Single() {0.15, 0.25}}

    <Fact>
    Public Sub SavedMatricesLoadBackPerSymbolWithTheSameScores()
        ' One matrix a symbol (not global), trained on opposite rules
        WriteSamples(True, "MSFT", Samples(Function(a, b) a > b))
        WriteSamples(True, "IBM", Samples(Function(a, b) a < b))
        Dim oMSFT As CMatrix = Matrix(False, CMatrix.enuTrainFor.enuLong), oIBM As CMatrix = Matrix(False, CMatrix.enuTrainFor.enuLong)
        TrainDirect(oMSFT, "MSFT", manTypes)
        TrainDirect(oIBM, "IBM", manTypes)
        Dim afMSFT() As Single = mafPoints.Select(Function(p) Score(oMSFT, p(0), p(1))).ToArray()
        Dim afIBM() As Single = mafPoints.Select(Function(p) Score(oIBM, p(0), p(1))).ToArray()
        Assert.True(afMSFT(2) > 60 AndAlso afMSFT(1) < 40 AndAlso afIBM(1) > 60 AndAlso afIBM(2) < 40)

        ' Saved under a locale that writes a decimal comma
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            oMSFT.SaveMatrix(True, ID, "MSFT", True)
            oIBM.SaveMatrix(True, ID, "IBM", True)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oCulture
        End Try

        Dim oConn As PelviLix.CADOConnection = Connection()
        Dim oMatrix As CMatrix = Matrix(False, CMatrix.enuTrainFor.enuLong)
        Dim asSymbols() As String = Nothing
        Assert.True(oMatrix.GetTrainedNets(oConn, ID, asSymbols))
        Assert.Equal({"IBM", "MSFT"}, asSymbols)
        Assert.True(oMatrix.IsTrainedSymbol(oConn, ID, "IBM"))
        Assert.False(oMatrix.IsTrainedSymbol(oConn, ID, "AAPL"))
        oConn.Close()

        ' Loaded back the way 100's block scores (its tables read once, each symbol's matrix picked from them) and the
        ' way its probe does (one symbol's rows read from the database, with the statistics that hold the grids)
        For Each sSymbol As String In {"MSFT", "IBM"}
            Dim afSaved() As Single = If(sSymbol = "MSFT", afMSFT, afIBM)
            Dim oTables As CMatrix = LoadAsTheBlock(True, sSymbol, False)
            Dim oDatabase As CMatrix = Matrix(False, CMatrix.enuTrainFor.enuLong)
            oDatabase.SetBinArray(manTypes)
            Assert.True(oDatabase.LoadMatrix(True, ID, sSymbol))
            Assert.True(oDatabase.LoadMatrixStatistics(True, ID, sSymbol))
            For n As Integer = 0 To mafPoints.Length - 1
                Assert.Equal(afSaved(n), Score(oTables, mafPoints(n)(0), mafPoints(n)(1)))
                Assert.Equal(afSaved(n), Score(oDatabase, mafPoints(n)(0), mafPoints(n)(1)))
            Next
        Next
        Assert.False(Matrix(False, CMatrix.enuTrainFor.enuLong).LoadMatrix(True, ID, "AAPL"))

        ' Deleted as 100's block resets them: samples, matrices and statistics of both sides go
        CMatrix.DeleteResults(msPath, ID, False)
        oConn = Connection()
        Assert.False(oMatrix.CheckDataExistance(oConn, ID))
        Assert.False(oMatrix.CheckMatrixExistance(oConn, ID, False, False))
        Assert.False(oMatrix.CheckStatsExistance(oConn, ID, False, False))
        oConn.Close()
    End Sub

    <Fact>
    Public Sub GridBinsInputsByEqualCountsAndCodedInputsByTheirCode()
        ' Input 1 the values 0 to 99; input 2 a binary code, its condition false on every fourth sample; the target
        ' input 1 / 10 where the code is 1, else 0
        Dim afData(2, 99) As Single, abCondition(2, 99) As Boolean
        For n As Integer = 0 To 99
            afData(1, n) = n : afData(2, n) = n Mod 2 : afData(0, n) = If(n Mod 2 = 1, n / 10.0F, 0)
            abCondition(1, n) = True : abCondition(2, n) = n Mod 4 <> 0
        Next
        WriteSamples(True, "MSFT", afData, abCondition)
        Dim oMatrix As CMatrix = Matrix(True, CMatrix.enuTrainFor.enuLong)
        Dim anTypes() As Integer = {3, 1}
        TrainDirect(oMatrix, Nothing, anTypes)

        ' Five bins of 20 samples each: (-inf, 19], (19, 39] ... (79, inf)
        Dim fLow, fHigh As Single, nBin As Integer
        For Each afCase As Single() In {New Single() {-5, 1}, New Single() {19, 1}, New Single() {19.5, 2}, New Single() {59, 3}, New Single() {79.5, 5}, New Single() {1000, 5}}
            oMatrix.GetCoefficient(0, afCase(0), fLow, fHigh, nBin)
            Assert.Equal(CInt(afCase(1)), nBin)
        Next
        oMatrix.GetCoefficient(0, 50, fLow, fHigh, nBin)
        Assert.Equal({39.0F, 59.0F}, {fLow, fHigh})
        With oMatrix.matVariableStats(0)
            Assert.Equal({20, 20, 20, 20, 20}, .anSamples)
            ' Bin 2 (inputs 20 to 39, their mean in the median's place): ten zeros and 2.1, 2.3 ... 3.9; its quartiles
            ' the 6th and 16th of them
            Assert.Equal(1.5F, .afAvg(1), 4)
            Assert.Equal({0.0F, 3.9F, 29.5F}, {.afMin(1), .afMax(1), .afMedian(1)})
            Assert.Equal({0.0F, 3.1F}, {.afQuartileDown(1), .afQuartileUp(1)})
        End With
        ' The code's bins: its samples whose condition holds, code 0 (none of them: 0, 4, 8 ... are left out) and 1
        oMatrix.GetCoefficient(1, 1, fLow, fHigh, nBin)
        Assert.Equal(2, nBin)
        With oMatrix.matVariableStats(1)
            Assert.Equal({25, 50}, .anSamples)
            Assert.Equal(0.0F, .afAvg(0))
            Assert.Equal(5.0F, .afAvg(1), 4)
        End With

        ' The output grid spans the bins' averages: the lowest rescales to 0, the highest to 100, the rest by the
        ' hundredth of that span they fall in
        Assert.Equal(0.0F, oMatrix.RescaleScore(-1))
        Assert.Equal(0.0F, oMatrix.RescaleScore(0))
        Assert.Equal(100.0F, oMatrix.RescaleScore(8.8))
        Assert.Equal(100.0F, oMatrix.RescaleScore(50))
        Assert.Equal(50.0F, oMatrix.RescaleScore(2.5))
        Assert.Equal(51.0F, oMatrix.RescaleScore(2.52))
    End Sub

    <Fact>
    Public Sub DataMiningTakesTheBinAveragesAndDrawnSamplesKeepTheirConditions()
        ' 100 samples, 50 of them drawn; input 2 a binary code whose condition holds only on the first 50 samples
        Dim afData(2, 99) As Single, abCondition(2, 99) As Boolean
        For n As Integer = 0 To 99
            afData(1, n) = n : afData(2, n) = n Mod 2 : afData(0, n) = n Mod 3
            abCondition(1, n) = True : abCondition(2, n) = n < 50
        Next
        WriteSamples(True, "MSFT", afData, abCondition)
        Dim oLong As CMatrix = Matrix(True, CMatrix.enuTrainFor.enuLong)
        oLong.DataMining = True
        oLong.MaxSamples = 50
        Dim anTypes() As Integer = {3, 1}
        Train(Nothing, oLong, Matrix(True, CMatrix.enuTrainFor.enuLong), anTypes)

        Dim oMatrix As CMatrix = Matrix(True, CMatrix.enuTrainFor.enuLong)
        oMatrix.SetBinArray(anTypes)
        Assert.True(oMatrix.LoadMatrix(True, ID, Nothing))
        Assert.True(oMatrix.LoadMatrixStatistics(True, ID, Nothing))
        ' Each code's bin counts the drawn samples with that code whose condition holds
        Dim oConn As PelviLix.CADOConnection = Connection()
        Dim dtUsed As DataTable = oConn.GetDataTable("SELECT * FROM [CM_Data-L] WHERE [Use] = True", "CM_Data-L")
        oConn.Close()
        Assert.Equal(50, dtUsed.Rows.Count)
        For nCode As Integer = 0 To 1
            Dim oRows = dtUsed.Select("Input2 = " & nCode & " AND Condition2 = True")
            Assert.Equal(oRows.Length, oMatrix.matVariableStats(1).anSamples(nCode))
            Assert.Equal(If(oRows.Length = 0, 0, oRows.Average(Function(r) CSng(r("Target")))), oMatrix.matVariableStats(1).afAvg(nCode), 4)
        Next
        ' No search: each coefficient is its bin's average target
        Dim fLow, fHigh As Single, nBin As Integer
        For nInput As Integer = 0 To 1
            For Each fValue As Single In {0, 1, 30, 99}
                Dim fCoefficient As Single = oMatrix.GetCoefficient(nInput, fValue, fLow, fHigh, nBin)
                Assert.Equal(oMatrix.matVariableStats(nInput).afAvg(nBin - 1), fCoefficient, 4)
            Next
        Next
    End Sub

    <Fact>
    Public Sub TrainingStopsWhenTheCertaintyHoldsForTheConvergenceIterations()
        ' Every target 1: every coefficient the search draws is 1, so the certainty is 100 from the first iteration on
        WriteSamples(True, "MSFT", Samples(Function(a, b) True))
        Dim oMatrix As CMatrix = Matrix(True, CMatrix.enuTrainFor.enuLong)
        oMatrix.ConvergenceStop = 10
        TrainDirect(oMatrix, Nothing, manTypes)
        oMatrix.SaveMatrix(True, ID, Nothing, True)
        Assert.Equal(11, oMatrix.GetNoOfIterations(msPath, ID, True, Nothing))
    End Sub

    ' The report window the matrix's reports open in (modal), closed once shown; its report's data and parameters
    Private Shared Function ShownReport(ByVal fnShow As Action) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing
        Dim oTimer As New Timer With {.Interval = 200}
        AddHandler oTimer.Tick, Sub()
                                    For Each oForm As Form In Application.OpenForms
                                        If TypeOf oForm Is EvmeRen.frmReport Then
                                            oTimer.Stop()
                                            oReport = CType(oForm.Controls.OfType(Of CrystalDecisions.Windows.Forms.CrystalReportViewer)().First().ReportSource, CrystalDecisions.CrystalReports.Engine.ReportDocument)
                                            oForm.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        oTimer.Start()
        fnShow()
        oTimer.Dispose()
        Return oReport
    End Function

    <Fact>
    Public Sub ReportsListTheSamplesOfTheBinsAnInputFallsIn()
        WriteSamples(True, "MSFT", Samples(Function(a, b) a > b))
        Dim oMatrix As CMatrix = Matrix(True, CMatrix.enuTrainFor.enuLong)
        TrainDirect(oMatrix, Nothing, manTypes)

        ' Both inputs at 0.3 fall in their second bin (0.15 to 0.35, inputs 0.25 and 0.35): 2 x 2 samples, one of them
        ' with the first input above the second
        Dim oReport = ShownReport(Sub() oMatrix.DisplaySampleReport(ID, {0.3, 0.3}, {True, True}, True))
        Dim dtSamples As DataTable = oReport.DataSource.Tables(0)
        Assert.Equal(4, dtSamples.Rows.Count)
        Assert.Equal(1, dtSamples.Select("Target = 1").Length)

        ' The second bin of input 2: its 20 samples (7 + 6 of them with input 1 above), and the statistics handed in
        oReport = ShownReport(Sub() oMatrix.DisplayBinReport(ID, 1, 1, "Input 2", "True", "2", 20, 0.65, 1, 0, 1, 0, 0.49, True))
        Assert.Equal(20, oReport.DataSource.Tables(0).Rows.Count)
        Assert.Equal(13, oReport.DataSource.Tables(0).Select("Target = 1").Length)
        Assert.Equal("Input 2", oReport.ParameterFields.Cast(Of CrystalDecisions.Shared.ParameterField)().First(Function(p) p.Name = "VARIABLE").CurrentValues)
    End Sub

End Class
