Imports CallaRo
Imports PelviLix

''' <summary>
''' The strength levels of the patterns, which frmPatternsCPRM3's Strength button edits: for each
''' built-in pattern of the edition, whether it rates its results by thresholds of its own (custom
''' strength, else by the pattern's defaults) and, for the levels 1 to 5, the hits and the average
''' profit that a result's classification needs for that level (CPatternManager.SetStrengths). The
''' form was in no folder and is written for this project from its calls (Initialize, GetValues)
''' and the settings it edits.
''' </summary>
Friend Class frmStrengthDefinition
    Inherits CallaRo.frmBase

    Private ReadOnly grdStrength As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False}
    Private ReadOnly cmdOK As New Button With {.DialogResult = DialogResult.OK}
    Private ReadOnly cmdCancel As New Button With {.DialogResult = DialogResult.Cancel}
    Private mdtStrength As DataTable
    Private msSettingsPath As String

    Public Sub New()
        MyBase.New()
        Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}

        pnlButtons.Controls.AddRange({cmdCancel, cmdOK})
        Controls.Add(grdStrength)
        Controls.Add(pnlButtons)
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        Size = New Size(760, 360)
    End Sub

    ''' <summary>
    ''' One row per built-in pattern whose CPRM3 flag is bCPRM3; False where there is none.
    ''' </summary>
    Friend Function Initialize(ByVal sSettingsPath As String, ByVal atPatterns() As CPatternSettings, ByVal bCPRM3 As Boolean) As Boolean
        Dim nLevel As Integer
        Dim oIni As CIni

        msSettingsPath = sSettingsPath
        mdtStrength = New DataTable
        mdtStrength.Columns.Add("Pattern", GetType(String))
        mdtStrength.Columns.Add("Custom", GetType(Boolean))
        For nLevel = 1 To 5
            mdtStrength.Columns.Add("Hits " & nLevel, GetType(Integer))
            mdtStrength.Columns.Add("Profit " & nLevel, GetType(Single))
        Next
        mdtStrength.Columns.Add("Index", GetType(Integer))
        For nPattern As Integer = 0 To atPatterns.Length - 1
            With atPatterns(nPattern)
                If Not .bCustom AndAlso .bCPRM3 = bCPRM3 Then
                    Dim oRow As DataRow = mdtStrength.Rows.Add(.Pattern.Name, .bCustomStrength)
                    For nLevel = 1 To 5
                        oRow("Hits " & nLevel) = .anMinHits(nLevel - 1)
                        oRow("Profit " & nLevel) = .afMinProfit(nLevel - 1)
                    Next
                    oRow("Index") = nPattern
                End If
            End With
        Next
        grdStrength.DataSource = mdtStrength
        grdStrength.Columns("Pattern").ReadOnly = True
        grdStrength.Columns("Index").Visible = False

        oIni = New CIni(msSettingsPath, "Ini")
        oIni.RestoreFormPosition(Me, Location, Size)
        oIni.Dispose()
        Return mdtStrength.Rows.Count > 0
    End Function

    Friend Sub GetValues(ByRef atPatterns() As CPatternSettings)
        For Each oRow As DataRow In mdtStrength.Rows
            With atPatterns(CInt(oRow("Index")))
                .bCustomStrength = CBool(oRow("Custom"))
                For nLevel As Integer = 1 To 5
                    .anMinHits(nLevel - 1) = CInt(oRow("Hits " & nLevel))
                    .afMinProfit(nLevel - 1) = CSng(oRow("Profit " & nLevel))
                Next
            End With
        Next
    End Sub

    Private Sub frmStrengthDefinition_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If msSettingsPath Is Nothing Then Exit Sub
        Dim oIni As New CIni(msSettingsPath, "Ini")
        oIni.SaveFormPosition(Me)
        oIni.Dispose()
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Pattern Strength")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub
End Class
