' Sets up and reads back the pattern settings dialog, and builds per-sub-pattern trade statistics
' shown in it. Initialize takes the pattern array and display values and snapshots the patterns.
' When CPRM4 is authorized it computes and shows statistics; otherwise it collapses the statistics
' and filter frames. It then loads the grid and pushes each value into its control.
' GetDisplaySettings runs the other way, reading controls back into ByRef arguments and keeping
' the caller's value when a box holds invalid input. CalculatePatternStatistics fills
' mcolPatternStatResults by checking IsPatternEnabled against matPatterns, and
' DisplayPatternStatistics sums counts from that list, so matPatterns must be assigned and
' statistics calculated before anything is displayed.
Imports CallaRo
Imports PelviLix
Imports System.Drawing
Imports System.Windows.Forms

Partial Friend Class frmPatternsCPRM3
	Inherits CallaRo.frmBase

#Region "Controls"
#End Region

#Region "Class Level Data"

#End Region

#Region "Initialize"
   ''' <summary>
   ''' Stores the arrays and interfaces in module fields, and the order of steps matters.
   ''' matPatterns is assigned before CalculatePatternStatistics because IsPatternEnabled searches
   ''' it, and statistics are calculated before DisplayPatternStatistics reads them.
   ''' </summary>
   Friend Sub Initialize(
      ByVal sSettingsPath As String,
      ByVal atPatterns() As CPatternSettings,
	      ByVal nAssistantVisibility As CPatternPlotManager.enuPatternVisibility, ByVal nPatternVisibility As CPatternPlotManager.enuPatternVisibility,
         ByVal nBarsToRun As Integer, ByVal nRightEdge As Integer,
         ByVal nPivotTerm As enuTerm, ByVal bDisplayForming As Boolean, ByVal nAssistantTextColor As Integer,
      ByVal bFibonacciST As Boolean, ByVal bFibonacciMT As Boolean, ByVal bFibonacciLT As Boolean,
      ByVal nMinPatterns As Integer, ByVal fMinPPT As Single, ByVal fMinHR As Single, ByVal fMinAPR As Single, ByVal fMaxADD As Single, ByVal bFilterAll As Boolean,
      ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
      ByVal aoDP() As IOTDP, ByVal oIndicators As INSIndicatorLib, ByVal oSignalWatch As IOTSignalWatch)

      Dim nPattern As Integer
      Dim r As Rectangle
      Dim oINI As CIni

      ' The ini object stays open until after InitPatternsGrid has been given it, and is disposed
      ' only then.
      oINI = New CIni(sSettingsPath, "Ini")
	  ' Only the array reference is stored, so the grid and GetDisplaySettings work on the
	  ' caller's own CPatternSettings objects.
	  matPatterns = atPatterns
      msSettingsPath = sSettingsPath

      maoDP = aoDP
      moIndicators = oIndicators
      moSignalWatch = oSignalWatch

      mnLastCustomPattern = -1

      ' The top-left corner of these screen bounds is the point later passed to
      ' RestoreFormPosition.
      r = Screen.GetBounds(Me)

		' Removing index 1 shifts any later tab pages down by one, so code that addresses tabs by
		' index sees different pages when CPRM5 is not authorized.
		If goSecurity.AuthorizedCPRM5() = False Then _
			tabPatterns.TabPages.RemoveAt(1)

		If CBool(goSecurity.AuthorizedCPRM4()) Then
         ' The copy is a separate set of new CPatternSettings objects, so later edits to
         ' matPatterns do not alter it. Every pattern gets an entry and its bCustom flag, but only
         ' CPRM3 patterns also receive enabled, focus list and sub-pattern state; the others keep
         ' what a fresh CPatternSettings holds.
         ReDim matPatternsCopy(UBound(matPatterns))
			For nPattern = 0 To UBound(matPatterns)
            matPatternsCopy(nPattern) = New CPatternSettings()
            matPatternsCopy(nPattern).bCustom = matPatterns(nPattern).bCustom
				If CBool(matPatterns(nPattern).bCPRM3) Then
					matPatternsCopy(nPattern).bEnabled = matPatterns(nPattern).bEnabled
               matPatternsCopy(nPattern).bDisplayInFL = matPatterns(nPattern).bDisplayInFL

               ' Each sub-pattern is re-created under the same PatternCode key, and only Enabled,
               ' DisplayInFL and PatternTerm are carried over.
               For Each oSubPattern As CSubPatternSettings In matPatterns(nPattern).colSubPatterns.Values()
                  matPatternsCopy(nPattern).colSubPatterns.Add(oSubPattern.PatternCode, New CSubPatternSettings())
                  matPatternsCopy(nPattern).colSubPatterns(oSubPattern.PatternCode).Enabled = matPatterns(nPattern).colSubPatterns(oSubPattern.PatternCode).Enabled
                  matPatternsCopy(nPattern).colSubPatterns(oSubPattern.PatternCode).DisplayInFL = matPatterns(nPattern).colSubPatterns(oSubPattern.PatternCode).DisplayInFL
                  matPatternsCopy(nPattern).colSubPatterns(oSubPattern.PatternCode).PatternTerm = matPatterns(nPattern).colSubPatterns(oSubPattern.PatternCode).PatternTerm
               Next oSubPattern
				End If
			Next nPattern

         ' nPeriodicity and nCompression choose both the stored results that are fetched and the
         ' bars-per-year figure used for APR.
         CalculatePatternStatistics(nPeriodicity, nCompression)
         DisplayPatternStatistics()
      Else
         ' Without CPRM4 the statistics frame leaves the layout. Frames below it move up by its
         ' height, and the analyze frame moves down by the patterns and pivots frame heights plus
         ' 16 pixels. The form therefore shrinks by the statistics height minus the analyze frame
         ' height.
         Me.Height = Me.Height - (fraStats.Height - fraAnalyzeSettings.Height)

         fraPatterns.Top = fraPatterns.Top - (fraStats.Height)
         fraTags.Top = fraTags.Top - (fraStats.Height)
         fraRightEdge.Top = fraRightEdge.Top - (fraStats.Height)
         fraAssistantDisplay.Top = fraAssistantDisplay.Top - (fraStats.Height)
         fraPivots.Top = fraPivots.Top - (fraStats.Height)
         fraFibonacci.Top = fraFibonacci.Top - (fraStats.Height)

         fraStats.Visible = False
         fraFilter.Visible = False

         fraAnalyzeSettings.Top = fraAnalyzeSettings.Top + (fraPatterns.Height + fraPivots.Height + 16)
         cmdEnableAll.Visible = False
      End If

		' Me.Size is read after any collapse above, so the size passed here is the reduced one
		' when CPRM4 is not authorized.
		oINI.RestoreFormPosition(Me,  New Point(r.X, r.Y), Me.Size)

      InitPatternsGrid(oINI)
      DisplayPatternsDataInGrid()

		oINI.Dispose()

		' A value outside the four cases leaves the tag option buttons as they were;
		' GetDisplaySettings then falls back to RightEdge if none is checked.
		Select Case nAssistantVisibility
			Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll
				optTagVisibilityAll.Checked = True

			Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge
				optTagVisibilityRightEdge.Checked = True

			Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityMostRecent
				optTagVisibilityMostRecent.Checked = True

			Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityNone
				optTagVisibilityNone.Checked = True
		End Select

      Select Case nPatternVisibility
         Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll
            optPatternVisibilityAll.Checked = True

         Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge
            optPatternVisibilityRightEdge.Checked = True

			Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityMostRecent
				optPatternVisibilityMostRecent.Checked = True

			Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityNone
				optPatternVisibilityNone.Checked = True
		End Select

		' Only one pivot checkbox is set from the single term. Any other value clears all three,
		' and GetDisplaySettings reads them back in ST, MT, LT order.
		Select Case nPivotTerm
			Case enuTerm.enuTermShort	' ST
				chkPivotsST.Checked = True

			Case enuTerm.enuTermMedium	' MT
				chkPivotsMT.Checked = True

			Case enuTerm.enuTermLong	' LT
				chkPivotsLT.Checked = True

			Case Else
				chkPivotsST.Checked = False
				chkPivotsMT.Checked = False
				chkPivotsLT.Checked = False
		End Select

		txtBarsToRun.Text = nBarsToRun.ToString
		txtRightEdge.Text = nRightEdge.ToString
      chkDisplayForming.Checked = bDisplayForming
		' FromWin32 turns the stored Win32 color integer into a Color, and GetDisplaySettings
		' converts it back with ToWin32, so the value round-trips through the label's BackColor.
		lblAssistantTextColor.BackColor = ColorTranslator.FromWin32(nAssistantTextColor)

		chkFibST.Checked = bFibonacciST
		chkFibMT.Checked = bFibonacciMT
		chkFibLT.Checked = bFibonacciLT

      ' The filter boxes are filled only under CPRM4, matching GetDisplaySettings, which returns
      ' before reading them otherwise.
      If CBool(goSecurity.AuthorizedCPRM4()) Then
         txtMinNum.Text = nMinPatterns.ToString
         txtMinPPT.Text = fMinPPT.ToString
         txtMinHR.Text = fMinHR.ToString
         txtMinAPR.Text = fMinAPR.ToString
         txtMaxADD.Text = fMaxADD.ToString()
         chkFilterAll.Checked = bFilterAll
      End If
   End Sub
#End Region

#Region "GetDisplaySettings"
   ''' <summary>
   ''' Because every argument is ByRef, any argument not assigned here keeps what the caller passed
   ''' in; this is how invalid or out-of-range text is ignored.
   ''' </summary>
   Friend Sub GetDisplaySettings(
      ByRef nAssistantVisibility As CPatternPlotManager.enuPatternVisibility,
         ByRef nPatternVisibility As CPatternPlotManager.enuPatternVisibility,
         ByRef nBarsToRun As Integer, ByRef nRightEdge As Integer,
         ByRef nPivotTerm As enuTerm, ByRef bDisplayForming As Boolean, ByRef nAssistantTextColor As Integer,
      ByRef bFibonacciST As Boolean, ByRef bFibonacciMT As Boolean, ByRef bFibonacciLT As Boolean,
      ByRef nMinPatterns As Integer, ByRef fMinPPT As Single, ByRef fMinHR As Single, ByRef fMinAPR As Single, ByRef fMaxADD As Single, ByRef bFilterAll As Boolean,
      ByRef atPatterns() As CPatternSettings)

      ' Hands back the same array reference stored by Initialize, so the caller sees any changes
      ' made to its objects while the form was open.
      atPatterns = matPatterns

      ' Pivot term. Note you can only display one term -- so I made it a select case instead of nested Ifs
      ' as it was originally done.
      '
      Select Case True
         Case chkPivotsST.Checked
            nPivotTerm = enuTerm.enuTermShort

         Case chkPivotsMT.Checked
            nPivotTerm = enuTerm.enuTermMedium

         Case chkPivotsLT.Checked
            nPivotTerm = enuTerm.enuTermLong

         Case Else
            nPivotTerm = enuTerm.enuTermNone
      End Select

		' Select Case True takes the first checked option; if none is checked, tags default to
		' RightEdge.
		Select Case True
			Case optTagVisibilityAll.Checked
				nAssistantVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll

			Case optTagVisibilityRightEdge.Checked
				nAssistantVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge

			Case optTagVisibilityMostRecent.Checked
				nAssistantVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityMostRecent

			Case optTagVisibilityNone.Checked
				nAssistantVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityNone

			Case Else
				nAssistantVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge
		End Select

      ' Patterns follow the same rule: the first checked option wins, and RightEdge applies when
      ' none is checked.
      Select Case True
         Case optPatternVisibilityAll.Checked
            nPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll

			Case optPatternVisibilityRightEdge.Checked
            nPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge

			Case optPatternVisibilityMostRecent.Checked
				nPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityMostRecent

			Case optPatternVisibilityNone.Checked
				nPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityNone

			Case Else
				nPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge
		End Select

		' CInt rounds a fractional entry, so "12.6" becomes 13. Non-numeric text leaves nBarsToRun
		' unchanged, and unlike the right edge, zero or negative numbers are accepted.
		If IsNumeric(txtBarsToRun.Text) Then nBarsToRun = CInt(txtBarsToRun.Text)
		If Not (IsNumeric(txtRightEdge.Text)) Then	' If the box is empty, keep the current value
		ElseIf CInt(txtRightEdge.Text) < 1 Then	' If the box contains a number below 1, keep the current value
		Else	' If the box has a number, use it. 
			nRightEdge = CInt(txtRightEdge.Text)
		End If
		bDisplayForming = chkDisplayForming.Checked
		nAssistantTextColor = ColorTranslator.ToWin32(lblAssistantTextColor.BackColor)

		bFibonacciST = chkFibST.Checked
		bFibonacciMT = chkFibMT.Checked
		bFibonacciLT = chkFibLT.Checked

      ' Without CPRM4 the minimum filters and bFilterAll stay exactly as the caller passed them.
      If Not CBool(goSecurity.AuthorizedCPRM4()) Then Return

		' The minimum pattern count must be numeric and zero or more: "-1" keeps the old value,
		' while "0" is taken.
		If Not ((IsNumeric(txtMinNum.Text))) Then
		ElseIf CInt(txtMinNum.Text) < 0 Then
		Else
			nMinPatterns = CInt(txtMinNum.Text)
		End If

		' Minimum profit per trade and minimum APR accept any numeric value, negatives included.
		' Minimum hit rate must be at least zero, and maximum drawdown must be above zero.
		If IsNumeric(txtMinPPT.Text) Then
			fMinPPT = CSng(txtMinPPT.Text)
		End If

      If IsNumeric(txtMinHR.Text) Then
         If CSng(txtMinHR.Text) >= 0.00 Then
            fMinHR = CSng(txtMinHR.Text)
         End If
      End If

      If IsNumeric(txtMinAPR.Text) Then
         fMinAPR = CSng(txtMinAPR.Text)
      End If

      If IsNumeric(txtMaxADD.Text) Then
         If CSng(txtMaxADD.Text) > 0.00 Then
            fMaxADD = CSng(txtMaxADD.Text)
         End If
      End If

      bFilterAll = chkFilterAll.Checked

	End Sub
#End Region

#Region "CalculatePatternStatistics"
   ''' <summary>
   ''' Builds mcolPatternStatResults, keyed by result description, with four statistics slots per
   ''' key. A result whose nTerm converts to integer k goes into slot k+1, and slot 0 also receives
   ''' every counted result. Sums are gathered in a first pass and turned into averages in a second
   ''' pass, once the counts are known.
   ''' </summary>
   Private Sub CalculatePatternStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

      ' A fresh list on each call discards statistics from any earlier periodicity or compression.
      mcolPatternStatResults = New SortedList(Of String, CPatternResults.TypePatternStatResults())

      Dim oPatterns As ArrayList = goPatternMgr.GetPatternsForStats(nPeriodicity, nCompression)

      ' When Nothing comes back the list stays empty, and DisplayPatternStatistics then reports
      ' zero patterns found.
      If oPatterns IsNot Nothing Then
         For nIndex As Integer = 0 To oPatterns.Count - 1
            Dim oPatternResult As CPatternResult = oPatterns(nIndex)
            If oPatternResult.Results IsNot Nothing Then
               For Each oResult As CPatternBase.TypePatternResult In oPatternResult.Results
                  ' Custom results are counted without checking the settings. The others must pass
                  ' IsPatternEnabled for their pattern, sub-pattern and term. Only main-type
                  ' results are kept.
                  If oResult.bCustom = True OrElse IsPatternEnabled(oResult.sPatternName, oResult.sDescription, oResult.nTerm) Then
                     If oResult.nType = CPatternBase.enuPatternType.enuTypeMain Then
                        Dim nTerms As Integer = 3
                        Dim atResults() As CPatternResults.TypePatternStatResults
                        If mcolPatternStatResults.ContainsKey(oResult.sDescription) Then
                           atResults = mcolPatternStatResults(oResult.sDescription)
                        Else
                           ' ReDim with 3 gives four elements, indexes 0 to 3. Each slot's mnTerm
                           ' is its index minus one, matching the term plus one used when filling.
                           ReDim atResults(nTerms)
                           For nTerm As Integer = 0 To nTerms
                              atResults(nTerm).mnTerm = CType(nTerm - 1, enuTerm)
                           Next
                           mcolPatternStatResults.Add(oResult.sDescription, atResults)
                        End If

                        If nTerms > 0 Then
                           ' The result's nTerm converted to integer, plus one, picks the term
                           ' slot; DisplayPatternStatistics reads slots 1, 2 and 3 for short,
                           ' medium and long.
                           With atResults(CInt(oResult.nTerm) + 1)
                              .mtStats.mnNumPatterns += 1
                              ' For now mfHR counts winning trades, with a profit above zero
                              ' adding 1, and mfAPR holds summed profit; the averaging pass
                              ' converts both.
                              .mtStats.mfHR += CInt(IIf(oResult.fProfit > 0, 1, 0))
                              .mtStats.mfPPT += oResult.fProfit
                              .mtStats.mnTotBIT += oResult.nBarsInTrade
                              .mtStats.mfAPR += oResult.fProfit
                              .mtStats.mfWDD += oResult.fWDD
                           End With
                        End If

                           ' Slot 0 accumulates each counted result regardless of term, and it is
                           ' the slot DisplayPatternStatistics reads for patterns that do not use
                           ' terms.
                           With atResults(0)
                              .mtStats.mnNumPatterns += 1
                              .mtStats.mfHR += CInt(IIf(oResult.fProfit > 0, 1, 0))
                              .mtStats.mfPPT += oResult.fProfit
                              .mtStats.mnTotBIT += oResult.nBarsInTrade
                              .mtStats.mfAPR += oResult.fProfit
                              .mtStats.mfWDD += oResult.fWDD
                           End With

                           If mcolPatternStatResults.ContainsKey(oResult.sDescription) Then     ' If we are calculating stats as array, put the array back in the sorted list
                             mcolPatternStatResults(oResult.sDescription) = atResults
                           End If
                     End If    ' Pattern
                  End If   ' Enabled
               Next  ' Result
            End If
         Next
      End If

      ' The averges now that we know the qty for each term.
      '
      For Each atResults As CPatternResults.TypePatternStatResults() In mcolPatternStatResults.Values
         Dim nNumPatterns As Integer
			Dim nMaxTerms As Integer = atResults.Length - 1

         ' Slots with no patterns are skipped, which avoids dividing by zero and leaves their sums
         ' at zero.
         For nTerm As Integer = 0 To nMaxTerms
            nNumPatterns = atResults(nTerm).mtStats.mnNumPatterns

            If nNumPatterns > 0 Then
               ' Take four results with profits 10, -5, 20 and 15: mfHR becomes 3 / 4 * 100 = 75,
               ' and mfPPT becomes 40 / 4 = 10.
               atResults(nTerm).mtStats.mfHR = atResults(nTerm).mtStats.mfHR / nNumPatterns * 100
               atResults(nTerm).mtStats.mfPPT = atResults(nTerm).mtStats.mfPPT / nNumPatterns

               ' With those profits over 80 total bars in trade and, say, 250 bars per year, APR
               ' becomes 40 * 250 / 80 = 125. When no bars in trade were recorded, mfAPR is left
               ' as the summed profit.
               If atResults(nTerm).mtStats.mnTotBIT > 0 Then
                  ' Annualized (APR) and number of BIT.  
                  ' APR = Total $ Profit * (number of bars per year) / (total number of bars from entry to exit)
					atResults(nTerm).mtStats.mfAPR = ((atResults(nTerm).mtStats.mfAPR * CProfile.GetDefaultTP(nPeriodicity, nCompression).NumBarsPerYear) / atResults(nTerm).mtStats.mnTotBIT)
				End If

				' Drawdown is averaged over the count, so drawdowns of 2, 4, 6 and 8 give 5.
				atResults(nTerm).mtStats.mfWDD = atResults(nTerm).mtStats.mfWDD / nNumPatterns
			End If
		Next
	Next
End Sub
#End Region

#Region "IsPatternEnabled"
	''' <summary>
	''' Finds the settings pattern whose Pattern.UniqueID equals sPattern, then its sub-pattern
	''' whose Name equals sSubPattern, which is the result description used as the statistics key.
	''' The first matching sub-pattern decides: a disabled one gives False, a term-free pattern
	''' gives True, and otherwise the PatternTerm flag for the requested term is tested. The
	''' pattern-level bEnabled flag is not consulted here.
	''' </summary>
	Private Function IsPatternEnabled(ByVal sPattern As String, ByVal sSubPattern As String, ByVal nTerm As enuTerm) As Boolean
		Dim nTermToCheck As enuTerm

      For Each oPattern As CPatternSettings In matPatterns
         If oPattern.Pattern.UniqueID = sPattern Then
            For Each oSubPattern As CSubPatternSettings In oPattern.colSubPatterns.Values
               If (oSubPattern.Name = sSubPattern) Then
                  If oSubPattern.Enabled Then
                     If oPattern.Pattern.UsesTerm Then
                        nTermToCheck = nTerm

                        ' A term other than short, medium or long matches no case, so the search
                        ' moves on to later sub-patterns and ends in False if none decides.
                        Select Case nTermToCheck
                           Case enuTerm.enuTermShort
                              ' PatternTerm is a bit set, so one sub-pattern can be enabled for
                              ' several terms. With the short and long flags set, short and long
                              ' return True and medium returns False.
                              Return ((oSubPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermShort) <> 0)

                           Case enuTerm.enuTermMedium
                              Return ((oSubPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermMedium) <> 0)

                           Case enuTerm.enuTermLong
                              Return ((oSubPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermLong) <> 0)
                        End Select
                     Else    ' This pattern doesn't use terms.
                        Return True
                     End If
                  Else
                     Return False
                  End If
               End If
            Next
         End If
      Next

      ' Reached when no pattern and sub-pattern pair matched, so the result counts as not enabled.
      Return False
   End Function
#End Region

#Region "DisplayPatternStatistics"
   ''' <summary>
   ''' Totals pattern types and occurrences for patterns that are both CPRM3 and enabled, reading
   ''' counts from mcolPatternStatResults. Each enabled term of an enabled sub-pattern counts as one
   ''' type: a sub-pattern flagged short and long adds 2 types plus the counts from slots 1 and 3.
   ''' </summary>
   Private Sub DisplayPatternStatistics()
      Dim nPatternTypes As Integer    ' This is count of the pattern's sub-types -- or how many patterns will match enabled types.
      Dim nNumPatterns As Integer

      ' Initialize calculates statistics only under CPRM4, so this return keeps the lookups below
      ' from running without them.
      If Not CBool(goSecurity.AuthorizedCPRM4()) Then Return

      For Each oPattern As CPatternSettings In matPatterns
         If (oPattern.bCPRM3 AndAlso oPattern.bEnabled) Then
            For Each oSubPattern As CSubPatternSettings In oPattern.colSubPatterns.Values
               If oSubPattern.Enabled Then
                  If oPattern.Pattern.UsesTerm Then
                     If ((oSubPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermShort) <> 0) Then
                        nPatternTypes += 1

                        ' A sub-pattern with no counted results has no key, so it adds a type but
                        ' no occurrences.
                        If mcolPatternStatResults.ContainsKey(oSubPattern.Name) = True Then
                           nNumPatterns += mcolPatternStatResults(oSubPattern.Name)(1).mtStats.mnNumPatterns
                        End If
                     End If

                     If ((oSubPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermMedium) <> 0) Then
                        nPatternTypes += 1

                        If mcolPatternStatResults.ContainsKey(oSubPattern.Name) = True Then
                           nNumPatterns += mcolPatternStatResults(oSubPattern.Name)(2).mtStats.mnNumPatterns
                        End If
                     End If

                     If ((oSubPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermLong) <> 0) Then
                        nPatternTypes += 1

                        If mcolPatternStatResults.ContainsKey(oSubPattern.Name) = True Then
                           nNumPatterns += mcolPatternStatResults(oSubPattern.Name)(3).mtStats.mnNumPatterns
                        End If
                     End If
                  Else    ' This pattern doesn't use terms.
                     nPatternTypes += 1

                     If mcolPatternStatResults.ContainsKey(oSubPattern.Name) = True Then
                        nNumPatterns += mcolPatternStatResults(oSubPattern.Name)(0).mtStats.mnNumPatterns
                     End If
                  End If
               End If
            Next
         End If
      Next

      ' TL receives the label together with the number, so the text it looks up includes the
      ' count.
      lblNumPatterns.Text = TL("Patterns Types: " & nPatternTypes.ToString)
		lblPatternsFound.Text = TL("Patterns Found: " & nNumPatterns.ToString)
	End Sub
#End Region

#Region "TranslateForm"
   ''' <summary>
   ''' Overrides the base form's hook to set captions and tooltips through TL. An ampersand marks a
   ''' caption's access key, and a doubled ampersand shows a literal one.
   ''' </summary>
   Protected Overloads Overrides Sub TranslateForm()
      Me.Text = TL("Edit Pattern Settings")

      ' The report button's caption depends on CPRM5, the same authorization that decides in
      ' Initialize whether the second tab page is kept.
      If goSecurity.AuthorizedCPRM5() Then _
         cmdReport.Text = TL("&Show All") _
      Else _
         cmdReport.Text = TL("&Report")

      cmdApply.Text = TL("&Apply")
      cmdRestore.Text = TL("Restore")
      cmdEnableAll.Text = TL("Enable All")
      cmdEditPattern.Text = TL("&Edit")
      cmdClose.Text = TL("&Close")

      fraPatterns.Text = TL("Patterns to Display")
      optPatternVisibilityAll.Text = TL("&All")
      optPatternVisibilityRightEdge.Text = TL("&Right Edge Only")
      optPatternVisibilityMostRecent.Text = TL("&Most Recent")
      optPatternVisibilityNone.Text = TL("&None")
      fraTags.Text = TL("Tags to Display")
      optTagVisibilityAll.Text = TL("&All")
      optTagVisibilityRightEdge.Text = TL("&Right Edge Only")
      optTagVisibilityMostRecent.Text = TL("&Most Recent")
      optTagVisibilityNone.Text = TL("&None")
		fraAssistantDisplay.Text = TL("Assistant Display Settings")
      lblAssistantText.Text = TL("Assistant Text Color:")
      cmdChangeTextColor.Text = TL("&Change..")

      fraAnalyzeSettings.Text = TL("Analyze Settings")
      lblNumBarsToAnalyze.Text = TL("Number of Bars to Analyze:")
      lblAnalyzeBars.Text = TL("bars")

      fraRightEdge.Text = TL("Focus List && Charts Display Tolerance (Right Edge Only)")
      lblRightEdge.Text = TL("Display Patterns&&Tags Found Within Last:")
      chkDisplayForming.Text = TL("&Display Forming Patterns")
      lblDisplayBars.Text = TL("bars")

      fraFibonacci.Text = TL("Fibonacci Indicators to Display")
      chkFibST.Text = TL("S&hort")
      chkFibMT.Text = TL("M&edium")
      chkFibLT.Text = TL("L&ong")

		ToolTip1.SetToolTip(cmdEditPattern, TL("Edit the line styles of the selected pattern"))
      ToolTip1.SetToolTip(cmdApply, TL("Apply the filter to disable subpatterns."))
      ToolTip1.SetToolTip(cmdReport, TL("Show the full pattern report."))
      ToolTip1.SetToolTip(cmdRestore, TL("Restore enabled patterns."))
      ToolTip1.SetToolTip(cmdEnableAll, TL("Enable all subpatterns."))
		ToolTip1.SetToolTip(cmdClose, TL("Close the form"))

		ToolTip1.SetToolTip(chkPivotsST, TL("Display short term pivots in all charts."))
		ToolTip1.SetToolTip(chkPivotsMT, TL("Display medium term pivots in all charts."))
		ToolTip1.SetToolTip(chkPivotsLT, TL("Display long term pivots in all charts."))

		ToolTip1.SetToolTip(optPatternVisibilityAll, TL("Display all enabled patterns in the chart"))
		ToolTip1.SetToolTip(optPatternVisibilityRightEdge, TL("Display all patterns within the right edge of the chart."))
		ToolTip1.SetToolTip(optPatternVisibilityMostRecent, TL("Display the most recent occurrence of the pattern."))
		ToolTip1.SetToolTip(optPatternVisibilityNone, TL("Display the pattern only, when the mouse hovers over an a tag."))
		ToolTip1.SetToolTip(optTagVisibilityAll, TL("Display all tags for the enabled patterns in the chart"))
		ToolTip1.SetToolTip(optTagVisibilityRightEdge, TL("Display all tags within the right edge of the chart."))
		ToolTip1.SetToolTip(optTagVisibilityMostRecent, TL("Display the tag of the most recent occurrence of the pattern."))
		ToolTip1.SetToolTip(optTagVisibilityNone, TL("Don't display tags"))
		ToolTip1.SetToolTip(lblAssistantTextColor, TL("Color of assistant text."))
		ToolTip1.SetToolTip(txtRightEdge, TL("Enter the number of bars, which define the 'right edge'."))
		ToolTip1.SetToolTip(chkDisplayForming, TL("Check to display forming patterns."))
      ToolTip1.SetToolTip(chkFibST, TL("Turn on\off Fibonacci short term indicator."))
      ToolTip1.SetToolTip(chkFibMT, TL("Turn on\off Fibonacci medium term indicator."))
      ToolTip1.SetToolTip(chkFibLT, TL("Turn on\off Fibonacci long term indicator."))

	End Sub
#End Region

End Class
