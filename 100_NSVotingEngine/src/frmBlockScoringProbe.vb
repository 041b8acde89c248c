Imports System.Data
Imports CallaRo
Imports CallaRo.modLocalize
Imports PelviLix.modAITypes
Imports NSNeuralNetworkSolver

''' <summary>
''' The NN Score block's vote probe at a bar: the signal, its score and the network's prediction
''' against the actual outcome (when the trade has one), what the target measured and how its trade
''' exited, the network's information, and each input of the signal's side with its value at the
''' bar (True/False, Long/Short/No Signal, or the number). In no folder of this part: written for
''' this project from its caller (CBlockScoring's probe), as frmBlockConsensusProbe is for the
''' Consensus block.
''' </summary>
Friend Class frmBlockScoringProbe
    Inherits CallaRo.frmBase

    Private ReadOnly picSignal As New PictureBox With {.Size = New Size(32, 32), .SizeMode = PictureBoxSizeMode.CenterImage}
    Private ReadOnly lblScore As New Label With {.AutoSize = True}
    Private ReadOnly lblPrediction As New Label With {.AutoSize = True}
    Private ReadOnly lblActual As New Label With {.AutoSize = True}
    Private ReadOnly lblActualScore As New Label With {.AutoSize = True}
    Private ReadOnly lblError As New Label With {.AutoSize = True}
    Private ReadOnly lblCalculation As New Label With {.AutoSize = True}
    Private ReadOnly lblTarget As New Label With {.AutoSize = True}
    Private ReadOnly txtInformation As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
    Private WithEvents tdbInputs As New C1.Win.C1TrueDBGrid.C1TrueDBGrid With {.Dock = DockStyle.Fill, .ReadOnly = True}
    Private ReadOnly cmdOK As New Button With {.DialogResult = DialogResult.OK}
    Private ReadOnly moLongImage As Image
    Private ReadOnly moShortImage As Image

    Friend Sub New(ByVal nSignal As enuSignals, ByVal nScore As Integer, ByVal colInputs As Collection, ByVal sInformation As String,
                   ByVal nTargetType As CNeuralNetwork.enuTargetType, ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase,
                   ByVal oProbe As PelviLix.CAIProbe, ByVal fPrediction As Single, ByVal fActualValue As Single, ByVal nActualScore As Integer)
        MyBase.New()
        Size = New Size(600, 520)
        StartPosition = FormStartPosition.CenterParent
        Dim oRes As New NSVotingEngineResource.VotingEngineResource
        moLongImage = Image.FromStream(oRes.GetType.Assembly.GetManifestResourceStream("NSVotingEngineResource.Long.ico"))
        moShortImage = Image.FromStream(oRes.GetType.Assembly.GetManifestResourceStream("NSVotingEngineResource.Short.ico"))
        picSignal.Image = If(nSignal = enuSignals.LONG, moLongImage, If(nSignal = enuSignals.SHORT, moShortImage,
                             Image.FromStream(oRes.GetType.Assembly.GetManifestResourceStream("NSVotingEngineResource.X.ico"))))

        Dim oTop As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .FlowDirection = FlowDirection.TopDown}
        oTop.Controls.AddRange(New Control() {picSignal, lblScore, lblPrediction, lblActual, lblActualScore, lblError, lblCalculation, lblTarget})
        Dim oInfo As New Panel With {.Dock = DockStyle.Top, .Height = 80}
        oInfo.Controls.Add(txtInformation)
        Controls.Add(tdbInputs)
        Controls.Add(oInfo)
        Controls.Add(oTop)
        Controls.Add(cmdOK)
        cmdOK.Dock = DockStyle.Bottom
        AcceptButton = cmdOK

        lblScore.Text = TL("Score: %1", nScore)
        lblPrediction.Text = TL("Predicted Value: %1", Math.Round(fPrediction, 5))
        ' A NaN actual value: the trade has no outcome yet
        If Single.IsNaN(fActualValue) Then
            lblActual.Text = TL("Actual Value: %1", TL("Not Available"))
            lblActualScore.Text = TL("Actual Score: %1", TL("Not Available"))
            lblError.Text = TL("Score Error: %1", TL("Not Available"))
        Else
            lblActual.Text = TL("Actual Value: %1", Math.Round(fActualValue, 5))
            lblActualScore.Text = TL("Actual Score: %1", nActualScore)
            lblError.Text = TL("Score Error: %1 %", If(nScore = 0, "-", Math.Round(Math.Abs((nActualScore - nScore) / nScore * 100), 2).ToString))
        End If
        lblCalculation.Text = TL("Calculation: %1", nTargetType.ToString)
        If oStopNBar IsNot Nothing AndAlso oStopNBar.Enabled Then
            lblTarget.Text = TL("Target: N-bars (%1)", oStopNBar.ParameterValue(0))
        ElseIf oStopNPP IsNot Nothing AndAlso oStopNPP.Enabled Then
            lblTarget.Text = TL("Target: Next Pivot Point (%1 term)", oStopNPP.Term.ToString)
        Else
            lblTarget.Text = TL("Target: Strategy's Exits")
        End If
        txtInformation.Text = sInformation
        SetupInputs(colInputs, oProbe)
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("NN Score Probe")
        cmdOK.Text = TL("&OK")
    End Sub

    ' The inputs of the probe's side, with their values at the bar
    Private Sub SetupInputs(ByVal colInputs As Collection, ByVal oProbe As PelviLix.CAIProbe)
        Dim dtInputs As New DataTable
        dtInputs.Columns.Add("Number", GetType(Integer))
        dtInputs.Columns.Add("Variable", GetType(String))
        dtInputs.Columns.Add("Symbol", GetType(String))
        dtInputs.Columns.Add("Timeframe", GetType(String))
        dtInputs.Columns.Add("Result", GetType(String))
        Dim nAI As Integer = 0
        For Each oInput As TypeInput In colInputs
            If oInput.nSignal = If(oProbe.LongSig, enuAISignalType.enuShort, enuAISignalType.enuLong) Then Continue For
            Dim sResult As String = ""
            If oProbe.AIResults IsNot Nothing AndAlso nAI < oProbe.AIResults.Count Then
                Dim fValue As Single = oProbe.AIResults(nAI).Value
                Dim nValue As Integer = If(Single.IsNaN(fValue) OrElse fValue <= Single.MinValue OrElse fValue >= Single.MaxValue, 0, CInt(fValue))
                If oProbe.AIResults(nAI).BoolOperator Then
                    sResult = If(nValue = 1, "True", "False")
                ElseIf oProbe.AIResults(nAI).SystemBased Then
                    sResult = If(nValue = 1, "Long", If(nValue = 2, "Short", "No Signal"))
                Else
                    sResult = CStr(fValue)
                End If
            End If
            dtInputs.Rows.Add(oInput.nNumber, oInput.sFormula, oInput.sSymbol,
                              If(oInput.nTimeframe = 0, "Current", "Current " & If(oInput.nTimeframe > 0, "+ ", "- ") & Math.Abs(oInput.nTimeframe)), sResult)
            nAI += 1
        Next
        tdbInputs.SetDataBinding(dtInputs, "", True)
        tdbInputs.Splits(0).DisplayColumns("Result").OwnerDraw = True
    End Sub

    Private Sub tdbInputs_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbInputs.OwnerDrawCell
        If e.Text <> "Long" AndAlso e.Text <> "Short" Then Return
        Using oBrush As New SolidBrush(e.Style.BackColor)
            e.Graphics.FillRectangle(oBrush, e.CellRect)
        End Using
        e.Graphics.DrawImage(If(e.Text = "Long", moLongImage, moShortImage), e.CellRect.Left + 2, e.CellRect.Top + 2)
        e.Handled = True
    End Sub

End Class
