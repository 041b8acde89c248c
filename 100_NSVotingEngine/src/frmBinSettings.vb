' Edits a TypeBinSettings value in a dialog. The caller fills the controls with Initialize, shows
' the form, and after an OK result reads the edited values back with GetValues. OK runs ValidateUI
' first and closes with DialogResult.OK only when every field passes, so GetValues' conversions
' are meant to run after OK. The fields for all three binning methods are shown, validated and
' returned whichever method is selected.
Option Strict On
Option Explicit On

Imports CallaRo.modLocalize
Imports PelviLix.modAITypes

Friend Class frmBinSettings

    Dim moTradeScope As CTradeScope
    Public Sub New()
        MyBase.New()
        InitializeComponent()

    End Sub
    Protected Overrides Sub InitializeNSComponents()

    End Sub
    Protected Overrides Sub TranslateForm()
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        Me.ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        Me.ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
    End Sub
    ''' <summary>
    ''' A failed check leaves the dialog open with no result set, so the user can correct the field
    ''' named in the message box.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If ValidateUI() = False Then Exit Sub
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' A method value matching none of the three cases leaves every option as it was. When bOutput
    ''' is True, the caption and both count labels read as segments instead of bins.
    ''' </summary>
    Public Sub Initialize(ByVal tBinSettings As TypeBinSettings, ByVal bOutput As Boolean)

        Select Case tBinSettings.nBinningMethod
            Case enuBinningMethod.EQUAL_SAMPLE : optEqualSamples.Checked = True
            Case enuBinningMethod.EQUAL_SIZE : optEqualSize.Checked = True
            Case enuBinningMethod.CUSTOM_BOUNDARY : optCustomBoundaries.Checked = True
        End Select
        txtNumBinsSamples.Text = CStr(tBinSettings.nNumBinsSamples)
        txtMin.Text = CStr(tBinSettings.fMinBin)
        txtMax.Text = CStr(tBinSettings.fMaxBin)
        txtNumBinsSize.Text = CStr(tBinSettings.nNumBinsSize)
        txtCustomBoundaries.Text = tBinSettings.sCustomBoundaries
        If bOutput = True Then
            Me.Text = TL("Segmentation")
            lblNoOfBins.Text = TL("No of Segments")
            lblSegments.Text = TL("No of Segments")
        End If
    End Sub
    ''' <summary>
    ''' The caller's structure is updated in place. CInt rounds, so a count typed as 2.6 passes
    ''' validation as 3 and is stored as 3.
    ''' </summary>
    Public Sub GetValues(ByRef tBinSettings As TypeBinSettings)
        ' The first checked option wins. If none is checked, nBinningMethod keeps the value the
        ' caller passed in.
        Select Case True
            Case optEqualSamples.Checked : tBinSettings.nBinningMethod = enuBinningMethod.EQUAL_SAMPLE
            Case optEqualSize.Checked : tBinSettings.nBinningMethod = enuBinningMethod.EQUAL_SIZE
            Case optCustomBoundaries.Checked : tBinSettings.nBinningMethod = enuBinningMethod.CUSTOM_BOUNDARY
        End Select
        tBinSettings.nNumBinsSamples = CInt(txtNumBinsSamples.Text)
        tBinSettings.fMinBin = CSng(txtMin.Text)
        tBinSettings.fMaxBin = CSng(txtMax.Text)
        tBinSettings.nNumBinsSize = CInt(txtNumBinsSize.Text)
        tBinSettings.sCustomBoundaries = txtCustomBoundaries.Text
    End Sub
    Private Function ValidateUI() As Boolean
        Dim sBoundary() As String
        Dim i As Integer
        Dim j As Single
        ' Both bin counts must lie between 2 and 100 inclusive. OrElse stops at the first failure,
        ' so CInt only runs on text that IsNumeric accepted.
        If IsNumeric(txtNumBinsSamples.Text) = False OrElse CInt(txtNumBinsSamples.Text) <= 1 OrElse CInt(txtNumBinsSamples.Text) > 100 OrElse IsNumeric(txtNumBinsSize.Text) = False OrElse CInt(txtNumBinsSize.Text) <= 1 OrElse CInt(txtNumBinsSize.Text) > 100 Then
            MsgBox(TL("Number of Bins must be a numeric value between 2 and 100!"), MsgBoxStyle.Exclamation, TL("Invalid Bins"))
            Return False
        End If
        If IsNumeric(txtMin.Text) = False Then
            MsgBox(TL("Minimum Bin must be a numeric value!"), MsgBoxStyle.Exclamation, TL("Invalid Min Bin"))
            Return False
        End If
        If IsNumeric(txtMax.Text) = False Then
            MsgBox(TL("Maximum Bin must be a numeric value!"), MsgBoxStyle.Exclamation, TL("Invalid Max Bin"))
            Return False
        End If
        ' Equal values are rejected: min 5 with max 5 fails.
        If CSng(txtMax.Text) <= CSng(txtMin.Text) Then
            MsgBox(TL("Maximum Bin value must be greater than Minimum Bin value!"), MsgBoxStyle.Exclamation, TL("Invalid Min/Max Bins"))
            Return False
        End If
        ' Split always returns at least one entry. An empty box gives one empty string, which
        ' fails the numeric check below.
        sBoundary = txtCustomBoundaries.Text.Split(CChar(","))
        If sBoundary.Length > 0 Then
            For i = 0 To sBoundary.Length - 1
                If IsNumeric(sBoundary(i)) = False Then
                    MsgBox(TL("Custom Boundaries must be numeric!"), MsgBoxStyle.Exclamation, TL("Invalid Custom Boundary"))
                    Return False
                Else
                    ' j holds the previous boundary, so values must rise strictly. For example,
                    ' "1,3,3" fails at the third entry because 3 <= 3.
                    If i > 0 Then
                        If CSng(sBoundary(i)) <= j Then
                            MsgBox(TL("Custom Boundaries must be expressed in ascending numerical order!"), MsgBoxStyle.Exclamation, TL("Invalid Custom Boundaries"))
                            Return False
                        End If
                    End If
                    j = CSng(sBoundary(i))
                End If
            Next
        End If
        Return True
    End Function
End Class
