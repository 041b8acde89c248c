Imports CallaRo.modLocalize

''' <summary>
''' The ARM2 R2 knowledge-base filter's settings: for stocks, each future's commodity group and
''' funds, the accuracy (a canned level of the knowledge base, or Custom with its own minimum
''' advisor, hits, deviation and reward/risk); a type not authorized is shown disabled. The tab last
''' shown is remembered per strategy and block (as ctlBlockARM2R3 does). In no folder of this part:
''' written for this project from its callers (CBlockARM2R2's InitUI and GetValuesFromUI).
''' </summary>
Friend Class ctlBlockARM2R2
    Inherits CallaRo.ctlBase

    Private ReadOnly tabSymbolType As New TabControl With {.Dock = DockStyle.Fill}
    Private ReadOnly tabStocks As New TabPage
    Private ReadOnly tabFutures As New TabPage
    Private ReadOnly tabFunds As New TabPage
    Private ReadOnly lstFutures As New ListBox With {.Dock = DockStyle.Left, .Width = 110}
    Private ReadOnly ctlStocks As New ctlAccuracy
    Private ReadOnly ctlFutures As New ctlAccuracy
    Private ReadOnly ctlFunds As New ctlAccuracy

    Private msPath As String = ""
    Private msUniqueID As String = ""
    Private mtStocks As CBlockARM2R2.TypeCannedSettings
    Private matFutures() As CBlockARM2R2.TypeCannedSettings = New CBlockARM2R2.TypeCannedSettings() {}
    Private mtFunds As CBlockARM2R2.TypeCannedSettings
    Private mnFuture As Integer = -1

    Public Sub New()
        MyBase.New()
        tabStocks.Controls.Add(ctlStocks)
        tabFutures.Controls.Add(ctlFutures)
        tabFutures.Controls.Add(lstFutures)
        tabFunds.Controls.Add(ctlFunds)
        tabSymbolType.TabPages.AddRange(New TabPage() {tabStocks, tabFutures, tabFunds})
        Controls.Add(tabSymbolType)
        Size = New Size(380, 188)
        AddHandler lstFutures.SelectedIndexChanged, AddressOf lstFutures_SelectedIndexChanged
    End Sub

    Protected Overrides Sub TranslateForm()
        tabStocks.Text = TL("Stocks")
        tabFutures.Text = TL("Futures")
        tabFunds.Text = TL("Funds")
    End Sub

    Friend Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, ByVal tStocks As CBlockARM2R2.TypeCannedSettings,
                          ByVal atFutures() As CBlockARM2R2.TypeCannedSettings, ByVal tFunds As CBlockARM2R2.TypeCannedSettings)
        msPath = sPath
        msUniqueID = sUniqueID
        mtStocks = tStocks
        matFutures = If(atFutures, New CBlockARM2R2.TypeCannedSettings() {})
        mtFunds = tFunds
        Using oIni As New PelviLix.CIni(sPath, sUniqueID)
            tabSymbolType.SelectedIndex = Math.Max(0, Math.Min(2, CInt(oIni.LoadData("General", "LastARM2TabDisplayed", 0))))
        End Using
        ctlStocks.SetValues(mtStocks)
        ctlFunds.SetValues(mtFunds)
        tabStocks.Enabled = goSecurity.AuthorizedARM2Stocks AndAlso mtStocks.bAvailable
        tabFunds.Enabled = goSecurity.AuthorizedARM2Funds AndAlso mtFunds.bAvailable
        tabFutures.Enabled = goSecurity.AuthorizedARM2Futures AndAlso matFutures.Length > 0
        lstFutures.Items.Clear()
        For Each tFuture As CBlockARM2R2.TypeCannedSettings In matFutures
            lstFutures.Items.Add(tFuture.sName)
        Next
        mnFuture = -1
        If lstFutures.Items.Count > 0 Then lstFutures.SelectedIndex = 0
    End Sub

    Friend Sub GetValues(ByRef tStocks As CBlockARM2R2.TypeCannedSettings, ByRef atFutures() As CBlockARM2R2.TypeCannedSettings,
                         ByRef tFunds As CBlockARM2R2.TypeCannedSettings)
        ctlStocks.GetValues(mtStocks)
        ctlFunds.GetValues(mtFunds)
        If mnFuture >= 0 Then ctlFutures.GetValues(matFutures(mnFuture))
        tStocks = mtStocks
        atFutures = matFutures
        tFunds = mtFunds
        If msPath.Length > 0 AndAlso msUniqueID.Length > 0 Then
            Using oIni As New PelviLix.CIni(msPath, msUniqueID)
                oIni.SaveData("General", "LastARM2TabDisplayed", tabSymbolType.SelectedIndex)
            End Using
        End If
    End Sub

    Friend Function ValidateInput() As Boolean
        Return ctlStocks.ValidateInput() AndAlso ctlFutures.ValidateInput() AndAlso ctlFunds.ValidateInput()
    End Function

    Private Sub lstFutures_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If mnFuture >= 0 Then ctlFutures.GetValues(matFutures(mnFuture))
        mnFuture = lstFutures.SelectedIndex
        If mnFuture >= 0 Then ctlFutures.SetValues(matFutures(mnFuture))
    End Sub

    ''' <summary>One symbol type's accuracy: a canned level, or Custom (level 0) with its thresholds</summary>
    Private Class ctlAccuracy
        Inherits Panel

        Private ReadOnly cmbAccuracy As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120}
        Private ReadOnly atxt() As TextBox = {New TextBox, New TextBox, New TextBox, New TextBox}
        Private ReadOnly masLabels() As String = {"Minimum advisor:", "Minimum hits:", "Minimum deviation:", "Minimum reward/risk:"}

        Public Sub New()
            Dock = DockStyle.Fill
            Dim oLayout As New TableLayoutPanel With {.ColumnCount = 2, .Dock = DockStyle.Fill, .AutoSize = True}
            oLayout.Controls.Add(New Label With {.Text = TL("Accuracy:"), .AutoSize = True})
            oLayout.Controls.Add(cmbAccuracy)
            For n As Integer = 0 To 3
                oLayout.Controls.Add(New Label With {.Text = TL(masLabels(n)), .AutoSize = True})
                oLayout.Controls.Add(atxt(n))
            Next
            Controls.Add(oLayout)
            AddHandler cmbAccuracy.SelectedIndexChanged, Sub() UpdateControls()
        End Sub

        Public Sub SetValues(ByVal tSettings As CBlockARM2R2.TypeCannedSettings)
            cmbAccuracy.Items.Clear()
            cmbAccuracy.Items.Add(TL("Custom"))
            Dim nLevels As Integer = If(tSettings.atKBLookup Is Nothing, 0, tSettings.atKBLookup.Length - 1)
            For n As Integer = 1 To nLevels
                cmbAccuracy.Items.Add(n.ToString)
            Next
            cmbAccuracy.SelectedIndex = Math.Max(0, Math.Min(nLevels, tSettings.nIndex))
            If tSettings.atKBLookup IsNot Nothing AndAlso tSettings.atKBLookup.Length > 0 Then
                With tSettings.atKBLookup(0)
                    atxt(0).Text = .nMinAdvisor.ToString
                    atxt(1).Text = .nMinHits.ToString
                    atxt(2).Text = .fMinDeviation.ToString
                    atxt(3).Text = .fMinRewardRisk.ToString
                End With
            End If
            UpdateControls()
        End Sub

        Public Sub GetValues(ByRef tSettings As CBlockARM2R2.TypeCannedSettings)
            If tSettings.atKBLookup Is Nothing OrElse tSettings.atKBLookup.Length = 0 Then Return
            tSettings.nIndex = Math.Max(0, cmbAccuracy.SelectedIndex)
            tSettings.atKBLookup(0) = New CARM2KB.TypeKBLookup(CInt(Val(atxt(0).Text)), CInt(Val(atxt(1).Text)), CSng(Val(atxt(2).Text)), CSng(Val(atxt(3).Text)))
        End Sub

        Public Function ValidateInput() As Boolean
            If cmbAccuracy.SelectedIndex <> 0 Then Return True
            For Each txt As TextBox In atxt
                If Not IsNumeric(txt.Text) Then
                    MsgBox(TL("The custom thresholds need to be numbers!"), MsgBoxStyle.Exclamation)
                    txt.Focus()
                    Return False
                End If
            Next
            Return True
        End Function

        Private Sub UpdateControls()
            For Each txt As TextBox In atxt
                txt.Enabled = cmbAccuracy.SelectedIndex = 0
            Next
        End Sub
    End Class

End Class
