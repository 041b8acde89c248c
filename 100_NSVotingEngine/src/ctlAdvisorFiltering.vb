' A user control for choosing how the advisor cutoff is set: a fixed number, an optimized value,
' or an AI score, with a nested optimization-metrics control for the optimized case. Initialize
' loads the current settings and an optional delegate. When a delegate is given, clicks on the
' options and the text box report parameter definitions through it instead of editing them, and
' typing is blocked. Callers run ValidateInput before GetValues, which reads the text back as an
' Integer.
Imports CallaRo.modLocalize
Imports CallaRo.modTranslations
Imports CallaRo.enuCurrencySystems
Imports CallaRo.CStopBase
Imports System.Xml.XPath
Imports CallaRo.CStrategyBlockBase
Friend Class ctlAdvisorFiltering
    Inherits CallaRo.ctlBase
    ''' <summary>
    ''' Sized to the placeholder label at startup; its Enabled state follows optOptimize.
    ''' </summary>
    Private WithEvents ctlOptimization As New ctlOptimizationMetrics
    ''' <summary>
    ''' When not Nothing, the control is in parameter-selection mode and edits are routed through
    ''' this delegate.
    ''' </summary>
    Friend mdelAddParam As DelegateAddStrategyFinderParameter
    Protected Overrides Sub InitializeNSComponents()
        ctlOptimization.SetControlSize(lblctlOptimization)
    End Sub
    Protected Overrides Sub TranslateForm()
        fraAdvisorCutoff.Text = TL("Advisor Cutoff")
        optFixed.Text = TL("Fixed:")
        optOptimize.Text = TL("Optimized")
        optAIScore.Text = TL("Use AI Score")

        ToolTip1.SetToolTip(optFixed, TL("The advisor cutoff is a fixed value."))
        ToolTip1.SetToolTip(optOptimize, TL("The advisor cutoff value is being optimized, using the specified method."))
        ToolTip1.SetToolTip(optAIScore, TL("The advisor cutoff value is set by an AI block, not the Vote block."))
        ToolTip1.SetToolTip(txtMinAdvisor, TL("Enter the advisor cutoff value. Signals with a lower value, are filtered out."))
    End Sub

    ''' <summary>
    ''' Only Fixed enables the text box and only Optimized enables the metrics control, so choosing
    ''' AI Score disables both.
    ''' </summary>
    Private Sub CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFixed.CheckedChanged, optOptimize.CheckedChanged, optAIScore.CheckedChanged
        txtMinAdvisor.Enabled = optFixed.Checked
        ctlOptimization.Enabled = optOptimize.Checked
    End Sub
    ''' <summary>
    ''' Without a delegate the radio states are set by hand, and AI Score can be checked only while
    ''' it is enabled. With a delegate the two calls differ only in the fifth argument, which is 2
    ''' when AI Score is available and 1 otherwise.
    ''' </summary>
    Private Sub opt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOptimize.Click, optFixed.Click, optAIScore.Click
        If mdelAddParam Is Nothing Then
            optOptimize.Checked = sender Is optOptimize
            optFixed.Checked = sender Is optFixed
            optAIScore.Checked = sender Is optAIScore AndAlso optAIScore.Enabled = True
        Else
            If optAIScore.Enabled = True Then
                mdelAddParam.Invoke(New String() {Nothing, Nothing, "CutoffType"}, CallaRo.enuFieldType.SystemDefined_Internal_ListNumber, True, 0, 2, 1)

            Else
                mdelAddParam.Invoke(New String() {Nothing, Nothing, "CutoffType"}, CallaRo.enuFieldType.SystemDefined_Internal_ListNumber, True, 0, 1, 1)

            End If
        End If
    End Sub
    ''' <summary>
    ''' In parameter mode the value is picked through the click handler, so keystrokes are dropped.
    ''' </summary>
    Private Sub txt_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMinAdvisor.KeyDown
        If Not mdelAddParam Is Nothing Then
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub txtMinAdvisor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinAdvisor.Click
        If Not mdelAddParam Is Nothing Then
            ' The 0 and 100 arguments match the range that ValidateInput enforces.
            mdelAddParam.Invoke(New String() {Nothing, Nothing, "MinAdvisor"}, CallaRo.enuFieldType.NumericUD_Internal_Value, False, 0, 100, 10)
        End If
    End Sub
    Friend Sub Initialize(ByVal nMinAdvisor As Integer, _
                          ByVal nCutoffType As CBlockAdvisorFiltering.enuCutoffType, _
                          ByVal oStopNBar As CallaRo.CStopBase, _
                          ByVal oStopNPP As CallaRo.CStopBase, _
                          ByVal bReversingSignals As Boolean, _
                          ByVal nOptimizeBy As CallaRo.enuCalculationType, _
                          ByVal delAddparam As DelegateAddStrategyFinderParameter)
        ' An unmatched cutoff type leaves every option button as it was.
        Select Case nCutoffType
            Case CBlockAdvisorFiltering.enuCutoffType.enuOptimized
                optOptimize.Checked = True
            Case CBlockAdvisorFiltering.enuCutoffType.enuFixed
                optFixed.Checked = True
            Case CBlockAdvisorFiltering.enuCutoffType.enuAIScore
                optAIScore.Checked = True
        End Select

        ' Set after the selection above, so a saved AI Score choice can show as checked while the
        ' option is disabled.
        optAIScore.Enabled = goSecurity.AuthorizedARM2Funds OrElse goSecurity.AuthorizedARM2Futures OrElse _
                             goSecurity.AuthorizedARM2Stocks OrElse goSecurity.AuthorizedARM3Funds OrElse _
                             goSecurity.AuthorizedARM3Futures OrElse goSecurity.AuthorizedARM3Stocks OrElse _
                             goSecurity.AuthorizedARM4Funds OrElse goSecurity.AuthorizedARM4Futures OrElse _
                             goSecurity.AuthorizedARM4Stocks

        txtMinAdvisor.Text = nMinAdvisor.ToString
        mdelAddParam = delAddparam


        ' The nested control receives the same delegate, so it follows the same selection mode.
        ctlOptimization.Initialize(oStopNBar, oStopNPP, bReversingSignals, nOptimizeBy, delAddparam)

        
        If Not mdelAddParam Is Nothing Then
            optOptimize.Cursor = Cursors.Hand
            optFixed.Cursor = Cursors.Hand
            optAIScore.Cursor = Cursors.Hand
            txtMinAdvisor.Cursor = Cursors.Hand
        End If
    End Sub

    Public Sub GetValues(ByRef nMinAdvisor As Integer, _
                         ByRef nCutoffType As CBlockAdvisorFiltering.enuCutoffType, _
                         ByVal oStopNBar As CallaRo.CStopBase, _
                         ByVal oStopNPP As CallaRo.CStopBase, _
                         ByRef bReversingSignals As Boolean, _
                         ByRef nOptimizeBy As CallaRo.enuCalculationType)
        ' This implicit conversion depends on ValidateInput having passed; "50.6" becomes 51.
        nMinAdvisor = txtMinAdvisor.Text

        ' The first checked option wins, so AI Score takes precedence, and if none is checked the
        ' result is Optimized.
        Select Case True
            Case optAIScore.Checked
                nCutoffType = CBlockAdvisorFiltering.enuCutoffType.enuAIScore
            Case optFixed.Checked
                nCutoffType = CBlockAdvisorFiltering.enuCutoffType.enuFixed
            Case Else
                nCutoffType = CBlockAdvisorFiltering.enuCutoffType.enuOptimized
        End Select

        ctlOptimization.GetValues(oStopNBar, oStopNPP, bReversingSignals, nOptimizeBy)
    End Sub

    ''' <summary>
    ''' On either failure a message is shown and the function returns the default False; otherwise
    ''' the result comes from the nested control.
    ''' </summary>
    Friend Function ValidateInput() As Boolean
        If Not IsNumeric(txtMinAdvisor.Text) Then
            MsgBox(TL("The advisor cutoff value needs to be a numeric value!"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        ' Clamping to -1..101 before CInt prevents Integer overflow. For example, "1e12" becomes
        ' 101 and "-5" becomes -1, and both are rejected, while "100.4" rounds to 100 and passes.
        Dim nValue As Integer = CInt(Math.Max(-1, Math.Min(101, CDbl(txtMinAdvisor.Text))))
        If nValue < 0 Or nValue > 100 Then
            MsgBox(TL("The advisor cutoff value needs to be between 0 and 100!"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        ValidateInput = ctlOptimization.ValidateInput()
    End Function
End Class
