' Keeps a per-name database table of candidate inputs (formula, symbol, condition, type and
' direction), keyed by a keyed hash, holding server-supplied ranks and run counts next to locally
' measured fitness deltas. SaveServerInputs merges in server rankings, SaveTrackingStats writes
' local results, and SetTracking_InputBeenUsed marks an input as tested; each of them first calls
' CreateInputTrackingTable so the table exists. GetInputsToTry reads untested rows for one
' direction and skips inputs already in the running GA or too similar to ones already picked. It
' fills a random exploration quota and then a ranked quota, and repeats until the scripts produced
' by a caller-supplied delegate pass a file check. CalculateInputHash is the shared row key, so
' every path must pass it the same fields to reach the same row.
Option Explicit On

Imports System.Security.Cryptography
Imports System.Text
Imports CallaRo
Imports PelviLix

''' <summary>
''' One tracked input, matching one row of the tracking table; the shared methods do all the
''' database work, and instances only carry row values between them.
''' </summary>
Public Class CInputTracking

   ''' <summary>
   ''' Suffix appended to the caller's name, so each name gets its own table, for example name
   ''' "Alpha" gives "Alpha_ServerInputTracking".
   ''' </summary>
   Public Const INPUT_TRACKING_TABLE = "_ServerInputTracking"
   ''' <summary>
   ''' Primary key of the row, produced by CalculateInputHash; lookups, updates and duplicate checks
   ''' in the selection lists all go by this value.
   ''' </summary>
   Public msInputHash As String
   Public mbLong As Boolean
   ''' <summary>
   ''' Always derived from mbLong in the first two constructors, so the two fields agree there.
   ''' </summary>
   Public mnSignal As modAITypes.enuAISignalType
   Public msInput As String
   Public msInputSymbol As String
   Public msInputCondition As String
   Public mnInputType As modAITypes.enuAIMeasurementType
   Public moSystem As CSystemBase

   ''' <summary>
   ''' Server rank and run count, one pair per fitness kind; GetInputsToTry picks the pair that
   ''' matches the requested fitness type when ordering rows.
   ''' </summary>
   Public mfServerRankPPT As Single
   Public mnServerNumRunsPPT As Integer
   Public mfServerRankHR As Single
   Public mnServerNumRunsHR As Integer
   Public mfServerRankEC As Single
   Public mnServerNumRunsEC As Integer

   ''' <summary>
   ''' Set through SetTracking_InputBeenUsed; GetInputsToTry only returns rows where this is still
   ''' false.
   ''' </summary>
   Public mbBeenTested As Boolean
   Public mdDateTested As Date

   ''' <summary>
   ''' Local results written by SaveTrackingStats for the direction it was called with; new rows
   ''' start at zero.
   ''' </summary>
   Public mfDeltaFitness As Single
   Public mfStdDevDeltaFitness As Single

   Public mfDeltaFitnessPPT As Single
   Public mfStdDevDeltaFitnessPPT As Single
   Public mfDeltaFitnessHR As Single
   Public mfStdDevDeltaFitnessHR As Single
   Public mfDeltaFitnessEC As Single
   Public mfStdDevDeltaFitnessEC As Single


   ''' <summary>
   ''' Builds an entry from server-side values; the hash is taken as given rather than recomputed,
   ''' and the test flag and fitness fields keep their defaults until saved.
   ''' </summary>
   Public Sub New(sInputHash As String, bLong As Boolean, sInput As String, sInputSymbol As String, sInputCondition As String, nInputType As modAITypes.enuAIMeasurementType, fRankPPT As Single, nNumRunsPPT As Integer, fRankHR As Single, nNumRunsHR As Integer, fRankEC As Single, nNumRunsEC As Integer)
      msInputHash = sInputHash
      mbLong = bLong
      mnSignal = If(bLong, modAITypes.enuAISignalType.enuLong, modAITypes.enuAISignalType.enuShort)
      msInput = sInput
      msInputSymbol = sInputSymbol
      msInputCondition = sInputCondition
      mnInputType = nInputType
      mfServerRankPPT = fRankPPT
      mnServerNumRunsPPT = nNumRunsPPT
      mfServerRankHR = fRankHR
      mnServerNumRunsHR = nNumRunsHR
      mfServerRankEC = fRankEC
      mnServerNumRunsEC = nNumRunsEC
   End Sub

   ''' <summary>
   ''' Loads a full table row, so the reader must expose every column created in
   ''' CreateInputTrackingTable; the schema makes all of them NOT NULL, which the conversions here
   ''' rely on.
   ''' </summary>
   Public Sub New(drData As System.Data.OleDb.OleDbDataReader)
      msInputHash = CStr(drData!InputHash)
      mbLong = CBool(drData!Long)
      mnSignal = If(mbLong, modAITypes.enuAISignalType.enuLong, modAITypes.enuAISignalType.enuShort)
      msInput = CStr(drData!Input)
      msInputSymbol = CStr(drData!InputSymbol)
      msInputCondition = CStr(drData!InputCondition)
      mnInputType = CType(CInt(drData!InputType), modAITypes.enuAIMeasurementType)
      mfServerRankPPT = CSng(drData!ServerRankPPT)
      mnServerNumRunsPPT = CInt(drData!ServerNumRunsPPT)
      mfServerRankHR = CSng(drData!ServerRankHR)
      mnServerNumRunsHR = CInt(drData!ServerNumRunsHR)
      mfServerRankEC = CSng(drData!ServerRankEC)
      mnServerNumRunsEC = CInt(drData!ServerNumRunsEC)

      mbBeenTested = CBool(drData!BeenTested)
      mdDateTested = CDate(drData!DateTested)

      mfDeltaFitness = CSng(drData!DeltaFitness)
      mfStdDevDeltaFitness = CSng(drData!StdDevDeltaFitness)

      mfDeltaFitnessPPT = CSng(drData!DeltaFitnessPPT)
      mfStdDevDeltaFitnessPPT = CSng(drData!StdDevDeltaFitnessPPT)
      mfDeltaFitnessHR = CSng(drData!DeltaFitnessHR)
      mfStdDevDeltaFitnessHR = CSng(drData!StdDevDeltaFitnessHR)
      mfDeltaFitnessEC = CSng(drData!DeltaFitnessEC)
      mfStdDevDeltaFitnessEC = CSng(drData!StdDevDeltaFitnessEC)
   End Sub

   ''' <summary>
   ''' Builds an entry from a GA gene and computes its hash from the gene's own fields, so the key
   ''' matches rows written for the same formula, symbol, condition, type and direction.
   ''' </summary>
   Public Sub New(ByVal tInput As modAITypes.TypeInput)
      ' Only a short signal counts as short; any other signal value is treated as long.
      mbLong = If(tInput.nSignal = modAITypes.enuAISignalType.enuShort, False, True)
      mnSignal = tInput.nSignal
      msInput = tInput.sFormula
      msInputSymbol = tInput.sSymbol
      msInputCondition = tInput.sCondition
      mnInputType = tInput.nType
      moSystem = tInput.oSystem

      msInputHash = CalculateInputHash(msInput, msInputSymbol, msInputCondition, mnInputType, mbLong)
   End Sub

   ''' <summary>
   ''' Creates the tracking table for sName in the database at sDBPath if it is absent; the save
   ''' methods call this first so their updates and inserts always have a target.
   ''' </summary>
   Public Shared Sub CreateInputTrackingTable(sDBPath As String, sName As String)
      Dim sSQL As String
      Dim sTable As String

      ' Opens with shared access, so other connections to the same file can stay open at the same
      ' time.
      Using cnTracking As CADOConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDBPath)
         cnTracking.Open()

         sTable = sName & CInputTracking.INPUT_TRACKING_TABLE
         ' Leaving here still disposes the connection, because the exit happens inside the Using
         ' block.
         If cnTracking.TableExists(sTable) Then Exit Sub

         ' Text columns are 255 wide; the hash is "V2: " plus the Base64 of a 64-byte digest, 4 +
         ' 88 = 92 characters, so it fits.
         sSQL = "CREATE TABLE [" & modDBUtils.SQLFixup(sName & CInputTracking.INPUT_TRACKING_TABLE) & "] (" &
                        "[InputHash]                TEXT(255) PRIMARY KEY NOT NULL, " &
                        "[Input]                    TEXT(255) NOT NULL, " &
                        "[InputSymbol]              TEXT(255) NOT NULL, " &
                        "[InputCondition]           TEXT(255) NOT NULL, " &
                        "[InputType]                INT NOT NULL, " &
                        "[Long]                     BIT NOT NULL, " &
                        "[ServerRankPPT]            FLOAT NOT NULL, " &
                        "[ServerNumRunsPPT]         INT NOT NULL, " &
                        "[ServerRankHR]             FLOAT NOT NULL," &
                        "[ServerNumRunsHR]          INT NOT NULL, " &
                        "[ServerRankEC]             FLOAT NOT NULL," &
                        "[ServerNumRunsEC]          INT NOT NULL, " &
                        "[BeenTested]               BIT NOT NULL, " &
                        "[DateTested]               DATE NOT NULL, " &
                        "[DeltaFitness]             FLOAT NOT NULL, " &
                        "[StdDevDeltaFitness]       FLOAT NOT NULL, " &
                        "[DeltaFitnessPPT]          FLOAT NOT NULL, " &
                        "[StdDevDeltaFitnessPPT]    FLOAT NOT NULL, " &
                        "[DeltaFitnessHR]           FLOAT NOT NULL, " &
                        "[StdDevDeltaFitnessHR]     FLOAT NOT NULL, " &
                        "[DeltaFitnessEC]           FLOAT NOT NULL, " &
                        "[StdDevDeltaFitnessEC]     FLOAT NOT NULL " &
                        ")"
         cnTracking.ExecuteNonQuery(sSQL)

         cnTracking.Close()
      End Using
   End Sub

   ''' <summary>
   ''' Upserts server rankings: each input first gets an UPDATE of only the six server columns,
   ''' which leaves BeenTested and the local fitness values as they were, and an INSERT follows only
   ''' when no row matched.
   ''' </summary>
   Public Shared Sub SaveServerInputs(ByVal sDBPath As String, ByVal sName As String, ByVal colInputTracking As SortedList(Of String, CInputTracking))
      CreateInputTrackingTable(sDBPath, sName)

      Dim sSQL As String
      Dim nNum As Integer

      Using cnTracking As CADOConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDBPath)
         cnTracking.Open()

         For Each oInput As CInputTracking In colInputTracking.Values
            sSQL = "UPDATE [" & modDBUtils.SQLFixup(sName & CInputTracking.INPUT_TRACKING_TABLE) & "] SET " &
                        "[ServerRankPPT]=" & CStr(oInput.mfServerRankPPT) & ",     " &
                        "[ServerNumRunsPPT]=" & CStr(oInput.mnServerNumRunsPPT) & ",     " &
                        "[ServerRankHR]=" & CStr(oInput.mfServerRankHR) & ",     " &
                        "[ServerNumRunsHR]=" & CStr(oInput.mnServerNumRunsHR) & ",     " &
                        "[ServerRankEC]=" & CStr(oInput.mfServerRankEC) & ",     " &
                        "[ServerNumRunsEC]=" & CStr(oInput.mnServerNumRunsEC) & " " &
                        "WHERE [InputHash]='" & modDBUtils.SQLFixup(oInput.msInputHash) & "'"
            ' The affected-row count tells an existing row (1) from a new input (0).
            nNum = cnTracking.ExecuteNonQuery(sSQL)

            If nNum = 0 Then
               'This is new so just insert it.
               sSQL = "INSERT INTO [" & modDBUtils.SQLFixup(sName & CInputTracking.INPUT_TRACKING_TABLE) & "] (" &
                           "[InputHash], " &
                           "[Input], " &
                           "[InputSymbol], " &
                           "[InputCondition], " &
                           "[InputType], " &
                           "[Long], " &
                           "[ServerRankPPT], " &
                           "[ServerNumRunsPPT], " &
                           "[ServerRankHR], " &
                           "[ServerNumRunsHR], " &
                           "[ServerRankEC], " &
                           "[ServerNumRunsEC], " &
                           "[BeenTested], " &
                           "[DateTested], " &
                           "[DeltaFitness], " &
                           "[StdDevDeltaFitness], " &
                           "[DeltaFitnessPPT], " &
                           "[StdDevDeltaFitnessPPT], " &
                           "[DeltaFitnessHR], " &
                           "[StdDevDeltaFitnessHR], " &
                           "[DeltaFitnessEC], " &
                           "[StdDevDeltaFitnessEC] " &
                           ") VALUES (" &
                           "'" & modDBUtils.SQLFixup(oInput.msInputHash) & "', " &
                           "'" & modDBUtils.SQLFixup(oInput.msInput) & "', " &
                           "'" & modDBUtils.SQLFixup(oInput.msInputSymbol) & "', " &
                           "'" & modDBUtils.SQLFixup(oInput.msInputCondition) & "', " &
                           "" & CStr(CInt(oInput.mnInputType)) & ", " &
                           "" & CStr(oInput.mbLong) & ", " &
                           "" & CStr(oInput.mfServerRankPPT) & ", " &
                           "" & CStr(oInput.mnServerNumRunsPPT) & ", " &
                           "" & CStr(oInput.mfServerRankHR) & ", " &
                           "" & CStr(oInput.mnServerNumRunsHR) & ", " &
                           "" & CStr(oInput.mfServerRankEC) & ", " &
                           "" & CStr(oInput.mnServerNumRunsEC) & ", " &
                           "0, " &
                           "'1/1/1970', " &
                           "0, " &
                           "0, " &
                           "0, " &
                           "0, " &
                           "0, " &
                           "0, " &
                           "0, " &
                           "0 " &
                           ") "
               nNum = cnTracking.ExecuteNonQuery(sSQL)
            End If
         Next oInput

         cnTracking.Close()
      End Using
   End Sub

   ''' <summary>
   ''' Writes the local fitness deltas and their standard deviations for one direction, selecting
   ''' the Long or Short fields of each gene according to bLong.
   ''' </summary>
   Public Shared Sub SaveTrackingStats(ByVal sDBPath As String, ByVal sName As String, ByVal atGenes() As modAITypes.TypeInput, ByVal bLong As Boolean)
      CreateInputTrackingTable(sDBPath, sName)

      Dim msInputHash As String
      Dim sSQL As String
      Dim nNum As Integer

      Using cnTracking As CADOConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDBPath)
         cnTracking.Open()

         For Each tGene As modAITypes.TypeInput In atGenes
            ' Genes with fewer than 100 iterations in the chosen direction are skipped, so results
            ' from short runs are not stored; for example, 99 long iterations with bLong true
            ' writes nothing.
            If (bLong AndAlso tGene.nIterationsLong < 100) OrElse (bLong = False AndAlso tGene.nIterationsShort < 100) Then Continue For

            ' The hash uses the bLong argument rather than the gene's own signal, so the row
            ' updated is the one for the requested direction.
            msInputHash = CalculateInputHash(tGene.sFormula, tGene.sSymbol, tGene.sCondition, tGene.nType, bLong)
            sSQL = "UPDATE [" & modDBUtils.SQLFixup(sName & CInputTracking.INPUT_TRACKING_TABLE) & "] SET " &
                        "[DeltaFitness]=" & CStr(If(bLong, tGene.dDeltaFitnessLong, tGene.dDeltaFitnessShort)) & ",     " &
                        "[StdDevDeltaFitness]=" & CStr(If(bLong, tGene.dDFStDevLong, tGene.dDFStDevShort)) & ",     " &
                        "[DeltaFitnessPPT]=" & CStr(If(bLong, tGene.dDeltaPPTLong, tGene.dDeltaPPTShort)) & ",     " &
                        "[StdDevDeltaFitnessPPT]=" & CStr(If(bLong, tGene.dStDevPPTLong, tGene.dStDevPPTShort)) & ",     " &
                        "[DeltaFitnessHR]=" & CStr(If(bLong, tGene.dDeltaHRLong, tGene.dDeltaHRShort)) & ",     " &
                        "[StdDevDeltaFitnessHR]=" & CStr(If(bLong, tGene.dStDevHRLong, tGene.dStDevHRShort)) & ",     " &
                        "[DeltaFitnessEC]=" & CStr(If(bLong, tGene.dDeltaECLong, tGene.dDeltaECShort)) & ",     " &
                        "[StdDevDeltaFitnessEC]=" & CStr(If(bLong, tGene.dStDevECLong, tGene.dStDevECShort)) & " " &
                         "WHERE [InputHash]='" & modDBUtils.SQLFixup(msInputHash) & "'"
            ' Only an UPDATE is issued, so a gene with no tracking row yet is left out and no row
            ' is created for it.
            nNum = cnTracking.ExecuteNonQuery(sSQL)
         Next tGene

         cnTracking.Close()
      End Using

   End Sub

   ''' <summary>
   ''' Marks as tested the input behind gene number nNumber of the "_GAGenes" table, so
   ''' GetInputsToTry will no longer offer it.
   ''' </summary>
   Public Shared Sub SetTracking_InputBeenUsed(ByVal sDBPath As String, ByVal sName As String, ByVal nNumber As Integer, ByVal bLong As Boolean)
      Dim msInputHash As String = ""

      CreateInputTrackingTable(sDBPath, sName)

      Dim sSQL As String
      Dim nNum As Integer

      Using cnTracking As CADOConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDBPath)
         cnTracking.Open()

         sSQL = "SELECT * FROM [" & modDBUtils.SQLFixup(sName & "_GAGenes") & "] WHERE [Number]=" & CStr(nNumber)
         Using drData = cnTracking.GetDataReader(sSQL)
            If drData.Read Then
               ' The gene row has no condition column here, so the hash is built with an empty
               ' condition and only matches tracking rows whose condition was empty.
               msInputHash = CalculateInputHash(CStr(drData!Measurement), CStr(drData!Symbol), "", CType(CInt(drData!Type), modAITypes.enuAIMeasurementType), bLong)
            End If
         End Using

         ' Stays empty when no gene row has that number, and then nothing is updated.
         If msInputHash.Length > 0 Then
            sSQL = "UPDATE [" & modDBUtils.SQLFixup(sName & CInputTracking.INPUT_TRACKING_TABLE) & "] SET " &
                           "[BeenTested]=1 WHERE [InputHash]='" & modDBUtils.SQLFixup(msInputHash) & "'"
            nNum = cnTracking.ExecuteNonQuery(sSQL)
         End If

         cnTracking.Close()
      End Using

   End Sub

   ''' <summary>
   ''' Picks inputs for the next GA run in one direction: up to nNumExploration chosen at random,
   ''' then the best-ranked rows until the total reaches nNumHighQuality plus nNumExploration.
   ''' Results are keyed by hash. The tracking table must already exist, because this method reads
   ''' it without creating it.
   ''' </summary>
   Public Shared Function GetInputsToTry(sDBPath As String, sName As String, bLong As Boolean, colGenes As Collection, nFitness As CGeneticAlgorithm.enuFitnessType, nNumHighQuality As Integer, nNumExploration As Integer, delValidateInput As CInputTracking.DelegateValidateInput) As SortedList(Of String, CInputTracking)
      Dim lTmp As New List(Of CInputTracking)
      Dim colInputs As SortedList(Of String, CInputTracking) = New SortedList(Of String, CInputTracking)
      Dim colRemainingInputs As SortedList(Of String, CInputTracking) = New SortedList(Of String, CInputTracking)

      Dim oInput As CInputTracking
      Dim msSQL As String
      Dim n As Integer
      Dim nNum As Integer
      Dim sRank As String
      Dim sNumRuns As String
      ' Hit rate and equity curve use their own rank columns; profit, APR and any other fitness
      ' type all use the PPT pair.
      Select Case nFitness
         Case CGeneticAlgorithm.enuFitnessType.enuHitRate : sRank = "ServerRankHR" : sNumRuns = "ServerNumRunsHR"
         Case CGeneticAlgorithm.enuFitnessType.enuEquityCurve : sRank = "ServerRankEC" : sNumRuns = "ServerNumRunsEC"
         Case CGeneticAlgorithm.enuFitnessType.enuProfit : sRank = "ServerRankPPT" : sNumRuns = "ServerNumRunsPPT"
         Case CGeneticAlgorithm.enuFitnessType.enuAPR : sRank = "ServerRankPPT" : sNumRuns = "ServerNumRunsPPT"
         Case Else : sRank = "ServerRankPPT" : sNumRuns = "ServerNumRunsPPT"
      End Select
      ' The database file name without its extension acts as the strategy name given to the
      ' validation step.
      Dim sStrategy As String = System.IO.Path.GetFileNameWithoutExtension(sDBPath)

      Using cnTracking As CADOConnection = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sDBPath)
         cnTracking.Open()

         ' Rows with at least 10 server runs come first, then higher rank, then input text A to Z;
         ' the second phase below relies on this order.
         msSQL = "SELECT * FROM [" & modDBUtils.SQLFixup(sName & CInputTracking.INPUT_TRACKING_TABLE) & "] WHERE [BeenTested]=0 AND [Long]=" & CStr(bLong) & " ORDER BY IIF(" & sNumRuns & ">=10, 1, 0) DESC, [" & sRank & "] DESC, [Input] ASC"
         Using drData = cnTracking.GetDataReader(msSQL)
            Do While drData.Read
               oInput = New CInputTracking(drData)

               ' Inputs whose hash matches a gene of the same direction already in colGenes are
               ' never candidates.
               If InCurrentGA(oInput, bLong, colGenes) = True Then
                  'GA already includes this input so skip...
               Else
                  lTmp.Add(oInput)
               End If
            Loop
         End Using

         cnTracking.Close()
      End Using

      '-------------------------------------------------------------------------
      n = 0
      ' Random phase with at most nNumExploration * 5 draws; for example, an exploration quota of
      ' 3 allows 15 draws, and with no candidates every draw misses and the loop ends at the cap.
      Do While colInputs.Count < nNumExploration AndAlso n < (nNumExploration * 5)
         ' Rnd returns a value in [0,1), so with 4 candidates Rnd*4.5 lies in [0,4.5) and rounds
         ' to 0 through 4; the value 4 is out of range and the check below discards it.
         nNum = CInt(Rnd() * (lTmp.Count + 0.5))
         If nNum >= 0 AndAlso nNum < lTmp.Count Then
            oInput = lTmp(nNum)

            ' Duplicates, inputs already rejected by validation (colRemainingInputs) and
            ' near-duplicates are skipped, and the draw still counts toward the cap.
            If colInputs.ContainsKey(oInput.msInputHash) Then
               'Multiple of the same input.
            ElseIf colRemainingInputs.ContainsKey(oInput.msInputHash) Then
               'Multiple of the same input.
            ElseIf SimilarInputExists(colInputs, colGenes, bLong, oInput) = True Then
               'Similar input already exists.
            Else
               colInputs.Add(oInput.msInputHash, oInput)
            End If
         End If

         n += 1
      Loop

      '-------------------------------------------------------------------------
      Do
         ' Ranked phase: walks the ordered list from the top under the same skip rules until the
         ' combined quota is reached.
         For Each oInput In lTmp
            If colInputs.Count < (nNumHighQuality + nNumExploration) Then
               If colInputs.ContainsKey(oInput.msInputHash) Then
                  'Multiple of the same input.
               ElseIf colRemainingInputs.ContainsKey(oInput.msInputHash) Then
                  'Multiple of the same input.
               ElseIf SimilarInputExists(colInputs, colGenes, bLong, oInput) = True Then
                  'Similar input already exists.
               Else
                  colInputs.Add(oInput.msInputHash, oInput)
               End If
            Else
               Exit For
            End If
         Next oInput
      Loop While ValidateNewInputs(sStrategy, sName, colInputs, delValidateInput, colRemainingInputs) = False

      Return colInputs
   End Function

   ''' <summary>
   ''' Returns false only when it removed at least one input; removed inputs are moved to colFailed,
   ''' so the caller will not pick them again.
   ''' </summary>
   Private Shared Function ValidateNewInputs(ByVal sStrategy As String, ByVal sName As String, ByVal colInputs As SortedList(Of String, CInputTracking), ByVal delValidateInput As CInputTracking.DelegateValidateInput, ByVal colFailed As SortedList(Of String, CInputTracking)) As Boolean
      Dim colGeneMapping As New SortedList(Of Integer, Integer)
      Dim colInvalid As New SortedList(Of Integer, Integer)
      Dim bAllInputsPassed As Boolean = True
      Dim sVBARootName As String
      Dim n As Integer = 1

      sStrategy &= "_AutoInputCheck"
      sVBARootName = CALMEVIA.CIDE.ScriptNameFix(sStrategy & "_" & sName & "_")

      Dim sInputHash As String

      For Each sKey As String In colInputs.Keys
         ' Numbers inputs 1 to Count in key order; gene n stands for the (n-1)th key of the
         ' SortedList.
         colGeneMapping.Add(n, n)
         n += 1
      Next

      ' The delegate is expected to produce one script per input; DetermineInputsWhichDontCompile
      ' then treats a missing script file as a failure.
      delValidateInput(sStrategy, sName, colInputs)
      DetermineInputsWhichDontCompile(sStrategy, sVBARootName, colGeneMapping, colInvalid)

      ' Going from the highest index down keeps lower indices valid while keys are removed; for
      ' example, with invalid genes 2 and 3, gene 3 is removed first, so gene 2 still maps to key
      ' index 1.
      For Each nIndex As Integer In colInvalid.Keys.Reverse
         sInputHash = colInputs.Keys(nIndex - 1)

         ' Only candlestick-pattern and TA-Lib pattern inputs are removed; a missing script for
         ' any other type leaves the input in place and does not cause another pass.
         If colInputs(sInputHash).mnInputType = modAITypes.enuAIMeasurementType.enuCandlestickPattern Or
             colInputs(sInputHash).mnInputType = modAITypes.enuAIMeasurementType.enuTALibPattern Then
            bAllInputsPassed = False

            If colFailed.ContainsKey(sInputHash) = False Then
               colFailed.Add(sInputHash, colInputs(sInputHash))
            End If

            colInputs.Remove(sInputHash)
         End If
      Next nIndex

      Return bAllInputsPassed
   End Function

   ''' <summary>
   ''' Fills colInvalid with every gene number whose script file "&lt;root&gt;Gene&lt;n&gt;.txt" is
   ''' found in neither the long nor the short temp script directory for the strategy.
   ''' </summary>
   Public Shared Sub DetermineInputsWhichDontCompile(ByVal sStrategy As String, ByVal sVBARootName As String, ByVal colGeneMapping As SortedList(Of Integer, Integer), ByVal colInvalid As SortedList(Of Integer, Integer))
      ' Cleared first, so the result reflects only this check.
      colInvalid.Clear()

      Dim sVBAScriptFileLONG As String
      Dim sVBAScriptFileSHORT As String
      Dim sVBAScriptFile As String

      For Each nGene As Integer In colGeneMapping.Keys
         If colGeneMapping.ContainsKey(nGene) Then
            sVBAScriptFile = sVBARootName & "Gene" & CStr(nGene)

            sVBAScriptFileLONG = modAppUtils.UserAppPath + "\VBA" + CALMEVIA.CIDE.GetScriptDirectory(enumVBAScriptType.enuTemp, sStrategy) + "\" + sVBAScriptFile + ".txt"
            sVBAScriptFileSHORT = modAppUtils.UserAppPath + "\VBA" + CALMEVIA.CIDE.GetScriptDirectory(enumVBAScriptType.enuTempShort, sStrategy) + "\" + sVBAScriptFile + ".txt"

            If System.IO.File.Exists(sVBAScriptFileLONG) = False AndAlso System.IO.File.Exists(sVBAScriptFileSHORT) = False Then
               colInvalid.Add(colGeneMapping(nGene), colGeneMapping(nGene))
            End If
         End If
      Next nGene
   End Sub

   ''' <summary>
   ''' True when a gene of the requested direction in colGenes has the same hash as oInput; genes of
   ''' the opposite signal are ignored.
   ''' </summary>
   Private Shared Function InCurrentGA(ByVal oInput As CInputTracking, ByVal bLong As Boolean, ByVal colGenes As Microsoft.VisualBasic.Collection) As Boolean
      Dim tGene As modAITypes.TypeInput
      Dim msInputHash As String
      Dim n As Integer

      For n = 1 To colGenes.Count
         tGene = colGenes.Item(n)

         If tGene.nSignal = If(bLong, modAITypes.enuAISignalType.enuShort, modAITypes.enuAISignalType.enuLong) Then
            'skip
         Else
            ' The hash is computed with bLong, matching how the tracking rows for this direction
            ' were keyed.
            msInputHash = CalculateInputHash(tGene.sFormula, tGene.sSymbol, tGene.sCondition, tGene.nType, bLong)
            If msInputHash = oInput.msInputHash Then
               Return True
            End If
         End If
      Next n

      Return False
   End Function

   ''' <summary>
   ''' True when the reduced form of oInput equals that of a same-direction gene in colGenes or of
   ''' an input already chosen in colInputs; this keeps parameter variants of one indicator from
   ''' filling the selection.
   ''' </summary>
   Private Shared Function SimilarInputExists(ByVal colInputs As SortedList(Of String, CInputTracking), ByVal colGenes As Microsoft.VisualBasic.Collection, ByVal bLong As Boolean, ByVal oInput As CInputTracking) As Boolean
      Dim tGene As modAITypes.TypeInput
      Dim sReducedInput As String
      Dim sReducedFormula As String
      Dim n As Integer

      sReducedInput = ReduceInput(oInput.msInput, oInput.msInputSymbol, oInput.msInputCondition, oInput.mnInputType)
      '-------------------------------------------------------------------------
      For n = 1 To colGenes.Count
         tGene = colGenes.Item(n)

         If tGene.nSignal = If(bLong, modAITypes.enuAISignalType.enuShort, modAITypes.enuAISignalType.enuLong) Then
            'skip
         Else
            sReducedFormula = ReduceInput(tGene.sFormula, tGene.sSymbol, tGene.sCondition, tGene.nType)
            If sReducedFormula = sReducedInput Then
               Return True
            End If
         End If
      Next n

      '-------------------------------------------------------------------------
      For Each oInput In colInputs.Values
         sReducedFormula = ReduceInput(oInput.msInput, oInput.msInputSymbol, oInput.msInputCondition, oInput.mnInputType)
         If sReducedFormula = sReducedInput Then
            Return True
         End If
      Next oInput

      '-------------------------------------------------------------------------
      Return False
   End Function

   ''' <summary>
   ''' Builds a comparison key that ignores digits, parentheses, spaces, tabs and case. For example,
   ''' "MACD(5;12) &gt;= SIGNAL" with an empty condition, symbol "X" and type 3 becomes
   ''' "macd;&gt;signal;;x;". Because every digit is removed, the appended type number and any
   ''' digits in the symbol do not affect the key.
   ''' </summary>
   Private Shared Function ReduceInput(sFormula As String, sInputSymbol As String, sInputCondition As String, nInputType As modAITypes.enuAIMeasurementType) As String
      Dim sValue As String
      Dim n As Integer

      sValue = sFormula & ";" & sInputCondition & ";" & sInputSymbol & ";" & CStr(nInputType)

      '-------------------------------------------------------------------------
      'say that "MACD ( 2;12) > SIGNAL" is similar to "MACD(5;12) > SIGNAL" and "MACD(5;35) > SIGNAL".
      sValue = sValue.ToLower.Trim
      For n = 0 To ("0123456789() " & vbTab).Length - 1
         sValue = sValue.Replace(CStr(("0123456789() " & vbTab)(n)), "")
      Next n

      ' Runs after the spaces are removed, so "> =" written with a space also becomes ">".
      sValue = sValue.Replace(">=", ">").Replace("<=", "<")

      '-------------------------------------------------------------------------
      sValue = sValue.Trim

      Return sValue
   End Function

   ''' <summary>
   ''' Key for a tracking row. The fields are joined as input, type number, symbol, ";", "True" or
   ''' "False", and condition, then lowercased with spaces removed. For example, "RSI(14) &gt; 70",
   ''' type 2, "SPY", long and no condition give "rsi(14)&gt;702spy;true". The result is an
   ''' HMAC-SHA512 of that text's UTF-16 bytes, in Base64 with a "V2: " prefix.
   ''' </summary>
   Public Shared Function CalculateInputHash(ByVal sInput As String, ByVal sInputSymbol As String, ByVal sInputCondition As String, ByVal nInputType As modAITypes.enuAIMeasurementType, ByVal bLong As Boolean) As String
      Dim sInputHash As String

      ' Because spaces are removed, formulas that differ only in spacing get the same hash.
      sInputHash = (sInput & CStr(nInputType) & sInputSymbol & ";" & CStr(bLong) & sInputCondition).ToLower.Replace(" ", "")

      '-------------------------------------------------------------------------
      Dim byteMessage() As Byte = Convert.FromBase64String("HMACKEYPLACEHOLDER==")
      Using hmaSHA512 As HMACSHA512 = New HMACSHA512(byteMessage)
         Dim HashValue() As Byte = hmaSHA512.ComputeHash(Encoding.Unicode.GetBytes(sInputHash))

         sInputHash = "V2: " & Convert.ToBase64String(HashValue)
      End Using
      '-------------------------------------------------------------------------

      Return sInputHash
   End Function

   ''' <summary>
   ''' Callback that GetInputsToTry passes on to ValidateNewInputs; it receives the strategy name
   ''' with "_AutoInputCheck" appended, the caller's name and the chosen inputs, and should produce
   ''' the script files that DetermineInputsWhichDontCompile looks for.
   ''' </summary>
   Public Delegate Sub DelegateValidateInput(ByVal sStrategy As String, ByVal sUniqueID As String, ByVal colInputs As SortedList(Of String, CInputTracking))

End Class
