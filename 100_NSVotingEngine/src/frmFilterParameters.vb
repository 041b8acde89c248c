' Collects one numeric filter parameter (a name plus min, max, increment and default values) in a
' modal dialog that starts filled with fixed defaults. The caller passes the existing parameter
' table and the filter name through Initialize, then shows the form. If the dialog returns OK, the
' caller reads the entries back with GetValues. Pressing OK runs ValidateInput, which checks the
' name, the four numbers, the name's uniqueness within the filter, and finally the range through
' CBlockFilter.CheckIterations. The form stays open at the first failure.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Data
Imports PelviLix.modDBUtils
Imports CALMEVIA.CIDE
Imports CallaRo.modLocalize

Friend Class frmFilterParameters
    Inherits CallaRo.frmBase

#Region "Variables"
    ''' <summary>
    ''' Set by Initialize; IsUniqueName reads its Name and ParameterName columns.
    ''' </summary>
    Private mdtParams As DataTable
    Private msFilterName As String

    'Defaulted values
    Private MINVALUE As String = "6"
    Private MAXVALUE As String = "22"
    Private INCREMENT As String = "4"
    Private DEFAULTVALUE As String = "14"
    Private PARAMNAME As String = "Period"
#End Region

#Region "Constructor"
	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()

        InitControls()
    End Sub
#End Region

#Region "Form initialization"
    ''' <summary>
    ''' Runs from the constructor, before Initialize. With the defaults, stepping from 6 to 22 by 4
    ''' gives 6, 10, 14, 18, 22, so the default 14 falls on a step.
    ''' </summary>
    Private Sub InitControls()
        txtMinValue.Text = MINVALUE
        txtMaxValue.Text = MAXVALUE
        txtIncrement.Text = INCREMENT
        txtDefault.Text = DEFAULTVALUE
        txtName.Text = PARAMNAME
    End Sub

    ''' <summary>
    ''' Call this before the user can press OK. IsUniqueName selects from mdtParams, and both
    ''' IsUniqueName and GetValues call Trim on msFilterName, so both fields must be set by then.
    ''' </summary>
    Public Sub Initialize(ByVal dtParams As DataTable, ByVal sFilterName As String)
        mdtParams = dtParams
        msFilterName = sFilterName
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order and stop at the first failure with a message. The four
    ''' numeric checks come before the CSng conversions below, so those conversions only get text
    ''' that IsNumeric accepted.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        If txtName.Text.Trim.Length = 0 Then
            MsgBox(TL("Please enter a valid name !"), MsgBoxStyle.Exclamation, TL("Invalid Name"))
            Return False
        End If

        If Not IsValidNETName(txtName.Text) Then
            MsgBox(TL("Enter a valid Name!" & vbCrLf & TL("Only letters, digits and ""_"" are allowed, and it has to start with a letter")), MsgBoxStyle.Exclamation, TL("Invalid Name"))
            Return False
        End If

        If Not CheckTextBox(txtMinValue, "Min Value") Then Return False

        If Not CheckTextBox(txtMaxValue, "Max Value") Then Return False

        If Not CheckTextBox(txtIncrement, "Increment Value") Then Return False

        If Not CheckTextBox(txtDefault, "Default Value") Then Return False

        If Not IsUniqueName(txtName.Text.Trim) Then
            MsgBox(TL("Please enter a unique parameter name!"), MsgBoxStyle.Exclamation, TL("Duplicated parameter name"))
            Return False
        End If

        ' The arguments go in the order max, min, increment. A False result keeps the form open,
        ' and this form shows no message of its own for it.
        If Not NSVotingEngine.CBlockFilter.CheckIterations(CSng(txtMaxValue.Text), CSng(txtMinValue.Text), CSng(txtIncrement.Text)) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' The text is trimmed before IsNumeric, so " 12 " passes while an empty or blank box, or
    ''' "abc", fails. sItem is joined into the message before it goes to TL.
    ''' </summary>
    Private Function CheckTextBox(ByVal oTextBox As TextBox, ByVal sItem As String) As Boolean
        Dim bOK As Boolean = False
        Dim sTemp As String

        sTemp = oTextBox.Text.Trim
        If IsNumeric(sTemp) Then bOK = True

        If Not bOK Then
            MsgBox(TL("Enter a valid Number for " & sItem & "!"), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Only rows whose Name equals the trimmed filter name are compared, so the same parameter name
    ''' under another filter is allowed. CompareMethod.Text makes the match case-insensitive:
    ''' "period" clashes with an existing "Period".
    ''' </summary>
    Private Function IsUniqueName(ByVal sName As String) As Boolean
        Dim rows() As DataRow
        Dim sWhere As String
        Dim i As Integer

        sWhere = "Name ='" & SQLFixup(msFilterName.Trim) & "'"

        rows = mdtParams.Select(sWhere)

        If rows Is Nothing Then Return True

        For i = 0 To rows.Length - 1
            If StrComp(sName, CStr(rows(i).Item("ParameterName")), CompareMethod.Text) = 0 Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Parses the trimmed texts again rather than reusing the validated values. Call this only
    ''' after the dialog returned OK, since CSng throws on text that failed CheckTextBox.
    ''' </summary>
    Public Function GetValues() As CBlockFilter.FilterParameters
        Return New CBlockFilter.FilterParameters(txtName.Text.Trim()) With {
            .sFilterName = msFilterName.Trim, _
            .fDefault = CSng(txtDefault.Text.Trim), _
            .fIncrement = CSng(txtIncrement.Text.Trim), _
            .fMax = CSng(txtMaxValue.Text.Trim), _
            .fMin = CSng(txtMinValue.Text.Trim)}
    End Function

#End Region

#Region "Events"
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        If ValidateInput() Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub
#End Region

#Region "Language Translation"
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Add Filter Parameter")
        lblDefault.Text = TL("Default")
        lblIncrement.Text = TL("Increment")
        lblMaxValue.Text = TL("Max Value")
        lblMinValue.Text = TL("Min Value")
        lblName.Text = TL("Parameter")
        cmdCancel.Text = TL("&Cancel")
        cmdOK.Text = TL("&OK")
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel the changes"))
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes"))
        ToolTip1.SetToolTip(txtName, TL("Enter parameter name"))
        ToolTip1.SetToolTip(txtMinValue, TL("Enter minimum value"))
        ToolTip1.SetToolTip(txtMaxValue, TL("Enter maximum value"))
        ToolTip1.SetToolTip(txtIncrement, TL("Enter increment value"))
        ToolTip1.SetToolTip(txtDefault, TL("Enter default value"))
    End Sub
#End Region

End Class
