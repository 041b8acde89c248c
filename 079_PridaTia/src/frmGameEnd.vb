Option Strict Off
Option Explicit On

Imports CallaRo

' This form is called at the end of the game and
' displays statistics about the game

Friend Class frmGameEnd
    Inherits CallaRo.frmBase

    Public Sub New()

        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Final Game Results")
        lblGameSymbol.Text = TL("Game Symbol:")
        lblStartingCapital.Text = TL("Starting Capital:")
        lblHitRate.Text = TL("Hit Rate:")
        lblTotalProfit.Text = TL("Total Profit:")
        lblEndingBalance.Text = TL("Ending Balance:")
        ' The ampersand makes Alt+C the access key.
        cmdClose.Text = TL("&Close")
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Friend Sub ShowResults(ByVal sSymbol As String, ByVal dStartBalance As Double, ByVal dEndBalance As Double, ByVal dTotalProfit As Double, ByVal fHitRate As Single)
        '///////////////////////////////////////////////////////////////////////////////////////////
        'Purpose:   To set the results of the game's ending
        'VB Calls:  None
        'Calls DLL: None
        'Inputs:    Symbol -- the symbol that was played
        '           Start -- the starting capital
        '           End -- the ending capital
        '           Profit -- total profit made
        'Returns:   None
        'Versions:  4/15/98
        '///////////////////////////////////////////////////////////////////////////////////////////

        lblSymbol.Text = sSymbol
        ' The "Currency" format follows the current locale's symbol and negative style.
        lblStart.Text = Format(dStartBalance, "Currency")
        lblEnd.Text = Format(dEndBalance, "Currency")
        lblProfit.Text = Format(dTotalProfit, "Currency")
        ' The value is shown as given with "%" appended, not scaled, so callers pass a percentage;
        ' 62.5 shows as "62.5%".
        lblHR.Text = CStr(fHitRate) & "%"
        ' ShowDialog is modal, so this call returns only after the dialog closes, and the labels
        ' must be filled before it.
        Me.ShowDialog()
    End Sub

End Class
