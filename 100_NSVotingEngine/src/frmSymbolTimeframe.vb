' Lets the user choose either the current symbol or a typed one, plus a timeframe offset from -3
' to +3 relative to the current one. The caller calls Initialize to fill the controls, shows the
' form, and after an OK result reads the choice back with GetValues, which reverses Initialize's
' mappings. An empty symbol means "current symbol" in both directions.
Imports CallaRo
Imports CallaRo.modLocalize

Friend Class frmSymbolTimeframe
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' Routes every caption and tooltip through TL so the dialog shows in the active language.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Symbol & Timeframe")

        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")

        lblHelp.Text = TL("Select symbol and relative timeframe to run on.")

        lblSymbol.Text = TL("Symbol:")
        lblTimeFrame.Text = TL("Timeframe:")
        optCurrent.Text = TL("C&urrent")

        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        ToolTip1.SetToolTip(cmbTimeframe, TL("Select the timeframe to run in. Used for advanced confirmation techniques."))
        ToolTip1.SetToolTip(optCurrent, TL("Run on the current symbol"))
        ToolTip1.SetToolTip(optSymbol, TL("Run on the specified symbol. Used for advanced confirmation techniques."))
        ToolTip1.SetToolTip(txtSymbol, TL("Enter the symbol to run on. Used for advanced confirmation techniques."))
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closes without setting DialogResult to OK, so the caller can tell that the user
        ' cancelled.
        Me.Close()
    End Sub
    Private Sub optCurrent_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCurrent.CheckedChanged
        ' Enables the symbol box only while the specific-symbol option is selected.
        txtSymbol.Enabled = optSymbol.Checked
    End Sub
    Friend Sub Initialize(ByVal sSymbol As String, ByVal nTimeFrame As Integer)
        sSymbol = Trim(sSymbol)
        txtSymbol.Text = sSymbol
        ' A blank or whitespace-only symbol selects the current-symbol option.
        optCurrent.Checked = (Len(sSymbol) = 0)
        optSymbol.Checked = (Not optCurrent.Checked)
        cmbTimeframe.Items.Clear()
        cmbTimeframe.Items.Add(TL("Current +3"))
        cmbTimeframe.Items.Add(TL("Current +2"))
        cmbTimeframe.Items.Add(TL("Current +1"))
        cmbTimeframe.Items.Add(TL("Current"))
        cmbTimeframe.Items.Add(TL("Current -1"))
        cmbTimeframe.Items.Add(TL("Current -2"))
        cmbTimeframe.Items.Add(TL("Current -3"))
        ' The list runs from +3 at index 0 down to -3 at index 6, so index = 3 - offset; for
        ' example, an offset of -1 selects index 4. nTimeFrame is expected to lie between -3 and
        ' 3.
        cmbTimeframe.SelectedIndex = 3 - nTimeFrame
    End Sub
    Friend Sub GetValues(ByRef sSymbol As String, ByRef nTimeFrame As Integer)
        If (optCurrent.Checked) Then
            ' The empty string tells the caller to use the current symbol.
            sSymbol = ""
        Else
            sSymbol = Trim(txtSymbol.Text)
        End If
        ' Inverts the mapping in Initialize: index 0 yields +3, index 3 yields 0, and index 6
        ' yields -3.
        nTimeFrame = 3 - cmbTimeframe.SelectedIndex
    End Sub
End Class
