' Checks the GA training settings on the block form before a run and lets the user seed the AI
' editor with ready-made inputs. ValidateInput walks the fields in a fixed order and stops at the
' first bad one: it shows a localized message box, jumps to a shared exit label and returns False.
' CheckExistance asks moGA about its knowledge bases and sets the rerun and reset buttons to
' match. The load-inputs handler builds formula strings from the global indicator collection. It
' turns them into TypeInputCopy arrays through ConvertIndicatorsToTypeInputCopy, and
' ConvertBooleansToTypeInputCopy reuses that converter before changing the measurement type.
Imports PelviLix.modAITypes
Imports PelviLix.modGeneral
Imports CallaRo.modLocalize
Imports NSIndicators
Imports CallaRo.CIndicatorBase
Imports CallaRo.CPlottableBase
Imports NSVotingEngineResource
Imports CALMEVIA.CVBAIndicator

Partial Friend Class frmBlockGASignals
  Inherits CallaRo.frmBase


#Region "  Private Methods  "

  ''' <summary>
  ''' Returns True only if every applicable check passes. nInput is the upper bound for Min Active
  ''' Genes in the normal case, and nNumFreqDomainInputs is the bound when frequency-domain mode is
  ''' checked. Checks that depend on a checkbox or option button run only when it is checked. The
  ''' Min/Max Active Genes, Number of Rules, Population Size, Discretization, Mutation,
  ''' Reinitialize, Max Inputs and Replace Lowest Inputs fields are always checked.
  ''' </summary>
  Private Function ValidateInput(ByVal nInput As Integer, _
                                  ByVal nNumFreqDomainInputs As Integer) As Boolean

    Dim nValue As Integer
    Dim rValue As Single

    ' The target control is validated first. If it fails, this method returns False without
    ' showing a message box of its own.
    If ctlAITarget1.ValidateInput = False Then ValidateInput = False : GoTo hValidateInput

    If optCustomDate.Checked Then

      If Not IsNumeric(txtBarsPriorTo.Text) Then

        MsgBox(TL("The 'Bars prior to' value needs to be a numeric value!"), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

      ' CInt rounds fractional text, so "2.6" becomes 3 before the sign test; the only rejection
      ' here is a negative result.
      nValue = CInt(txtBarsPriorTo.Text)

      If nValue < 0 Then

        MsgBox(TL("The 'Bars prior to' value needs to be a positive value."), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

      ' Only one of the two date controls is checked. mbWindows10 decides whether txtLastDate or
      ' tpLastDate supplies the text.
      If mbWindows10 Then
        If Not IsDate(txtLastDate.Text) Then

          MsgBox(TL("The 'date' value needs to be a valid date!"), _
                 MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                 BLOCK)

          ValidateInput = False : GoTo hValidateInput

        End If
      Else
        If Not IsDate(tpLastDate.Text) Then

          MsgBox(TL("The 'date' value needs to be a valid date!"), _
                 MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                 BLOCK)

            ValidateInput = False : GoTo hValidateInput

          End If
        End If

    End If

    If chkProfit.Checked Then

      If Not IsNumeric(txtProfit.Text) Then

        MsgBox(TL("The 'Proft per Trade' value needs to be a numeric value!"), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

    End If

    If chkHitRate.Checked Then

      If Not IsNumeric(txtHitRate.Text) Then

        MsgBox(TL("The 'Hits' value needs to be a numeric value!"), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

      ' IsNumeric passed above, so CSng cannot fail here. Zero is accepted, and only negative hit
      ' rates are rejected.
      rValue = CSng(txtHitRate.Text)

      If rValue < 0 Then

        MsgBox(TL("The 'HitRate' value needs to be a positive value!"), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

      ' Min Profit only has to be numeric; no range is enforced on it.
      If Not IsNumeric(txtMinProfit.Text) Then

        MsgBox(TL("The 'Min Profit for Hit Rate' value needs to be a numeric value!"), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

    End If

    If chkAPR.Checked Then

      If Not IsNumeric(txtAPR.Text) Then

        MsgBox(TL("The 'Hit Rate' value needs to be a numeric value!"), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

    End If

    If chkMinHits.Checked Then

      ' The percent sign is stripped and the text trimmed before the numeric test, so "15 %" is
      ' accepted as the number 15 in percent form.
      If Not IsNumeric(txtMinHits.Text.Replace("%", "").Trim) Then

        MsgBox(TL("The 'Min Hits' value needs to be a numeric value!"), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

      ' A value containing "%" is a relative amount and must be above zero, e.g. "0.5%" passes and
      ' "0%" fails. Without "%" it is an absolute count that must be at least 1.
      If txtMinHits.Text.Contains("%") Then

          ' The stripped text is converted implicitly to the Single rValue, which works because
          ' IsNumeric already passed on the same stripped string.
          rValue = txtMinHits.Text.Replace("%", "").Trim

          If rValue <= 0 Then

          MsgBox(TL("The 'Min Hits' value needs to be a positive number!"), _
                 MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                 BLOCK)

          ValidateInput = False : GoTo hValidateInput

        End If
      Else

        ' The implicit conversion to Integer rounds, so "0.4" becomes 0 and is then rejected by
        ' the at-least-1 test.
        nValue = txtMinHits.Text

          If nValue < 1 Then

          MsgBox(TL("The 'Min Hits' value needs to be at least 1!"), _
                 MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                 BLOCK)

          ValidateInput = False : GoTo hValidateInput

        End If
      End If

    End If

    If chkMaxHits.Checked Then

      If Not IsNumeric(txtMaxHits.Text.Replace("%", "").Trim) Then

        MsgBox(TL("The 'Max Hits' value needs to be a numeric value!"), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

      ' Same two-mode rule as Min Hits: with "%" the value must be above zero, without it the
      ' value must be at least 1.
      If txtMaxHits.Text.Contains("%") Then

        rValue = txtMaxHits.Text.Replace("%", "").Trim

        If rValue <= 0 Then

          MsgBox(TL("The 'Max Hits' value needs to be a positive number!"), _
                 MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                 BLOCK)

          ValidateInput = False : GoTo hValidateInput

        End If
      Else

        nValue = txtMaxHits.Text

        If nValue < 1 Then

          MsgBox(TL("The 'Max Hits' value needs to be at least 1!"), _
                 MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                 BLOCK)

          ValidateInput = False : GoTo hValidateInput

        End If

      End If


      ' The cross-check runs only when both limits are enabled. Both sides have "%" removed and
      ' are compared as plain numbers, so "20%" against "5" compares 20 with 5. Equal values pass
      ' because only strictly smaller is rejected.
      If chkMinHits.Checked Then
        If CSng(txtMaxHits.Text.Replace("%", "")) < CSng(txtMinHits.Text.Replace("%", "")) Then

          MsgBox(TL("'Max Hits' must be greater than 'Min Hits'!"), _
                 MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                 BLOCK)

          ValidateInput = False : GoTo hValidateInput

        End If
      End If

    End If


    If chkUniqueness.Checked Then

      If Not IsNumeric(txtUniqueness.Text) Then

        MsgBox(TL("The 'Uniqueness' value needs to be a numeric value!"), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

      rValue = CSng(txtUniqueness.Text)

      ' Uniqueness is a 0 to 100 range with both ends included.
      If rValue < 0 OrElse rValue > 100 Then

        MsgBox(TL("The 'Uniqueness' value needs to be between 0 and 100!"), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

    End If

    If chkMinEC.Checked Then

      If Not IsNumeric(txtMinEC.Text) Then

        MsgBox(TL("The 'Min EC' value needs to be a numeric value!"), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

    End If

    If Not IsNumeric(txtMinGenes.Text) Then

      MsgBox(TL("The 'Min Active Genes' value needs to be a numeric value!"), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    Else

      ' txtMinGenes was just confirmed numeric, so this CInt is safe. The value is then bounded by
      ' whichever gene count applies to the current mode.
      nValue = CInt(txtMinGenes.Text)

      If chkFrequencyDomain.Checked Then

        If nValue > nNumFreqDomainInputs Then

          MsgBox(TL("The 'Min Active Genes' value cannot be greater than the number of genes specified!"), _
                 MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                 BLOCK)

          ValidateInput = False : GoTo hValidateInput

        End If

      Else

        If nValue > nInput Then

          MsgBox(TL("The 'Min Active Genes' value cannot be greater than the number of genes specified!"), _
                 MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                 BLOCK)

          ValidateInput = False : GoTo hValidateInput

        End If

      End If

      ' Zero or negative minimums are only rejected when chkDontCare is checked; otherwise 0
      ' passes this block.
      If nValue <= 0 And chkDontCare.Checked Then

        MsgBox(TL("The 'Min Active Genes' value must be greater than zero!"), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

    End If

    If Not IsNumeric(txtMaxGenes.Text) Then

      MsgBox(TL("The 'Max Active Genes' value needs to be a numeric value!"), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    Else

      ' Max Active Genes must be numeric even when its checkbox is off. The comparison with the
      ' minimum only runs when it is on, e.g. max 3 with min 5 fails.
      If chkMaxGenesEnabled.Checked Then

        ' txtMinGenes is already known to be numeric here, because a non-numeric value would have
        ' left through the exit label above.
        If CInt(txtMaxGenes.Text) < CInt(txtMinGenes.Text) Then

          MsgBox(TL("The 'Max Active Genes' value cannot be less than the 'Min Active Genes' value!"), _
                 MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                 BLOCK)

          ValidateInput = False : GoTo hValidateInput

        End If

      End If

    End If

    If Not IsNumeric(txtNumRules.Text) Then

      MsgBox(TL("The 'Number of Rules' value needs to be a numeric value!"), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    End If

    nValue = CInt(txtNumRules.Text)

    If nValue < 1 Then

      MsgBox(TL("The 'Number of Rules' value needs to be a positive value."), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    End If

    If Not IsNumeric(txtPopSize.Text) Then

      MsgBox(TL("The 'Population Size' value needs to be a numeric value!"), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    End If

    nValue = CInt(txtPopSize.Text)

    If nValue < 1 Then

      MsgBox(TL("The 'Population Size' value needs to be a positive value."), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    End If

    ' Both fields have passed their numeric and at-least-1 checks by now. Rules must be strictly
    ' fewer than the population, so 50 rules with a population of 50 is rejected.
    If CInt(txtNumRules.Text) >= CInt(txtPopSize.Text) Then

      MsgBox(TL("The 'Number of Rules' needs to be smaller than the 'Population Size'."), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    End If

    If Not IsNumeric(txtDiscretization.Text) Then

      MsgBox(TL("The 'Discretization intervals' value needs to be a numeric value!"), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    End If

    nValue = CInt(txtDiscretization.Text)

    ' The lowest accepted number of discretization intervals is 3.
    If nValue < 3 Then

      MsgBox(TL("The 'Discretization intervals' value needs to be greater than 2."), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    End If

    If Not IsNumeric(txtMutation.Text) Then

      MsgBox(TL("The 'Mutation Rate' value needs to be a numeric value!"), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    End If

    rValue = CSng(txtMutation.Text)

    ' The mutation rate is a percentage, so 0 and 100 are both allowed and 100.5 is not.
    If rValue < 0 Or rValue > 100 Then

      MsgBox(TL("The 'Mutation Rate' value needs to be between 0% and 100%."), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    End If

    If chkCombineHits.Checked Then

      If Not IsNumeric(txtConsecutiveBars.Text) Then

        MsgBox(TL("The 'Consecutive Bars' value needs to be a numeric value!"), _
         MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
         BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

      rValue = CSng(txtConsecutiveBars.Text)

      ' The value is read as a Single, so 1 passes and 0.5 is rejected.
      If rValue < 1 Then

        MsgBox(TL("The 'Consecutive Bars' value must be greater than 1."), _
         MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
         BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

    End If

    ' The iteration count is only checked when the max-iterations option is selected.
    If optMaxIter.Checked Then

      If Not IsNumeric(txtIterations.Text) Then

        MsgBox(TL("The 'Convergence - Stops After' value needs to be a numeric value!"), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

      nValue = CInt(txtIterations.Text)

      If nValue < 1 Then

        MsgBox(TL("The 'Convergence - Stops After' value needs to be a positive value."), _
               MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
               BLOCK)

        ValidateInput = False : GoTo hValidateInput

      End If

    End If

    If Not IsNumeric(txtReInitialize.Text) Then

      MsgBox(TL("The 'Reinitialize population' value needs to be a numeric value!"), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    End If

    nValue = CInt(txtReInitialize.Text)

    If nValue < 1 Then

      MsgBox(TL("The 'Reinitialize population' value needs to be a positive value."), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    End If

    ' OrElse stops CInt from running on non-numeric text. Non-numeric and below-1 input share one
    ' message.
    If Not IsNumeric(txtNumMaxInputs.Text) OrElse CInt(txtNumMaxInputs.Text) < 1 Then

      MsgBox(TL("The 'Max Inputs' value needs to be a positive value."), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    End If

    If Not IsNumeric(txtNumInputReplacement.Text) OrElse CInt(txtNumInputReplacement.Text) < 1 Then

      MsgBox(TL("The 'Replace Lowest Inputs' value needs to be a positive value."), _
             MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
             BLOCK)

      ValidateInput = False : GoTo hValidateInput

    End If

    ' Reached only when no check jumped to the label. Every failure path has already set False
    ' before its GoTo.
    ValidateInput = True

' Common exit point for all failures and for success. The return value is whatever was assigned to
' ValidateInput before arriving here.
hValidateInput:

    Exit Function

  End Function

  ''' <summary>
  ''' Sets the rerun button caption from the knowledge-base flags. Does nothing if moGA has not been
  ''' created.
  ''' </summary>
  Private Sub CheckExistance()

    If moGA Is Nothing Then Exit Sub

    ' After this call the method reads mbLong, mbShort and mbSamples to choose the button state.
    moGA.CheckKBs(mbLong, mbShort, mbSamples)

    ' With neither long nor short set, training starts from scratch. cmdReset is hidden only when
    ' mbSamples is also False, and this method never makes it visible again.
    If mbLong = False And mbShort = False Then

      chkRerun.Text = TL("Train GA")
      If mbSamples = False Then cmdReset.Visible = False

    Else

      chkRerun.Text = TL("Resume training GA")

    End If

  End Sub

#End Region

#Region "  Properties  "

  ''' <summary>
  ''' Read-only access to mbReset.
  ''' </summary>
  Public ReadOnly Property Reset() As Boolean
    Get
      Reset = mbReset
    End Get
  End Property

#End Region

#Region "  Events  "

  ''' <summary>
  ''' For each indicator that is not a CALMEVIA.CVBAIndicator, this adds one plain input and two
  ''' Boolean formulas. For example, ShortNameParam "RSI(14)" gives the input "RSI(14)" and the
  ''' Booleans "RSI(14)&gt;SMA(RSI(14), 50)" and "C&gt;RSI(14)".
  ''' </summary>
  Private Sub cmdLoadInputs_Click(sender As Object, e As EventArgs) Handles cmdLoadInputs.Click

    Dim osIndicators As New List(Of String)
    Dim osBooleans As New List(Of String)

    For Each oIndicator As CallaRo.CIndicatorBase In gcolAllIndicatorObjects.Values
      ' VBA-based indicators are left out entirely, so they produce neither a plain input nor
      ' Boolean formulas.
      If TypeOf (oIndicator) Is CALMEVIA.CVBAIndicator Then
        'skip
      Else
        osIndicators.Add(oIndicator.ShortNameParam)
        osBooleans.Add(oIndicator.ShortNameParam + ">SMA(" + oIndicator.ShortNameParam + ", 50)")
        osBooleans.Add("C>" + oIndicator.ShortNameParam)

      End If
    Next


    ' Plain indicator inputs are added first and the Boolean batch second. Both go to the editor
    ' with the same flags.
    Dim oInputs() As TypeInputCopy = ConvertIndicatorsToTypeInputCopy(osIndicators)

    ctlAIEditor1.AddInputs(oInputs, False, True)

    'create booleans from indicators
    oInputs = ConvertBooleansToTypeInputCopy(osBooleans)

    ctlAIEditor1.AddInputs(oInputs, False, True)

  End Sub


  ''' <summary>
  ''' Builds inputs with the indicator defaults, then changes each nType to a binary constant; every
  ''' other field keeps the indicator default. Returns Nothing when the list is empty, because the
  ''' inner converter does.
  ''' </summary>
  Function ConvertBooleansToTypeInputCopy(ByVal oIndicators As List(Of String)) As TypeInputCopy()
    Dim oBinaries As TypeInputCopy() = ConvertIndicatorsToTypeInputCopy(oIndicators)
    If oBinaries Is Nothing Then Return Nothing

    ' The loop writes into the array elements in place, so no separate copy is needed.
    For i As Integer = 0 To oBinaries.Length - 1
      oBinaries(i).nType = enuAIMeasurementType.enuAIBinaryConstant
    Next
    Return oBinaries
  End Function

  ''' <summary>
  ''' Maps each formula string to one TypeInputCopy in list order. An empty list returns Nothing
  ''' rather than a zero-length array.
  ''' </summary>
  Function ConvertIndicatorsToTypeInputCopy(ByVal oIndicators As List(Of String)) As TypeInputCopy()
    Dim nCount As Integer = oIndicators.Count
    If nCount = 0 Then
      Return Nothing
    End If
    ' The array is sized to exactly nCount elements, and i advances once per string to fill them
    ' in order.
    Dim oCopy(nCount - 1) As TypeInputCopy
    Dim i As Integer = 0
    For Each oIndicator As String In oIndicators
      oCopy(i) = New TypeInputCopy()
      With oCopy(i)
        .sFormula = oIndicator
        .nType = enuAIMeasurementType.enuAIMeasuredIndicatorValue
        ' Each input starts optional, dynamic, with no signal and no symbol, condition or ProgID,
        ' and with timeframe 0.
        .bRequired = False
        .nSignal = enuAISignalType.enuAISignalNone
        .sSymbol = ""
        .sCondition = ""
        .nTimeframe = 0
        .bDynamic = True
        .sProgID = ""
        'redim parameters array
        ReDim .afParameters(-1)

        ' Both nIndexSystemMeas and nTolerance start at -1.
        .nIndexSystemMeas = -1
        .nTolerance = -1

        ' Frequency-domain settings start off, with an empty name and a count of zero.
        .bFrequencyDomain = False
        .sFrequencyDomain = ""
        .nFrequencyDomain = 0


      End With

      i += 1
    Next

    Return (oCopy)
  End Function

#End Region

End Class
