' A dialog edits a pattern-term bit-flag value through three check boxes, one per term. The caller
' passes the current flags to Initialize, shows the form, then reads the result back with GetTerm.
' Closing is cancelled while no box is checked, so a dialog that actually closed yields at least
' one term.
Imports CallaRo
Friend Class frmEditTerm
    Inherits CallaRo.frmBase

#Region "windows form designer support code "


    Public Sub New()
        MyBase.New()

        'Required by the Windows Form Designer
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region
    Friend Sub Initialize(ByVal nTerm As CPatternPlotManager.enuPatternTerm)

        ' Each box is checked when its flag bit is set in the masked value, since any nonzero
        ' result converts to True.
        chkShort.Checked = CBool(nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermShort)
        chkMedium.Checked = nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermMedium
        chkLong.Checked = CBool(nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermLong)

    End Sub
    Friend Sub GetTerm(ByRef nTerm As CPatternPlotManager.enuPatternTerm)
        ' Starting from zero discards whatever the ByRef argument held, so only the checked boxes
        ' contribute; checking Short and Long gives Short Or Long.
        nTerm = 0
        If chkShort.Checked Then
            nTerm = nTerm Or CPatternPlotManager.enuPatternTerm.enuPatternTermShort
        End If

        If chkMedium.Checked Then
            nTerm = nTerm Or CPatternPlotManager.enuPatternTerm.enuPatternTermMedium
        End If

        If chkLong.Checked Then
            nTerm = nTerm Or CPatternPlotManager.enuPatternTerm.enuPatternTermLong
        End If

    End Sub
    Protected Overrides Sub TranslateForm()
        Text = TL("Edit Term")
        cmdClose.Text = TL("&Close")
        chkShort.Text = TL("&Short")
        chkMedium.Text = TL("&Medium")
        chkLong.Text = TL("&Long")

        '-- Optional --
        ToolTip1.SetToolTip(cmdClose, TL("Close the form."))
        ToolTip1.SetToolTip(chkShort, TL("Display short term patterns."))
        ToolTip1.SetToolTip(chkMedium, TL("Display medium term patterns."))
        ToolTip1.SetToolTip(chkLong, TL("Display long term patterns."))

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Close()
    End Sub

    Private Sub frmEditTerm_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' Or on Booleans evaluates all three boxes.
        If Not (chkShort.Checked Or _
                chkMedium.Checked Or _
                chkLong.Checked) Then

            ' Cancelling keeps the dialog open, so the user must check a term before it can close.
            e.Cancel = True
            MessageBox.Show(Me, _
                            TL("Select at least one term!"), _
                            TL("Invalid Term"), _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
        End If

    End Sub
End Class
