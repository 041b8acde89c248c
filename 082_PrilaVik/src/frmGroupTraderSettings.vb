' Hosts two instances of the same settings control in a tabbed dialog, one for group settings and
' one for ETF settings, each filled from its own settings record. A caller calls Initialize before
' showing the form and GetSettings afterwards to read the edited values back. The ETF control is
' placed and used only when the AuthorizedGroupTrader3 check passes; otherwise the tab page at
' index 1 is removed. Form position and the last selected tab are restored in Initialize and saved
' on Closing. A separate button writes the group and fund symbols of the focus list, with
' statistics for their components, to a CSV file named with the current date.
Option Explicit On

Imports CallaRo
Imports PelviLix

Public Class frmGroupTraderSettings
    Inherits CallaRo.frmBase

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' These controls are not created by the designer; InitializeNSComponents copies parent, size,
    ''' location, anchor and dock from a placeholder label onto each one, so it takes that label's
    ''' place in the layout.
    ''' </summary>
    Friend ctlGroupSettings1 As New ctlGroupTraderSettings
    Friend ctlETFSettings1 As New ctlGroupTraderSettings

#Region "Base Class Overrides"

    Protected Overrides Sub TranslateForm()

        Me.Text = TL("Group Trader Settings")

        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")

    End Sub

    Protected Overrides Sub InitializeNSComponents()

        ctlGroupSettings1.Parent = lblctlGroupSettings.Parent
        ctlGroupSettings1.Size = lblctlGroupSettings.Size
        ctlGroupSettings1.Location = lblctlGroupSettings.Location
        ctlGroupSettings1.Anchor = lblctlGroupSettings.Anchor
        ctlGroupSettings1.Dock = lblctlGroupSettings.Dock

        ' Without this authorization the ETF control never gets a parent, so it stays off the
        ' form; Initialize and GetSettings skip it under the same check.
        If goSecurity.AuthorizedGroupTrader3 Then
            ctlETFSettings1.Parent = lblctlETFSettings.Parent
            ctlETFSettings1.Size = lblctlETFSettings.Size
            ctlETFSettings1.Location = lblctlETFSettings.Location
            ctlETFSettings1.Anchor = lblctlETFSettings.Anchor
            ctlETFSettings1.Dock = lblctlETFSettings.Dock
        End If

    End Sub

#End Region

#Region "Properties"

    Public Sub Initialize(ByVal asField() As String, ByVal asCaption() As String, ByVal nNumFields As Integer, _
                ByVal tGroupSettings As TypeGroupTraderSettings, ByVal tETFSettings As TypeGroupTraderSettings)

        Dim oIni As New CIni(UserAppPath() & "\OT.otd", "INI")
        Dim sTab As String

        ' This is the default position, set before the saved form position is restored.
        Location = New Point(200, 100)
        oIni.RestoreFormPosition(Me, Name, Location, Size)
        oIni.Dispose()

        ' Both controls share the same field and caption arrays, and the last argument marks the
        ' ETF instance (True) apart from the group instance (False).
        ctlGroupSettings1.Initialize(asField, asCaption, nNumFields, tGroupSettings, False)

        If goSecurity.AuthorizedGroupTrader3 Then
            ctlETFSettings1.Initialize(asField, asCaption, nNumFields, tETFSettings, True)
        Else
            ' Once page 1 is removed, a saved tab name that pointed to it fails the ContainsKey
            ' check below and is ignored.
            tabSettings.TabPages.RemoveAt(1)
        End If

        'If their was a last active tab - show it.
        sTab = goGlobals.goIni.LoadData(Name, "ActiveTab", String.Empty)

        If sTab <> String.Empty Then
            If tabSettings.TabPages.ContainsKey(sTab) Then
                tabSettings.SelectedTab = tabSettings.TabPages(sTab)
            End If
        End If

        If goSecurity.AuthorizedDalrizaInternal Then
            ' The height becomes the control height plus four OK-button heights, and the width is
            ' kept; for example, a 400-pixel control with 23-pixel buttons gives 492.
            Size = New Size(Size.Width, ctlGroupSettings1.Size.Height + (4 * cmdOK.Size.Height))
        End If

    End Sub

    ''' <summary>
    ''' Each ByRef record is filled from its control; when the ETF check fails, tETFSettings comes
    ''' back untouched.
    ''' </summary>
    Public Sub GetSettings(ByRef tGroupSettings As TypeGroupTraderSettings, ByRef tETFSettings As TypeGroupTraderSettings)

        ctlGroupSettings1.GetSettings(tGroupSettings)

        If goSecurity.AuthorizedGroupTrader3 Then
            ctlETFSettings1.GetSettings(tETFSettings)
        End If

    End Sub

#End Region

#Region "Form Events"

    ''' <summary>
    ''' The tab name saved here is the key Initialize later looks up with ContainsKey.
    ''' </summary>
    Private Sub frmGroupTraderSettings_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim oIni As New CIni(UserAppPath() & "\OT.otd", "INI")

        oIni.SaveFormPosition(Me, Name)
        oIni.Dispose()

        'Remember what tab was selected.
        goGlobals.goIni.SaveData(Name, "ActiveTab", tabSettings.SelectedTab.Name)

    End Sub

#End Region

    ''' <summary>
    ''' An empty focus list exits before any file is created. Otherwise, each symbol whose info is
    ''' found and which is a group type or carries the Fund flag adds one CSV row per component.
    ''' </summary>
    Private Sub cmdExportETFs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExportETFs.Click
        Dim stSymbols() As tSymbol
        Dim nNumSymbols As Integer
        Dim tSymbolInfo As TypeHistoryInfo
        Dim oComponent As CNSSymbol
        Dim gOmniScans As COmniScans
        Dim oComponents() As CNSSymbol
        Dim nNumComponents As Integer
        Dim nNumCompSymbols As Integer
        Dim sFileName As String

        gOmniScans = goOmniScans

        goSignalWatch.GetListSymbols(goSignalWatch.FLList, True, stSymbols, nNumSymbols)

        If nNumSymbols = 0 Then
            MessageBox.Show("No symbols have been found in the Focus List.", "No Symbols Found", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If Not IO.Directory.Exists(UserAppPath & "\Export") Then
            IO.Directory.CreateDirectory(UserAppPath & "\Export")
        End If

        ' The date part is eight zero-padded digits in year, month, day order, so month 3 becomes
        ' "03"; a second export on the same day overwrites the file because append is False.
        sFileName = UserAppPath() & "\Export\Groups_ETFs_" & Format(Now.Year, "0000") & Format(Now.Month, "00") & Format(Now.Day, "00") & ".csv"

        Using oWriter As New IO.StreamWriter(sFileName, False)

            oWriter.WriteLine("Group/ETF,#Components,Component,GCorr,GBeta,GRelStr,Weight")

            For i = 0 To nNumSymbols - 1

                If GetSymbolInfo(stSymbols(i).sCountry, stSymbols(i).sSymbol, tSymbolInfo) Then
                    ' nClass is a bit set and the mask tests only the Fund bit, so a symbol with
                    ' other class bits set as well still qualifies.
                    If tSymbolInfo.tSymbol.nType = enuSymbolType.enuSymbolTypeGroup OrElse (tSymbolInfo.tSymbol.nClass And enuClass.Fund) = enuClass.Fund Then
                        nNumCompSymbols += 1
                        oComponent = New CNSSymbol(stSymbols(i).sSymbol, stSymbols(i).sCountry, stSymbols(i).sExchange, stSymbols(i).nSymbolType)
                        nNumComponents = gOmniScans.GetComponentSymbols(oComponent, oComponents, "")

                        ' A non-zero count counts as True here; a group or fund with no components
                        ' adds no rows but has already been counted in nNumCompSymbols.
                        If nNumComponents Then
                            For n = 0 To nNumComponents - 1
                                ' Zero statistics are written as empty cells and other values are
                                ' rounded to two places, so 0.8765 becomes 0.88; Weight is left
                                ' empty for groups and filled only for funds.
                                oWriter.WriteLine(String.Format("{0},{1},{2},{3},{4},{5},{6}", stSymbols(i).sSymbol, nNumComponents, oComponents(n).Symbol, IIf(oComponents(n).GCorr = 0.0, String.Empty, Math.Round(oComponents(n).GCorr, 2).ToString), IIf(oComponents(n).GBeta = 0.0, String.Empty, Math.Round(oComponents(n).GBeta, 2).ToString), IIf(oComponents(n).GRelStr = 0.0, String.Empty, Math.Round(oComponents(n).GRelStr, 2).ToString), IIf(tSymbolInfo.tSymbol.nType = enuSymbolType.enuSymbolTypeGroup, String.Empty, Math.Round(oComponents(n).Weight, 2).ToString)))
                            Next n
                        End If
                    End If
                End If

            Next

        End Using

        ' When nothing qualified, the file has already been written with only its header line.
        If nNumCompSymbols = 0 Then
            MessageBox.Show("No Groups/ETFs have been found in the Focus List.", "No Groups/ETFs Found", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            MessageBox.Show("Groups/ETFs info has been exported to " & sFileName, "Groups/ETFs Exported", MessageBoxButtons.OK, MessageBoxIcon.None)
        End If


    End Sub

End Class
