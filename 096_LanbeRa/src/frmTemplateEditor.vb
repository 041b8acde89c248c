''' <summary>
''' The trade-plan template editor: the template's name and sentiment, and its long and short plans
''' each in a plan editor (ctlTradePlanEditor), with the choice to make the short plan a copy of
''' the long one. Save hands the template back: shown as a dialog it ends with OK (GetValues gives
''' the template), shown by the template manager it raises OnSaveTemplate. A template of the list
''' can be loaded in its place (OnLoadTemplate). The form was in no folder; it is written for this
''' project from the template manager's, the plan manager's and frmBlockFulcrum's calls.
''' </summary>
Public Class frmTemplateEditor
    Inherits CallaRo.frmBase

    Public Event OnCreateStop(ByRef oStop As CStopBase, ByVal sName As String)
    Public Event OnLoadTemplate(ByVal sTemplate As String)
    Public Event OnCloneTradePlan(ByVal oSourcePlan As ITradePlan, ByRef oClone As ITradePlan)
    Public Event OnSaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String)

    Friend WithEvents lblName As Label
    Friend WithEvents txtName As TextBox
    Friend WithEvents lblTemplates As Label
    Friend WithEvents cmbTemplates As ComboBox
    Friend WithEvents chkCopyLong As CheckBox
    Friend WithEvents cmbSentiment As ComboBox
    Friend WithEvents tabPlans As TabControl
    Friend WithEvents tpLong As TabPage
    Friend WithEvents tpShort As TabPage
    Friend WithEvents ctlLongPlan As ctlTradePlanEditor
    Friend WithEvents ctlShortPlan As ctlTradePlanEditor
    Friend WithEvents cmdSave As Button
    Friend WithEvents cmdCancel As Button

    Private moOrderSupport As IOrderSupport
    Private moOTUtility As IOTUtility
    Private mcolStops As SortedList
    Private moTemplate As ITradePlanTemplate
    Private mnEntryType As ITradePlan.enuEntryType = ITradePlan.enuEntryType.Both
    Private mbLoading As Boolean
    Private mbInitialized As Boolean

    Public Sub New()
        lblName = New Label With {.Location = New Point(8, 12), .AutoSize = True}
        txtName = New TextBox With {.Location = New Point(110, 8), .Width = 220}
        lblTemplates = New Label With {.Location = New Point(350, 12), .AutoSize = True}
        cmbTemplates = New ComboBox With {.Location = New Point(440, 8), .Width = 200, .DropDownStyle = ComboBoxStyle.DropDownList}
        cmbSentiment = New ComboBox With {.Location = New Point(110, 36), .Width = 220, .DropDownStyle = ComboBoxStyle.DropDownList}
        chkCopyLong = New CheckBox With {.Location = New Point(350, 36), .AutoSize = True}
        tabPlans = New TabControl With {.Location = New Point(8, 66), .Size = New Size(760, 420), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom}
        tpLong = New TabPage
        tpShort = New TabPage
        ctlLongPlan = New ctlTradePlanEditor With {.Dock = DockStyle.Fill}
        ctlShortPlan = New ctlTradePlanEditor With {.Dock = DockStyle.Fill}
        tpLong.Controls.Add(ctlLongPlan)
        tpShort.Controls.Add(ctlShortPlan)
        tabPlans.TabPages.AddRange({tpLong, tpShort})
        cmdSave = New Button With {.Location = New Point(600, 494), .Size = New Size(80, 26), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
        cmdCancel = New Button With {.Location = New Point(688, 494), .Size = New Size(80, 26), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
        Controls.AddRange(New Control() {lblName, txtName, lblTemplates, cmbTemplates, cmbSentiment, chkCopyLong, tabPlans, cmdSave, cmdCancel})
        ClientSize = New Size(776, 528)
        AcceptButton = cmdSave
        CancelButton = cmdCancel
        TranslateForm()
    End Sub

    Protected Overrides Sub TranslateForm()
        If lblName Is Nothing Then Exit Sub
        Text = TL("Trade Plan Template Editor")
        lblName.Text = TL("Template Name:")
        lblTemplates.Text = TL("Load Template:")
        chkCopyLong.Text = TL("Short plan is a copy of the long plan")
        tpLong.Text = TL("Long Plan")
        tpShort.Text = TL("Short Plan")
        cmdSave.Text = TL("&Save")
        cmdCancel.Text = TL("&Cancel")
        cmbSentiment.Items.Clear()
        cmbSentiment.Items.AddRange({CTradePlanTemplate.OptionsClassToString(ITradePlanTemplate.enuOptionsClass.enuBullishBearish), CTradePlanTemplate.OptionsClassToString(ITradePlanTemplate.enuOptionsClass.enuNeutral)})
    End Sub

    ''' <summary>The broker's order support, the utility, the stops by name and the templates to load from.</summary>
    Friend Sub Initialize(ByVal oOrderSupport As IOrderSupport, ByVal oOTUtility As IOTUtility, ByVal colStops As SortedList, ByVal listTemplates As List(Of String), ByVal bStrategyEdit As Boolean,
                          ByVal bFulcrum As Boolean, ByVal sStrategyName As String, ByVal nParentHandle As Integer, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        moOrderSupport = oOrderSupport
        moOTUtility = oOTUtility
        mcolStops = colStops
        mbLoading = True
        cmbTemplates.Items.Clear()
        If listTemplates IsNot Nothing Then cmbTemplates.Items.AddRange(listTemplates.ToArray)
        mbLoading = False
        If Not mbInitialized Then
            Using oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
                ctlLongPlan.Initialize(oOrderSupport, oOTUtility, colStops, oIni, 0, sStrategyName, delAddParam)
                ctlShortPlan.Initialize(oOrderSupport, oOTUtility, colStops, oIni, 0, sStrategyName, delAddParam)
            End Using
            mbInitialized = True
        End If
    End Sub

    ''' <summary>Shows the template (a copy is edited) from the step and condition given.</summary>
    Friend Sub EditTemplate(ByVal oTemplate As ITradePlanTemplate, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bNew As Boolean, ByVal nEntryType As ITradePlan.enuEntryType, ByVal bFulcrum As Boolean, ByVal bBlockReadOnly As Boolean)
        Dim oLong, oShort As ITradePlan
        moTemplate = oTemplate.Clone(mcolStops, moOTUtility)
        mnEntryType = nEntryType
        mbLoading = True
        Try
            txtName.Text = If(bNew, "", moTemplate.TemplateName)
            cmbSentiment.SelectedIndex = If(moTemplate.OptionsClass = ITradePlanTemplate.enuOptionsClass.enuNeutral, 1, 0)
            chkCopyLong.Checked = moTemplate.CopyLong
            cmbSentiment.Enabled = moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuOptions
        Finally
            mbLoading = False
        End Try
        oLong = moTemplate.LongPlan
        oShort = moTemplate.ShortPlan
        ctlLongPlan.EditTradePlan(oLong, nStep, nCondition, False, bBlockReadOnly, moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuOptions)
        ctlShortPlan.EditTradePlan(oShort, nStep, nCondition, False, bBlockReadOnly OrElse moTemplate.CopyLong, moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuOptions)
        tpShort.Enabled = Not moTemplate.CopyLong
    End Sub

    ''' <summary>The template as edited (the short plan made from the long one where it is a copy).</summary>
    Friend Sub GetValues(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType)
        oTemplate = moTemplate
        nEntryType = mnEntryType
    End Sub

    Friend ReadOnly Property OrderSupport() As IOrderSupport
        Get
            Return If(moOrderSupport, COrderUtils.GetBaseOrderSupport)
        End Get
    End Property

    Private Sub chkCopyLong_CheckedChanged(sender As Object, e As EventArgs) Handles chkCopyLong.CheckedChanged
        If mbLoading OrElse moTemplate Is Nothing Then Exit Sub
        tpShort.Enabled = Not chkCopyLong.Checked
    End Sub

    Private Sub cmbTemplates_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTemplates.SelectedIndexChanged
        If mbLoading OrElse cmbTemplates.SelectedItem Is Nothing Then Exit Sub
        RaiseEvent OnLoadTemplate(CStr(cmbTemplates.SelectedItem))
    End Sub

    ''' <summary>
    ''' Takes the name, sentiment and copy choice; a short plan that copies the long one is the
    ''' long plan turned to the short side. A template with no name is refused.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        Dim sError As String = ""
        If txtName.Text.Trim.Length = 0 Then
            MsgBox(TL("Please enter a name for the template."), MsgBoxStyle.Information, TL("Template Name"))
            Exit Sub
        End If
        moTemplate.TemplateName = txtName.Text.Trim
        moTemplate.OptionsClass = If(cmbSentiment.SelectedIndex = 1, ITradePlanTemplate.enuOptionsClass.enuNeutral, ITradePlanTemplate.enuOptionsClass.enuBullishBearish)
        moTemplate.CopyLong = chkCopyLong.Checked
        If moTemplate.CopyLong Then
            Dim oShort As ITradePlan = Nothing
            RaiseEvent OnCloneTradePlan(moTemplate.LongPlan, oShort)
            If oShort IsNot Nothing Then
                oShort.SetPlanDirection(IOrder.enuOrderAction.SellShort)
                oShort.LongSide = False
                moTemplate.ShortPlan = oShort
            End If
        End If
        moTemplate.LongPlan.TradePlanBase = moTemplate.TemplateName
        moTemplate.ShortPlan.TradePlanBase = moTemplate.TemplateName
        If Modal Then
            DialogResult = DialogResult.OK
            Close()
        Else
            RaiseEvent OnSaveTemplate(moTemplate, sError)
            If sError.Length > 0 Then
                MsgBox(sError, MsgBoxStyle.Information, TL("Save Template"))
            Else
                Hide()
            End If
        End If
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        If Modal Then
            DialogResult = DialogResult.Cancel
            Close()
        Else
            Hide()
        End If
    End Sub

End Class
