' Trains neural networks for longs and shorts, optionally once per cluster individual and once per
' dynamic time window, while showing progress on a status bar, a settings panel and a certainty
' curve. Run walks individuals in an outer loop and windows in an inner loop. For each side it
' loads, partitions, grids and rescales the data, then hands off to RunNetwork, which does a short
' online pass, batch training and the save. Events raised by the network being trained (Message,
' OTRun, BTRun) update the display from members that Run and PrepareControls set beforehand. Stop,
' Reset and closing the form call Quit, and the shared mbQuit flag ends the loops early.
#Region "Imports"
Imports PelviLix
Imports System.Math
Imports CallaRo.modMain
Imports CallaRo.modLocalize
#End Region

Public Class frmNNRun
    Inherits CallaRo.frmBase

#Region "Member Variables"
    ''' <summary>
    ''' Network currently being trained; Run points it at the long or the short network in turn, and
    ''' because it is declared WithEvents the handlers below follow whichever object it holds.
    ''' </summary>
    Private WithEvents moNeuralNet As CNeuralNetwork
    Private WithEvents ctlFitnessCurve1 As New ctlCurvePlot

    ''' <summary>
    ''' Becomes True when CreateGrid or a training call returns True, and then ends both loops in
    ''' Run and skips the short side.
    ''' </summary>
    Private mbQuit As Boolean
    ''' <summary>
    ''' Number of epochs the last batch training ran, reset to 0 at each loop pass; it tells BTRun
    ''' how much of the long curve to draw while shorts train.
    ''' </summary>
    Private mnLastIter As Integer

    ''' <summary>
    ''' Per-epoch certainties; PrepareControls clears the long or short array to Epochs + 1 elements
    ''' at the start of each side, and RunNetwork passes them ByRef to batch training.
    ''' </summary>
    Private mafCertaintyLong() As Single
    Private mafCertaintyShort() As Single
    ''' <summary>
    ''' Validation certainties; when either is not Nothing, BTRun labels the two curves as training
    ''' and validation.
    ''' </summary>
    Private mafCertaintyValLong() As Single
    Private mafCertaintyValShort() As Single
    ''' <summary>
    ''' Side being trained, set by PrepareControls and read by the event handlers to pick labels,
    ''' counts and curves.
    ''' </summary>
    Private mbLong As Boolean
    ''' <summary>
    ''' Sample counts left after partitioning, shown as the total in the OTRun status text.
    ''' </summary>
    Private mnNumLongs As Integer
    Private WithEvents ctlNNSettings1 As New ctlNNSettings
    Private mnNumShorts As Integer

#End Region

#Region " Windows Form Designer supported methods "

    ''' <summary>
    ''' Standard initial creation of the form.
    ''' </summary>
    ''' 
    Protected Overrides Sub InitializeNSComponents()
        ctlFitnessCurve1.SetControlSize(Me.lblctlFitnessCurve1)
        ctlNNSettings1.SetControlSize(Me.lblctlNNSettings1)
    End Sub
#End Region

    ''' <summary>
    ''' Localizes the captions through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Train NN")
        Me.fraCertaintyResults.Text = TL("Certainty Results")
        Me.cmdStopNN.Text = TL("&Stop")
        Me.cmdOk.Text = TL("&OK")

    End Sub

#Region "Member Functions"

    ''' <summary>
    ''' Asks before quitting. Unlike Stop it leaves cmdStopNN enabled, so RunNetwork's save check,
    ''' which passes when training reports no quit or Stop is disabled, does not save just because
    ''' of this click.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReset.Click
        Dim sMsg As String = TL("Do you want to stop training and discard the current network?")

        If MsgBox(sMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, TL("Reset")) = _
            MsgBoxResult.Yes Then
            sbMainStatus.Panels(0).Text = TL("Wait please...")
            sbMainStatus.Panels(1).Text = TL("")
            moNeuralNet.Quit(True)
        End If
    End Sub

    ''' <summary>
    ''' On OK, quits training and disables the Stop button; RunNetwork reads a disabled Stop button
    ''' as the signal to keep and save the network even though training reports a quit.
    ''' </summary>
    Private Sub cmdStopNN_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdStopNN.Click
        Dim sMsg As String
        sMsg = TL("The training process is not over.  Do you want to stop and save the current network?")

        If MsgBox(sMsg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, TL("Stop Training")) = _
            MsgBoxResult.Ok Then
            sbMainStatus.Panels(0).Text = TL("Wait please...")
            sbMainStatus.Panels(1).Text = TL("")
            moNeuralNet.Quit(True)
            cmdStopNN.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Updates the status panels; an empty string leaves its panel as it was, so a caller can
    ''' change one panel only, as Run does with an empty second text.
    ''' </summary>
    Private Sub moNeuralNet_Message(ByVal sMessage1 As String, ByVal sMessage2 As String) Handles moNeuralNet.Message
        ' After Run or cmdOk disposes the status bar it no longer belongs to a form, so late
        ' events stop here.
        If sbMainStatus.FindForm Is Nothing Then Exit Sub

        If sMessage1.Length > 0 Then sbMainStatus.Panels(0).Text = sMessage1
        If sMessage2.Length > 0 Then sbMainStatus.Panels(1).Text = sMessage2

        ' Repaints at once so the new text appears between training steps.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Reports each online-training sample. The index arrives zero-based, so index 0 with 250 longs
    ''' shows "Sample: 1 of 250".
    ''' </summary>
    Private Sub moNeuralNet_OTRun(ByVal nOTIteration As Integer) Handles moNeuralNet.OTRun
        If sbMainStatus.FindForm Is Nothing Then Exit Sub
        sbMainStatus.Panels(0).Text = TL("Initializing Network for " & CStr(IIf(mbLong, "Longs", "Shorts")) & " - Sample: " & CStr(nOTIteration + 1) & " of " & CStr(IIf(mbLong, mnNumLongs, mnNumShorts)))
        sbMainStatus.Panels(1).Text = TL("")
    End Sub

    ''' <summary>
    ''' Wall-clock parts taken at epoch 1, used at epoch 2 to measure minutes per epoch for the
    ''' remaining-time estimate.
    ''' </summary>
    Private nStartHour As Integer
    Private nStartMinute As Integer
    Private nStartSecond As Integer
    Private nStartMillisecond As Integer
    Private fMinutesPerEpoch As Single

    ''' <summary>
    ''' Called per batch epoch with the epoch number, which also indexes afCertainty; a certainty of
    ''' 0 or below is shown as 0.
    ''' </summary>
    Private Sub moNeuralNet_BTRun(ByVal lCurrentRecord As Integer, ByVal afCertainty() As Single) Handles moNeuralNet.BTRun
        If sbMainStatus.FindForm Is Nothing Then Exit Sub

        sbMainStatus.Panels(0).Text = TL("Training Network for " & CStr(IIf(mbLong, "Longs", "Shorts")) & " - Epoch: " & CStr(lCurrentRecord) & ". Certainty: " & CStr(IIf(afCertainty(lCurrentRecord) > 0, afCertainty(lCurrentRecord), 0)) & " %.")

        If lCurrentRecord = 1 Then
            nStartHour = Now.Hour
            nStartMinute = Now.Minute
            nStartSecond = Now.Second
            nStartMillisecond = Now.Millisecond
        End If

        If lCurrentRecord = 2 Then
            ' Difference in minutes built from separate time parts. From 10:59:58.500 to
            ' 11:00:01.000 it gives 60 - 59 + (1 - 58) / 60 + (0 - 500) / 60000 = 0.0417 minutes,
            ' about 2.5 seconds.
            fMinutesPerEpoch = ((Now.Hour - nStartHour) * 60) + (Now.Minute - nStartMinute) + ((Now.Second - nStartSecond) / 60) + ((Now.Millisecond - nStartMillisecond) / 60000)
            ' Midnight makes the hour difference negative: 23:59:59 to 00:00:01 gives -1439.967,
            ' plus 1440 is 0.033 minutes.
            If fMinutesPerEpoch < 0 Then fMinutesPerEpoch += 24 * 60
        End If

        ' The curve and the estimate wait for epoch 2, once fMinutesPerEpoch is known.
        If lCurrentRecord > 1 Then
            Dim sCertainty1 As String
            Dim sCertainty2 As String
            ' Or evaluates both sides; when neither validation array is set, a single "Certainty"
            ' label is used.
            If mafCertaintyValLong IsNot Nothing Or mafCertaintyValShort IsNot Nothing Then
                sCertainty1 = TL("Training Certainty")
                sCertainty2 = TL("Validation Certainty")
            Else
                sCertainty1 = TL("Certainty")
                sCertainty2 = ""
            End If

            If mbLong Then
                ' ReDim Preserve on the local copies makes new arrays of lCurrentRecord + 1
                ' elements with the values kept, so the plot sees epochs 0 to lCurrentRecord while
                ' the members keep their full Epochs length.
                Dim afCertainty_L() As Single = mafCertaintyLong
                ReDim Preserve afCertainty_L(lCurrentRecord)
                Dim afCertaintyVal_L() As Single = mafCertaintyValLong
                ReDim Preserve afCertaintyVal_L(lCurrentRecord)
                ctlFitnessCurve1.Initialize(sCertainty1, sCertainty2, TL("Epochs"), 99, True, lCurrentRecord, Nothing, afCertaintyVal_L, afCertainty_L, 0, Nothing, Nothing, False)
            Else
                ' While shorts train, the long curves go in whole with mnLastIter as their length
                ' and the short curves with lCurrentRecord; if no long network trained in this
                ' pass, mnLastIter is 0.
                Dim afCertainty_L() As Single = mafCertaintyLong
                Dim afCertaintyVal_L() As Single = mafCertaintyValLong
                ctlFitnessCurve1.Initialize(sCertainty1, sCertainty2, TL("Epochs"), 99, True, mnLastIter, Nothing, afCertaintyVal_L, afCertainty_L, lCurrentRecord, mafCertaintyValShort, mafCertaintyShort, False)
            End If
            ctlFitnessCurve1.Refresh()

            ' Epochs left times minutes per epoch, rounded by CInt: 500 epochs at epoch 100 with
            ' 0.05 minutes each gives 20.
            Dim nRemainingTime As Integer = CInt((moNeuralNet.Epochs - lCurrentRecord) * fMinutesPerEpoch)
            sbMainStatus.Panels(1).Text = TL(CStr(nRemainingTime) & " minute" & CStr(IIf(nRemainingTime <> 1, "s", "")) & " remaining.")
        End If
    End Sub

    ''' <summary>
    ''' Disposing the status bar first makes any event still arriving skip its updates.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        sbMainStatus.Dispose()
        Me.Close()
    End Sub

    Private Sub frmNNRun_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Stops training still in progress when the form closes; Run sets moNeuralNet to Nothing
        ' at its end, so nothing is stopped after a normal finish.
        If Not moNeuralNet Is Nothing Then moNeuralNet.Quit(True)
    End Sub

    ''' <summary>
    ''' When called from the base form, this function is responsible for
    ''' running training, validation, and generalization operations.
    ''' </summary>
    ''' <param name="sUniqueID">The unique identifier.</param>
    ''' <param name="sSymbol">The symbol that is being traned, or an empty string.</param>
    ''' <param name="oLongNN">The neural network class that will be manipulated for longs.</param>
    ''' <param name="oShortNN">The neural network class that will be manipulated for shorts.</param>
    ''' <param name="bCheckConvergence">True if the network should check convergence, or false if
    ''' the training should run until the end of the epochs.</param>
    Public Sub Run(ByVal sUniqueID As String, _
        ByVal sSymbol As String, _
        ByVal atDynamicNN() As CDynamicClusterNetwork, _
        ByVal oLongNN As CNeuralNetwork, _
        ByVal oShortNN As CNeuralNetwork, _
        ByVal anLongInputTypes() As Integer, _
        ByVal anShortInputTypes() As Integer, _
        ByVal bCheckConvergence As Boolean)

        ' These arrays are reused by the long and the short passes of every loop iteration.
        Dim lNumLoadedRecords As Integer
        Dim afOutput() As Single
        Dim anTgtCluster() As Integer
        Dim adtTgtTimeStamp() As Date
        Dim astrTgtInfo() As String
        Dim afDataSet(,) As Single
        Dim afValidation(,) As Single
        Dim afGeneralization(,) As Single
        Dim afPartOutput(,) As Single
        Dim afPartTarget() As Single
        Dim afPartValidationTarget() As Single
        Dim afPartGeneralizationTarget() As Single
        Dim nIteration As Integer
        Dim nIndividual As Integer

        Dim bLongTrained As Boolean
        Dim bShortTrained As Boolean
        Dim abLongUpdated As Boolean
        Dim abLongConverged As Boolean
        Dim abShortUpdated As Boolean
        Dim abShortConverged As Boolean

        Dim dtNextStartDate As Date
        Dim dtNextEndDate As Date
        ' Default range, 1970 to today, used by networks that are not dynamic; dynamic passes
        ' overwrite it from their window, and the values carry over to later passes.
        dtNextEndDate = DateAndTime.Today
        dtNextStartDate = #1/1/1970#

        'In Data Mining, it is not possible to show the certainty curve since the training does
        'not run until the one-to-one generalization is performed.
        If oLongNN.DataMining Then
            ' Hides the certainty frame and shrinks the form by its height.
            fraCertaintyResults.Visible = False
            Me.Height -= fraCertaintyResults.Height
        End If

        'Pause the CProcess run queue, to ensure that if any timers are running in the background,
        'they are not enabled (their tick function cannot be called) and that DoEvents does not event
        'call certain functions. 
        goProcess.PauseQueue(True)

        bCheckConvergence = True

        Try

            goProcess.DoEvents(True)

            'Make sure the stop button is enabled and the cancel quit is in the correct state
            cmdStopNN.Enabled = True

            cmdReset.Enabled = True

            ' Both counts default to 1, so a plain network runs a single pass.
            Dim nDynamicIter As Integer = 1
            Dim nClusterIter As Integer = 1

            'In a Dynamic Cluster Network, variables must be updated to control the time range which
            'is trained right now.
            If oLongNN.Dynamic Then
                ' Dynamic and cluster settings are read from the long network and drive the loops
                ' for both sides.
                If Not (atDynamicNN Is Nothing) Then nDynamicIter = atDynamicNN.Length
            End If

            'In a cluster network, we will run the loading, partitioning, and completion once for each
            'independent network.
            If oLongNN.Cluster Then nClusterIter = oLongNN.NumIndividuals()

            ' A fresh object keeps moNeuralNet set, so the Quit call after the loops has an object
            ' even if neither side ran.
            moNeuralNet = New CNeuralNetwork

            For nIndividual = 0 To nClusterIter - 1

                For nIteration = 0 To nDynamicIter - 1

                    ' Cleared so the short curve shows no stale long curve from an earlier pass.
                    mnLastIter = 0

                    'Verify that there is a training data set before running the Long network:
                    If Not oLongNN Is Nothing Then
                        If oLongNN.Inputs > 0 Then
                            ' Longs are trained unless the network is set to train shorts only.
                            If oLongNN.TrainFor <> CNeuralNetwork.enuTrainFor.enuShort _
                            Then
                                moNeuralNet = oLongNN
                                If moNeuralNet.Dynamic Then
                                    ' Leaves the window loop; without windows a dynamic network
                                    ' cannot be trained.
                                    If atDynamicNN Is Nothing Then Exit For
                                    ' The long side proceeds only when LoadNetwork returns False,
                                    ' and only then does the range move to this window.
                                    bLongTrained = Not moNeuralNet.LoadNetwork(True, sUniqueID, sSymbol, _
                                        atDynamicNN(nIteration).EndDataCollection, nIndividual, anLongInputTypes, abLongUpdated, abLongConverged)

                                    If bLongTrained Then
                                        dtNextStartDate = atDynamicNN(nIteration).StartDataCollection
                                        dtNextEndDate = atDynamicNN(nIteration).EndDataCollection
                                    End If
                                Else
                                    bLongTrained = True
                                End If
                                If bLongTrained Then
                                    'Before the data is loaded, get the interface ready to display the long network settings.
                                    PrepareControls(oLongNN, oShortNN, True, nIndividual, sSymbol, dtNextStartDate, dtNextEndDate)
                                    moNeuralNet_Message("Getting Data Samples for Long Network.", "")
                                    ' Returns the number of loaded records; with none,
                                    ' partitioning and training are skipped but the settings panel
                                    ' is still terminated.
                                    lNumLoadedRecords = moNeuralNet.GetDataSet(sUniqueID, moNeuralNet.Inputs, afDataSet, afOutput, anTgtCluster, adtTgtTimeStamp, astrTgtInfo, True, sSymbol, dtNextStartDate, dtNextEndDate)

                                    If lNumLoadedRecords > 0 Then
                                        moNeuralNet.Longs = lNumLoadedRecords
                                        moNeuralNet_Message("Partitioning Data Set for Long Network.", "")
                                        ' Returns how many samples remain for training; the
                                        ' individual is passed one-based here but zero-based to
                                        ' CreateGrid and RunNetwork.
                                        mnNumLongs = moNeuralNet.PartitionDataSet(afDataSet, afOutput, anTgtCluster, astrTgtInfo, adtTgtTimeStamp, afPartOutput, afPartTarget, afValidation, afPartValidationTarget, afGeneralization, afPartGeneralizationTarget, lNumLoadedRecords, moNeuralNet.MaxSamples, sUniqueID, True, sSymbol, dtNextStartDate, dtNextEndDate, nIndividual + 1)

                                        'Find out how many samples remained in the long data set.
                                        moNeuralNet.Longs = mnNumLongs
                                        ' A True result means quit: Exit For leaves the window
                                        ' loop, and the check after it leaves the individual loop.
                                        mbQuit = moNeuralNet.CreateGrid(afPartOutput, afPartTarget, mnNumLongs, anLongInputTypes, sUniqueID, True, sSymbol, dtNextStartDate, dtNextEndDate, nIndividual)
                                        If mbQuit Then Exit For

                                        ' Data mining skips rescaling, and RunNetwork skips
                                        ' training, going straight to saving.
                                        If Not moNeuralNet.DataMining Then
                                            moNeuralNet_Message("Rescaling Data Samples for Long Network.", "")
                                            moNeuralNet.RescaleDataSet(moNeuralNet.Inputs, afPartOutput, afPartTarget, afValidation, afPartValidationTarget, afGeneralization, afPartGeneralizationTarget, mnNumLongs, anLongInputTypes, False)
                                            moNeuralNet_Message("Training Neural Network for Longs.", "")
                                        End If

                                        RunNetwork(sUniqueID, afPartOutput, afPartTarget, afValidation, afPartValidationTarget, afGeneralization, afPartGeneralizationTarget, mafCertaintyLong, mafCertaintyValLong, True, sSymbol, dtNextEndDate, nIndividual, bCheckConvergence)

                                    End If

                                    ' Closes the settings panel for this side before the other
                                    ' side prepares it again.
                                    ctlNNSettings1.Terminate()
                                End If
                            End If
                        End If
                    End If

                    If Not oShortNN Is Nothing Then
                        If oShortNN.Inputs > 0 Then
                            ' Shorts are trained unless the network is set to train longs only,
                            ' and not after the long side has set mbQuit.
                            If oShortNN.TrainFor <> CNeuralNetwork.enuTrainFor.enuLong _
                            AndAlso Not mbQuit _
                            Then
                                moNeuralNet = oShortNN
                                If moNeuralNet.Dynamic Then
                                    If atDynamicNN Is Nothing Then Exit For
                                    bShortTrained = Not moNeuralNet.LoadNetwork(False, sUniqueID, sSymbol, _
                                        atDynamicNN(nIteration).EndDataCollection, nIndividual, anShortInputTypes, abShortUpdated, abShortConverged)
                                    If bShortTrained Then
                                        dtNextStartDate = atDynamicNN(nIteration).StartDataCollection
                                        dtNextEndDate = atDynamicNN(nIteration).EndDataCollection
                                    End If
                                Else
                                    bShortTrained = True
                                End If

                                If bShortTrained Then
                                    'Before the data is loaded, get the interface ready to display the short network settings.
                                    PrepareControls(oLongNN, oShortNN, False, nIndividual, sSymbol, dtNextStartDate, dtNextEndDate)

                                    moNeuralNet_Message("Getting Data Samples for Short Network.", "")
                                    lNumLoadedRecords = moNeuralNet.GetDataSet(sUniqueID, moNeuralNet.Inputs, afDataSet, afOutput, anTgtCluster, adtTgtTimeStamp, astrTgtInfo, False, sSymbol, dtNextStartDate, dtNextEndDate)
                                    If lNumLoadedRecords > 0 Then
                                        moNeuralNet.Shorts = lNumLoadedRecords
                                        moNeuralNet_Message("Partitioning Data Set for Short Network.", "")
                                        mnNumShorts = moNeuralNet.PartitionDataSet(afDataSet, afOutput, anTgtCluster, astrTgtInfo, adtTgtTimeStamp, afPartOutput, afPartTarget, afValidation, afPartValidationTarget, afGeneralization, afPartGeneralizationTarget, lNumLoadedRecords, moNeuralNet.MaxSamples, sUniqueID, False, sSymbol, dtNextStartDate, dtNextEndDate, nIndividual + 1)

                                        'Find out how many samples were put into the short data set.
                                        moNeuralNet.Shorts = mnNumShorts
                                        mbQuit = moNeuralNet.CreateGrid(afPartOutput, afPartTarget, mnNumShorts, anShortInputTypes, sUniqueID, False, sSymbol, dtNextStartDate, dtNextEndDate, nIndividual)
                                        If mbQuit Then Exit For

                                        If Not moNeuralNet.DataMining Then
                                            moNeuralNet_Message("Rescaling Data Samples for Short Network.", "")
                                            moNeuralNet.RescaleDataSet(moNeuralNet.Inputs, afPartOutput, afPartTarget, afValidation, afPartValidationTarget, afGeneralization, afPartGeneralizationTarget, mnNumShorts, anShortInputTypes, False)
                                            moNeuralNet_Message("Training Neural Network for Shorts.", "")
                                        End If

                                        RunNetwork(sUniqueID, afPartOutput, afPartTarget, afValidation, afPartValidationTarget, afGeneralization, afPartGeneralizationTarget, mafCertaintyShort, mafCertaintyValShort, False, sSymbol, dtNextEndDate, nIndividual, bCheckConvergence)
                                    End If
                                    ctlNNSettings1.Terminate()
                                End If
                            End If
                        End If
                    End If

                    ' Stops every loop once a quit was requested on either side.
                    If mbQuit Then Exit For

                Next nIteration
                If mbQuit Then Exit For
            Next nIndividual

            moNeuralNet.Quit(False)

            cmdStopNN.Enabled = False
            cmdReset.Enabled = False
            ' Status bar is disposed so events raised during shutdown skip their updates.
            sbMainStatus.Dispose()

            ' Cleared so the FormClosed handler does not call Quit again.
            moNeuralNet = Nothing

            goProcess.DoEvents(True)

            'At the very end of training, the form should close.
            Me.Close()

        Finally

            'Resume the message queue.
            goProcess.PauseQueue(False)

        End Try

    End Sub

    ''' <summary>
    ''' Readies the display for one side: records the side, resets the settings panel and clears
    ''' that side's certainty array to Epochs + 1 zeros so each pass draws a fresh curve.
    ''' </summary>
    Private Sub PrepareControls(ByVal oLongNN As CNeuralNetwork, ByVal oShortNN As CNeuralNetwork, ByVal bLong As Boolean, ByVal nIndividual As Integer, _
        ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date)

        Dim sTitle As String

        mbLong = bLong

        ctlNNSettings1.Initialize(oLongNN,
                                  oShortNN,
                                  bLong,
                                  False,
                                  False,
                                  Nothing)
        ctlNNSettings1.Refresh()

        If bLong Then ReDim mafCertaintyLong(moNeuralNet.Epochs)
        If Not bLong Then ReDim mafCertaintyShort(moNeuralNet.Epochs)

        ' sTitle starts as Nothing, which concatenates as an empty string; symbol "ABC" for
        ' individual index 2 of a cluster gives " - Symbol: ABC - Individual: 3".
        If sSymbol IsNot Nothing Then
            If sSymbol <> String.Empty Then
                sTitle = TL(" - Symbol: " & sSymbol)
            End If
        End If
        If moNeuralNet.Cluster Then
            sTitle = TL(sTitle & " - Individual: " & CStr(nIndividual + 1))
        End If
        If moNeuralNet.Dynamic Then
            sTitle = TL(sTitle & " - End Date: " & CStr(dEndDate))
        End If
        Me.Text = TL("Train NN" & sTitle)

    End Sub

    ''' <summary>
    ''' Trains and saves the network in moNeuralNet for one side. Without data mining it runs one
    ''' online pass at a low rate, then batch training at the configured rate, recording per-epoch
    ''' certainties into the ByRef arrays.
    ''' </summary>
    Private Sub RunNetwork(ByVal sUniqueID As String, _
        ByVal afDataSet(,) As Single, ByVal afTarget() As Single, _
        ByVal afDataSetValidation(,) As Single, ByVal afTargetValidation() As Single, _
        ByVal afDataSetGeneralization(,) As Single, ByVal afTargetGeneralization() As Single, _
        ByRef afCertainty() As Single, ByRef afCertaintyVal() As Single, _
        ByVal bLong As Boolean, _
        ByVal sSymbol As String, ByVal dEndDate As Date, _
        ByVal nIndividual As Integer, _
        ByVal bCheckConvergence As Boolean)

        Dim nEpochs As Integer
        Dim fMaxLearningRate As Single
        Dim afGeneralizationCertainty() As Single
        If Not moNeuralNet.DataMining Then
            moNeuralNet.InitializeNetwork()
            ' A configured rate of 0 falls back to 0.05, while 0.2 stays 0.2.
            fMaxLearningRate = CSng(IIf(moNeuralNet.LearningRate <> 0, moNeuralNet.LearningRate, 0.05))
            mbQuit = False

            'Start with a low learning rate
            moNeuralNet.LearningRate = 0.01F
            ' A True result means quit, and the batch phase is skipped.
            mbQuit = moNeuralNet.PerformOnlineTrain(afDataSet, afTarget)
            If mbQuit = False Then
                moNeuralNet.LearningRate = fMaxLearningRate
                ' The generalization array is sized only when generalization is on; otherwise
                ' Nothing is passed.
                If moNeuralNet.Generalization Then ReDim afGeneralizationCertainty(moNeuralNet.Epochs)
                mbQuit = moNeuralNet.PerformBatchTrain(afDataSet, afTarget, afDataSetValidation, afTargetValidation, afDataSetGeneralization, afTargetGeneralization, _
                                                       afCertainty, afCertaintyVal, afGeneralizationCertainty, nEpochs, bCheckConvergence, bLong, sUniqueID, sSymbol, dEndDate, nIndividual)
                ' Recorded for BTRun, which uses it as the long curve length while shorts train.
                mnLastIter = nEpochs
            End If
        End If

        ' Saves after training that was not quit, or after the user chose Stop and save; in data
        ' mining mbQuit is still False here, so the network is always saved.
        If mbQuit = False Or cmdStopNN.Enabled = False Then
            moNeuralNet.SetCertainty(nEpochs, afCertainty, afCertaintyVal, afGeneralizationCertainty)
            moNeuralNet.SaveNetwork(bLong, sUniqueID, sSymbol, dEndDate, nIndividual)
            ' Re-enabled so the next side starts with the Stop check in its normal state.
            cmdStopNN.Enabled = True
        End If

        ' Runs on every path, whether saved or not.
        moNeuralNet.ResetNetwork()

    End Sub
#End Region

End Class
