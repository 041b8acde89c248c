' A user control that fills a template combo box from a template list, filtered by ini settings,
' and tells its host which template the user picks or when editing is requested. Initialize or
' UpdateTemplateList stores the list and calls LoadTemplates, which rebuilds the items and
' preselects the plan base. Every method that changes the items or the selection in code detaches
' the SelectedIndexChanged handler first and reattaches it in a Finally block, so only user
' choices raise OnLoadTemplate. Because the handler is attached only through those Finally blocks,
' selection events start after the first such call.
Imports CallaRo
Imports QuariRex

Friend Class ctlTradePlanSource
    Inherits ctlBase

    'Template Types
    Friend Const NEW_TEMPLATE As String = "New Template"

    'TradePlan Source Proprities
    Private mlistTemplates As List(Of String)
    Private msTradePlanBase As String
    Private mbSupportOptions As Boolean
    ''' <summary>
    ''' Read only in the Load handler, so a value given to Initialize after Load does not change
    ''' whether the combo is enabled.
    ''' </summary>
    Private mbPlanStarted As Boolean

    'Trade Plan Source Events
    Friend Event OnLoadTemplate(ByVal sTemplate As String)
    Friend Event OnEditTradePlan()

    Protected Overrides Sub TranslateForm()
        fraTPSource.Text = modLocalize.TL("Trade Plan Source")
        lblTemplateBase.Text = modLocalize.TL("Based on:")
        ttMain.SetToolTip(cmbTemplates, modLocalize.TL("List of trade plan templates to choose from."))
    End Sub

    Private Sub ctlTradePlanSource_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        cmbTemplates.Enabled = Not mbPlanStarted
    End Sub

    Private Sub ctlTradePlanSource_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Only shrinks the combo, never widens it. For example, with Left 10, right margin 3 and
        ' frame width 200, a combo reaching past 197 is set to width 187.
        If (cmbTemplates.Left + cmbTemplates.Width) > fraTPSource.Width - cmbTemplates.Margin.Right Then
            cmbTemplates.Width = fraTPSource.Width - ((cmbTemplates.Left + cmbTemplates.Margin.Right))
        End If
    End Sub

    Private Sub cmbTemplates_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Passes the text of the chosen item, so the host receives the template name as shown in
        ' the combo.
        RaiseEvent OnLoadTemplate(CStr(cmbTemplates.Items(cmbTemplates.SelectedIndex)))
    End Sub

    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent OnEditTradePlan()
    End Sub

    Friend Sub Initialize(ByVal listTemplates As List(Of String), ByVal sTradePlanBase As String, ByVal bPlanStarted As Boolean,
                          ByVal bSupportsOptions As Boolean)
        mlistTemplates = listTemplates
        msTradePlanBase = sTradePlanBase
        mbSupportOptions = bSupportsOptions
        mbPlanStarted = bPlanStarted
        LoadTemplates()
    End Sub

    Friend Function TemplateExists(ByVal sName As String) As Boolean
        Dim sTemplate As String
        For Each sTemplate In mlistTemplates
            ' CompareMethod.Text ignores case, so "swing" matches "Swing".
            If StrComp(sTemplate, sName, CompareMethod.Text) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    Friend Sub SelectTemplateByName(ByVal sName As String)
        RemoveHandler cmbTemplates.SelectedIndexChanged, AddressOf cmbTemplates_SelectedIndexChanged
        Dim sTemplate As String
        Try
            For Each sTemplate In mlistTemplates
                If StrComp(sTemplate, sName, CompareMethod.Text) = 0 Then
                    ' Uses the list's own spelling rather than sName. If no name matches, neither
                    ' the selection nor the plan base changes.
                    Me.SelectedTemplate = sTemplate
                    Return
                End If
            Next
        Finally
            AddHandler cmbTemplates.SelectedIndexChanged, AddressOf cmbTemplates_SelectedIndexChanged
        End Try
    End Sub

    Friend Sub AddTemplate(ByVal sTemplate As String)
        RemoveHandler cmbTemplates.SelectedIndexChanged, AddressOf cmbTemplates_SelectedIndexChanged
        Try
            mlistTemplates.Add(sTemplate)
            ' The name is added to mlistTemplates even if it is already there; only the combo
            ' skips duplicates.
            If Not cmbTemplates.Items.Contains(sTemplate) Then
                cmbTemplates.Items.Add(sTemplate)
            End If
        Finally
            AddHandler cmbTemplates.SelectedIndexChanged, AddressOf cmbTemplates_SelectedIndexChanged
        End Try
    End Sub

    Friend Sub RemoveTemplate(ByVal sName As String)
        RemoveHandler cmbTemplates.SelectedIndexChanged, AddressOf cmbTemplates_SelectedIndexChanged
        Try
            ' Both removals need an exact, case-sensitive match, unlike the lookups above.
            mlistTemplates.Remove(sName)
            cmbTemplates.Items.Remove(sName)
        Finally
            AddHandler cmbTemplates.SelectedIndexChanged, AddressOf cmbTemplates_SelectedIndexChanged
        End Try
    End Sub

    Friend Sub UpdateTemplateList(ByVal listTemplates As List(Of String))
        ' Keeps the caller's list object, so later AddTemplate and RemoveTemplate calls change
        ' that same list.
        mlistTemplates = listTemplates
        LoadTemplates()
    End Sub

    Friend Property SelectedTemplate() As String
        Get
            Dim sTemplate As String
            sTemplate = CStr(cmbTemplates.Items(cmbTemplates.SelectedIndex))
            Return sTemplate
        End Get
        Set(ByVal Value As String)
            ' Records the value as the plan base even when it is not listed, so a later
            ' LoadTemplates still tries to select it.
            msTradePlanBase = Value
            If cmbTemplates.Items.Contains(Value) Then
                cmbTemplates.SelectedItem = Value
            ElseIf cmbTemplates.Items.Count > 0 Then
                cmbTemplates.SelectedIndex = 0
            End If
        End Set
    End Property

    Private Sub LoadTemplates()
        'Load Trade Plan Templates.

        Dim ini As New PelviLix.CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        Dim sTemplate As String
        Dim bShowTemplates As Boolean

        RemoveHandler cmbTemplates.SelectedIndexChanged, AddressOf cmbTemplates_SelectedIndexChanged
        Try
            cmbTemplates.Items.Clear()

            ' A missing key reads as False, and then every template is shown.
            bShowTemplates = ini.LoadData("Trade Plan Templates", "Show Templates", False)

            For Each sTemplate In mlistTemplates
                ' With Show Templates on, a template appears only if its TemplateShow_ key is true
                ' or it equals the plan base. For example, with base "A" and only TemplateShow_B
                ' true, the list {A, B, C} shows A and B.
                If (bShowTemplates And ini.LoadData("Trade Plan Templates", "TemplateShow_" & sTemplate, False)) OrElse
                    ((Not bShowTemplates) OrElse StrComp(sTemplate, msTradePlanBase, CompareMethod.Text) = 0) Then
                    cmbTemplates.Items.Add(sTemplate)
                End If
            Next
            ini.Dispose()

            ' This preselection raises no OnLoadTemplate, because the handler is still detached.
            If cmbTemplates.Items.Contains(msTradePlanBase) Then
                cmbTemplates.SelectedItem = msTradePlanBase
            ElseIf cmbTemplates.Items.Count > 0 Then
                cmbTemplates.SelectedIndex = 0
            End If
        Finally
            AddHandler cmbTemplates.SelectedIndexChanged, AddressOf cmbTemplates_SelectedIndexChanged
        End Try

    End Sub

End Class
