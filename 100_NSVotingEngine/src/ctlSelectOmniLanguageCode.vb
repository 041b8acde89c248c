Imports CallaRo
Imports CallaRo.modLocalize

''' <summary>
''' The user's scripts (indicators, systems, stops and functions) a shared strategy carries: each
''' kind's scripts listed with those the strategy uses checked, or only the used ones. In no folder
''' of this part: written for this project from its callers (the share and upload settings forms).
''' </summary>
Public Class ctlSelectOmniLanguageCode
    Inherits CallaRo.ctlBase

    Private ReadOnly tabKinds As New TabControl With {.Dock = DockStyle.Fill}
    Private ReadOnly masKinds() As String = {"Indicators", "Systems", "Stops", "Functions"}
    Private ReadOnly manTypes() As enumVBAScriptType = {enumVBAScriptType.enuIndicators, enumVBAScriptType.enuSystems, enumVBAScriptType.enuStops, enumVBAScriptType.enuFloatFunc}
    Private ReadOnly alstCode() As CheckedListBox = {New CheckedListBox, New CheckedListBox, New CheckedListBox, New CheckedListBox}

    Public Sub New()
        MyBase.New()
        For n As Integer = 0 To masKinds.Length - 1
            Dim oPage As New TabPage
            alstCode(n).Dock = DockStyle.Fill
            alstCode(n).CheckOnClick = True
            oPage.Controls.Add(alstCode(n))
            tabKinds.TabPages.Add(oPage)
        Next
        Controls.Add(tabKinds)
        Size = New Size(380, 380)
    End Sub

    Protected Overrides Sub TranslateForm()
        For n As Integer = 0 To masKinds.Length - 1
            tabKinds.TabPages(n).Text = TL(masKinds(n))
        Next
    End Sub

    ''' <summary>Lists each kind's scripts (their names), the used ones checked; with bShowUsedCodeOnly only those</summary>
    Public Sub PopulateVBACodeLists(ByVal colIndicatorsUsed As HashSet(Of String), ByVal colSystemsUsed As HashSet(Of String), ByVal colStopsUsed As HashSet(Of String),
                                    ByVal colFunctionsUsed As HashSet(Of String), ByVal bShowUsedCodeOnly As Boolean)
        Dim acolUsed() As HashSet(Of String) = {colIndicatorsUsed, colSystemsUsed, colStopsUsed, colFunctionsUsed}
        For n As Integer = 0 To masKinds.Length - 1
            Dim hsUsed As New HashSet(Of String)(If(acolUsed(n), New HashSet(Of String)), StringComparer.OrdinalIgnoreCase)
            Dim lstNames As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
            If Not bShowUsedCodeOnly Then
                For Each sPath As String In CALMEVIA.CIDE.GetScriptFiles(manTypes(n))
                    lstNames.Add(IO.Path.GetFileNameWithoutExtension(sPath))
                Next
            End If
            lstNames.UnionWith(hsUsed)
            alstCode(n).Items.Clear()
            For Each sName As String In lstNames
                alstCode(n).Items.Add(sName, hsUsed.Contains(sName))
            Next
        Next
    End Sub

End Class
