Option Explicit On

Imports PelviLix.modUtilityMain
Imports PelviLix.modAITypes
Imports CallaRo.modBase
Imports System.Runtime.Serialization
Imports PelviLix
Imports PelviLix.modPortfolioGenerics
Imports PelviLix.modDBUtils
Imports PelviLix.modParallel
Imports CallaRo
Imports CALMEVIA
Imports System.IO
Imports System.Math

#Const SVC3 = False
#Const REALITY = False
#Const DEBUGGING = True
#Const GRAINLOG = False

Partial Public Class CGeneticAlgorithm: Implements ISerializable

	''' <summary>
	''' An unknown group yields mlistGroups.Count, the next free position, without adding it. The
	''' name is looked up in its SQLFixup form.
	''' </summary>
	Public Function GroupID(ByVal sGroup As String) As Integer
		sGroup = SQLFixup(sGroup)
		If Not mlistGroups.ContainsKey(sGroup) Then
			Return mlistGroups.Count
		Else
			Return mlistGroups.Values(mlistGroups.IndexOfKey(sGroup))
		End If
	End Function

	Public Function NumSymbols() As Integer
		If mlistSymbols Is Nothing Then Return 0
		Return mlistSymbols.Count
	End Function

	Public Function NumGroups() As Integer
		If mlistGroups Is Nothing Then Return 0
		Return mlistGroups.Count
	End Function

	Public Function NumAllDataFilters() As Integer
		Dim sSQL As String
		' Mode=Share Deny None lets other connections open the same database file while this one
		' is open.
		Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

			'Use it
			oConn.Open()
			sSQL = "SELECT Count(*) FROM [" & SQLFixup(msName & DATA_TABLE) & "]"

			Return CInt(oConn.ExecuteScalar(sSQL))
		End Using


	End Function

	Public Sub SaveInputStatsToServer(ByRef nRunID As Integer, bLong As Boolean, colGenes As Collection,
										adDates() As Date, nNumIterations As Integer, nNumRulesStart As Integer, nNumGenes As Integer, oDataSetAll As CGADataSet)
		Dim aInputs(-1) As TypeInput
		Dim sIteration As String
		Dim x As Integer

		Dim dStartDate As Date = #1/1/1970#
		Dim dEndDate As Date = #1/1/1970#
		Dim slistGeneNumberMapping As SortedList(Of Integer, Integer)

		Dim sTable As String
		Dim sSQL As String

		' Collection is 1-based, hence colGenes(x + 1). The array grows by one slot per item.
		For x = 0 To colGenes.Count - 1
			ReDim Preserve aInputs(aInputs.Length)
			aInputs(aInputs.Length - 1) = DirectCast(colGenes(x + 1), TypeInput)
		Next

		sTable = SQLFixup(msName & GENES_TABLE)
		' Signal 0 rows are taken for both sides, plus Signal 1 for long or Signal 2 for short.
		sSQL = "SELECT * FROM [" & sTable & "] WHERE [Signal]=0 Or [Signal]=" & If(bLong, 1, 2)
		Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
			oConn.Open()

			slistGeneNumberMapping = GetGeneMapping(oConn, bLong)
			Using dt As DataTable = oConn.GetDataTable(sSQL, sTable)
				If dt Is Nothing Then
					' With no table nothing is saved: the server upload, the local tracking stats
					' and the rule uploads are all skipped.
					Exit Sub
				End If

				' Rows are matched to aInputs by position. The query must return no more rows than
				' colGenes holds, and in the same order as its items.
				For i As Integer = 0 To dt.Rows.Count - 1
					'Load data for each input
					aInputs(i).nIterationsLong = CInt(dt.Rows(i)!IterationsLong)
					aInputs(i).nIterationsShort = CInt(dt.Rows(i)!IterationsShort)
					aInputs(i).nUsedLong = CInt(dt.Rows(i)!UsedLong)
					aInputs(i).nUsedShort = CInt(dt.Rows(i)!UsedShort)
					aInputs(i).nRemovedLong = CInt(dt.Rows(i)!RemovedLong)
					aInputs(i).nRemovedShort = CInt(dt.Rows(i)!RemovedShort)
					aInputs(i).dDeltaFitnessLong = CDbl(dt.Rows(i)!DeltaFitnessLong)
					aInputs(i).dDeltaFitnessShort = CDbl(dt.Rows(i)!DeltaFitnessShort)
					aInputs(i).dDFStDevLong = CDbl(dt.Rows(i)!StDevLong)
					aInputs(i).dDFStDevShort = CDbl(dt.Rows(i)!StDevShort)
					aInputs(i).dDeltaPPTLong = CDbl(dt.Rows(i)!DeltaPPTLong)
					aInputs(i).dDeltaPPTShort = CDbl(dt.Rows(i)!DeltaPPTShort)
					aInputs(i).dStDevPPTLong = CDbl(dt.Rows(i)!StdevPPTLong)
					aInputs(i).dStDevPPTShort = CDbl(dt.Rows(i)!StdevPPTShort)
					aInputs(i).dDeltaHRLong = CDbl(dt.Rows(i)!DeltaHRLong)
					aInputs(i).dDeltaHRShort = CDbl(dt.Rows(i)!DeltaHRShort)
					aInputs(i).dStDevHRLong = CDbl(dt.Rows(i)!StdevHRLong)
					aInputs(i).dStDevHRShort = CDbl(dt.Rows(i)!StdevHRShort)
					aInputs(i).dDeltaECLong = CDbl(dt.Rows(i)!DeltaECLong)
					aInputs(i).dDeltaECShort = CDbl(dt.Rows(i)!DeltaECShort)
					aInputs(i).dStDevECLong = CDbl(dt.Rows(i)!StdevECLong)
					aInputs(i).dStDevECShort = CDbl(dt.Rows(i)!StdevECShort)
				Next
			End Using
			oConn.Close()
		End Using

		sIteration = goVote.Period(goGlobals.MainPeriodicity, goGlobals.MainCompression).DescriptionNiceCase

		If (Not adDates Is Nothing AndAlso adDates.Count > 0) Then
			dStartDate = adDates(0)
			dEndDate = adDates(adDates.Count - 1)
		End If

		Dim nNumRules As Integer = If(matGoodRules Is Nothing, 0, matGoodRules.Length)

		'Catch these because we still want this stuff saved on our computer and we don't want a connection
		'issue to crash the GA -- this is going to be turned off at some point since my hard drive is fairly small
		'and full after a few weeks.
		Try
			CGAServer.SaveInputStatsToServer(mnAutoInputs_SaveToTable, nRunID, aInputs, bLong, IO.Path.GetFileNameWithoutExtension(msPath), sIteration, mnFitnessType.ToString(), "",
									mnConstraintMinHits, mfConstraintMinProfit, CInt(mfConstraintMinHitRate), dStartDate, dEndDate, mlistSymbols.Count,
									nNumIterations, adDates.Count, nNumRules, New CGAServer.DelegateDisplayStatus(AddressOf DisplayStatus))
		Catch ex As Exception
		End Try

		' Runs whether or not the server call above succeeded.
		Call CInputTracking.SaveTrackingStats(msPath, msName, aInputs, bLong)


		'Calculates the best rules found over time in WFO and then uploads it to the server
		Dim oRule As CChromosome
		Dim objHitsMap As List(Of Integer)

		Try
			'NOTE: Because we have to use HR >= 200 as a minimum, we could potentially have a gene coded as not in trade that has
			'	a high hitrate and so there are times where the count of hits for the set of genes that have long and short
			'	will return less than the number of hits for just long and short - this causes the string load to think that there were
			'	no hits and so it reports UTC 80 HR.  So, unfortunately, the only realy solution is to move the defect tracking into
			'	the data set class before this step - more overhead but less angst.

			'If this is a training set and we have enough symbols to be entering into a validation set, then get the best rule found over time
			'	in WFO on the given section and write to the server.  This generally takes all the rules, grabs the top 200 with at least an
			'	80% HR and then determines the best quality rule from that group, writes and uploads the best quality rule to the server.

			If mbTraining_EnableValidation AndAlso mnNumValidationDataSets >= 1 AndAlso mlistSymbols.Count >= 25 Then
				' Only rules from nNumRulesStart onward are considered. With no good rules
				' nNumRules is 0 and the loop does not run.
				For x = nNumRulesStart To nNumRules - 1

                    ' In this mode the stored rule is uploaded as it stands, with no reset or
                    ' recalculation over the full data set.
                    If mbCombineHits AndAlso mbCombineUpToExit Then
                        oRule = matGoodRules(x)
                    Else
                        ' Rules need at least 200 hits, a hit rate of 80 and one hit per 400 bars
                        ' of the full data set. With 100,000 bars the last test needs 250 hits;
                        ' below 80,000 bars the 200 floor governs.
                        If matGoodRules(x).Hits >= 200 AndAlso matGoodRules(x).HitRate >= 80 AndAlso (matGoodRules(x).Hits >= oDataSetAll.adDates.Length / 400) Then
                            ' Reset and recalculation act on a new chromosome built from the
                            ' stored rule, not on matGoodRules(x) itself.
                            oRule = New CChromosome(matGoodRules(x))
                            oRule.Reset()

                            'NOTE: If there's a strategy defect, we have to generate a new hits map and set these hits as not in trade .. the function loading strategy defect will do exactly that for the dataset
                            objHitsMap = FindHits(oRule, Nothing, mbFilterInTrade, True, oDataSetAll, nNumGenes, mbDontCare, mnConstraintMinNumActiveGenes, mnDiscretization)
                            ' Fitness is recalculated over the full date range, the same dates
                            ' reported with the upload.
                            oRule.PostAnalysisSP = dStartDate
                            oRule.PostAnalysisEP = dEndDate
                            Call CalculateFitnessByIndividual(oRule, Nothing, False, True, False, objHitsMap,
                                                oDataSetAll, nNumGenes,
                                                mnECMaxPositions, True, adDates(0), adDates(adDates.Length - 1))

                        Else
                            oRule = Nothing
                        End If
                    End If

                    ' The hit, hit-rate and per-bar tests all use the recalculated values.
                    If Not oRule Is Nothing AndAlso oRule.Hits >= 200 AndAlso oRule.HitRate >= 80 AndAlso ( _
                                oRule.Hits >= oDataSetAll.adDates.Length / 400) Then

                        ' The Catch sits outside the loop, so an exception on one rule ends
                        ' uploading for all later rules.
                        CGAServer.UploadHighQualityRuleToServer(bLong, oRule, msPath, msName,
                            sIteration, mnFitnessType.ToString(), mnDataSetValidationMethod, mnNumValidationDataSets, mnValidationTrainingNumBars, mnValidateNumBars,
                            dStartDate, dEndDate, mlistSymbols.Count, oDataSetAll.adDates.Length, mnDiscretization, slistGeneNumberMapping, aInputs, If(bLong, mafGridLong, mafGridShort))
                    End If
                Next
			End If
		Catch ex As Exception
        End Try

	End Sub

    Private Sub DisplayStatus(sStatus As String)
        RaiseEvent UpdateStatus(sStatus)
    End Sub

	Public Function DoTuning(bLong As Boolean, nIteration As Integer, anNumRules() As Integer, oDataSetTrain As CGADataSet, ByVal nStartIteration As Integer, ByVal nEndIteration As Integer, ByVal nLastReIter As Integer, ByVal nReInitialize As Integer) As Boolean
		Dim bChangedConstraints As Boolean

		Select Case If(mbTuning_TuneHits AndAlso mbTuning_TuneHR, mnTuningMethod_HitsHR, enuTuningMode.enuRegular) 'We always use regular tuning method when we are just tuning the non-HR (or non-Hits/HR) values
			Case enuTuningMode.enuRegular
				bChangedConstraints = DoTuning_Regular(bLong, nIteration, anNumRules, nLastReIter, oDataSetTrain)

			Case enuTuningMode.enuHitsHR
				bChangedConstraints = DoTuning_HitsHR(bLong, nIteration, anNumRules, oDataSetTrain, nStartIteration, nEndIteration, nLastReIter, nReInitialize)

			Case enuTuningMode.enuHitsHRRatchet
				bChangedConstraints = DoTuning_HitsHRRatchet(bLong, nIteration, anNumRules, oDataSetTrain, nStartIteration, nEndIteration, nLastReIter, nReInitialize)
		End Select

		'Reset fitness and uniqueness on all rules so that any changes by tuning constraints
		' are accounted for in the following iteration.
		If bChangedConstraints Then
			For Each r As CChromosome In matPopulation
				r.Reset()
			Next
		End If

		Return bChangedConstraints
	End Function

	Private Function DoTuning_Regular(bLong As Boolean, nIteration As Integer, anNumRules() As Integer, nLastReIter As Integer, oDataSetTrain As CGADataSet) As Boolean
		Dim bResult As Boolean
		Dim nNewHits As Integer
		Dim fNewHits As Single

		' Keeps nIteration - mnTuning_DeltaIterations a valid index into anNumRules.
		If nIteration < mnTuning_DeltaIterations Then Return False
		' Lowering reads the member at twice mnTuning_PopulationIndex, so the population must be
		' longer than that.
		If matPopulation.Length <= mnTuning_PopulationIndex * 2 Then Return False

		' Stalled rule growth loosens the limits, otherwise they tighten. With nIteration 10 and
		' mnTuning_DeltaIterations 5, this compares anNumRules(9) with anNumRules(5). A gain of 10
		' rules against an mnTuning_DeltaRules of 20 takes the lowering branch. Neither branch
		' runs unless the last count exceeds mnTuning_MinRulesFoundToEnableTuning.
		If nIteration > 0 AndAlso anNumRules(nIteration - 1) > mnTuning_MinRulesFoundToEnableTuning AndAlso (anNumRules(nIteration - 1) - anNumRules(nIteration - mnTuning_DeltaIterations)) < mnTuning_DeltaRules Then
			'Lower constraint accordingly, regardless of whether
			'we are using a ratchet or full downward adjustment
			'However, if a constraint feature is being turned off entirely, we need to not tune it

			mnLastTuningIteration = nIteration
			'Minus 1% of the WFO parameter value for each constraint to make sure it can still find values even
			'if the results of WFO is not highly fit
			If LowerTuningConstraint(nIteration, nLastReIter, "PPT", mbConstraintMinProfitEnabled, mbTuning_TunePPT, matPopulation(mnTuning_PopulationIndex * 2).Profit,
							mfPriorConstraintMinProfit, mfConstraintMinProfit * 0.99!, mfConstraintMinProfit) Then
				bResult = True
			End If
			If LowerTuningConstraint(nIteration, nLastReIter, "HR", mbConstraintMinHitRateEnabled, mbTuning_TuneHR, matPopulation(mnTuning_PopulationIndex * 2).HitRate,
								mfPriorConstraintMinHitRate, mfConstraintMinHitRate * 0.99!, mfConstraintMinHitRate) Then
				bResult = True
			End If
			If LowerTuningConstraint(nIteration, nLastReIter, "APR", mbConstraintMinAPREnabled, mbTuning_TuneAPR, matPopulation(mnTuning_PopulationIndex * 2).APR,
								mfPriorConstraintMinAPR, mfConstraintMinAPR * 0.99!, mfConstraintMinAPR) Then
				bResult = True
			End If
			If LowerTuningConstraint(nIteration, nLastReIter, "EC", mbConstraintMinECEnabled, mbTuning_TuneEC, matPopulation(mnTuning_PopulationIndex * 2).EC,
								mfPriorConstraintMinEC, mfConstraintMinEC * 0.99!, mfConstraintMinEC) Then
				bResult = True
			End If
			If LowerTuningConstraint(nIteration, nLastReIter, "Uniqueness", mbConstraintMinUniquenessEnabled, mbTuning_TuneUniqueness, matPopulation(mnTuning_PopulationIndex * 2).Uniqueness,
								mfPriorConstraintMinUniqueness, mfConstraintMinUniqueness * 0.99!, mfConstraintMinUniqueness) Then
				bResult = True
			End If
			If mbTuning_TuneHits AndAlso TuningCalcTopHits(matPopulation, mnTuning_PopulationIndex * 2, oDataSetTrain, nNewHits) Then
				' Caps the proposal at 99% of the current minimum, truncated, so 250 gives 247.
				If CInt(Fix(mnConstraintMinHits * 0.99)) < nNewHits Then nNewHits = CInt(Fix(mnConstraintMinHits * 0.99))
				' LowerTuningConstraint and IncreaseTuningConstraint take the limit ByRef as
				' Single. The integer hits minimum therefore goes through fNewHits and is written
				' back afterwards.
				fNewHits = mnConstraintMinHits
				If LowerTuningConstraint(nIteration, nLastReIter, "Hits", mbConstraintMinHitsEnabled, mbTuning_TuneHits, nNewHits,
									mnPriorConstraintMinHits, CInt(Fix(mnConstraintMinHits * 0.99)), fNewHits) Then
					bResult = True
				End If
				mnConstraintMinHits = CInt(fNewHits)
			End If

		ElseIf nIteration > 0 AndAlso anNumRules(nIteration - 1) > mnTuning_MinRulesFoundToEnableTuning AndAlso (anNumRules(nIteration - 1) - anNumRules(nIteration - mnTuning_DeltaIterations)) >= mnTuning_DeltaRules Then
			'Increase constraints by TuningParam, regardless of how many iterations
            ' have occurred or what other tuning settings are changed.

			If IncreaseTuningConstraint(nIteration, "PPT", mbConstraintMinProfitEnabled, mbTuning_TunePPT, matPopulation(mnTuning_PopulationIndex).Profit,
				mfConstraintMinProfit) Then
				bResult = True
			End If
			If IncreaseTuningConstraint(nIteration, "HR", mbConstraintMinHitRateEnabled, mbTuning_TuneHR, matPopulation(mnTuning_PopulationIndex).HitRate,
				mfConstraintMinHitRate) Then
				bResult = True
			End If
			If IncreaseTuningConstraint(nIteration, "APR", mbConstraintMinAPREnabled, mbTuning_TuneAPR, matPopulation(mnTuning_PopulationIndex).APR,
				mfConstraintMinAPR) Then
				bResult = True
			End If
			If IncreaseTuningConstraint(nIteration, "EC", mbConstraintMinECEnabled, mbTuning_TuneEC, matPopulation(mnTuning_PopulationIndex).EC,
				mfConstraintMinEC) Then
				bResult = True
			End If
			If IncreaseTuningConstraint(nIteration, "Uniqueness", mbConstraintMinUniquenessEnabled, mbTuning_TuneUniqueness, matPopulation(mnTuning_PopulationIndex).Uniqueness,
				mfConstraintMinUniqueness) Then
				bResult = True
			End If
			If mbTuning_TuneHits AndAlso TuningCalcTopHits(matPopulation, mnTuning_PopulationIndex, oDataSetTrain, nNewHits) Then
				fNewHits = mnConstraintMinHits
				If IncreaseTuningConstraint(nIteration, "Hits", mbConstraintMinHitsEnabled, mbTuning_TuneHits, nNewHits,
					fNewHits) Then
					bResult = True
				End If
				mnConstraintMinHits = CInt(fNewHits)
			End If
		End If

		Return bResult
	End Function

	Private Function DoTuning_HitsHR(bLong As Boolean, nIteration As Integer, anNumRules() As Integer, oDataSetTrain As CGADataSet, ByVal nStartIteration As Integer, ByVal nEndIteration As Integer, ByVal nLastReIter As Integer, ByVal nReInitialize As Integer) As Boolean
		Dim bResult As Boolean
		Dim fNewMinHitRate As Single, fPercentComplete As Single

		Try
			'Do non-HR/HR tuning if applicable
			mbTuning_TuneHR = False

			' With HR tuning switched off, the regular pass adjusts only the other limits; HR is
			' set by the schedule below.
			bResult = DoTuning_Regular(bLong, nIteration, anNumRules, nLastReIter, oDataSetTrain)

		Finally
			' DoTuning routes here only when mbTuning_TuneHR is True, so setting it back to True
			' restores its earlier value. Finally does this even when the regular pass throws.
			mbTuning_TuneHR = True
		End Try

		'Do HR / hits tuning
		If mnTuning_HRMax < mfPriorConstraintMinHitRate Then Return bResult

		If mbTuning_BasedOnReset = True Then
			' The span here equals nReInitialize. Zero or less would leave nothing to divide by,
			' so only the regular result is returned.
			If nLastReIter + nReInitialize - nLastReIter <= 0 Then Return bResult
			fPercentComplete = CSng((nIteration - nLastReIter) / (nLastReIter + nReInitialize - nLastReIter))
		Else
			If nEndIteration - nStartIteration <= 0 Then Return bResult
			fPercentComplete = CSng((nIteration - nStartIteration) / (nEndIteration - nStartIteration))
		End If

        ' The hit rate steps from the prior minimum toward mnTuning_HRMax in whole increments as
        ' progress goes from 0 to 1. With prior 60, max 80 and increment 5 there are 1 + 20/5 = 5
        ' steps. At 50% progress Floor(2.5) = 2 gives 70. At exactly 100% Floor(5) = 5 gives 85,
        ' which is above HRMax; only the cap of 100 applies there. CInt rounds the result to a
        ' whole number.
        fNewMinHitRate = CSng(CInt(mfPriorConstraintMinHitRate + mnTuning_HRIncrement * Floor(fPercentComplete * (1 + ((mnTuning_HRMax - mfPriorConstraintMinHitRate) / mnTuning_HRIncrement)))))
		If fNewMinHitRate > 100! Then fNewMinHitRate = 100!
		' Progress below zero, from an iteration before the window, would lower the value, so it
		' is held at the prior minimum.
		If fNewMinHitRate < mfPriorConstraintMinHitRate Then fNewMinHitRate = mfPriorConstraintMinHitRate

		' Only the current limit changes; the prior hit rate stays as the schedule's base.
		If fNewMinHitRate <> mfConstraintMinHitRate Then
			mfConstraintMinHitRate = fNewMinHitRate
			bResult = True
		End If

		Return bResult
	End Function

	Private Function DoTuning_HitsHRRatchet(bLong As Boolean, nIteration As Integer, anNumRules() As Integer, oDataSetTrain As CGADataSet, ByVal nStartIteration As Integer, ByVal nEndIteration As Integer, ByVal nLastReIter As Integer, ByVal nReInitialize As Integer) As Boolean
		Dim bResult As Boolean
		Dim fNewMinHitRate As Single, fPercentComplete As Single

		'Do non-HR/HR tuning if applicable
		bResult = DoTuning_Regular(bLong, nIteration, anNumRules, nLastReIter, oDataSetTrain)


		'Do HR / hits tuning
		If mnTuning_HRMax < mfActualConstraintMinHitRate Then Return bResult

		If mbTuning_BasedOnReset = True Then
			If nLastReIter + nReInitialize - nLastReIter <= 0 Then Return bResult
			fPercentComplete = CSng((nIteration - nLastReIter) / (nLastReIter + nReInitialize - nLastReIter))
		Else
			If nEndIteration - nStartIteration <= 0 Then Return bResult
            fPercentComplete = CSng((nIteration - nStartIteration) / (nEndIteration - nStartIteration))
		End If

        ' Uses the same schedule as DoTuning_HitsHR, but based on the starting hit rate saved by
        ' LoadTunedConstraints, so it does not compound on the ratcheted prior.
        fNewMinHitRate = CSng(CInt(mfActualConstraintMinHitRate + mnTuning_HRIncrement * Floor(fPercentComplete * (1 + ((mnTuning_HRMax - mfActualConstraintMinHitRate) / mnTuning_HRIncrement)))))
		If fNewMinHitRate > 100! Then fNewMinHitRate = 100!
		If fNewMinHitRate < mfActualConstraintMinHitRate Then fNewMinHitRate = mfActualConstraintMinHitRate

		'Use the hit rate ratchet - Uses the high HR found in WFO to date.
		If fNewMinHitRate <> mfPriorConstraintMinHitRate Then
			' Moving the prior hit rate makes it the floor LowerTuningConstraint uses for HR, so
			' later lowering in DoTuning_Regular cannot drop below the ratchet. The current
			' minimum is only ever raised here.
			mfPriorConstraintMinHitRate = fNewMinHitRate
			If mfConstraintMinHitRate < fNewMinHitRate Then mfConstraintMinHitRate = fNewMinHitRate
			bResult = True
		End If


		Return bResult
	End Function

	''' <summary>
	''' Raises the limit straight to the new value with no step limit, unlike the 1% per call when
	''' lowering. A disabled or untuned constraint is left alone.
	''' </summary>
	Private Function IncreaseTuningConstraint(ByVal nIteration As Integer, sConstraint As String, bConstraintEnabled As Boolean, bTune As Boolean, ByVal fNewConstraint As Single, ByRef fCurrentConstraint As Single) As Boolean
		'Sets the new constraint to the current constraint if the new constraint
		' is more constraining than the original.

		If bConstraintEnabled = False Then Return False
		If bTune = False Then Return False

		If fNewConstraint > fCurrentConstraint Then
			fCurrentConstraint = fNewConstraint
			Return True
		End If

		Return False
	End Function

	''' <summary>
	''' Lowers fCurrentConstraint by at most 1% per call and never below fMinConstraint. With
	''' current 50, minimum 40 and proposal 30, the proposal is first raised to 40 and then to the
	''' 1% floor of 49.5, so the limit becomes 49.5. A proposal of zero or less, or one not below
	''' the current value, changes nothing and returns False.
	''' </summary>
	Private Function LowerTuningConstraint(ByVal nIteration As Integer, ByVal nLastReiter As Integer, sConstraint As String, bConstraintEnabled As Boolean, bTune As Boolean, ByVal fNewConstraint As Single, ByVal fMinConstraint As Single, ByVal fLowestAllowedAdjustment As Single, ByRef fCurrentConstraint As Single) As Boolean
		'Sets the new constraint to the current constraint if the new constraint
		' is less constraining than the original.
		If bConstraintEnabled = False Then Return False
		If bTune = False Then Return False

		If fNewConstraint <= 0! Then Return False

		'This means fNewConstraint was too small to be calculated in bytes, let's use the fMinConstraint
		If fNewConstraint < fMinConstraint Then fNewConstraint = fMinConstraint

		If fNewConstraint > 0! AndAlso fNewConstraint < fCurrentConstraint Then
			'Don't let the lowering of a constraint go below the minimum constraint found
			'in the previous stage of WFO so the GA has to be at least as constrined
			'in order to have fewer constraints (and a lower fitness)
			'Also prevent the constraint from being tuned down below the 1% of the minimum constraint
			'since there's no point in having a low-value filter of 0 on a constraint
			If fNewConstraint < fLowestAllowedAdjustment Then fNewConstraint = fLowestAllowedAdjustment


			fCurrentConstraint = fNewConstraint

			Return True
		End If

		Return False
	End Function

	''' <summary>
	''' Scans the first nIndex members. The first member with ConstraintsOK sets nNumHits. After
	''' that, any member with fewer hits lowers it whether or not its constraints are met. A member
	''' with zero hits lets the next ConstraintsOK member start over. Returns False when no value
	''' above zero results, and callers then skip hits tuning.
	''' </summary>
	Private Function TuningCalcTopHits(ByVal matPopulation() As CChromosome, ByVal nIndex As Integer, oDataSetTrain As CGADataSet, ByRef nNumHits As Integer) As Boolean
		Dim x As Integer

		nNumHits = 0
		For x = 0 To nIndex - 1
			If (matPopulation(x).ConstraintsOK AndAlso nNumHits = 0) OrElse matPopulation(x).Hits < nNumHits Then nNumHits = matPopulation(x).Hits
		Next

		' Scales hits counted on a sample up to the full data, so 60 hits at a sample ratio of
		' 0.25 become 240. A ratio of zero or less leaves the count unscaled.
		nNumHits = CInt(nNumHits / If(oDataSetTrain.mfDataSampleRatio > 0!, oDataSetTrain.mfDataSampleRatio, 1!))

		If mbConstraintMaxHitsEnabled AndAlso nNumHits > mnConstraintMaxHits Then nNumHits = mnConstraintMaxHits

		Return nNumHits > 0
	End Function


	Public Sub RestoreConstraints()
		mfConstraintMinProfit = mfPriorConstraintMinProfit
		' HR comes back from the starting value rather than the prior, because the ratchet moves
		' the prior.
		mfConstraintMinHitRate = mfActualConstraintMinHitRate	 'may change depending on 'ratchet' setting
		mfConstraintMinEC = mfPriorConstraintMinEC
		mfConstraintMinAPR = mfPriorConstraintMinAPR
		mfConstraintMinUniqueness = mfPriorConstraintMinUniqueness
		mnConstraintMinHits = mnPriorConstraintMinHits
	End Sub

	''' <summary>
	''' Snapshots the current limits as floors, and the starting hit rate, before any saved values
	''' overwrite them. The floors are therefore the untuned values.
	''' </summary>
	Public Sub LoadTunedConstraints(ByVal bLoadPriorTunedValues As Boolean)
		mfPriorConstraintMinProfit = mfConstraintMinProfit
		mfPriorConstraintMinHitRate = mfConstraintMinHitRate				'may change depending on 'ratchet' setting
		mfPriorConstraintMinEC = mfConstraintMinEC
		mfPriorConstraintMinAPR = mfConstraintMinAPR
		mfPriorConstraintMinUniqueness = mfConstraintMinUniqueness
		mnPriorConstraintMinHits = mnConstraintMinHits

		mfActualConstraintMinHitRate = mfConstraintMinHitRate				'HR may change depending on 'ratchet' setting
		If bLoadPriorTunedValues = True Then
			Using oIni As New CIni(msPath, msName)
				mfConstraintMinProfit = oIni.LoadData("GASettings", "Tuning_Profit", mfConstraintMinProfit)
				mfConstraintMinHitRate = oIni.LoadData("GASettings", "Tuning_HR", mfConstraintMinHitRate)
				mfConstraintMinEC = oIni.LoadData("GASettings", "Tuning_EC", mfConstraintMinEC)
				mfConstraintMinAPR = oIni.LoadData("GASettings", "Tuning_APR", mfConstraintMinAPR)
				mfConstraintMinUniqueness = oIni.LoadData("GASettings", "Tuning_Uniqueness", mfConstraintMinUniqueness)
				mnConstraintMinHits = oIni.LoadData("GASettings", "Tuning_Hits", mnConstraintMinHits)
			End Using
		End If
	End Sub

	''' <summary>
	''' Key names must match those read in LoadTunedConstraints.
	''' </summary>
	Public Sub SaveTunedConstraints()
		Using oIni As New CIni(msPath, msName)
			oIni.SaveData("GASettings", "Tuning_Profit", mfConstraintMinProfit)
			oIni.SaveData("GASettings", "Tuning_HR", mfConstraintMinHitRate)
			oIni.SaveData("GASettings", "Tuning_EC", mfConstraintMinEC)
			oIni.SaveData("GASettings", "Tuning_APR", mfConstraintMinAPR)
			oIni.SaveData("GASettings", "Tuning_Uniqueness", mfConstraintMinUniqueness)
			oIni.SaveData("GASettings", "Tuning_Hits", mnConstraintMinHits)
		End Using
	End Sub

	''' <summary>
	''' Exponential average giving the newest sample 5% weight, so an average of 10 and a sample of
	''' 20 give 10.5. An average of exactly zero is reseeded from the sample, and every call folds
	''' in one more sample.
	''' </summary>
	Public Function AvgPopulationAPR() As Single
		Dim fTemp As Single = matPopulation(mnTuning_PopulationIndex).APR
		If mfAvgPopulationAPR = 0 Then mfAvgPopulationAPR = fTemp

		mfAvgPopulationAPR = mfAvgPopulationAPR * 0.95! + fTemp * (1! - 0.95!)
		Return mfAvgPopulationAPR
	End Function

	Public Function AvgPopulationEC() As Single
		Dim fTemp As Single = matPopulation(mnTuning_PopulationIndex).EC
		If mfAvgPopulationEC = 0 Then mfAvgPopulationEC = fTemp

		mfAvgPopulationEC = mfAvgPopulationEC * 0.95! + fTemp * (1! - 0.95!)
		Return mfAvgPopulationEC
	End Function

	Public Function AvgPopulationHR() As Single
		Dim fTemp As Single = matPopulation(mnTuning_PopulationIndex).HitRate
		If mfAvgPopulationHR = 0 Then mfAvgPopulationHR = fTemp

		mfAvgPopulationHR = mfAvgPopulationHR * 0.95! + fTemp * (1! - 0.95!)
		Return mfAvgPopulationHR
	End Function

	Public Function AvgPopulationHits(oDataSetTrain As CGADataSet) As Single
		Dim fTemp As Single
		Dim nTemp As Integer

		If TuningCalcTopHits(matPopulation, mnTuning_PopulationIndex, oDataSetTrain, nTemp) Then
			fTemp = nTemp
		Else
			' This fallback uses the member's raw Hits, not scaled by the sample ratio.
			fTemp = matPopulation(mnTuning_PopulationIndex).Hits
		End If

		If mfAvgPopulationHits = 0 Then mfAvgPopulationHits = fTemp

		mfAvgPopulationHits = mfAvgPopulationHits * 0.95! + fTemp * (1! - 0.95!)
		Return mfAvgPopulationHits
	End Function

	Public Function AvgPopulationPPT() As Single
		Dim fTemp As Single = matPopulation(mnTuning_PopulationIndex).Profit
		If mfAvgPopulationPPT = 0 Then mfAvgPopulationPPT = fTemp

		mfAvgPopulationPPT = mfAvgPopulationPPT * 0.95! + fTemp * (1! - 0.95!)
		Return mfAvgPopulationPPT
	End Function

	Public Function AvgPopulationUniqueness() As Single
		Dim fTemp As Single = matPopulation(mnTuning_PopulationIndex).Uniqueness
		If mfAvgPopulationUniqueness = 0 Then mfAvgPopulationUniqueness = fTemp

		mfAvgPopulationUniqueness = mfAvgPopulationUniqueness * 0.95! + fTemp * (1! - 0.95!)
		Return mfAvgPopulationUniqueness
	End Function

	Public Function BackupTableExists() As Boolean
		Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
			oConn.Open()

			' Any one copy is enough, and only the unnumbered rules tables are checked. These
			' names must match the copies BackupTables makes.
			If oConn.TableExists(msName & "_GAGenes_Copy") OrElse
					oConn.TableExists(msName & "_Grid-L_Copy") OrElse
					oConn.TableExists(msName & "_Grid-S_Copy") OrElse
					oConn.TableExists(msName & "_Rules-L_Copy") OrElse
					oConn.TableExists(msName & "_Rules-S_Copy") Then Return True

			Return False
		End Using
	End Function

	Public Sub BackupTables(bGenes As Boolean, bGrid As Boolean, bRules As Boolean)
		Dim nIndex As Integer
		Dim bTableExists As Boolean

		Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
			oConn.Open()

			If bGenes = True Then
				CopyTable(oConn, msName & GENES_TABLE, msName & "_GAGenes_Copy", True)
			End If

			If bGrid = True Then
				CopyTable(oConn, msName & LONG_GRID_TABLE, msName & "_Grid-L_Copy", True)

				CopyTable(oConn, msName & SHORT_GRID_TABLE, msName & "_Grid-S_Copy", True)
			End If

			If bRules = True Then
				nIndex = 1
				' Rules tables run unsuffixed, then 2, 3 and so on. Copying stops at the first
				' index where CopyTable returns False, so a table after a gap is not backed up.
				Do
					bTableExists = CopyTable(oConn, msName & LONG_RULES_TABLE & If(nIndex > 1, nIndex.ToString, ""), msName & LONG_RULES_TABLE & If(nIndex > 1, nIndex.ToString, "") & "_Copy", True)
					nIndex += 1
				Loop While bTableExists = True

				nIndex = 1
				Do
					bTableExists = CopyTable(oConn, msName & SHORT_RULES_TABLE & If(nIndex > 1, nIndex.ToString, ""), msName & SHORT_RULES_TABLE & If(nIndex > 1, nIndex.ToString, "") & "_Copy", True)
					nIndex += 1
				Loop While bTableExists = True
			End If

			oConn.Close()
		End Using

	End Sub

End Class
