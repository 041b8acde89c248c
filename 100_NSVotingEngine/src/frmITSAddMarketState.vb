Imports CallaRo
Imports CallaRo.modLocalize

''' <summary>
''' Adds market states (or filters, or rankers) to an ITS method: the formulas checked in the
''' criteria library of the script type given, or one new formula typed with its name. GetValues
''' hands the named formulas back, and whether they came from the library. In no folder of this
''' part: written for this project from its callers (the method editor's Add buttons).
''' </summary>
Public Class frmITSAddMarketState
    Inherits CallaRo.frmBase

    Private ReadOnly optLibrary As New RadioButton With {.AutoSize = True, .Checked = True}
    Private ReadOnly lstLibrary As New CheckedListBox With {.Width = 360, .Height = 160, .CheckOnClick = True}
    Private ReadOnly optNew As New RadioButton With {.AutoSize = True}
    Private ReadOnly lblName As New Label With {.AutoSize = True}
    Private ReadOnly txtName As New TextBox With {.Width = 360}
    Private ReadOnly lblFormula As New Label With {.AutoSize = True}
    Private ReadOnly txtFormula As New TextBox With {.Width = 360, .Height = 60, .Multiline = True}
    Private ReadOnly cmdOK As New Button
    Private ReadOnly cmdCancel As New Button With {.DialogResult = DialogResult.Cancel}
    Private mnType As enumVBAScriptType

    Public Sub New()
        MyBase.New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Dim oLayout As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .Padding = New Padding(8), .WrapContents = False}
        Dim oButtons As New FlowLayoutPanel With {.AutoSize = True}
        oButtons.Controls.AddRange(New Control() {cmdOK, cmdCancel})
        oLayout.Controls.AddRange(New Control() {optLibrary, lstLibrary, optNew, lblName, txtName, lblFormula, txtFormula, oButtons})
        Controls.Add(oLayout)
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        AddHandler optLibrary.CheckedChanged, AddressOf UpdateControls
        AddHandler cmdOK.Click, AddressOf cmdOK_Click
    End Sub

    Protected Overrides Sub TranslateForm()
        optLibrary.Text = TL("From the criteria library:")
        optNew.Text = TL("New:")
        lblName.Text = TL("Name:")
        lblFormula.Text = TL("Formula:")
        cmdOK.Text = TL("OK")
        cmdCancel.Text = TL("Cancel")
    End Sub

    ''' <summary>The library's formulas of this script type are offered</summary>
    Public Sub Initialize(ByVal nType As enumVBAScriptType)
        mnType = nType
        Text = TL("Add")
        Dim oMgr As CALMEVIA.CNamedFormulaMgr = CALMEVIA.CNamedFormulaMgr.GetInstance
        oMgr.Initialize(nType)
        lstLibrary.Items.Clear()
        Dim colFormulas As SortedList = oMgr.TechnicalFormulaCollection(nType)
        If colFormulas IsNot Nothing Then
            For n As Integer = 0 To colFormulas.Count - 1
                lstLibrary.Items.Add(CStr(colFormulas.GetKey(n)))
            Next
        End If
        If lstLibrary.Items.Count = 0 Then optNew.Checked = True
        UpdateControls(Nothing, EventArgs.Empty)
    End Sub

    Public Sub GetValues(ByRef aoFormulas() As CALMEVIA.CNamedFormula, ByRef bFromLibrary As Boolean)
        bFromLibrary = optLibrary.Checked
        Dim lstFormulas As New List(Of CALMEVIA.CNamedFormula)
        If bFromLibrary Then
            For Each sName As String In lstLibrary.CheckedItems
                Dim oFormula As CALMEVIA.CNamedFormula = CALMEVIA.CNamedFormulaMgr.GetInstance.GetNamedFormula(sName)
                If oFormula IsNot Nothing Then lstFormulas.Add(oFormula)
            Next
        Else
            lstFormulas.Add(New CALMEVIA.CNamedFormula("", txtName.Text.Trim, txtFormula.Text.Trim, "", ""))
        End If
        aoFormulas = lstFormulas.ToArray
    End Sub

    Private Sub UpdateControls(ByVal sender As Object, ByVal e As EventArgs)
        lstLibrary.Enabled = optLibrary.Checked
        txtName.Enabled = optNew.Checked
        txtFormula.Enabled = optNew.Checked
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        If optLibrary.Checked AndAlso lstLibrary.CheckedItems.Count = 0 Then
            MsgBox(TL("Check the formulas to add!"), MsgBoxStyle.Exclamation)
        ElseIf optNew.Checked AndAlso (txtName.Text.Trim.Length = 0 OrElse txtFormula.Text.Trim.Length = 0) Then
            MsgBox(TL("Enter the name and the formula!"), MsgBoxStyle.Exclamation)
        Else
            DialogResult = DialogResult.OK
        End If
    End Sub

End Class
