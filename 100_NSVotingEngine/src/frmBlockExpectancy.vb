Imports CallaRo

''' <summary>
''' Dialog for the expectancy filters of a strategy block. Each of the four filters has an enable
''' checkbox, a threshold, a trade count and a lookback in bars. Values come in through Initialize
''' and go out through GetValues.
''' </summary>
Public Class frmBlockExpectancy

    Private mbInit As Boolean               ' true when we're initializing the form
    ''' <summary>
    ''' Nothing means the dialog edits values directly. Otherwise the dialog is in optimizer mode:
    ''' values are locked, and clicking a field passes its name to this delegate.
    ''' </summary>
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

    ''' <summary>
    ''' Initialize the form
    ''' </summary>
    Public Sub Initialize(ByVal bMinHitRateEnabled As Boolean, _
                          ByVal fMinHitRate As Single, _
                          ByVal nNumTradesHitRate As Integer, _
                          ByVal nMaxBarsHitRate As Integer, _
                          ByVal bMinAvgAPREnabled As Boolean, _
                          ByVal fMinAvgAPR As Single, _
                          ByVal nNumTradesAvgAPR As Integer, _
                          ByVal nMaxBarsAvgAPR As Integer, _
                          ByVal bMinAvgPPTEnabled As Boolean, _
                          ByVal fMinAvgPPT As Single, _
                          ByVal nNumTradesAvgPPT As Integer, _
                          ByVal nMaxBarsAvgPPT As Integer, _
                          ByVal bMinPPTEnabled As Boolean, _
                          ByVal fMinPPT As Single, _
                          ByVal nNumTradesPPT As Integer, _
                          ByVal nMaxBarsPPT As Integer, _
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)

        ' While this flag is set, the CheckedChanged handlers return at once. Setting Checked
        ' below raises CheckedChanged, and in optimizer mode those handlers would otherwise flip
        ' the loaded value straight back.
        mbInit = True
        ' Stored before any control is touched so that handlers raised during loading already see
        ' the correct mode.
        mdelAddParam = delAddParam

        ' If this is a strategy finder, don't allow changes to the form
        If IsNothing(mdelAddParam) = False Then
            ' Clickable parameters
            Me.chkMinHitRate.Cursor = Cursors.Hand          ' checkbox showing/hiding field
            ' The hand cursor marks each field that can be clicked to add it as a parameter.
            Me.numMinHitRate.Cursor = Cursors.Hand
            Me.numTradesHitRate.Cursor = Cursors.Hand
            Me.numMaxBarsHitRate.Cursor = Cursors.Hand

            Me.chkMinAvgAPR.Cursor = Cursors.Hand
            Me.numMinAvgAPR.Cursor = Cursors.Hand
            Me.numTradesAvgAPR.Cursor = Cursors.Hand
            Me.numMaxBarsAvgAPR.Cursor = Cursors.Hand

            Me.chkMinAvgPPT.Cursor = Cursors.Hand
            Me.numMinAvgPPT.Cursor = Cursors.Hand
            Me.numTradesAvgPPT.Cursor = Cursors.Hand
            Me.numMaxBarsAvgPPT.Cursor = Cursors.Hand

            Me.chkMinPPT.Cursor = Cursors.Hand
            Me.numMinPPT.Cursor = Cursors.Hand
            Me.numTradesPPT.Cursor = Cursors.Hand
            Me.numMaxBarsPPT.Cursor = Cursors.Hand

            ' Min Hit Rate does not allow fractional! It's a percent
            Me.numMinHitRate.Increment = 0

            ' Change the Cancel button to Close
            Me.cmdOk.Text = TL("&Close")
            ' Only one button is left, and it closes the dialog.
            Me.cmdCancel.Visible = False
        End If

        chkMinHitRate.Checked = bMinHitRateEnabled      ' Init Hit Rate values
        ' The hit rate arrives as a fraction and is shown as a percent, so 0.55 shows as 55.
        ' numMinHitRate keeps the default range of 0 to 100, and a value outside a NumericUpDown's
        ' Minimum and Maximum throws ArgumentOutOfRangeException. A fraction above 1 or below 0
        ' therefore fails here.
        numMinHitRate.Value = CDec(fMinHitRate) * 100
        ' Every trade and bar count must lie between 0 and 1,000,000 or the assignment throws, so
        ' negative counts are rejected.
        numTradesHitRate.Value = nNumTradesHitRate
        numMaxBarsHitRate.Value = nMaxBarsHitRate

        chkMinAvgAPR.Checked = bMinAvgAPREnabled        ' Init minimum average APR values
        ' APR is shown as given, with no scaling. The control allows 0 to 100,000.
        numMinAvgAPR.Value = CDec(fMinAvgAPR)
        numTradesAvgAPR.Value = nNumTradesAvgAPR
        numMaxBarsAvgAPR.Value = nMaxBarsAvgAPR

        chkMinAvgPPT.Checked = bMinAvgPPTEnabled        ' Init minimum average PPT values
        ' Allowed range is 0 to 100,000.
        numMinAvgPPT.Value = CDec(fMinAvgPPT)
        numTradesAvgPPT.Value = nNumTradesAvgPPT
        numMaxBarsAvgPPT.Value = nMaxBarsAvgPPT

        chkMinPPT.Checked = bMinPPTEnabled              ' Init minimum PPT values
        ' This field's cap is 1,000,000, higher than the 100,000 cap on the average PPT field.
        numMinPPT.Value = CDec(fMinPPT)
        numTradesPPT.Value = nNumTradesPPT
        numMaxBarsPPT.Value = nMaxBarsPPT

        ' In optimizer mode the fields stay enabled whatever their checkbox says, because a
        ' disabled control gets no mouse input and its MouseUp handler, which adds the
        ' optimization parameter, would never run.
        If IsNothing(mdelAddParam) Then
            numMinHitRate.Enabled = chkMinHitRate.Checked
            lblPercMinHitRate.Enabled = chkMinHitRate.Checked
            numTradesHitRate.Enabled = chkMinHitRate.Checked
            numMaxBarsHitRate.Enabled = chkMinHitRate.Checked

            numMinAvgAPR.Enabled = chkMinAvgAPR.Checked
            lblPercMinAvgAPR.Enabled = chkMinAvgAPR.Checked
            numTradesAvgAPR.Enabled = chkMinAvgAPR.Checked
            numMaxBarsAvgAPR.Enabled = chkMinAvgAPR.Checked

            numMinAvgPPT.Enabled = chkMinAvgPPT.Checked
            lblPercMinAvgPPT.Enabled = chkMinAvgPPT.Checked
            numTradesAvgPPT.Enabled = chkMinAvgPPT.Checked
            numMaxBarsAvgPPT.Enabled = chkMinAvgPPT.Checked

            numMinPPT.Enabled = chkMinPPT.Checked
            lblPercMinPPT.Enabled = chkMinPPT.Checked
            numTradesPPT.Enabled = chkMinPPT.Checked
            numMaxBarsPPT.Enabled = chkMinPPT.Checked
        End If

        ' Cleared only after every control is loaded, so user clicks after this point go through
        ' the handlers normally.
        mbInit = False
    End Sub

    ''' <summary>
    ''' Get the values from the form
    ''' These are byRef assignments because at this time I don't want to map them to globals.
    ''' </summary>
    Public Sub GetValues(ByRef bMinHitRateEnabled As Boolean, _
                        ByRef fMinHitRate As Single, _
                        ByRef nNumTradesHitRate As Integer, _
                        ByRef nMaxBarsHitRate As Integer, _
                        ByRef bMinAvgAPREnabled As Boolean, _
                        ByRef fMinAvgAPR As Single, _
                        ByRef nNumTradesAvgAPR As Integer, _
                        ByRef nMaxBarsAvgAPR As Integer, _
                        ByRef bMinAvgPPTEnabled As Boolean, _
                        ByRef fMinAvgPPT As Single, _
                        ByRef nNumTradesAvgPPT As Integer, _
                        ByRef nMaxBarsAvgPPT As Integer, _
                        ByRef bMinPPTEnabled As Boolean, _
                        ByRef fMinPPT As Single, _
                        ByRef nNumTradesPPT As Integer, _
                        ByRef nMaxBarsPPT As Integer)

        bMinHitRateEnabled = chkMinHitRate.Checked      ' Init Hit Rate values
        ' Reverses the scaling done in Initialize, so 55 on screen is returned as 0.55.
        fMinHitRate = CSng(numMinHitRate.Value) / 100
        ' Count and lookback fields show no decimals and the values from Initialize are whole
        ' numbers, so this conversion normally keeps the value exactly.
        nNumTradesHitRate = CInt(numTradesHitRate.Value)
        nMaxBarsHitRate = CInt(numMaxBarsHitRate.Value)

        bMinAvgAPREnabled = chkMinAvgAPR.Checked        ' Init minimum average APR values
        ' APR and both PPT values are returned unscaled, unlike the hit rate.
        fMinAvgAPR = CSng(numMinAvgAPR.Value)
        nNumTradesAvgAPR = CInt(numTradesAvgAPR.Value)
        nMaxBarsAvgAPR = CInt(numMaxBarsAvgAPR.Value)

        bMinAvgPPTEnabled = chkMinAvgPPT.Checked        ' Init minimum average PPT values
        fMinAvgPPT = CSng(numMinAvgPPT.Value)
        nNumTradesAvgPPT = CInt(numTradesAvgPPT.Value)
        nMaxBarsAvgPPT = CInt(numMaxBarsAvgPPT.Value)

        bMinPPTEnabled = chkMinPPT.Checked              ' Init minimum PPT values
        fMinPPT = CSng(numMinPPT.Value)
        nNumTradesPPT = CInt(numTradesPPT.Value)
        nMaxBarsPPT = CInt(numMaxBarsPPT.Value)

    End Sub

    ''' <summary>
    ''' Show or hide Minimum Hit Rate
    ''' </summary>
    Private Sub chkMinHitRate_CheckedChanged(ByVal sender As Object, _
                                           ByVal e As System.EventArgs) _
    Handles chkMinHitRate.CheckedChanged

        ' Loading values in Initialize must not toggle controls or trigger a revert.
        If mbInit = True Then Exit Sub      ' return immediately if we're initializing

        ' If this is the studio, implement the function
        If IsNothing(mdelAddParam) = True Then
            ' The value, percent label, trade count and lookback follow the checkbox only when no
            ' delegate was given.
            numMinHitRate.Enabled = chkMinHitRate.Checked
            lblPercMinHitRate.Enabled = chkMinHitRate.Checked
            numTradesHitRate.Enabled = chkMinHitRate.Checked
            numMaxBarsHitRate.Enabled = chkMinHitRate.Checked
        Else
            ' Otherwise, just prevent its change
            mbInit = True
            ' Re-setting Checked raises CheckedChanged again. The flag set just above makes that
            ' second call exit, so it cannot undo this revert. The flag is then cleared.
            chkMinHitRate.Checked = Not chkMinHitRate.Checked
            mbInit = False
        End If
    End Sub

    ''' <summary>
    ''' Show or hide minimum Average APR
    ''' </summary>
    Private Sub chkMinAvgAPR_CheckedChanged(ByVal sender As Object, _
                                           ByVal e As System.EventArgs) _
    Handles chkMinAvgAPR.CheckedChanged

        If mbInit = True Then Exit Sub      ' return immediately if we're initializing

        ' If this is the studio, implement the function
        If IsNothing(mdelAddParam) = True Then
            numMinAvgAPR.Enabled = chkMinAvgAPR.Checked
            lblPercMinAvgAPR.Enabled = chkMinAvgAPR.Checked
            numTradesAvgAPR.Enabled = chkMinAvgAPR.Checked
            numMaxBarsAvgAPR.Enabled = chkMinAvgAPR.Checked
        Else
            ' Otherwise, just prevent its change
            mbInit = True
            ' Same revert as the hit rate checkbox: the flag blocks the re-raised event.
            chkMinAvgAPR.Checked = Not chkMinAvgAPR.Checked
            mbInit = False
        End If
    End Sub

    ''' <summary>
    ''' Show or hide minimum average PPT
    ''' </summary>
    Private Sub chkMinAvgPPT_CheckedChanged(ByVal sender As Object, _
                                           ByVal e As System.EventArgs) _
    Handles chkMinAvgPPT.CheckedChanged

        If mbInit = True Then Exit Sub      ' return immediately if we're initializing

        ' If this is the studio, implement the function
        If IsNothing(mdelAddParam) = True Then
            numMinAvgPPT.Enabled = chkMinAvgPPT.Checked
            lblPercMinAvgPPT.Enabled = chkMinAvgPPT.Checked
            numTradesAvgPPT.Enabled = chkMinAvgPPT.Checked
            numMaxBarsAvgPPT.Enabled = chkMinAvgPPT.Checked
        Else
            ' Otherwise, just prevent its change
            mbInit = True
            ' Same revert as the hit rate checkbox: the flag blocks the re-raised event.
            chkMinAvgPPT.Checked = Not chkMinAvgPPT.Checked
            mbInit = False
        End If
    End Sub

    ''' <summary>
    ''' Show or hide minimum PPT
    ''' </summary>
    Private Sub chkMinTradePPT_CheckedChanged(ByVal sender As Object, _
                                           ByVal e As System.EventArgs) _
    Handles chkMinPPT.CheckedChanged

        If mbInit = True Then Exit Sub      ' return immediately if we're initializing

        ' If this is the studio, implement the function
        If IsNothing(mdelAddParam) = True Then
            numMinPPT.Enabled = chkMinPPT.Checked
            lblPercMinPPT.Enabled = chkMinPPT.Checked
            numTradesPPT.Enabled = chkMinPPT.Checked
            numMaxBarsPPT.Enabled = chkMinPPT.Checked
        Else
            ' Otherwise, just prevent its change
            mbInit = True
            ' Same revert as the hit rate checkbox: the flag blocks the re-raised event.
            chkMinPPT.Checked = Not chkMinPPT.Checked
            mbInit = False
        End If
    End Sub

    ''' <summary>
    ''' Check for parameter click
    ''' </summary>
    Private Sub chkMinHitRate_MouseUp(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles chkMinHitRate.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            ' The third array entry is the field name and the first two are left Nothing. Checkbox
            ' fields are passed as kBool. Every call passes the trailing False, 0, 0, 0 unchanged.
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinHitRateEnabled"}, _
                                enuFieldType.kBool, _
                                False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Numeric up/down click
    ''' </summary>
    Private Sub numMinHitRate_MouseUp(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles numMinHitRate.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            ' The numeric fields, including the integer trade and bar counts, are all passed as
            ' kSingle.
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinHitRate"}, _
                                enuFieldType.kSingle, _
                                False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Numeric up/down trades click
    ''' </summary>
    Private Sub numTradesHitRate_MouseUp(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles numTradesHitRate.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "NumTradesHitRate"}, _
                                enuFieldType.kSingle, _
                                False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Numeric up/down max bars click
    ''' </summary>
    Private Sub numMaxBarsHitRate_MouseUp(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles numMaxBarsHitRate.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "MaxBarsHitRate"}, _
                                enuFieldType.kSingle, _
                                False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Check for parameter click
    ''' </summary>
    Private Sub chkMinAvgAPR_MouseUp(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles chkMinAvgAPR.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinAvgAPREnabled"}, _
                                enuFieldType.kBool, _
                                False, 0, 0, 0)
        End If
    End Sub
    ''' <summary>
    ''' Adds the minimum average APR threshold as a parameter when in optimizer mode.
    ''' </summary>
    Private Sub numMinAvgAPR_MouseUp(ByVal sender As Object, _
                       ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles numMinAvgAPR.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinAvgAPR"}, _
                                enuFieldType.kSingle, _
                                False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Numeric up/down trades click
    ''' </summary>
    Private Sub numTradesAvgAPR_MouseUp(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles numTradesAvgAPR.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "NumTradesAvgAPR"}, _
                                enuFieldType.kSingle, _
                                False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Numeric up/down max bars click
    ''' </summary>
    Private Sub numMaxBarsAvgAPR_MouseUp(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles numMaxBarsAvgAPR.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "MaxBarsAvgAPR"}, _
                                enuFieldType.kSingle, _
                                False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Adds the minimum average PPT enable flag as a parameter when in optimizer mode.
    ''' </summary>
    Private Sub chkMinAvgPPT_MouseUp(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles chkMinAvgPPT.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinAvgPPTEnabled"}, _
                                enuFieldType.kBool, _
                                False, 0, 0, 0)
        End If
    End Sub
    ''' <summary>
    ''' Adds the minimum average PPT threshold as a parameter when in optimizer mode.
    ''' </summary>
    Private Sub numMinAvgPPT_MouseUp(ByVal sender As Object, _
                       ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles numMinAvgPPT.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinAvgPPT"}, _
                                enuFieldType.kSingle, _
                                False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Numeric up/down trades click
    ''' </summary>
    Private Sub numTradesAvgPPT_MouseUp(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles numTradesAvgPPT.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "NumTradesAvgPPT"}, _
                                enuFieldType.kSingle, _
                                False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Numeric up/down max bars click
    ''' </summary>
    Private Sub numMaxBarsAvgPPT_MouseUp(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles numMaxBarsAvgPPT.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "MaxBarsAvgPPT"}, _
                                enuFieldType.kSingle, _
                                False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Adds the minimum PPT enable flag as a parameter when in optimizer mode.
    ''' </summary>
    Private Sub chkMinPPT_MouseUp(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles chkMinPPT.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinPPTEnabled"}, _
                                enuFieldType.kBool, _
                                False, 0, 0, 0)
        End If
    End Sub
    ''' <summary>
    ''' Adds the minimum PPT threshold as a parameter when in optimizer mode.
    ''' </summary>
    Private Sub numMinPPT_MouseUp(ByVal sender As Object, _
                       ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles numMinPPT.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinPPT"}, _
                                enuFieldType.kSingle, _
                                False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Numeric up/down trades click
    ''' </summary>
    Private Sub numTradesPPT_MouseUp(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles numTradesPPT.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "NumTradesPPT"}, _
                                enuFieldType.kSingle, _
                                False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Numeric up/down max bars click
    ''' </summary>
    Private Sub numMaxBarsPPT_MouseUp(ByVal sender As Object, _
                           ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles numMaxBarsPPT.MouseUp

        ' If we are in UserVote or TradeState, and we have a valid delegate,
        ' add params to the strategy.  Note: need to add all fields
        If IsNothing(mdelAddParam) = False Then
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "MaxBarsPPT"}, _
                                enuFieldType.kSingle, _
                                False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Shared by both modes: its caption and its result depend on whether a delegate was given.
    ''' </summary>
    Private Sub cmdOk_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) Handles cmdOk.Click

        ' This is a toggle between Close and OK
        If IsNothing(mdelAddParam) = False Then
            ' In optimizer mode the button reads Close and the dialog returns Cancel, so a caller
            ' testing for OK sees it as not accepted.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
            Return
        End If

        ' Returned only in edit mode, after which the caller can read the entered values with
        ' GetValues.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub numMinHitRate_ValueChanged(ByVal sender As Object, _
                                           ByVal e As System.EventArgs) _
    Handles numMinHitRate.ValueChanged
    End Sub
End Class
