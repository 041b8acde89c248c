Imports System.IO

''' <summary>
''' The rest of CTradePlanManager (in no folder; written for this project from its callers): the
''' constructor that 079's CBrokerManager calls for each broker (the broker client, the data and
''' analysis managers, the utility, the trade server, the thread synchroniser and the brokerage
''' database), the trade-plan templates (one file each, UserAppPath\TradePlans\name.ott, a
''' [TemplateData] table with the template's binary form, as 079's database updates made them),
''' and the windows it opens: the trade manager, quick trade, the template manager and editor,
''' the basket and the fulcrum list.
''' </summary>
Partial Public Class CTradePlanManager

    Private moAnalyzeManager As IAnalyzeManager
    Private moSWLiveTradeServer As CSWLiveTradeServerAPI
    Private moThreadSynch As frmThreadSynch
    Private moBrokerageDB As dao.Database
    Private moTradePlans As CTradePlans
    Private msOrderHandle As String
    Private msPositionHandle As String
    Private ReadOnly mcolTemplates As New SortedList(Of String, ITradePlanTemplate)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly moDPs As New Dictionary(Of String, CNSDPBase)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mcolSessions As New Dictionary(Of String, frmTradeManager)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mcolThrottleTrades As New SortedList(Of String, TypeThrottleTrade)
    Private ReadOnly mcolBaskets As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private WithEvents moQuickTrade As frmTradeQuick
    Private moQuickTradeDP As CNSDPBase
    Private WithEvents moTemplateManager As frmTemplateManager
    Private WithEvents moTemplateEditor As frmTemplateEditor
    Private WithEvents moBasket As frmTradeBasket
    Private moFulcrumManager As CFulcrumManager

    Private Const TEMPLATE_FILE_EXTENSION As String = ".ott"
    Private Const INI_SECTION_TEMPLATES As String = "Trade Plan Templates"
    Private Const INI_ITEM_DEFAULT_TEMPLATE As String = "Default Template"

    ''' <summary>
    ''' A manager for the broker oClient (Nothing for the manager of the templates alone): it
    ''' follows the broker's orders and positions and loads the broker's active plans where
    ''' bLoadPlans.
    ''' </summary>
    Public Sub New(ByVal oClient As IBrokerClient, ByVal oDataManager As IDataManager, ByVal oAnalyzeManager As IAnalyzeManager, ByVal oOTUtility As IOTUtility,
                   ByVal oSWLiveTradeServer As CSWLiveTradeServerAPI, ByVal oThreadSynch As frmThreadSynch, ByVal oBrokerageDB As dao.Database, ByVal bLoadPlans As Boolean)
        moClient = oClient
        moDataManager = oDataManager
        moAnalyzeManager = oAnalyzeManager
        moOTUtility = oOTUtility
        moSWLiveTradeServer = oSWLiveTradeServer
        moThreadSynch = oThreadSynch
        moBrokerageDB = oBrokerageDB
        moTradePlans = New CTradePlans(If(oClient Is Nothing, "", oClient.Broker), If(oClient Is Nothing, Nothing, oBrokerageDB))
        If oClient Is Nothing AndAlso oBrokerageDB IsNot Nothing Then CTradePlans.EnsureTables(oBrokerageDB)
        If moClient IsNot Nothing Then
            moClient.AdviseOrderEvents(Me, msOrderHandle)
            moClient.AdvisePositionEvents(Me, msPositionHandle)
            If bLoadPlans Then moTradePlans.Load(Stops, moOTUtility)
        End If
        moFulcrumManager = New CFulcrumManager(Me, If(oClient Is Nothing, "", oClient.Broker))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAnyEditSession()
        If moQuickTrade IsNot Nothing Then moQuickTrade.Shutdown()
        If moTemplateManager IsNot Nothing Then moTemplateManager.Shutdown()
        If moClient IsNot Nothing Then
            If Not String.IsNullOrEmpty(msOrderHandle) Then moClient.UnadviseOrderEvents(msOrderHandle)
            If Not String.IsNullOrEmpty(msPositionHandle) Then moClient.UnadvisePositionEvents(msPositionHandle)
        End If
        moClient = Nothing
        GC.SuppressFinalize(Me)
    End Sub

    Public ReadOnly Property Name() As String Implements IOrderEventsNotify.Name, IPositionEventsNotify.Name, IOTDataNotify.Name, IOTDataNotifyTicks.Name, INSAnalyzeNotify.Name
        Get
            Return "CTradePlanManager" & If(moClient Is Nothing, "", "_" & moClient.Broker)
        End Get
    End Property

    ''' <summary>What the broker takes (the base order support where there is no broker).</summary>
    Friend ReadOnly Property OrderSupport() As IOrderSupport
        Get
            If moClient IsNot Nothing Then Return moClient.OrderSupport
            Return COrderUtils.GetBaseOrderSupport
        End Get
    End Property

    ''' <summary>The stops by name (their ProgIDs), as the utility gives them.</summary>
    Friend ReadOnly Property Stops() As SortedList
        Get
            If moOTUtility Is Nothing Then Return New SortedList(StringComparer.OrdinalIgnoreCase)
            Return If(moOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.Stops), New SortedList(StringComparer.OrdinalIgnoreCase))
        End Get
    End Property

    Private ReadOnly Property IndicatorLib() As CIndicatorLibBase
        Get
            If moOTUtility Is Nothing Then Return Nothing
            Return moOTUtility.IndicatorLib
        End Get
    End Property

    Private ReadOnly Property DefaultAccountName() As String
        Get
            If moClient Is Nothing OrElse moClient.DefaultAccount Is Nothing Then Return ""
            Return moClient.DefaultAccount.AccountName
        End Get
    End Property

#Region " Templates "

    Private Shared ReadOnly Property TemplateFolder() As String
        Get
            Return UserAppPath & "\TradePlans"
        End Get
    End Property

    ''' <summary>Reads every template file of the folder into the cache.</summary>
    Public Sub CacheTemplates() Implements ITradePlanManager.CacheTemplates
        Dim oTemplate As ITradePlanTemplate
        mcolTemplates.Clear()
        If Not Directory.Exists(TemplateFolder) Then Exit Sub
        For Each sFile As String In Directory.GetFiles(TemplateFolder, "*" & TEMPLATE_FILE_EXTENSION)
            Try
                oTemplate = LoadTemplateFile(sFile)
                If oTemplate IsNot Nothing Then mcolTemplates(oTemplate.TemplateName) = oTemplate
            Catch ex As Exception
                modOTError.Log("Trade plan template {0} not read: {1}", sFile, ex.Message)
            End Try
        Next
    End Sub

    Private Function LoadTemplateFile(ByVal sFile As String) As ITradePlanTemplate
        Dim oDB As dao.Database = goDBEngine.OpenDatabase(sFile)
        Dim oRS As dao.Recordset = Nothing
        Dim oReader As BinaryReader = Nothing
        Dim oTemplate As ITradePlanTemplate = Nothing
        Try
            oRS = oDB.OpenRecordset("Select [TradePlanData] From [TemplateData]", dao.RecordsetTypeEnum.dbOpenForwardOnly)
            If Not oRS.EOF Then oReader = CDBUtils.ReadBinaryData(oRS.Fields("TradePlanData"))
            If oReader IsNot Nothing Then oTemplate = TemplateFromBinary(oReader)
        Finally
            If oReader IsNot Nothing Then oReader.Close()
            If oRS IsNot Nothing Then oRS.Close()
            oDB.Close()
        End Try
        Return oTemplate
    End Function

    ''' <summary>
    ''' Writes the template to its file (made anew) and the cache; False (and why) where it has no
    ''' name or is not valid.
    ''' </summary>
    Public Function SaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) As Boolean Implements ITradePlanManager.SaveTemplate
        Dim sFile As String, oDB As dao.Database, oRS As dao.Recordset
        Dim oStream As MemoryStream, oWriter As BinaryWriter
        If oTemplate Is Nothing OrElse String.IsNullOrEmpty(If(oTemplate.TemplateName, "").Trim) Then
            sError = TL("The template has no name.")
            Return False
        End If
        Try
            Directory.CreateDirectory(TemplateFolder)
            sFile = TemplateFile(oTemplate.TemplateName)
            If File.Exists(sFile) Then File.Delete(sFile)
            oDB = goDBEngine.CreateDatabase(sFile, ";LANGID=0x0409;CP=1252;COUNTRY=0")
            Try
                oDB.Execute("CREATE TABLE [TemplateData] ([TradePlanData] IMAGE)")
                oRS = oDB.OpenRecordset("TemplateData", dao.RecordsetTypeEnum.dbOpenDynaset)
                oRS.AddNew()
                oStream = New MemoryStream
                oWriter = New BinaryWriter(oStream)
                oTemplate.ToBinary(oWriter)
                CDBUtils.AppendBinaryData(oStream, oRS.Fields("TradePlanData"))
                oWriter.Close()
                oRS.Update()
                oRS.Close()
            Finally
                oDB.Close()
            End Try
        Catch ex As Exception
            sError = ex.Message
            Return False
        End Try
        UpdateTemplateInCache(oTemplate.TemplateName, oTemplate)
        Return True
    End Function

    Private Shared Function TemplateFile(ByVal sTemplateName As String) As String
        Dim sName As String = sTemplateName
        For Each c As Char In Path.GetInvalidFileNameChars
            sName = sName.Replace(c, "_"c)
        Next
        Return TemplateFolder & "\" & sName & TEMPLATE_FILE_EXTENSION
    End Function

    Public Sub UpdateTemplateInCache(ByVal sTemplateName As String, ByVal oTemplate As ITradePlanTemplate) Implements ITradePlanManager.UpdateTemplateInCache
        If oTemplate Is Nothing Then
            mcolTemplates.Remove(sTemplateName)
        Else
            mcolTemplates(sTemplateName) = oTemplate
        End If
    End Sub

    Private Sub EnsureTemplates()
        If mcolTemplates.Count = 0 Then CacheTemplates()
    End Sub

    Public Function TemplateNames() As List(Of String) Implements ITradePlanManager.TemplateNames
        EnsureTemplates()
        Return mcolTemplates.Keys.ToList
    End Function

    Public Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of String) Implements ITradePlanManager.TemplateNames
        Return Templates(nTarget).Select(Function(t) t.TemplateName).ToList
    End Function

    Public Function Templates() As List(Of ITradePlanTemplate) Implements ITradePlanManager.Templates
        EnsureTemplates()
        Return mcolTemplates.Values.ToList
    End Function

    Public Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of ITradePlanTemplate) Implements ITradePlanManager.Templates
        Return Templates().Where(Function(t) t.Target = nTarget).ToList
    End Function

    ''' <summary>
    ''' A copy of the template of that name; "Custom" (a plan that no template gave) is the empty
    ''' template of that name. Nothing where there is none.
    ''' </summary>
    Public Function TradePlanTemplate(ByVal sTemplateName As String) As ITradePlanTemplate Implements ITradePlanManager.TradePlanTemplate
        Dim oTemplate As ITradePlanTemplate = Nothing
        EnsureTemplates()
        If mcolTemplates.TryGetValue(If(sTemplateName, ""), oTemplate) Then Return CloneTemplate(oTemplate)
        If String.Compare(sTemplateName, CTradePlan.CUSTOM_PLAN, True) = 0 Then
            oTemplate = EmptyTemplate()
            oTemplate.TemplateName = CTradePlan.CUSTOM_PLAN
            Return oTemplate
        End If
        Return Nothing
    End Function

    ''' <summary>A template whose plans have one empty step, long and short.</summary>
    Public Function EmptyTemplate() As ITradePlanTemplate Implements ITradePlanManager.EmptyTemplate
        Dim oTemplate As New CTradePlanTemplate
        oTemplate.LongPlan.AddTradeStep(New CTradeStep)
        oTemplate.LongPlan.LongSide = True
        oTemplate.ShortPlan.AddTradeStep(New CTradeStep)
        oTemplate.ShortPlan.LongSide = False
        Return oTemplate
    End Function

    Public Function CloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate Implements ITradePlanManager.CloneTemplate
        If oTemplate Is Nothing Then Return Nothing
        Return oTemplate.Clone(Stops, moOTUtility)
    End Function

    Public Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan Implements ITradePlanManager.CloneTradePlan
        If oTradePlan Is Nothing Then Return Nothing
        Return oTradePlan.Clone(Stops, moOTUtility)
    End Function

    Public Function TemplateFromBinary(ByVal oBin As BinaryReader) As ITradePlanTemplate Implements ITradePlanManager.TemplateFromBinary
        Dim oTemplate As New CTradePlanTemplate
        oTemplate.FromBinary("", "", "", "", enuSymbolType.Undefined, enuPeriodicity.Unknown, 0, "", Stops, moOTUtility, oBin)
        Return oTemplate
    End Function

    Public Function TradePlanFromBinary(ByVal oBin As BinaryReader) As ITradePlan Implements ITradePlanManager.TradePlanFromBinary
        Dim oPlan As New CTradePlan
        oPlan.FromBinary("", "", "", "", enuSymbolType.Undefined, enuPeriodicity.Unknown, 0, "", Stops, moOTUtility, oBin)
        Return oPlan
    End Function

    ''' <summary>Plans of earlier layouts are converted by 079's database updates, not here.</summary>
    Public Function TradePlanFromPriorBinary(ByVal oBin As BinaryReader, ByVal sVersionFrom As String) As ITradePlan Implements ITradePlanManager.TradePlanFromPriorBinary
        Return TradePlanFromBinary(oBin)
    End Function

    ''' <summary>The default template (the template manager's choice), else the first there is.</summary>
    Public ReadOnly Property DefaultTemplate() As String Implements ITradePlanManager.DefaultTemplate
        Get
            Dim sDefault As String
            Using oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
                sDefault = oIni.LoadData(INI_SECTION_TEMPLATES, INI_ITEM_DEFAULT_TEMPLATE, "")
            End Using
            EnsureTemplates()
            If sDefault.Length = 0 OrElse Not mcolTemplates.ContainsKey(sDefault) Then
                sDefault = If(mcolTemplates.Count > 0, mcolTemplates.Keys(0), CTradePlan.CUSTOM_PLAN)
            End If
            Return sDefault
        End Get
    End Property

    ''' <summary>Opens the template manager on the cached templates.</summary>
    Public Function ManageTemplates(ByVal bModal As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.ManageTemplates
        EnsureTemplates()
        If moTemplateEditor Is Nothing OrElse moTemplateEditor.IsDisposed Then moTemplateEditor = New frmTemplateEditor
        moTemplateEditor.Initialize(OrderSupport, moOTUtility, Stops, TemplateNames, False, False, "", 0, Nothing)
        If moTemplateManager Is Nothing OrElse moTemplateManager.IsDisposed Then
            moTemplateManager = New frmTemplateManager
            moTemplateManager.Initialize(moTemplateEditor, False, 0)
        End If
        moTemplateManager.UpdateTemplateList(Templates, DefaultTemplate)
        If bModal Then moTemplateManager.ShowDialog() Else moTemplateManager.Show()
        Return True
    End Function

    Private Sub moTemplateManager_OnCloneTradePlan(ByVal oSourcePlan As ITradePlan, ByRef oClone As ITradePlan) Handles moTemplateManager.OnCloneTradePlan, moTemplateEditor.OnCloneTradePlan
        oClone = CloneTradePlan(oSourcePlan)
    End Sub

    Private Sub moTemplateManager_OnDefaultTemplateChanged(ByVal sDefault As String) Handles moTemplateManager.OnDefaultTemplateChanged
        Using oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            oIni.SaveData(INI_SECTION_TEMPLATES, INI_ITEM_DEFAULT_TEMPLATE, sDefault)
        End Using
    End Sub

    Private Sub moTemplateManager_OnLoadTemplate(ByVal sTemplate As String) Handles moTemplateManager.OnLoadTemplate
        Dim oTemplate As ITradePlanTemplate = TradePlanTemplate(sTemplate)
        If oTemplate Is Nothing Then Exit Sub
        moTemplateManager.EditTemplate(oTemplate, oTemplate.CopyLong)
    End Sub

    ''' <summary>A template deleted in the template manager goes with its file.</summary>
    Private Sub moTemplateManager_OnRemoveTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByVal sName As String) Handles moTemplateManager.OnRemoveTemplate
        mcolTemplates.Remove(sName)
        If File.Exists(TemplateFile(sName)) Then File.Delete(TemplateFile(sName))
    End Sub

    Private Sub moTemplateManager_OnTemplateCreated(ByRef oTradePlan As ITradePlan) Handles moTemplateManager.OnTemplateCreated
        oTradePlan.TradePlanBase = ""
    End Sub

    Private Sub moTemplateEditor_OnCreateStop(ByRef oStop As CStopBase, ByVal sName As String) Handles moTemplateEditor.OnCreateStop
        If moOTUtility IsNot Nothing AndAlso Stops.ContainsKey(sName) Then oStop = moOTUtility.CreateStop(CStr(Stops(sName)))
    End Sub

    Private Sub moTemplateEditor_OnLoadTemplate(ByVal sTemplate As String) Handles moTemplateEditor.OnLoadTemplate
        Dim oTemplate As ITradePlanTemplate = TradePlanTemplate(sTemplate)
        If oTemplate IsNot Nothing Then moTemplateEditor.EditTemplate(oTemplate, 0, 0, False, ITradePlan.enuEntryType.Both, False, False)
    End Sub

    ''' <summary>A template the editor saved is written and shown in the template manager.</summary>
    Private Sub moTemplateEditor_OnSaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) Handles moTemplateEditor.OnSaveTemplate
        If SaveTemplate(oTemplate, sError) AndAlso moTemplateManager IsNot Nothing AndAlso Not moTemplateManager.IsDisposed Then
            moTemplateManager.UpdateTemplateList(Templates, DefaultTemplate)
        End If
    End Sub

    Public Function CreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByRef sError As String) As Boolean Implements ITradePlanManager.CreateTemplate
        Dim oTemplate As ITradePlanTemplate = EmptyTemplate()
        oTemplate.Target = nTarget
        Return EditTemplate(oTemplate, False)
    End Function

    Public Function EditTemplate(ByVal sTemplate As String, ByVal bFulcrum As Boolean, ByRef sError As String) As Boolean Implements ITradePlanManager.EditTemplate
        Dim oTemplate As ITradePlanTemplate = TradePlanTemplate(sTemplate)
        If oTemplate Is Nothing Then
            sError = TL("There is no template '%1'.", sTemplate)
            Return False
        End If
        Return EditTemplate(oTemplate, bFulcrum)
    End Function

    Public Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByVal bFulcrum As Boolean) As Boolean Implements ITradePlanManager.EditTemplate
        Return EditTemplate(oTemplate, ITradePlan.enuEntryType.Both, "", bFulcrum, Nothing, False)
    End Function

    ''' <summary>The template editor, modal; the edited template comes back on OK.</summary>
    Public Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByVal sStrategyName As String, ByVal bFulcrum As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean Implements ITradePlanManager.EditTemplate
        Using oEditor As New frmTemplateEditor
            oEditor.Initialize(OrderSupport, moOTUtility, Stops, TemplateNames, sStrategyName.Length > 0, bFulcrum, sStrategyName, 0, delAddParam)
            oEditor.EditTemplate(oTemplate, 0, 0, False, nEntryType, bFulcrum, bBlockReadOnly)
            If oEditor.ShowDialog() <> DialogResult.OK Then Return False
            oEditor.GetValues(oTemplate, nEntryType)
        End Using
        Return True
    End Function

    Public Function EnsureConditions(ByVal oTemplate As ITradePlanTemplate) As Boolean Implements ITradePlanManager.EnsureConditions
        If oTemplate Is Nothing Then Return False
        Return oTemplate.LongPlan.EnsureConditions(Stops, moOTUtility) And oTemplate.ShortPlan.EnsureConditions(Stops, moOTUtility)
    End Function

    ''' <summary>A signal's plan is the default template's.</summary>
    Public Function LoadSignalTemplate(ByVal sProfile As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlanTemplate Implements ITradePlanManager.LoadSignalTemplate
        Return TradePlanTemplate(DefaultTemplate)
    End Function

    Public Function LoadSignalTemplate(ByVal sSymbol As String) As ITradePlanTemplate Implements ITradePlanManager.LoadSignalTemplate
        Return TradePlanTemplate(DefaultTemplate)
    End Function

    ''' <summary>A strategy's template is the template of that name.</summary>
    Public Function LoadTemplateFromStrategy(ByVal sStrategy As String) As ITradePlanTemplate Implements ITradePlanManager.LoadTemplateFromStrategy
        Return TradePlanTemplate(sStrategy)
    End Function

#End Region

#Region " Trade manager sessions "

    ''' <summary>
    ''' A plan for the profile from a template (its long or short plan by the action), given the
    ''' account, symbol and timeframe; the template's name becomes the plan's base.
    ''' </summary>
    Friend Function PlanFromTemplate(ByVal sTemplate As String, ByVal oDP As CNSDPBase, ByVal bLong As Boolean, ByVal sAccountName As String, ByVal fQuantity As Single) As ITradePlan
        Dim oTemplate As ITradePlanTemplate = TradePlanTemplate(sTemplate)
        Dim oPlan As ITradePlan
        If oTemplate Is Nothing Then oTemplate = TradePlanTemplate(CTradePlan.CUSTOM_PLAN)
        oTemplate.SetTradeInfo(sAccountName, fQuantity, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.Period.Periodicity, oDP.Period.Compression, oDP.Exchange)
        oPlan = If(bLong OrElse oTemplate.ShortPlan Is Nothing, oTemplate.LongPlan, oTemplate.ShortPlan)
        oPlan.TradePlanBase = oTemplate.TemplateName
        oPlan.LongSide = bLong
        oPlan.TemplateTarget = oTemplate.Target
        oPlan.OptionsClass = oTemplate.OptionsClass
        Return oPlan
    End Function

    ''' <summary>
    ''' Opens the trade manager window on the plan for the profile (one window a symbol), in the
    ''' area the interface names.
    ''' </summary>
    Friend Function ShowTradeManager(ByVal oDP As CNSDPBase, ByVal oTradePlan As ITradePlan, ByVal nInterface As modBrokerageUtility.enuTradeInterface, ByVal oGraph As IOTGraph) As frmTradeManager
        Dim sKey As String = CTradePlans.Key("", oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        Dim oForm As frmTradeManager = Nothing
        Dim oPositionMgr As IPositionManager = Nothing
        Dim listOpen As New List(Of IOrder), listExecuted As New List(Of IOrder), listClosed As New List(Of IPosition)

        If mcolSessions.TryGetValue(sKey, oForm) AndAlso Not oForm.IsDisposed Then
            oForm.Shutdown()
            mcolSessions.Remove(sKey)
        End If
        moDPs(CTradePlans.Key(oTradePlan)) = oDP
        If moClient IsNot Nothing Then
            With oTradePlan
                If moClient.OpenPositionCollection IsNot Nothing Then oPositionMgr = moClient.OpenPositionCollection.Position(.AccountName, .Symbol, .Country, .Exchange, .SymbolType)
                If moClient.OpenOrderCollection IsNot Nothing Then listOpen = moClient.OpenOrderCollection.OrdersByUnderlyer(.AccountName, .Symbol, .Country, .Exchange, .SymbolType)
                If moClient.HistOrderCollection IsNot Nothing Then listExecuted = moClient.HistOrderCollection.OrdersByUnderlyer(.AccountName, .Symbol, .Country, .Exchange, .SymbolType)
            End With
        End If
        oForm = New frmTradeManager
        AddHandler oForm.OnLoadTemplate, Sub(sTemplate As String, sProfile As String, bLong As Boolean, dLastClose As Double, ByRef bCopyLong As Boolean)
                                             Dim oPlan As ITradePlan = PlanFromTemplate(sTemplate, oDP, bLong, oTradePlan.AccountName, oTradePlan.InitialQuantity)
                                             Dim oTemplate As ITradePlanTemplate = TradePlanTemplate(sTemplate)
                                             bCopyLong = oTemplate IsNot Nothing AndAlso oTemplate.CopyLong
                                             oForm.UpdateTradePlan(oPlan, bCopyLong, False, False)
                                         End Sub
        AddHandler oForm.OnCloneTradePlan, Sub(oSource As ITradePlan, ByRef oClone As ITradePlan) oClone = CloneTradePlan(oSource)
        AddHandler oForm.OnValidateTradePlan, Sub(oPlan As ITradePlan, oOrderSupport As IOrderSupport, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) ValidateTradePlan(oPlan, oOrderSupport, True, nError, sError)
        AddHandler oForm.OnSubmitPlan, Sub()
                                           Dim oPlan As ITradePlan = Nothing, bOptionFinder As Boolean, sError As String = ""
                                           oForm.GetValues(oPlan, bOptionFinder)
                                           If oPlan IsNot Nothing AndAlso Not SubmitTradePlan(oPlan, oDP, True, sError) Then
                                               MsgBox(sError, MsgBoxStyle.Information, TL("Invalid Trade Plan"))
                                           End If
                                       End Sub
        AddHandler oForm.OnViewQuickTrade, Sub(oQuickDP As CNSDPBase) ShowQuickTrade(oQuickDP)
        AddHandler oForm.OnSessionClosed, Sub() mcolSessions.Remove(sKey)
        oForm.Initialize(Me, TemplateNames(oTradePlan.TemplateTarget), oTradePlan, oPositionMgr, oDP.GetSymbolObject, moDataManager, oDP, oGraph, moOTUtility, OrderSupport, Stops, listOpen, listExecuted, listClosed, 0)
        mcolSessions(sKey) = oForm
        oForm.ShowUI(nInterface, False, oTradePlan.CurrentStep, -1)
        Return oForm
    End Function

    ''' <summary>Open trade manager windows of the plan's symbol show the plan as it now stands.</summary>
    Private Sub RefreshSessions(ByVal oTradePlan As ITradePlan)
        Dim oForm As frmTradeManager = Nothing
        If mcolSessions.TryGetValue(CTradePlans.Key("", oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType), oForm) AndAlso Not oForm.IsDisposed AndAlso oForm.Visible Then
            oForm.RefreshPlanView()
        End If
    End Sub

    Public Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements ITradePlanManager.CloseEditSession
        Dim sKey As String = CTradePlans.Key("", sSymbol, sCountry, sExchange, nSymbolType)
        Dim oForm As frmTradeManager = Nothing
        If mcolSessions.TryGetValue(sKey, oForm) Then
            mcolSessions.Remove(sKey)
            If Not oForm.IsDisposed Then oForm.Shutdown()
        End If
    End Sub

    Public Sub CloseAnyEditSession() Implements ITradePlanManager.CloseAnyEditSession
        For Each oForm As frmTradeManager In mcolSessions.Values.ToList
            If Not oForm.IsDisposed Then oForm.Shutdown()
        Next
        mcolSessions.Clear()
    End Sub

#End Region

#Region " Quick trade "

    ''' <summary>The quick trade window on the profile: the active plan, or the default template's.</summary>
    Public Sub ShowQuickTrade(ByVal oDP As CNSDPBase) Implements ITradePlanManager.ShowQuickTrade
        If moQuickTrade Is Nothing OrElse moQuickTrade.IsDisposed Then
            moQuickTrade = New frmTradeQuick
            moQuickTrade.Initialize(moOTUtility, OrderSupport, DefaultAccountName, Stops, moDataManager)
        End If
        UpdateQuickTrade(oDP)
        moQuickTrade.Show()
    End Sub

    Public Sub UpdateQuickTrade(ByVal oDP As CNSDPBase) Implements ITradePlanManager.UpdateQuickTrade
        Dim oPlan As ITradePlan, oPositionMgr As IPositionManager = Nothing
        If moQuickTrade Is Nothing OrElse moQuickTrade.IsDisposed OrElse oDP Is Nothing Then Exit Sub
        moQuickTradeDP = oDP
        oPlan = ActiveTradePlanClone(DefaultAccountName, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        If oPlan Is Nothing Then oPlan = PlanFromTemplate(CTradePlan.CUSTOM_PLAN, oDP, True, DefaultAccountName, 0)
        If moClient IsNot Nothing AndAlso moClient.OpenPositionCollection IsNot Nothing Then oPositionMgr = moClient.OpenPositionCollection.Position(DefaultAccountName, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        moQuickTrade.SetTradeInfo(oPlan, oPositionMgr, oDP.GetSymbolObject, oDP, Nothing, 0, oPlan.Started)
    End Sub

    Private Sub moQuickTrade_OnSubmitOrder(ByVal oDP As CNSDPBase) Handles moQuickTrade.OnSubmitOrder
        Dim oPlan As ITradePlan = Nothing, sError As String = ""
        moQuickTrade.GetValues(oPlan)
        If oPlan IsNot Nothing AndAlso Not SubmitTradePlan(oPlan, oDP, True, sError) Then MsgBox(sError, MsgBoxStyle.Information, TL("Invalid Trade Plan"))
    End Sub

    Private Sub moQuickTrade_OnValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) Handles moQuickTrade.OnValidateTradePlan
        ValidateTradePlan(oTradePlan, oOrderSupport, True, nError, sError)
    End Sub

    Private Sub moQuickTrade_OnViewTradeManager(ByVal nTradeInterface As modBrokerageUtility.enuTradeInterface, ByVal oDP As CNSDPBase) Handles moQuickTrade.OnViewTradeManager
        Dim oPlan As ITradePlan = ActiveTradePlanClone(DefaultAccountName, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        If oPlan Is Nothing Then oPlan = PlanFromTemplate(DefaultTemplate, oDP, True, DefaultAccountName, 0)
        ShowTradeManager(oDP, oPlan, nTradeInterface, Nothing)
    End Sub

    Private Sub moQuickTrade_OnSymbolChange(ByVal oSymbol As LandeBex, ByVal sAccount As String) Handles moQuickTrade.OnSymbolChange
        Dim oDP As CNSDPBase
        If moDataManager Is Nothing OrElse oSymbol Is Nothing OrElse moQuickTradeDP Is Nothing Then Exit Sub
        oDP = moDataManager.GetDP(oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType, moQuickTradeDP.Period.Periodicity, moQuickTradeDP.Period.Compression)
        If oDP IsNot Nothing Then UpdateQuickTrade(oDP)
    End Sub

#End Region

End Class
