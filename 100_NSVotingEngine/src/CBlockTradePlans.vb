' Holds a trade plan template (long and short plans built from steps, conditions, orders and
' stops) and stores it, along with a few INI-style settings, in the strategy's Jet database file.
' Two copies are kept: moBaseTemplate is the one edited and persisted, and moTemplate is a clone
' that is re-made from it whenever load, deserialization, edit, save, SetParameters or SetBlocks
' replaces the base. Settings pass through ApplySettings and SaveINISettings via CIni, while the
' template passes through LoadTemplateData and SaveTemplateData, or through a byte array when
' serialized. GetParameterList publishes a nested SortedList of parameter names and types for the
' optimizer, and SetParameters reads values back in the same Side/Step/Condition/Order shape.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Runtime.Serialization

Imports CallaRo
Imports PelviLix
Imports BraveLor
Imports NSIndicators
Imports System.Security.Permissions

<Serializable()> Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase
    Implements ISerializable

    ''' <summary>
    ''' Returned by Name as the block's fixed identifier.
    ''' </summary>
    Private Const BLOCK_NAME As String = "TradePlans"
    Private Const INITIAL_TPORDER_SIZE As Integer = 10

    ''' <summary>
    ''' Path of the strategy database. SetEntryType and SetParameters reopen the file through it, so
    ''' it must be set by LoadSettings before either is called.
    ''' </summary>
    Friend msStrategyPath As String ' Allow access by Binary Serialization function to member variables
    Private msStrategyDisplayName As String

    ''' <summary>
    ''' Configured in the constructor with zero tolerance and the enuAnyExtended vote method.
    ''' </summary>
    Private moVote As New CBlockVoting()
    ''' <summary>
    ''' Taken from the global manager; every clone, edit, spread-plan build and SDK collection
    ''' refresh in this class goes through it.
    ''' </summary>
    Private moTradePlanMgr As ITradePlanManager

    ''' <summary>
    ''' The persisted template. Only this copy is saved, serialized, compared in EditSettingsEx and
    ''' changed by SetParameters.
    ''' </summary>
    Private moBaseTemplate As ITradePlanTemplate
    Private moTemplate As ITradePlanTemplate ' Used for dynamic execution during backtest, forward test and trade
    ''' <summary>
    ''' Persisted under TradePlanExecution/EnterTrades; ApplySettings defaults it to
    ''' BothLongAndShort when the key is absent.
    ''' </summary>
    Private mnEntryType As ITradePlan.enuEntryType
    Private mbOneOrderOnly As Boolean

    ''' <summary>
    ''' Recomputed after every load and after a dirty edit; it is False whenever moBaseTemplate is
    ''' Nothing because AndAlso skips validation then.
    ''' </summary>
    Private mbTemplateValid As Boolean ' Indicates if a valid template is selected
    ''' <summary>
    ''' Filled once per LoadSettings from goVote.IsAIStrategy using the strategy display name.
    ''' </summary>
    Private mbAIStrategy As Boolean

    Public Sub New()
        MyBase.New()
        ' Every instance starts with the type name as its unique ID; SetBlocks swaps it only
        ' temporarily.
        msUniqueID = Me.GetType.ToString
        ' Starting dirty means the first SaveSettings stamps mdSettingsDate with the current time.
        mbDirty = True
        moVote.Tolerance = 0
        moVote.VoteMethod = CBlockVoting.enuVoteMethod.enuAnyExtended
        moTradePlanMgr = goTradePlanManager
    End Sub

    ' See CStrategyBlockBase for more information on custom serialization
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        ' Me.New must run first so moTradePlanMgr and the voting defaults exist before the
        ' template is rebuilt and cloned.
        Me.New()
        Dim abyTemplate() As Byte
        ' The key "manTradePlan" has to match the one GetObjectData writes.
        abyTemplate = CType(oData.GetValue("manTradePlan", GetType(Byte())), Byte())
        moBaseTemplate = TemplateFromBinary(msUniqueID, moTradePlanMgr, msStrategyDisplayName, abyTemplate)
        moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)
        Dim eError As ITradePlan.enuValidationError
        Dim sValidationError As String
        ' Validity is taken from the base template; the execution clone is not validated.
        mbTemplateValid = Not (moBaseTemplate Is Nothing) AndAlso moBaseTemplate.ValidateForStrategies(eError, sValidationError)
        Dim oIni As CIni = CType(oData.GetValue("oIni", GetType(CIni)), CIni)
        ' After the stored settings are applied, the settings date is replaced with the current
        ' time and the block is marked dirty, so the next save persists a fresh date.
        ApplySettings(oIni)
        mbDirty = True
        mdSettingsDate = Now
    End Sub

    ' See CStrategyBlockBase for more information on custom serialization
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)>
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        ' Writes the base template as bytes and the settings into an in-memory CIni; the
        ' deserializing constructor reads back exactly these two keys.
        Dim oIni As New CIni()
        Dim abyTemplate() As Byte
        TemplateToBinary(moBaseTemplate, abyTemplate)
        oData.AddValue("manTradePlan", abyTemplate, GetType(Byte()))
        SaveINISettings(oIni)
        oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub

    ''' <summary>
    ''' Collects stops from the execution template, not the base, walking both long and short plans.
    ''' Only conditions of the two price-stop range types are examined, and a stop is returned only
    ''' if it is compiled. With no template, an empty list comes back.
    ''' </summary>
    Friend ReadOnly Property Stops() As List(Of CStopBase)
        Get
            Dim oRetVal As New List(Of CStopBase)
            'local Stops
            If Not (moTemplate Is Nothing) Then
                'Long Trade Plan
                With moTemplate.LongPlan
                    For Each tStep As ITradeStep In .Steps
                        With tStep
                            For Each tCondition As ITradeCondition In .Conditions
                                With tCondition
                                    ' Conditions of any other type are skipped even if they carry
                                    ' a stop.
                                    If .ConditionType = ITradeCondition.enuConditionType.TP_IF_PRICE_STOP_WITHIN_RANGE Or _
                                        .ConditionType = ITradeCondition.enuConditionType.TP_IF_PRICE_STOP_BREACHES_RANGE Then
                                        If Not (.Stop Is Nothing) Then
                                            ' Stops that have not been compiled are left out, so
                                            ' the list can be shorter than the number of stop
                                            ' conditions.
                                            If CType(.Stop, CStopBase).Compiled Then
                                                oRetVal.Add(CType(.Stop, CStopBase))
                                            End If
                                        End If
                                    End If
                                End With
                            Next
                        End With
                    Next
                End With

                'Short Trade Plan
                With moTemplate.ShortPlan
                    For Each tStep As ITradeStep In .Steps
                        With tStep
                            For Each tCondition As ITradeCondition In .Conditions
                                With tCondition
                                    If .ConditionType = ITradeCondition.enuConditionType.TP_IF_PRICE_STOP_WITHIN_RANGE Or _
                                    .ConditionType = ITradeCondition.enuConditionType.TP_IF_PRICE_STOP_BREACHES_RANGE Then
                                        If Not (.Stop Is Nothing) Then
                                            If CType(.Stop, CStopBase).Compiled Then
                                                oRetVal.Add(CType(.Stop, CStopBase))
                                            End If
                                        End If
                                    End If
                                End With
                            Next
                        End With
                    Next
                End With
            End If
            Return oRetVal
        End Get
    End Property


    Public Overrides Function Name() As String
        Return BLOCK_NAME
    End Function

    ''' <summary>
    ''' Returns the translated "No Trade Plan" text when there is no template or no template name;
    ''' otherwise returns "Based on: %1" with the name filled in.
    ''' </summary>
    Public Overrides Function Description() As String
        Dim sNoTradePlan As String
        Dim sBasedOn As String
        sNoTradePlan = TL("No Trade Plan")
        sBasedOn = ""
        If moBaseTemplate Is Nothing OrElse moBaseTemplate.TemplateName Is Nothing Then
            Return sNoTradePlan
        Else
            sBasedOn = TL("Based on: %1", moBaseTemplate.TemplateName)
            Return sBasedOn
        End If
    End Function

    Public Overrides Function LongDescription() As String
        Return "Evaluates signals and executes trade plans."
    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property AllowedAsLastBlock() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Exposes the execution clone; anything changed on it is lost the next time the base is cloned
    ''' again.
    ''' </summary>
    Public ReadOnly Property TradePlanTemplate() As ITradePlanTemplate
        Get
            Return moTemplate
        End Get
    End Property

    ''' <summary>
    ''' Passing no database handles makes the full overload take the path from sStrategyPath and
    ''' open its own connection.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As DAO.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        Dim oIni As CIni
        Dim oNSADOConn As CADOConnection
        ' The path is taken from oDB.Name only when both oDB and oADOConn are supplied; if either
        ' is missing, sStrategyPath is used.
        If oDB Is Nothing Or oADOConn Is Nothing Then
            msStrategyPath = sStrategyPath
        Else
            msStrategyPath = oDB.Name
        End If
        msStrategyDisplayName = IO.Path.GetFileNameWithoutExtension(msStrategyPath)
        goProcess.ProcessMajor = TL("Loading: %1: %2", msStrategyDisplayName, msUniqueID)
        oIni = New CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)
        If oADOConn Is Nothing Then
            ' Without a caller connection, a Jet OLEDB connection is opened on the strategy file
            ' with the strategy password; otherwise the caller's connection is wrapped.
            oNSADOConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath, sStrategyPassWord)

        Else
            oNSADOConn = New CADOConnection(oADOConn)
        End If

        If oNSADOConn.State = ConnectionState.Closed Then
            oNSADOConn.Open()
        End If
        ' The Finally disposes the CIni and closes and disposes the CADOConnection, even if
        ' version checking or template loading throws.
        Try

        ' The version check runs before the template is read.
        CheckVersion(oIni, oNSADOConn)

        moBaseTemplate = LoadTemplateData(moTradePlanMgr, msStrategyDisplayName, msUniqueID, oNSADOConn)
        ' The execution copy is always a clone, so run-time changes to moTemplate never reach the
        ' persisted base.
        moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)

        Dim eError As ITradePlan.enuValidationError
        Dim sValidationError As String
        mbTemplateValid = Not (moBaseTemplate Is Nothing) AndAlso moBaseTemplate.ValidateForStrategies(eError, sValidationError)

        ApplySettings(oIni)
        ' 1/1/1970 is the default ApplySettings uses when SettingsDate is missing, so it marks a
        ' file with no stored date; the current time is then written back at once.
        If mdSettingsDate = #1/1/1970# Then
            ' Settings Date didn't exist in old OST file. Equivalent to date when column was added.
            mdSettingsDate = Now
            oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        End If

        mbAIStrategy = goVote.IsAIStrategy(msStrategyDisplayName)

        ' The SDK collections are refreshed after the template is loaded, inside the Try, so a
        ' failed load skips the refresh.
        moTradePlanMgr.UpdateSDKCollections()

        Finally
            oIni.Dispose()
            oNSADOConn.Close()
            oNSADOConn.Dispose()
            oNSADOConn = Nothing
        End Try

        ' This point is reached only if loading succeeded; an exception leaves mbDirty as it was.
        mbDirty = False
    End Sub

    Public Function GetEntryType() As ITradePlan.enuEntryType
        Return mnEntryType
    End Function

    ''' <summary>
    ''' Writes straight to the strategy file before updating the field and does not touch mbDirty.
    ''' msStrategyPath must already be set.
    ''' </summary>
    Public Sub SetEntryType(ByVal nEntryType As ITradePlan.enuEntryType)
        Using oIni As New CIni(msStrategyPath, msUniqueID)
            oIni.SaveData("TradePlanExecution", "EnterTrades", CInt(nEntryType))
        End Using
        mnEntryType = nEntryType
    End Sub

    ''' <summary>
    ''' Only the entry type and the settings date are read here; each falls back to its default when
    ''' the key is absent.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As CIni)
        mnEntryType = CType(oIni.LoadData("TradePlanExecution", "EnterTrades", CInt(ITradePlan.enuEntryType.BothLongAndShort)), ITradePlan.enuEntryType)
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
    End Sub

    ''' <summary>
    ''' When bReSave is True, the trade plan table is created before the template is written, as
    ''' needed for a freshly emptied file such as the one SetBlocks clears. Otherwise the template
    ''' is written into the existing table and the settings are read back through ApplySettings
    ''' after saving.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim oADOConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
        Dim oIni As New CIni(sPath, msUniqueID)

        goProcess.ProcessMajor = TL("Saving: %1: %2", IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)

        ' The date is stamped only when something changed since the last load or save.
        If mbDirty Then mdSettingsDate = Now()

        If bReSave Then
            oADOConn.Open()
            CreateTradePlanTable(msUniqueID, oADOConn)
            SaveTemplateData(oADOConn, moBaseTemplate, msUniqueID)
            oADOConn.Close()
            SaveINISettings(oIni)
        Else
            oADOConn.Open()
            SaveTemplateData(oADOConn, moBaseTemplate, msUniqueID)
            oADOConn.Close()
            SaveINISettings(oIni)
            ApplySettings(oIni)
        End If

        ' Once the base is saved, the execution copy is rebuilt from it.
        moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)

        oIni.Dispose()
        mbDirty = False
        oADOConn.Dispose()
    End Sub

    ''' <summary>
    ''' Passes no parameter delegate, so the editor runs without the strategy-finder callback, and
    ''' delAddBlock is not used.
    ''' </summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Edits a working clone of the base template and compares the result with snapshots taken
    ''' beforehand. The base and execution templates are replaced only when the editor returns True
    ''' and something actually changed. Validity is recomputed whenever the block is dirty
    ''' afterwards.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim bRetVal As Boolean ' Dialog Canceled
        Dim oBaseTemplateOld As ITradePlanTemplate
        Dim oIniOld As CIni
        Dim oIniNew As CIni
        Dim nEntryTypeOld As ITradePlan.enuEntryType
        Dim bSettingsChanged As Boolean
        Dim oTPTemplate As ITradePlanTemplate
        Dim sCompileError As String
        Dim eValidationError As ITradePlan.enuValidationError
        Dim sValidationError As String
        Dim bNewVotingDefaults As Boolean

        ' oIniOld captures the settings before editing so they can be compared with oIniNew
        ' afterwards.
        oIniOld = New CIni()
        oIniNew = New CIni()
        mdelAddParam = delAddParam
        SaveINISettings(oIniOld)
        If Not (moBaseTemplate Is Nothing) Then
            ' For spread-maker templates, CreateSpreadPlan is called with True on both base plans
            ' before they are cloned.
            If (moBaseTemplate.Target = ITradePlanTemplate.enuTemplateTarget.sdkSpreadMaker) Then
                moTradePlanMgr.CreateSpreadPlan(moBaseTemplate.LongPlan, True)
                moTradePlanMgr.CreateSpreadPlan(moBaseTemplate.ShortPlan, True)
            End If
            ' The old copy serves only for comparison, and oTPTemplate is what the editor changes,
            ' so a cancelled dialog leaves moBaseTemplate untouched.
            oBaseTemplateOld = moTradePlanMgr.CloneTemplate(moBaseTemplate)
            oTPTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)
        Else
            oBaseTemplateOld = Nothing
            ' With no base template, editing starts from the manager's default template.
            oTPTemplate = moTradePlanMgr.TradePlanTemplate(moTradePlanMgr.DefaultTemplate)
        End If

        ' The old entry type is kept so that a change made to mnEntryType through the editor can
        ' be detected.
        nEntryTypeOld = mnEntryType
        If delAddParam Is Nothing Then
            bRetVal = moTradePlanMgr.EditTemplate(oTPTemplate, mnEntryType, msStrategyDisplayName, bNewVotingDefaults, Nothing, BlockReadOnly)
        Else
            bRetVal = moTradePlanMgr.EditTemplate(oTPTemplate, mnEntryType, msStrategyDisplayName, bNewVotingDefaults, AddressOf AddStrategyFinderParameters, BlockReadOnly)
        End If
        ' Changes are considered only when EditTemplate returns True.
        If bRetVal Then
            SaveINISettings(oIniNew)
            ' Change detection runs in three stages, each skipped once a change is found:
            ' settings, then template, then entry type.
            bSettingsChanged = oIniOld.CompareTo(oIniNew) <> 0
            If Not bSettingsChanged Then
                If Not (oBaseTemplateOld Is Nothing) Then
                    bSettingsChanged = oBaseTemplateOld.CompareTo(oTPTemplate) <> 0
                Else
                    ' With no previous template, any non-null result counts as a change, such as
                    ' accepting the default template.
                    bSettingsChanged = Not (oTPTemplate Is Nothing)
                End If
            End If
            If Not bSettingsChanged Then
                bSettingsChanged = nEntryTypeOld.CompareTo(mnEntryType) <> 0
            End If

            If bSettingsChanged Then
                ' The base is replaced by a clone of the edited template, and only the execution
                ' copy is compiled. A compile error is shown to the user, but the new template is
                ' kept.
                moBaseTemplate = moTradePlanMgr.CloneTemplate(oTPTemplate)
                moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)
                If Not CompileTemplate(msStrategyDisplayName, msUniqueID, moTemplate, sCompileError) Then
                    MsgBox(TL("A compiler error was encountered with your VBA Script: '%1'", sCompileError), MsgBoxStyle.Information, TL("VBA Compiler Error"))
                End If
            End If
        End If
        mbDirty = mbDirty OrElse bSettingsChanged ' This is an edit operation. Leave mbDirty alone if no changes were made.
        If mbDirty Then
            ' Skipped when nothing is pending, so the cached flag stays as it was.
            mbTemplateValid = Not (moBaseTemplate Is Nothing) AndAlso moBaseTemplate.ValidateForStrategies(eValidationError, sValidationError)
        End If
        Return bRetVal
    End Function

    ''' <summary>
    ''' Drops up to three tables named after the unique ID, each only if it exists, so calling this
    ''' twice is harmless. For an ID of X, the tables are X, X_TradePlans and X_Data.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim oADOConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath)
        oADOConn.Open()
        If oADOConn.TableExists(msUniqueID) Then oADOConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "]")
        If oADOConn.TableExists(msUniqueID & "_TradePlans") Then oADOConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_TradePlans]")
        If oADOConn.TableExists(msUniqueID & "_Data") Then oADOConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Data]")
        oADOConn.Close()
        oADOConn.Dispose()
    End Sub

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As CallaRo.enuPeriodicity, ByRef anCompression() As Short)
        Dim nCtr As Integer
        Dim oPeriod As CPeriod
        ' CPeriod serves as both key and comparer. SortedList.Add throws if two entries describe
        ' the same period, and both arrays need at least nNumPCs elements.
        mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
        For nCtr = 0 To nNumPCs - 1
            oPeriod = New CPeriod(CType(anPeriodicity.GetValue(nCtr), CallaRo.enuPeriodicity), CShort(anCompression.GetValue(nCtr)))
            mcolTimeframes.Add(oPeriod, oPeriod)
        Next nCtr
    End Sub


    ''' <summary>
    ''' Builds a nested parameter map: side, then "Step n", then "Condition n" holding "Order n"
    ''' lists, with each stop's list stored in the step's list under the stop's name. Values are
    ''' parameter types, not values. When CopyLong is set, a single "Both" entry built from the long
    ''' plan is written; otherwise "Long" and then "Short" are written. moBaseTemplate must not be
    ''' Nothing.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)
        Dim oTPTemplate As ITradePlan
        Dim oList As SortedList
        Dim oListCondition As SortedList
        Dim oListOrder As SortedList
        Dim tStep As ITradeStep
        Dim tCondition As ITradeCondition
        Dim tStop As INSPlottable
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim nOrder As Integer
        Dim nParameter As Integer
        Dim nSide As Integer
        Dim bCopyLong As Boolean

        ' Need a reference to the short. 
        With moTradePlanMgr.CloneTradePlan(moBaseTemplate.ShortPlan)
            ' The Sell direction is set on a clone, so the base short plan is unchanged; only
            ' CopyLong is read from the base.
            .SetPlanDirection(IOrder.enuOrderAction.Sell)
            bCopyLong = moBaseTemplate.CopyLong
        End With

        For nSide = 0 To 1
            ' Keys are case-insensitive, so later lookups by name do not depend on case.
            oList = New SortedList(New CaseInsensitiveComparer())
            If bCopyLong Then
                colList.Add("Both", oList)
                oTPTemplate = moTradePlanMgr.CloneTradePlan(moBaseTemplate.LongPlan)
            ElseIf nSide = 0 Then
                colList.Add("Long", oList)
                oTPTemplate = moTradePlanMgr.CloneTradePlan(moBaseTemplate.LongPlan)
            End If
            If nSide = 1 Then
                colList.Add("Short", oList)
                oTPTemplate = moTradePlanMgr.CloneTradePlan(moBaseTemplate.ShortPlan)
            End If
            ' Write out parameters for each step
            If oTPTemplate Is Nothing Then Return
            For nStep = 0 To oTPTemplate.Steps.Count - 1
                oListCondition = New SortedList(New CaseInsensitiveComparer())
                ' Keys are 1-based: the first step is "Step 1".
                oList.Add("Step " & CStr(nStep + 1), oListCondition)
                tStep = oTPTemplate.Steps.Item(nStep)

                ' Add a quantity percent here.
                oListCondition.Add("QuantityPercent", enuParamType.Double)

                ' Add Stop Parameters to parameter list
                For nCondition = 0 To tStep.Conditions.Count - 1
                    tCondition = tStep.Conditions.Item(nCondition)

                    oListOrder = New SortedList(New CaseInsensitiveComparer())
                    oListCondition.Add("Condition " & CStr(nCondition + 1), oListOrder)

                    For nOrder = 0 To tCondition.Orders.Count - 1
                        With tCondition.Orders.Item(nOrder)
                            ' Generate lists of order parameters

                            Dim oListOrderParam As SortedList
                            oListOrderParam = New SortedList(New CaseInsensitiveComparer())
                            oListOrder.Add("Order " & CStr(nOrder + 1), oListOrderParam)
                            ' These names match the keys SetParameters looks for on each order,
                            ' apart from QuantityPercent.
                            oListOrderParam.Add("QuantityPercent", enuParamType.Double)
                            oListOrderParam.Add("StopLevel", enuParamType.Double)
                            oListOrderParam.Add("LimitLevel", enuParamType.Double)
                            oListOrderParam.Add("TimeLimit", enuParamType.Int)
                            oListOrderParam.Add("ATRPeriods", enuParamType.Int)

                        End With
                    Next nOrder

                    Dim oListStop As SortedList
                    oListStop = New SortedList(New CaseInsensitiveComparer)
                    If Not tCondition.Stop Is Nothing Then
                        ' The stop's list is keyed by its Name in the step's list. SortedList.Add
                        ' throws if that step already holds an entry with the same name.
                        oListCondition.Add(CType(tCondition.Stop, INSPlottable).Name, oListStop)
                        tStop = CType(tCondition.Stop, INSPlottable)

                        ' Don't bother adding optimizer settings 
                        oListStop.Add("UseClosePrice", enuParamType.Bool)
                        oListStop.Add("Unit", enuParamType.Int)

                        For nParameter = 0 To tStop.NumParameters - 1
                            oListStop.Add(tStop.ParameterName(nParameter), tStop.ParameterType(nParameter))
                        Next
                    End If
                Next nCondition
            Next nStep

            ' A shared "Both" list is written once, so the second pass is skipped.
            If bCopyLong Then
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes optimizer values from the nested lists into the base template's plans, copies the
    ''' plans back as clones, saves the template to msStrategyPath and rebuilds the execution copy.
    ''' Only keys that are present are applied, and missing ones keep their current values. With
    ''' only "Short", the first pass applies the short plan and then exits the loop. With "Long" and
    ''' "Short", pass 0 handles long and pass 1 handles short.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, ByVal bResetTraining As Boolean)
        Dim oADOConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)
        Dim bBothSides As Boolean
        Dim bLongSide As Boolean
        Dim bShortSide As Boolean
        Dim oTPTemplate As ITradePlan
        Dim oSortedList As SortedList
        Dim tStep As ITradeStep
        Dim tCondition As ITradeCondition
        Dim oOrder As ITradePlanOrder
        Dim tStopSettings As ITradeCondition.TypeStopInfo
        Dim nSide As Integer
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim nOrder As Integer
        Dim nParameter As Integer
        Dim oListStep As SortedList
        Dim oListCondition As SortedList
        Dim oListOrder As SortedList
        Dim oListStop As SortedList

        'Both and short existance are not processed in the
        'conditions loop since we need another enclosing
        'loop for them
        For nSide = 0 To 1
            ' "Both" takes precedence: with it present, both passes read the same list, first for
            ' the long plan and then for the short plan.
            bBothSides = colList.Contains("Both")
            bLongSide = colList.Contains("Long")
            bShortSide = colList.Contains("Short")

            If bBothSides Then
                If nSide = 0 Then
                    oTPTemplate = moBaseTemplate.LongPlan
                Else
                    oTPTemplate = moBaseTemplate.ShortPlan
                End If
                oSortedList = CType(colList.Item("Both"), SortedList)
            ElseIf nSide = 0 And bLongSide Then
                oTPTemplate = moBaseTemplate.LongPlan
                oSortedList = CType(colList.Item("Long"), SortedList)
            ElseIf bShortSide Then
                oTPTemplate = moBaseTemplate.ShortPlan
                oSortedList = CType(colList.Item("Short"), SortedList)
            End If
            ' If no plan was chosen, or the chosen plan is Nothing, the method leaves without
            ' saving anything.
            If oTPTemplate Is Nothing Then Exit Sub
            'SetParameters everything else.
            For nStep = 0 To oTPTemplate.Steps.Count - 1
                ' The key is built as "Step " plus the 1-based index, the same form
                ' GetParameterList uses.
                If oSortedList.Contains("Step " & (nStep + 1)) Then
                    tStep = oTPTemplate.Steps.Item(nStep)
                    oListStep = CType(oSortedList.Item("Step " & (nStep + 1)), SortedList)

                    For nCondition = 0 To tStep.Conditions.Count - 1
                        If oListStep.Contains("Condition " & (nCondition + 1)) Then
                            tCondition = tStep.Conditions.Item(nCondition)
                            oListCondition = CType(oListStep.Item("Condition " & (nCondition + 1)), SortedList)

                            For nOrder = 0 To tCondition.Orders.Count - 1
                                If oListCondition.Contains("Order " & (nOrder + 1)) Then
                                    oOrder = tCondition.Orders.Item(nOrder)
                                    oListOrder = CType(oListCondition.Item("Order " & (nOrder + 1)), SortedList)

                                    If oListOrder.Contains("StopLevel") Then
                                        ' Both offsets pass through CSng, so they carry only
                                        ' single precision.
                                        oOrder.StopOffset = CDbl(CSng(oListOrder.Item("StopLevel")))
                                    End If
                                    If oListOrder.Contains("LimitLevel") Then
                                        oOrder.LimitOffset = CDbl(CSng(oListOrder.Item("LimitLevel")))
                                    End If

                                    If oListOrder.Contains("TimeLimit") Then
                                        oOrder.TimeLimit = CInt(oListOrder.Item("TimeLimit"))
                                    End If

                                    If oListOrder.Contains("ATRPeriods") Then
                                        oOrder.ATRPeriods = CInt(oListOrder.Item("ATRPeriods"))
                                    End If

                                End If
                            Next nOrder

                            If Not tCondition.Stop Is Nothing Then
                                If oListCondition.Contains(CType(tCondition.Stop, CStopBase).Name) Then
                                    tStopSettings = tCondition.StopInfo
                                    oListStop = CType(oListCondition.Item(CType(tCondition.Stop, CStopBase).Name), SortedList)

                                    ' Don't bother processing optimizer settings 
                                    If oListStop.Contains("UseClosePrice") Then
                                        tStopSettings.bUseClosePrice = CBool(oListStop.Item("UseClosePrice"))
                                    End If
                                    ' The unit is converted to CallaRo.enuPriceUnit.
                                    If oListStop.Contains("Unit") Then tStopSettings.nUnit = CType(oListStop.Item("Unit"), CallaRo.enuPriceUnit)

                                    ' Parameters are matched by name from asParamNames, up to
                                    ' nNumParams of them.
                                    For nParameter = 0 To tStopSettings.nNumParams - 1
                                        If oListStop.Contains(tStopSettings.asParamNames(nParameter)) Then
                                            tStopSettings.afParamValues(nParameter) = CSng(oListStop.Item(tStopSettings.asParamNames(nParameter)))
                                        End If
                                    Next

                                End If
                            End If


                        End If
                    Next nCondition
                End If
            Next
            If bBothSides Then
                If nSide = 0 Then
                    ' The adjusted plans are stored back as clones rather than as the objects that
                    ' were changed.
                    moBaseTemplate.LongPlan = moTradePlanMgr.CloneTradePlan(oTPTemplate)
                Else
                    moBaseTemplate.ShortPlan = moTradePlanMgr.CloneTradePlan(oTPTemplate)
                End If
            ElseIf nSide = 0 And bLongSide Then
                moBaseTemplate.LongPlan = moTradePlanMgr.CloneTradePlan(oTPTemplate)
            ElseIf bShortSide Then
                moBaseTemplate.ShortPlan = moTradePlanMgr.CloneTradePlan(oTPTemplate)
                ' A short-only update is finished after the first pass.
                If nSide = 0 Then
                    Exit For
                End If
            End If
        Next
        ' The file is opened only after all values have been applied.
        oADOConn.Open()
        SaveTemplateData(oADOConn, moBaseTemplate, msUniqueID)
        oADOConn.Close()
        oADOConn.Dispose()
        moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)
    End Sub

    ''' <summary>
    ''' Loads the template and settings of another block, identified by strategy name and unique ID,
    ''' into this one. msUniqueID is temporarily set to the source ID so the loaders read the source
    ''' tables, and it is restored afterwards. With bSaveSettings set, this block's tables in the
    ''' base strategy file are dropped and written again under its own ID. For strategy A, the
    ''' source file is Strategies\A.ots under UserAppPath.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim oADOConn As CADOConnection
        Dim oINI As CIni
        Dim sPath As String
        Dim sStrategy As String
        Dim sUniqueID As String
        Dim sExistingUniqueID As String

        ' Without a strategy array, the source is the base strategy, and its ID comes from
        ' asBaseUniqueID at nIndex.
        If asStrategy Is Nothing Then
            sStrategy = sBaseStrategy
            sUniqueID = asBaseUniqueID(nIndex)
        Else
            sStrategy = asStrategy(nIndex)
            sUniqueID = asUniqueID(nIndex)
        End If
        sPath = UserAppPath & "\Strategies\" & sStrategy & ".ots"
        ' The source file is opened with an empty password.
        oADOConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath, "")
        sExistingUniqueID = msUniqueID
        msUniqueID = sUniqueID
        oADOConn.Open()
        moBaseTemplate = LoadTemplateData(moTradePlanMgr, sStrategy, msUniqueID, oADOConn)
        moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)

        oADOConn.Close()
        oADOConn.Dispose()

        Dim eError As ITradePlan.enuValidationError
        Dim sValidationError As String
        mbTemplateValid = Not (moBaseTemplate Is Nothing) AndAlso moBaseTemplate.ValidateForStrategies(eError, sValidationError)

        oINI = New CIni(sPath, msUniqueID, "")
        ApplySettings(oINI)
        oINI.Dispose()
        ' The ID is restored before saving, so DeleteSettings and SaveSettings act on this block's
        ' own tables.
        msUniqueID = sExistingUniqueID

        If bSaveSettings Then
            sPath = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
            DeleteSettings(sPath)
            ' bReSave is True because the table was just dropped and has to be created again.
            SaveSettings(sPath, True)
        End If
    End Sub

End Class
