' Trains a long matrix and then a short matrix, one after the other, on data fetched for a given
' ID and symbol, while showing progress on a status bar and a certainty curve. Run drives the
' whole sequence: for each matrix it fetches samples, resizes them, loads statistics or mines a
' grid, then trains and saves the matrix through RunMatrix. The matrix being trained is held in
' the WithEvents field moMatrix, so its Message and Run events reach this form's handlers. The
' Stop and Reset buttons both call Quit on that matrix. RunMatrix reads whether Stop is still
' enabled to decide between saving and discarding the interrupted matrix.
Imports CallaRo.modMain
Imports CallaRo.modLocalize

Public Class frmMatrixRun
    Inherits CallaRo.frmBase

#Region "Private Properties"
    Private WithEvents moMatrix As CMatrix
    Private WithEvents ctlFitnessCurve1 As New PelviLix.ctlCurvePlot
    ''' <summary>
    ''' Wall-clock time of the Run event for iteration 1, used at iteration 2 to measure the minutes
    ''' one iteration takes.
    ''' </summary>
    Private mnHour0 As Integer
    Private mnMinute0 As Integer
    Private mnSecond0 As Integer
    Private mnMilliSecond0 As Integer
    ''' <summary>
    ''' Return value of the last PerformTraining call; when True the short matrix is not trained.
    ''' </summary>
    Private mbQuit As Boolean
    ''' <summary>
    ''' Last iteration reached by the most recent training run; the short branch passes it when
    ''' plotting the curve.
    ''' </summary>
    Private mnLastIter As Integer
    ''' <summary>
    ''' Per-iteration certainty, indexed by iteration number; PrepareControls sizes it and
    ''' PerformTraining fills it.
    ''' </summary>
    Private mafCertaintyLong() As Single
    Private mafCertaintyShort() As Single
    ''' <summary>
    ''' True while the long matrix is training; it selects the status text and which curves are
    ''' plotted.
    ''' </summary>
    Private mbLong As Boolean
    Private WithEvents ctlMatrixSettings1 As New ctlMatrixSettings
    Private mfMinuteIter As Single
#End Region

#Region "Public Methods"

#Region "Form Methods"
    ''' <summary>
    ''' Sizes the hosted plot and settings controls to the labels that mark their places on the
    ''' form.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()
        ctlFitnessCurve1.SetControlSize(lblctlFitnessCurve1)
        ctlMatrixSettings1.SetControlSize(lblctlMatrixSettings1)
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Train Consensus Matrix")
        fraCertaintyResults.Text = TL("Certainty Results")
        cmdStop.Text = TL("&Stop")
        cmdOk.Text = TL("&OK")
    End Sub
#End Region

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Quits without disabling cmdStop, so when PerformTraining returns True, RunMatrix does not
    ''' save the matrix and it is discarded.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdReset.Click
        Dim sMsg As String

        sMsg = TL("Do you want to stop training and discard the current matrix?")
        If MsgBox(sMsg, MsgBoxStyle.Critical Or MsgBoxStyle.YesNo, TL("Reset")) = MsgBoxResult.Yes Then
            sbMainStatus.Panels(0).Text = TL("Wait please...")
            sbMainStatus.Panels(1).Text = TL("")
            moMatrix.Quit(True)
        End If

    End Sub

    ''' <summary>
    ''' Disabling cmdStop here is the signal RunMatrix uses to save the matrix even though training
    ''' was interrupted.
    ''' </summary>
    Private Sub cmdStop_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdStop.Click
        Dim sMsg As String

        sMsg = TL("The training process is not over.  Do you want to stop and save the current matrix?")
        If MsgBox(sMsg, MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, TL("Stop Training")) = MsgBoxResult.Ok Then
            sbMainStatus.Panels(0).Text = TL("Wait please...")
            sbMainStatus.Panels(1).Text = TL("")
            moMatrix.Quit(True)
            cmdStop.Enabled = False
        End If
    End Sub

    Private Sub moMatrix_Message(ByVal sMessage1 As String, ByVal sMessage2 As String) Handles moMatrix.Message
        ' Exits once the status bar has been disposed (by OK or at the end of Run) and no longer
        ' belongs to a form, so late events do not update it.
        If sbMainStatus.FindForm Is Nothing Then Exit Sub


        ' Empty messages leave their panel unchanged; callers pass " " to blank panel 1 instead.
        If sMessage1.Length > 0 Then
            sbMainStatus.Panels(0).Text = sMessage1
        End If

        If sMessage2.Length > 0 Then
            sbMainStatus.Panels(1).Text = sMessage2
        End If

        Refresh()

    End Sub

    Private Sub moMatrix_Run(ByVal lCurrentRecord As Integer, ByVal afCertainty() As Single) Handles moMatrix.Run
        Dim i As Integer

        If sbMainStatus.FindForm Is Nothing Then Exit Sub

        ' Negative certainties are shown as 0; afCertainty must have an element at index
        ' lCurrentRecord.
        sbMainStatus.Panels(0).Text = TL("Training Matrix for " & IIf(mbLong, "Longs", "Shorts") & " - Iteration: " & lCurrentRecord & ". Certainty: " & IIf(afCertainty(lCurrentRecord) > 0, afCertainty(lCurrentRecord), 0) & " %.")

        If lCurrentRecord = 1 Then
            mnHour0 = Now.Hour
            mnMinute0 = Now.Minute
            mnSecond0 = Now.Second
            mnMilliSecond0 = Now.Millisecond
        End If

        If lCurrentRecord = 2 Then
            ' Minutes between iterations 1 and 2. For example, 10:59:50.500 to 11:00:05.000 gives
            ' 60 + (0-59) + (5-50)/60 + (0-500)/60000 ≈ 0.2417 minutes, about 14.5 seconds.
            mfMinuteIter = ((Now.Hour - mnHour0) * 60) + (Now.Minute - mnMinute0) + (Now.Second - mnSecond0) / 60 + (Now.Millisecond - mnMilliSecond0) / 60000
            ' An interval that spans midnight comes out negative, so a full day is added back.
            If mfMinuteIter < 0 Then mfMinuteIter += 1440
        End If

        If lCurrentRecord > 1 Then
            If mbLong Then
                ' Plots the long certainties up to the current iteration.
                ctlFitnessCurve1.Initialize(
                                            TL("Certainty"), "",
                                            TL("Iterations"), 99,
                                            True, lCurrentRecord,
                                            Nothing, Nothing,
                                            mafCertaintyLong, 0, Nothing, Nothing, False)
            Else
                ' While the short matrix trains, the long array is passed again with mnLastIter,
                ' and the short array with the current iteration.
                ctlFitnessCurve1.Initialize(
                                            TL("Certainty"), "",
                                            TL("Iterations"), 99,
                                            True, mnLastIter,
                                            Nothing, Nothing,
                                            mafCertaintyLong, lCurrentRecord, Nothing, mafCertaintyShort, False)
            End If


            ctlFitnessCurve1.Refresh()

            ' Remaining iterations times minutes per iteration. With Epochs 100 at iteration 40
            ' and 0.2417, this gives 14.5, which CInt rounds to even, so 14 minutes.
            i = CInt((moMatrix.Epochs - lCurrentRecord) * mfMinuteIter)
            sbMainStatus.Panels(1).Text = TL(i & " minute" & IIf(i = 1, "", "s") & " remaining.")
        End If

    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOk.Click
        ' Disposing the status bar first makes the event handlers exit early during and after
        ' Close.
        sbMainStatus.Dispose()
        Close()
    End Sub

    Private Sub frmMatrixRun_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Stops a matrix that is still running, for example when the window is closed
        ' mid-training. Run clears moMatrix before its own Close, so that path skips this.
        If moMatrix IsNot Nothing Then
            moMatrix.Quit(True)
        End If
    End Sub

    Public Sub Run(sUniqueID As String, ByVal sSymbol As String, ByVal oLongMatrix As CMatrix, ByVal oShortMatrix As CMatrix, ByVal anLongInputTypes() As Integer, ByVal anShortInputTypes() As Integer, ByVal bCheckConvergence As Boolean)
        Dim nLongCases As Integer
        Dim nShortCases As Integer
        Dim bMining As Boolean
        Dim afResizedDataSet(,) As Single
        Dim abResizedDataSet(,) As Boolean
        Dim afResizedTarget() As Single

        ' Data-mining runs hide the certainty frame and shrink the form by its height.
        If oLongMatrix IsNot Nothing AndAlso oLongMatrix.DataMining Then
            fraCertaintyResults.Visible = False
            Height = Height - fraCertaintyResults.Height
        End If

        ' The process queue stays paused for the whole run; Finally resumes it even if an
        ' exception is thrown.
        goProcess.PauseQueue(True)

        Try
            goProcess.DoEvents(True)
            cmdStop.Enabled = True
            cmdReset.Enabled = True

            ' This instance is replaced when either matrix is trained; otherwise it only receives
            ' the final Quit(False).
            moMatrix = New CMatrix

            If oLongMatrix IsNot Nothing Then
                If oLongMatrix.Inputs > 0 AndAlso oLongMatrix.TrainFor <> CMatrix.enuTrainFor.enuShort Then
                    Dim afLongDataSet(,) As Single
                    Dim abLongDataSet(,) As Boolean
                    Dim afLongTarget() As Single
                    Dim nLongSamples As Integer

                    oLongMatrix.SetBinArray(anLongInputTypes)
                    ' Assigning to the WithEvents field routes this matrix's Message and Run
                    ' events to this form.
                    moMatrix = oLongMatrix

                    PrepareControls(moMatrix, True, sSymbol)

                    moMatrix_Message("Getting Data Samples for Long Matrix.", " ")
                    nLongSamples = moMatrix.GetDataSet(sUniqueID, afLongDataSet, abLongDataSet, afLongTarget, True, sSymbol)

                    If nLongSamples > 0 Then
                        moMatrix_Message("Resizing Data Set for Long Matrix.", " ")
                        nLongCases = moMatrix.ResizeDataSet(afLongDataSet, abLongDataSet, afLongTarget, afResizedDataSet, abResizedDataSet, afResizedTarget, nLongSamples, moMatrix.MaxSamples, sUniqueID, True)
                        ' When statistics cannot be loaded, the grid is mined first; bMining is
                        ' then passed to SaveMatrix.
                        bMining = Not moMatrix.LoadMatrixStatistics(True, sUniqueID, sSymbol)
                        If bMining Then
                            moMatrix_Message("Data Mining for Long Matrix.", " ")
                            moMatrix.CreateGrid(afResizedDataSet, afResizedTarget, abResizedDataSet, nLongCases, anLongInputTypes, sUniqueID, True, sSymbol)
                        End If
                        moMatrix_Message("Training for Long Matrix.", " ")
                        RunMatrix(sUniqueID, afResizedDataSet, abResizedDataSet, afResizedTarget, mafCertaintyLong, True, sSymbol, bCheckConvergence, anLongInputTypes, bMining)
                    End If

                    ctlMatrixSettings1.Terminate()
                End If

            End If

            If oShortMatrix IsNot Nothing Then
                ' A long training run that returned quit prevents the short matrix from starting.
                If oShortMatrix.Inputs > 0 AndAlso oShortMatrix.TrainFor <> CMatrix.enuTrainFor.enuLong AndAlso Not mbQuit Then
                    Dim afShortDataSet(,) As Single
                    Dim abShortDataSet(,) As Boolean
                    Dim afShortTarget() As Single
                    Dim nShortSamples As Integer


                    oShortMatrix.SetBinArray(anShortInputTypes)
                    moMatrix = oShortMatrix

                    PrepareControls(moMatrix, False, sSymbol)

                    moMatrix_Message("Getting Data Samples for Short Matrix.", " ")
                    nShortSamples = moMatrix.GetDataSet(sUniqueID, afShortDataSet, abShortDataSet, afShortTarget, False, sSymbol)

                    If nShortSamples > 0 Then
                        moMatrix_Message("Resizing Data Set for Short Matrix.", " ")
                        ' The resized arrays left over from the long matrix are reused as outputs
                        ' here.
                        nShortCases = moMatrix.ResizeDataSet(afShortDataSet, abShortDataSet, afShortTarget, afResizedDataSet, abResizedDataSet, afResizedTarget, nShortSamples, moMatrix.MaxSamples, sUniqueID, False)
                        bMining = Not moMatrix.LoadMatrixStatistics(False, sUniqueID, sSymbol)
                        If bMining Then
                            moMatrix_Message("Data Mining for Short Matrix.", " ")
                            moMatrix.CreateGrid(afResizedDataSet, afResizedTarget, abResizedDataSet, nShortCases, anShortInputTypes, sUniqueID, False, sSymbol)
                        End If
                        moMatrix_Message("Training Short Matrix.", " ")
                        RunMatrix(sUniqueID, afResizedDataSet, abResizedDataSet, afResizedTarget, mafCertaintyShort, False, sSymbol, bCheckConvergence, anShortInputTypes, bMining)
                    End If

                    ctlMatrixSettings1.Terminate()
                End If

            End If

            ' Finishes normally, then clears moMatrix so FormClosed does not call Quit(True)
            ' again.
            moMatrix.Quit(False)
            cmdStop.Enabled = False
            cmdReset.Enabled = False
            sbMainStatus.Dispose()
            moMatrix = Nothing
            goProcess.DoEvents(True)
            Close()

        Finally
            goProcess.PauseQueue(False)
        End Try
    End Sub

    Private Sub PrepareControls(oMatrix As CMatrix, bLong As Boolean, sSymbol As String)
        mbLong = bLong

        ctlMatrixSettings1.Initialize(oMatrix, False, False, Nothing)

        ctlMatrixSettings1.Refresh()

        If bLong Then
            ' ReDim with upper bound Epochs gives Epochs+1 elements, so iterations 1..Epochs index
            ' the array directly.
            ReDim mafCertaintyLong(moMatrix.Epochs)
        Else
            ReDim mafCertaintyShort(moMatrix.Epochs)
        End If

        Dim sSymbolMsg As String

        ' With no symbol, sSymbolMsg stays Nothing and the title is just "Train Matrix".
        If sSymbol IsNot Nothing AndAlso sSymbol <> String.Empty Then
            sSymbolMsg = TL(" - Symbol: " & sSymbol)
        End If

        Text = TL("Train Matrix" & sSymbolMsg)
    End Sub

    Private Sub RunMatrix(sUniqueID as String, afDataSet(,) As Single, abDataSet(,) As Boolean, afTarget() As Single, ByRef afCertainty() As Single, bLong As Boolean, sSymbol As String, bCheckConvergence As Boolean, ByVal anInputTypes() As Integer, bMining As Boolean)
        Dim nLastIteration As Integer
        ' PerformTraining fills afCertainty through the ByRef parameter and reports the last
        ' iteration it reached.
        mbQuit = moMatrix.PerformTraining(afDataSet, abDataSet, afTarget, afCertainty, nLastIteration, bCheckConvergence, anInputTypes)
        mnLastIter = nLastIteration

        ' Saves when training ended without quit, or when Stop disabled cmdStop. A Reset quit
        ' leaves cmdStop enabled, so nothing is saved.
        If (Not mbQuit) Or (Not cmdStop.Enabled) Then
            moMatrix.SetCertainty(nLastIteration, afCertainty)
            moMatrix.SaveMatrix(bLong, sUniqueID, sSymbol, bMining)
            ' Re-enables Stop after a save, since the Stop button disables it.
            cmdStop.Enabled = True
        End If
        ' Reset runs whether the matrix was saved or discarded.
        moMatrix.ResetMatrix()
    End Sub
#End Region


End Class
