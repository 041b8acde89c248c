' Dialog that chooses between the current symbol and a typed one and returns the choice through
' Symbol. The constructor calls Initialize, which picks the option button from the starting
' symbol. The option button controls whether the combo box can be edited. The OK click writes an
' empty string for Current or the combo text for Specify.
Imports CallaRo.modLocalize

Public Class frmSymbolsInput
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' An empty string here stands for the Current option.
    ''' </summary>
    Private msSymbol As String


    Public Sub New(ByVal sStartSymbol As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Initialize(sStartSymbol)

    End Sub


#Region "Properties"
    Public Property Symbol() As String
        Get
            Return msSymbol
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property
#End Region

    Friend Sub Initialize(ByVal sStartSymbol As String)
        ' Nothing is treated like an empty start symbol, so the dialog opens on Current.
        If sStartSymbol Is Nothing Then sStartSymbol = ""
        If sStartSymbol.Length > 0 Then
            ' A non-empty start symbol selects Specify and highlights the whole text so typing
            ' replaces it.
            optEnterSymbol.Checked = True
            cboSymbol.Text = sStartSymbol
            cboSymbol.SelectionStart = 0
            cboSymbol.SelectionLength = sStartSymbol.Length
            cboSymbol.Focus()
        Else
            optCurrent.Checked = True
            cboSymbol.Text = ""
        End If

    End Sub


    Private Sub optCurrent_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCurrent.CheckedChanged
        ' The combo box is editable only while Specify is selected; its text is selected and
        ' focused again on every switch.
        cboSymbol.Enabled = Not optCurrent.Checked
        cboSymbol.SelectionStart = 0
        cboSymbol.SelectionLength = cboSymbol.Text.Length
        cboSymbol.Focus()
    End Sub


    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Current yields an empty string whatever remains in the combo box; Specify yields the
        ' combo text as typed, which may itself be empty.
        Symbol = IIf(optCurrent.Checked, "", cboSymbol.Text)

    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Symbol Input")

        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")

        Label1.Text = TL("Enter the symbol you want to run on.")
        Label2.Text = TL("You can also use the following reserved symbols: $INDEX, $SECTOR, $GROUP or $SUBGROUP")
        optCurrent.Text = TL("Current")
        optEnterSymbol.Text = TL("Specify:")
        ToolTip1.SetToolTip(cmdOK, TL("Accept changes to the Symbol."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel changes to the Symbol."))
        ToolTip1.SetToolTip(optCurrent, TL("Use the current symbol (default)."))
        ToolTip1.SetToolTip(optEnterSymbol, TL("Specify a specific symbol to use."))
    End Sub


End Class 'frmSymbolsInput
