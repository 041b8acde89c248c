' Hosts the settings editor for block voting: lookback period in bars, vote method, vote
' percentage, conflict resolution and conflict percentage. Initialize loads the values, and
' optionally a parameter delegate, into the controls; ValidateInput checks the text boxes and
' GetValues reads everything back. Percentages are shown as 0 to 100 but are passed in and out as
' 0 to 1 fractions. When a delegate is supplied, clicks on options and boxes do not edit values
' but report a parameter key to the delegate, and typing is blocked. The mbStrategyVoting flag
' picks between Vote Line and Signal Line wording.
Option Strict Off
Option Explicit On 

Imports CallaRo.modLocalize

Partial Friend Class ctlBlockVoting
  Inherits CallaRo.ctlBase

  ''' <summary>
  ''' False until Initialize runs; TranslateForm reads it to pick strategy (Vote Line) or input
  ''' (Signal Line) texts and tooltips.
  ''' </summary>
  Private mbStrategyVoting As Boolean
  ''' <summary>
  ''' When not Nothing the control is in parameter-picking mode: option clicks and box clicks go to
  ''' this delegate instead of editing the settings.
  ''' </summary>
  Private mdelAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter

  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  ''' <summary>
  ''' Both branches set the same controls, so every label and tooltip gets text whichever flag value
  ''' is in effect when this runs.
  ''' </summary>
  Protected Overrides Sub TranslateForm()

    fraVotingTolerance.Text = TL("Voting Tolerance")
    fraFilter.Text = TL("Voting Method")
    fraConflictResolution.Text = TL("Conflict Resolution")
    lblVotingTolerance.Text = TL("Lookback period:")
    lblBars.Text = TL("bars")
    If mbStrategyVoting Then
      lblVotingMethod.Text = TL("Generate Vote Line signals using:")
      optBestAdvisorRating.Text = TL("B&est signal according to Advisor Rating")
      optBestRank.Text = TL("&Best signal according to Strategy Rank")
      optAny.Text = TL("&Majority of Longs (or Shorts)")
      optAll.Text = TL("&All strategies below Vote Line must fire Long (or Short)")
      optPercent.Text = TL("At &Least")
      lblPercent.Text = TL("% of All Strategies below the Vote Line must fire Long (or Short)")
      lblConflict.Text = TL("In the event of conflicting signals within the Lookback Period,")
      optIgnore.Text = TL("&Generate signals anyway (ignore the conflict)")
      optNeither.Text = TL("&Do not generate a signal")
      optAtLeast.Text = TL("A&t least")
      lblAtLeast.Text = TL("% of all signals below the Vote Line must fire Long (or Short) in the direction of the signal")
    Else
      lblVotingMethod.Text = TL("Generate signals using:")
      optBestAdvisorRating.Text = TL("B&est signal according to Score")
      optBestRank.Text = TL("&Best signal according to Rank")
      optAny.Text = TL("&Majority of Longs (or Shorts)")
      optAll.Text = TL("&All inputs below Signal Line must fire Long (or Short)")
      optPercent.Text = TL("At &Least")
      lblPercent.Text = TL("% of all inputs below the Signal Line must fire Long (or Short)")
      lblConflict.Text = TL("In the event of conflicting signals within the Lookback Period,")
      optIgnore.Text = TL("&Generate signals anyway (ignore the conflict)")
      optNeither.Text = TL("&Do not generate a signal")
      optAtLeast.Text = TL("A&t least")
      lblAtLeast.Text = TL("% of all signals below the Signal Line must fire Long (or Short) in the direction of the signal")
    End If
    If mbStrategyVoting Then
      ToolTip1.SetToolTip(optBestAdvisorRating, TL("Select signals based on the best advisor rating."))
      ToolTip1.SetToolTip(optBestRank, TL("Select signals based on the best strategy."))
      ToolTip1.SetToolTip(optAny, TL("A single signal is enough to pass to the voteline."))
      ToolTip1.SetToolTip(optAll, TL("All need to fire, to pass to the voteline."))
      ToolTip1.SetToolTip(optPercent, TL("The specified percentage of signals is required, to pass to the voteline."))
      ToolTip1.SetToolTip(optIgnore, TL("If a conflict occurs between longs and shorts, ignore the conflict."))
      ToolTip1.SetToolTip(optNeither, TL("If a conflict occurs between longs and shorts, the signal will still pass to the voteline."))
      ToolTip1.SetToolTip(optAtLeast, TL("If a conflict occurs between longs and shorts, a signal will pass to the voteline if the specified percentage is met."))
      ToolTip1.SetToolTip(txtVotingTolerance, TL("Enter the number of bars, in which period the signals are considered for the voteline."))
      ToolTip1.SetToolTip(txtFilterPct, TL("Enter the percentage of signals required, to pass to the voteline."))
      ToolTip1.SetToolTip(txtConflictPct, TL("Enter the percentage of signals required, to pass to the voteline."))
    Else
      ToolTip1.SetToolTip(optBestAdvisorRating, TL("Select signals based on the best score."))
      ToolTip1.SetToolTip(optBestRank, TL("Select signals based on the best system."))
      ToolTip1.SetToolTip(optAny, TL("A single signal is enough to pass to the signal line."))
      ToolTip1.SetToolTip(optAll, TL("All need to fire, to pass to the signal line."))
      ToolTip1.SetToolTip(optPercent, TL("The specified percentage of signals is required, to pass to the signal line."))
      ToolTip1.SetToolTip(optIgnore, TL("If a conflict occurs between longs and shorts, ignore the conflict."))
      ToolTip1.SetToolTip(optNeither, TL("If a conflict occurs between longs and shorts, the signal will still pass to the signal line."))
      ToolTip1.SetToolTip(optAtLeast, TL("If a conflict occurs between longs and shorts, a signal will pass to the signal line if the specified percentage is met."))
      ToolTip1.SetToolTip(txtVotingTolerance, TL("Enter the number of bars, in which period the signals are considered for the signal line."))
      ToolTip1.SetToolTip(txtFilterPct, TL("Enter the percentage of signals required, to pass to the signal line."))
      ToolTip1.SetToolTip(txtConflictPct, TL("Enter the percentage of signals required, to pass to the signal line."))
    End If
  End Sub

  ''' <summary>
  ''' Without a delegate, exclusivity is set by hand: each of the five vote options gets Checked
  ''' only if it is the sender. With a delegate, the checked state is left alone and the
  ''' "VoteMethod" key is reported as a list parameter.
  ''' </summary>
  Private Sub optVotingMethod_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBestAdvisorRating.Click, optBestRank.Click, _
    optAny.Click, optAll.Click, optPercent.Click
    If mdelAddParam Is Nothing Then
      optBestAdvisorRating.Checked = (sender Is optBestAdvisorRating)
      optBestRank.Checked = (sender Is optBestRank)
      optAny.Checked = (sender Is optAny)
      optAll.Checked = (sender Is optAll)
      optPercent.Checked = (sender Is optPercent)
    Else
      ' Declaring bound 2 gives three elements; only the last holds the key, and elements 0 and 1
      ' stay Nothing.
      Dim sKeys(2) As String
      sKeys(2) = "VoteMethod"
      mdelAddParam.Invoke(sKeys, CallaRo.enuFieldType.enumList, True, 0, 4, 1)
    End If
  End Sub

  Private Sub optConflict_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    optIgnore.Click, optNeither.Click, optAtLeast.Click
    ' Same pattern as the vote-method handler, for the three conflict options and the
    ' "ConflictResolution" key with the numbers 0, 2 and 1.
    If mdelAddParam Is Nothing Then
      optIgnore.Checked = (sender Is optIgnore)
      optNeither.Checked = (sender Is optNeither)
      optAtLeast.Checked = (sender Is optAtLeast)
    Else
      Dim sKeys(2) As String
      sKeys(2) = "ConflictResolution"
      mdelAddParam.Invoke(sKeys, CallaRo.enuFieldType.enumList, True, 0, 2, 1)
    End If
  End Sub

  ''' <summary>
  ''' "Is Nothing = False" evaluates as (mdelAddParam Is Nothing) = False, so keys are swallowed
  ''' only in picker mode, keeping the shown values from being typed over.
  ''' </summary>
  Private Sub txt_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtVotingTolerance.KeyDown, _
    txtFilterPct.KeyDown, txtConflictPct.KeyDown, optAll.KeyDown
    If mdelAddParam Is Nothing = False Then
      e.SuppressKeyPress = True
    End If
  End Sub

  ''' <summary>
  ''' Only acts in picker mode, reporting "Tolerance" as an integer parameter with the numbers 0, 10
  ''' and 1; in normal mode a click does nothing here.
  ''' </summary>
  Private Sub txtVotingTolerance_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVotingTolerance.Click
    If mdelAddParam Is Nothing = False Then
      Dim sKeys(2) As String
      sKeys(2) = "Tolerance"
      mdelAddParam.Invoke(sKeys, CallaRo.enuFieldType.enumInteger, False, 0, 10, 1)
    End If
  End Sub

  ''' <summary>
  ''' Reports "VotePct" as an integer parameter with 0, 100 and 10, the same numbers as the conflict
  ''' percentage box.
  ''' </summary>
  Private Sub txtFilterPct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilterPct.Click
    If mdelAddParam Is Nothing = False Then
      Dim sKeys(2) As String
      sKeys(2) = "VotePct"
      mdelAddParam.Invoke(sKeys, CallaRo.enuFieldType.enumInteger, False, 0, 100, 10)
    End If
  End Sub

  Private Sub txtConflictPct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtConflictPct.Click
    If mdelAddParam Is Nothing = False Then
      Dim sKeys(2) As String
      sKeys(2) = "ConflictPct"
      mdelAddParam.Invoke(sKeys, CallaRo.enuFieldType.enumInteger, False, 0, 100, 10)
    End If
  End Sub

  ''' <summary>
  ''' Runs for any vote option change: the percentage box is usable only under At Least, and the
  ''' whole conflict frame is disabled while All is chosen.
  ''' </summary>
  Private Sub FilterCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optAny.CheckedChanged, optAll.CheckedChanged, _
    optPercent.CheckedChanged, optBestRank.CheckedChanged, optBestAdvisorRating.CheckedChanged

    txtFilterPct.Enabled = optPercent.Checked
    fraConflictResolution.Enabled = Not optAll.Checked

  End Sub

  ''' <summary>
  ''' The conflict percentage box is usable only while the At Least conflict option is checked.
  ''' </summary>
  Private Sub ConflictResolutionCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optIgnore.CheckedChanged, optNeither.CheckedChanged, _
    optAtLeast.CheckedChanged
    txtConflictPct.Enabled = optAtLeast.Checked
  End Sub

  ''' <summary>
  ''' Must run before GetValues is useful, since it fills the boxes and options. Fractions are
  ''' scaled for display, e.g. fVotePct 0.6 becomes "60". A vote method or conflict value matching
  ''' no case leaves the options as they were.
  ''' </summary>
  Public Sub Initialize(ByVal bStrategyVoting As Boolean, ByVal bEnableBestScore As Boolean, ByVal bARM2 As Boolean, ByVal nVotingTolerance As Integer, ByVal nVoteMethod As CBlockVoting.enuVoteMethod, ByVal fVotePct As Single,
    ByVal nConflictResolution As CBlockVoting.enuConflictResolution, ByVal fConflictPct As Single, ByVal delAddparam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter)

    optBestAdvisorRating.Enabled = bEnableBestScore
    txtVotingTolerance.Text = nVotingTolerance.ToString
    txtFilterPct.Text = (100 * fVotePct).ToString
    txtConflictPct.Text = (100 * fConflictPct).ToString
    ' Hiding the frame leaves its options checked, so GetValues still returns the vote method set
    ' below.
    If bARM2 Then fraFilter.Visible = False

    Select Case nVoteMethod
      Case CBlockVoting.enuVoteMethod.enuAny
        optAny.Checked = True
      Case CBlockVoting.enuVoteMethod.enuAll
        optAll.Checked = True
      Case CBlockVoting.enuVoteMethod.enuPercent
        optPercent.Checked = True
      Case CBlockVoting.enuVoteMethod.enuBestRank
        optBestRank.Checked = True
      Case CBlockVoting.enuVoteMethod.enuBestScore
        optBestAdvisorRating.Checked = True
    End Select

    Select Case nConflictResolution
      Case CBlockVoting.enuConflictResolution.enuNoSignal
        optNeither.Checked = True
      Case CBlockVoting.enuConflictResolution.enuPercent
        optAtLeast.Checked = True
      Case CBlockVoting.enuConflictResolution.enuIgnore
        optIgnore.Checked = True
    End Select

    ' The flag and delegate are stored only after the options are checked, so the CheckedChanged
    ' handlers fired above do not depend on them.
    mbStrategyVoting = bStrategyVoting
    mdelAddParam = delAddparam

    ' The hand cursor marks every clickable item while in picker mode; without a delegate the
    ' default cursors stay.
    If mdelAddParam Is Nothing = False Then
      txtVotingTolerance.Cursor = Cursors.Hand
      txtConflictPct.Cursor = Cursors.Hand
      txtFilterPct.Cursor = Cursors.Hand
      optBestAdvisorRating.Cursor = Cursors.Hand
      optBestRank.Cursor = Cursors.Hand
      optAny.Cursor = Cursors.Hand
      optAll.Cursor = Cursors.Hand
      optPercent.Cursor = Cursors.Hand
      optIgnore.Cursor = Cursors.Hand
      optNeither.Cursor = Cursors.Hand
      optAtLeast.Cursor = Cursors.Hand
    End If
  End Sub

  ''' <summary>
  ''' CInt and CSng throw on non-numeric text, so ValidateInput should pass first. "60" in the
  ''' percentage box returns 0.6.
  ''' </summary>
  Public Sub GetValues(ByRef nVotingTolerance As Integer, ByRef nVoteMethod As CBlockVoting.enuVoteMethod, ByRef fVotePct As Single, ByRef nConflictResolution As CBlockVoting.enuConflictResolution, ByRef fConflictPct As Single)

    nVotingTolerance = CInt(txtVotingTolerance.Text)
    fVotePct = CSng(CSng(txtFilterPct.Text) / 100)
    fConflictPct = CSng(CSng(txtConflictPct.Text) / 100)

    ' Select Case True takes the first checked option in this order; if none is checked, the ByRef
    ' argument keeps the caller's value.
    Select Case True
      Case optAny.Checked : nVoteMethod = CBlockVoting.enuVoteMethod.enuAny
      Case optAll.Checked : nVoteMethod = CBlockVoting.enuVoteMethod.enuAll
      Case optPercent.Checked : nVoteMethod = CBlockVoting.enuVoteMethod.enuPercent
      Case optBestRank.Checked : nVoteMethod = CBlockVoting.enuVoteMethod.enuBestRank
      Case optBestAdvisorRating.Checked : nVoteMethod = CBlockVoting.enuVoteMethod.enuBestScore
    End Select

    Select Case True
      Case optIgnore.Checked : nConflictResolution = CBlockVoting.enuConflictResolution.enuIgnore
      Case optNeither.Checked : nConflictResolution = CBlockVoting.enuConflictResolution.enuNoSignal
      Case optAtLeast.Checked : nConflictResolution = CBlockVoting.enuConflictResolution.enuPercent
    End Select

  End Sub

  ''' <summary>
  ''' Returns False, the default, after showing a message at the first failing check, and True only
  ''' when every check passes. Checks run in order: tolerance numeric and not negative, vote
  ''' percentage numeric and 0 to 100, conflict percentage numeric and 50 to 100.
  ''' </summary>
  Friend Function ValidateInput() As Boolean
    Dim fVotePct As Single
    Dim fConflictPct As Single

    If Not IsNumeric(txtVotingTolerance.Text) Then
      MsgBox(TL("The voting tolerance needs to be a numeric value!"), MsgBoxStyle.Exclamation)
      Exit Function
    ElseIf CInt(txtVotingTolerance.Text) < 0 Then
      MsgBox(TL("The voting tolerance cannot be negative!"), MsgBoxStyle.Exclamation, Nothing)
      Exit Function
    ElseIf Not IsNumeric(txtFilterPct.Text) Then
      MsgBox(TL("The 'Minimum number of Signals' percentage needs to be a numeric value!"), MsgBoxStyle.Exclamation, Nothing)
      Exit Function
    End If

    ' The box holds a percentage, so dividing by 100 gives the 0 to 1 range tested next, e.g.
    ' "150" gives 1.5 and is rejected.
    fVotePct = CSng(txtFilterPct.Text) / 100
    If fVotePct < 0 Or fVotePct > 1 Then
      MsgBox(TL("The 'Mminimum number of Signals' percentage needs to be between 0% and 100%!"), MsgBoxStyle.Exclamation, Nothing)
      Exit Function
    ElseIf Not IsNumeric(txtConflictPct.Text) Then
      MsgBox(TL("The 'conflict resolution' percentage needs to be a numeric value!"), MsgBoxStyle.Exclamation, Nothing)
      Exit Function
    End If

    ' This range is checked even when the conflict box is disabled, e.g. "40" gives 0.4, which is
    ' below 0.5 and fails.
    fConflictPct = CSng(txtConflictPct.Text) / 100
    If fConflictPct < 0.5 Or fConflictPct > 1 Then
      MsgBox(TL("The 'conflict resolution' percentage needs to be between 50% and 100%!"), MsgBoxStyle.Exclamation, Nothing)
      Exit Function
    End If

    ' Reached only after all checks pass.
    ValidateInput = True

  End Function

End Class
