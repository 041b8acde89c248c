' Runs a strategy block that takes the vote of its upstream signals, arms a fulcrum around long
' and short price levels computed by generated scripts, and turns armed bars into trade-plan
' orders. Settings live in an ini section keyed by msUniqueID and in trade-plan tables in the
' strategy database. LoadSettings, SaveSettings and the serialization pair move them between those
' stores and the moFulcrum and moTemplate objects. Analyze and Plot depend on moTemplate and
' moFulcrum, set up by LoadSettings, SetBlocks or deserialization, and on the position scripts
' written by SaveScripts. Analyze records orders carrying fulcrum start and end records on the
' signals object, and PlotFulcrums reads those orders back to draw position, cushion and zone
' lines.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports CallaRo
Imports PelviLix
Imports NorriVo
Imports System.Windows.Forms
Imports System.Runtime.Serialization
Imports System.Security.Permissions

#Region "Class CBlockFulcrum"
''' <summary>
''' Serializable together with ISerializable means the runtime builds instances through the
''' protected New(SerializationInfo, StreamingContext) and writes them through GetObjectData. The
''' two must use identical key strings and types, or deserialization fails.
''' </summary>
<Serializable()>
Public Class CBlockFulcrum
    Inherits CStrategyBlockBase
    Implements ISerializable

#Region " Properties "

    ''' <summary>
    ''' Comes either from the path argument or from the database name in LoadSettings. Its file name
    ''' without extension serves as the strategy name for scripts and positions. The VBA
    ''' notification handlers exit while it is Nothing, which is the case before any load.
    ''' </summary>
    Private msStrategyPath As String
    ''' <summary>
    ''' Holds the strategy file name without extension. It is passed to template loading,
    ''' compilation and ApplyPlan, and is used as the strategy name when PlotFulcrums recomputes
    ''' positions.
    ''' </summary>
    Private msStrategyDisplayName As String
    ''' <summary>
    ''' Configured in the constructor with tolerance 0 and the any-extended method. Analyze uses it
    ''' to give track-only children a vote line and to combine several exit children into one.
    ''' </summary>
    Private moVote As New CBlockVoting
    ''' <summary>
    ''' Helper that loads, saves, compiles and plots the trade-plan template and runs ApplyPlan.
    ''' Analyze and Plot set its BaseTemplate before relying on it.
    ''' </summary>
    Private moTradePlanBlock As New CBlockTradePlans

    Private moFulcrumMgr As IFulcrumManager
    Private moTradePlanMgr As ITradePlanManager
    ''' <summary>
    ''' Current trade-plan template. EditSettingsEx replaces it with a clone only when a change is
    ''' detected.
    ''' </summary>
    Private moTemplate As ITradePlanTemplate
    ''' <summary>
    ''' Holds the fulcrum settings and also scratch state (levels, prices, State, TradeCondition)
    ''' that Analyze, DetermineOrderAction and PlotFulcrums overwrite while they run. It is
    ''' recreated from scratch by LoadFulcrumData and by deserialization.
    ''' </summary>
    Private moFulcrum As IFulcrum

    ''' <summary>
    ''' Expression text for the long position. SaveScripts places it after "Return " in a generated
    ''' script. A blank value produces no script, and LoadFulcrumData defaults it to "C".
    ''' </summary>
    Private msPositionLong As String
    Private msPositionShort As String
    ''' <summary>
    ''' Restricts which sides may trade: enuAsShort blocks the long side and enuAsLong blocks the
    ''' short side in Analyze and PlotFulcrums.
    ''' </summary>
    Private mnEntryType As ITradePlan.enuEntryType
    ''' <summary>
    ''' Analyze sets this to True on every run, and OneOrderOnly exposes it.
    ''' </summary>
    Private mbOneOrderOnly As Boolean

#End Region

#Region " Constructor / Destructor "

    ' Constructor
    Public Sub New()
        ' Base construction runs first. The block's default id is its full type name, which is
        ' later used as the ini section and as the prefix of its database table names.
        MyBase.New()

        msUniqueID = Me.GetType.ToString
        ' A freshly built block counts as changed until a load or save clears the flag.
        mbDirty = True

        moVote.Tolerance = 0
        moVote.VoteMethod = CBlockVoting.enuVoteMethod.enuAnyExtended

        ' The managers are taken from globals at construction. The deserialization constructor
        ' reaches this through Me.New, so the manager calls there already have their targets.
        moFulcrumMgr = goFulcrumManager
        moTradePlanMgr = goTradePlanManager
    End Sub
#End Region

#Region " Serialization "

    ''' <summary>
    ''' Written to the ini on a full resave. CheckVersion compares stored versions against it
    ''' case-insensitively.
    ''' </summary>
    Private Const VERSION As String = "2013 PR2G"

    ''' <summary>
    ''' Chains to Me.New so the id and managers exist, then rebuilds the template from bytes and
    ''' creates a fresh fulcrum before assigning each stored field. SerializationInfo.GetValue
    ''' throws if a key written by GetObjectData is missing.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        Me.New()

        Dim bData() As Byte
        Dim oIni As CIni

        bData = DirectCast(oData.GetValue("manTradePlan", GetType(Byte())), Byte())
        ' The template is restored from the byte array stored under "manTradePlan" rather than
        ' from the database.
        moTemplate = moTradePlanBlock.TemplateFromBinary(msUniqueID, moTradePlanMgr, msStrategyDisplayName, bData)
        ' A new fulcrum must exist before the field assignments below, because none of them
        ' creates one.
        moFulcrum = moFulcrumMgr.InitializeFulcrum
        moFulcrum.TradePlan = CType(oData.GetValue("msTradePlan", GetType(System.String)), System.String)
        moFulcrum.ArmedRule = CType(oData.GetValue("mnArmedRule", GetType(IFulcrum.enuFulcrumArmedRule)), IFulcrum.enuFulcrumArmedRule)
        moFulcrum.TradeRule = CType(oData.GetValue("mnTradeRule", GetType(IFulcrum.enuFulcrumTradeRule)), IFulcrum.enuFulcrumTradeRule)
        moFulcrum.PeriodsActive = CType(oData.GetValue("mnPeriodsActive", GetType(System.Int32)), System.Int32)
        moFulcrum.AlwaysActive = CType(oData.GetValue("mbAlwaysActive", GetType(System.Boolean)), System.Boolean)
        moFulcrum.ReActivateCount = CType(oData.GetValue("mnReactivateCount", GetType(System.Int32)), System.Int32)
        ' The key string has to match the one written in GetObjectData character for character,
        ' since lookup is by exact name.
        moFulcrum.TradingCushionActive = CType(oData.GetValue("mbTradingSCushionActive", GetType(System.Boolean)), Boolean)
        moFulcrum.TradingCushion = CType(oData.GetValue("mfTradingCushion", GetType(Single)), Single)
        moFulcrum.TradingCushionUnit = CType(oData.GetValue("mnCushionUnit", GetType(IOrder.enuOffsetUnit)), IOrder.enuOffsetUnit)
        moFulcrum.FulcrumCushionActive = CType(oData.GetValue("mbFulcrumCushionActive", GetType(Boolean)), Boolean)
        moFulcrum.FulcrumCushion = CType(oData.GetValue("mfFulcrumCushion", GetType(Single)), Single)
        moFulcrum.FulcrumCushionUnit = CType(oData.GetValue("mnFulcrumCushionUnit", GetType(IOrder.enuOffsetUnit)), IOrder.enuOffsetUnit)
        moFulcrum.ATRPeriods = CType(oData.GetValue("mnATRPeriods", GetType(Int32)), Int32)
        moFulcrum.ArmWithinZone = CType(oData.GetValue("mbArmWithinZone", GetType(Boolean)), Boolean)

        msPositionLong = CType(oData.GetValue("msPositionLong", GetType(System.String)), System.String)
        msPositionShort = CType(oData.GetValue("msPositionShort", GetType(System.String)), System.String)

        ' The entry type, the settings date and the fulcrum settings without their own keys
        ' are taken back from the ini.
        oIni = CType(oData.GetValue("oIni", GetType(CIni)), CIni)
        ' ApplySettings restores the entry type and the settings date. The four reads below use
        ' the same defaults as LoadFulcrumData, for values that have no serialization key of their
        ' own.
        Call ApplySettings(oIni)
        moFulcrum.AccountName = oIni.LoadData("Settings", "AccountName", "Default")
        moFulcrum.InitialQuantity = oIni.LoadData("Settings", "InitialQuantity", 100)
        moFulcrum.AdjustPosition = oIni.LoadData("Settings", "AdjustPosition", False)
        moFulcrum.RespectSignalDirection = oIni.LoadData("Settings", "RespectDirection", False)

        ' The restored object is marked changed and re-stamped with the current time, which
        ' overrides the date ApplySettings just read.
        mbDirty = True
        mdSettingsDate = VB.Now
    End Sub

    ''' <summary>
    ''' The attribute demands the serialization-formatter permission from callers. Each fulcrum
    ''' field goes out under its own key, and a complete ini snapshot built by SaveINISettings is
    ''' added as one more value. The order of AddValue calls does not matter because reading is by
    ''' name.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)>
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        Dim oIni As New CIni
        Dim bData() As Byte

        ' The template travels as a byte array produced by the helper, mirroring
        ' TemplateFromBinary on the way back in.
        Call moTradePlanBlock.TemplateToBinary(moTemplate, bData)
        Call oData.AddValue("manTradePlan", bData, GetType(Byte()))
        Call oData.AddValue("msTradePlan", moFulcrum.TradePlan, GetType(System.String))
        Call oData.AddValue("mnArmedRule", moFulcrum.ArmedRule, GetType(IFulcrum.enuFulcrumArmedRule))
        Call oData.AddValue("mnTradeRule", moFulcrum.TradeRule, GetType(IFulcrum.enuFulcrumTradeRule))
        Call oData.AddValue("mnPeriodsActive", moFulcrum.PeriodsActive, GetType(System.Int32))
        Call oData.AddValue("mbAlwaysActive", moFulcrum.AlwaysActive, GetType(System.Boolean))
        Call oData.AddValue("mnReactivateCount", moFulcrum.ReActivateCount, GetType(Int32))
        Call oData.AddValue("mbTradingSCushionActive", moFulcrum.TradingCushionActive, GetType(Boolean))
        Call oData.AddValue("mfTradingCushion", moFulcrum.TradingCushion, GetType(Single))
        Call oData.AddValue("mnCushionUnit", moFulcrum.TradingCushionUnit, GetType(IOrder.enuOffsetUnit))
        Call oData.AddValue("mbFulcrumCushionActive", moFulcrum.FulcrumCushionActive, GetType(Boolean))
        Call oData.AddValue("mfFulcrumCushion", moFulcrum.FulcrumCushion, GetType(Single))
        Call oData.AddValue("mnFulcrumCushionUnit", moFulcrum.FulcrumCushionUnit, GetType(IOrder.enuOffsetUnit))
        Call oData.AddValue("mnATRPeriods", moFulcrum.ATRPeriods, GetType(Int32))
        Call oData.AddValue("mbArmWithinZone", moFulcrum.ArmWithinZone, GetType(Boolean))

        Call oData.AddValue("msPositionLong", msPositionLong, GetType(System.String))
        Call oData.AddValue("msPositionShort", msPositionShort, GetType(System.String))

        ' The snapshot repeats many keyed fields. The constructor reads from it only the entry
        ' type, the settings date and the four unkeyed fulcrum values.
        Call SaveINISettings(oIni)
        Call oData.AddValue("oIni", oIni, GetType(CIni))
    End Sub

#End Region

#Region " Strategy Properties "

    Public Overrides Function Name() As String
        Return "Fulcrum"
    End Function

    ''' <summary>
    ''' Returns the "No Trade Plan" text when either the fulcrum or its TradePlan is Nothing.
    ''' Otherwise it fills the "Based on" template with the trade-plan name.
    ''' </summary>
    Public Overrides Function Description() As String
        Dim sEmpty As String
        Dim sTemp As String

        sEmpty = TL("No Trade Plan")
        sTemp = ""

        If moFulcrum Is Nothing Then Return sEmpty
        If moFulcrum.TradePlan Is Nothing Then Return sEmpty

        sTemp = TL("Based on: %1", moFulcrum.TradePlan)

        Return sTemp
    End Function

    Public Overrides Function LongDescription() As String
        Return "Evaluates signals and executes fulcrums."
    End Function

    ''' <summary>
    ''' Fixed answers to the host: no symbol, timeframe 0, a single connection, no tracks or
    ''' filters, and permission to be the last block.
    ''' </summary>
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
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True matches Analyze, which always ends by writing a vote line through SetVoteLine or
    ''' SetVoteLineRange, except when the position scripts yield nothing.
    ''' </summary>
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

#End Region

#Region " Strategy Settings "

    ''' <summary>
    ''' Forwards with no DAO database and no ADO connection. The path then comes from sStrategyPath,
    ''' and a fresh connection is built from it.
    ''' </summary>
    Public Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String)
        Me.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Resolves the path, opens the ini and a connection, migrates stored data, loads template and
    ''' fulcrum, replaces the block's position scripts, applies ini values, stamps a missing date,
    ''' refreshes SDK collections, and releases resources. It ends with mbDirty False.
    ''' </summary>
    Public Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String,
                                      oDB As dao.Database, oADOConn As System.Data.OleDb.OleDbConnection)
        Dim oIni As CIni
        Dim oConn As CADOConnection
        Dim sVBARootName As String
        Dim sScriptName As String

        ' Because Or evaluates both sides, the database name is used only when both oDB and
        ' oADOConn are supplied. If either is missing, the path argument wins.
        If oDB Is Nothing = True Or oADOConn Is Nothing = True Then
            msStrategyPath = sStrategyPath
        Else
            msStrategyPath = oDB.Name
        End If

        ' For a path such as ...\Alpha.ots this yields "Alpha", which becomes the display name and
        ' the VBA root name below.
        msStrategyDisplayName = IO.Path.GetFileNameWithoutExtension(msStrategyPath)

        goProcess.ProcessMajor = TL("Loading: %1: %2", msStrategyDisplayName, msUniqueID)

        oIni = New CIni(msStrategyPath, msUniqueID, sStrategyPassWord, oDB)
        ' Without a supplied ADO connection, a Jet OLE DB connection is built from the resolved
        ' path with the strategy password. A supplied one is wrapped instead. Either way it is
        ' opened only if currently closed.
        If oADOConn Is Nothing = True Then
            oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" &
                                       "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;" &
                                       "Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" &
                                       "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;" &
                                       "Data Source=" & msStrategyPath, sStrategyPassWord)
        Else
            oConn = New CADOConnection(oADOConn)
        End If
        If oConn.State = ConnectionState.Closed Then oConn.Open()

        ' Migration has to run before LoadTemplateData so that the template tables already have
        ' the current layout when they are read.
        Call CheckVersion(oIni, oConn)

        ' Initialize new trade plan templates / fulcrums
        moTemplate = moTradePlanBlock.LoadTemplateData(moTradePlanMgr, msStrategyDisplayName, msUniqueID, oConn)
        ' The validity result is not used here, so an invalid template still finishes loading.
        Call moTradePlanBlock.TemplateValid(moTemplate)

        ' Load fulcrums
        Call LoadFulcrumData(oIni)

        ' Recreate VBA Script if not existing already.
        sVBARootName = IO.Path.GetFileNameWithoutExtension(msStrategyPath)
        ' Builds the script root as strategy name, underscore, unique id, underscore, normalised
        ' by ScriptNameFix. SaveScripts appends "PositionLong" or "PositionShort" to it, which is
        ' how CalculateFulcrumPosition later finds the scripts.
        sScriptName = sVBARootName & "_" & msUniqueID & "_"
        sScriptName = CALMEVIA.CIDE.ScriptNameFix(sScriptName)
        ' Old scripts of this block are removed before SaveScripts writes new ones from the
        ' freshly loaded position expressions.
        Call CStrategyManager.DeleteScriptsOfThisBlock(sVBARootName, sScriptName, Nothing)

        ' All data loaded, apply the settings to the block
        Call Me.ApplySettings(oIni)
        ' SaveScripts reads msPositionLong and msPositionShort, so it must follow LoadFulcrumData.
        Call Me.SaveScripts(sScriptName)

        ' ApplySettings returns this default when the ini has no SettingsDate. In that case the
        ' current time is stored so later loads find a real date.
        If mdSettingsDate = #1/1/1970# Then
            mdSettingsDate = VB.Now
            Call oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        End If

        ' Refreshes the trade-plan manager's SDK collections once the template and scripts are in
        ' place.
        Call moTradePlanMgr.UpdateSDKCollections()

        oIni.Dispose()

        oConn.Close()
        oConn.Dispose()
        oConn = Nothing

        ' A completed load leaves the block unchanged relative to storage.
        mbDirty = False
    End Sub

    ''' <summary>
    ''' Reads only the entry type (default enuAsBoth) and the settings date, whose default
    ''' LoadSettings treats as missing. It is called after loads, after deserialization, after a
    ''' normal save and twice in SetBlocks.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As CIni)
        mnEntryType = oIni.LoadData("TradePlanExecution", "EnterTrades", ITradePlan.enuEntryType.enuAsBoth)
        mdSettingsDate = oIni.LoadData("General", "SettingsDate", #1/1/1970#)
    End Sub

    ''' <summary>
    ''' Saves the template to the trade-plan table and all ini values. With bReSave it first creates
    ''' the table and also stamps VERSION. Otherwise it re-reads the entry type and date through
    ''' ApplySettings. Either way mbDirty ends False.
    ''' </summary>
    Public Overrides Sub SaveSettings(sPath As String, bReSave As Boolean)
        Dim oIni As CIni
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" &
                                        "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;" &
                                        "Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" &
                                        "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;" &
                                        "Data Source=" & sPath)

        oIni = New CIni(sPath, msUniqueID)

        goProcess.ProcessMajor = TL("Saving: %1: %2", IO.Path.GetFileNameWithoutExtension(sPath), msUniqueID)

        ' The date is refreshed before SaveINISettings writes it, so a changed block is saved with
        ' the time of this save.
        If mbDirty = True Then mdSettingsDate = VB.Now

        ' The resave branch is what SetBlocks uses after DeleteSettings dropped the tables, which
        ' is why it creates the trade-plan table before saving into it.
        If bReSave = True Then
            ' Save new values
            oConn.Open()
            Call moTradePlanBlock.CreateTradePlanTable(msUniqueID, oConn)
            Call moTradePlanBlock.SaveTemplateData(oConn, moTemplate, msUniqueID)
            oConn.Close()

            Call SaveINISettings(oIni)
            ' Stamping VERSION lets the next LoadSettings pass CheckVersion without running any
            ' migration.
            oIni.SaveData("General", "StrategyVersion", VERSION)
        Else
            oConn.Open()
            Call moTradePlanBlock.SaveTemplateData(oConn, moTemplate, msUniqueID)
            oConn.Close()

            Call SaveINISettings(oIni)
            ' Re-reads what was just written, so mnEntryType and mdSettingsDate match the stored
            ' ini exactly.
            Call ApplySettings(oIni)
        End If

        oIni.Dispose()
        mbDirty = False

        oConn.Dispose()
    End Sub

    ''' <summary>
    ''' Delegates to EditSettingsEx without a parameter delegate. The block-adding delegate is not
    ''' passed on.
    ''' </summary>
    Public Overrides Function EditSettings(sProfileName As String, sStrategyPath As String, delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Return Me.EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Checks authorization, snapshots the current ini and template, lets the fulcrum manager's
    ''' editor change moFulcrum in place along with a template clone, entry type and positions, and
    ''' then detects changes. Only on a change does it adopt the edited template, compile it and
    ''' regenerate scripts. It returns the editor's result.
    ''' </summary>
    Public Overrides Function EditSettingsEx(sProfileName As String, sPath As String, delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim bOk As Boolean

        Dim oTemplate As ITradePlanTemplate
        Dim oOldTemplate As ITradePlanTemplate
        Dim nOldEntryType As ITradePlan.enuEntryType
        Dim bChanged As Boolean

        Dim sVBARootName As String
        Dim sScriptName As String
        Dim sError As String

        Dim oIniOld As New CIni
        Dim oIniNew As New CIni

        ' An unauthorized user gets a message and False before anything is touched.
        If goSecurity.AuthorizedFulcrumBlock = False Then
            MsgBox(TL("You're not authorized to use the Fulcrum block."), MsgBoxStyle.Exclamation, TL("Not Authorized"))
            Return False
        End If

        ' The caller's delegate is stored on the base class. Below, the editor receives a delegate
        ' to the base AddStrategyFinderParameters only when the caller supplied one.
        mdelAddParam = delAddParam

        ' moFulcrum is edited in place, so this ini snapshot is the only record of the previous
        ' fulcrum values for the comparison after the dialog.
        Call SaveINISettings(oIniOld)

        ' Both plans are reset before cloning. One clone is the before-image and the other is
        ' handed to the editor, so a cancelled dialog leaves moTemplate as it was.
        If moTemplate Is Nothing = False Then
            Call moTradePlanBlock.ResetPlan(moTemplate.LongPlan, moTemplate.LongPlan)
            Call moTradePlanBlock.ResetPlan(moTemplate.ShortPlan, moTemplate.ShortPlan)
            oOldTemplate = moTradePlanMgr.CloneTemplate(moTemplate)

            oTemplate = moTradePlanMgr.CloneTemplate(moTemplate)
        Else
            oOldTemplate = Nothing
            ' With no existing template the editor starts from the manager's default template. The
            ' old image is Nothing, so any resulting template counts as a change.
            oTemplate = moTradePlanMgr.TradePlanTemplate(moTradePlanMgr.DefaultTemplate)
        End If
        nOldEntryType = mnEntryType

        Dim delAddParam2 As CStrategyBlockBase.DelegateAddStrategyFinderParameter = Nothing
        If mdelAddParam IsNot Nothing Then delAddParam2 = New CStrategyBlockBase.DelegateAddStrategyFinderParameter(AddressOf MyBase.AddStrategyFinderParameters)

        bOk = moFulcrumMgr.EditStrategyFulcrum(moFulcrum, oTemplate, mnEntryType, msPositionLong, msPositionShort, msStrategyPath, msUniqueID, delAddParam2, Me.BlockReadOnly)
        If bOk = True Then
            Call Me.SaveINISettings(oIniNew)

            ' Changes are checked in order: ini snapshots, then templates, then entry type. For
            ' example, if only PeriodsActive goes from 5 to 10, the snapshots already differ and
            ' the template comparison is skipped.
            bChanged = oIniOld.CompareTo(oIniNew) <> 0
            If bChanged = False Then
                If oOldTemplate Is Nothing = False Then
                    bChanged = oOldTemplate.CompareTo(oTemplate) <> 0
                Else
                    bChanged = oTemplate Is Nothing = False
                End If
            End If
            If bChanged = False Then bChanged = mnEntryType.CompareTo(nOldEntryType) <> 0

            If bChanged = True Then
                ' The edited template is cloned again into moTemplate, keeping the editor's object
                ' separate from the block's.
                moTemplate = moTradePlanMgr.CloneTemplate(oTemplate)
                ' A compile error is only reported. The new template stays in place and scripts
                ' are still regenerated.
                If moTradePlanBlock.CompileTemplate(msStrategyDisplayName, msUniqueID, moTemplate, sError) = False Then
                    MsgBox(TL("A compiler error was encountered with your VBA Script: '%1'", sError), MsgBoxStyle.Information, TL("VBA Compiler Error"))
                End If

                ' The script root is rebuilt the same way as in LoadSettings, so regenerated
                ' scripts replace the ones the position functions are read from.
                sVBARootName = IO.Path.GetFileNameWithoutExtension(msStrategyPath)
                sScriptName = CALMEVIA.CIDE.ScriptNameFix(sVBARootName & "_" & msUniqueID & "_")
                Call CStrategyManager.DeleteScriptsOfThisBlock(sVBARootName, sScriptName, Nothing)
                Call Me.SaveScripts(sScriptName)
            End If
        End If
        ' An earlier unsaved change is never cleared by an edit that changed nothing.
        mbDirty = mbDirty Or bChanged

        Return bOk
    End Function

    ''' <summary>
    ''' Drops this block's two tables, named from the unique id, for example Fx_TradePlans and
    ''' Fx_Data for id Fx. Tables that don't exist are skipped, and the brackets quote names
    ''' containing special characters.
    ''' </summary>
    Public Overrides Sub DeleteSettings(sPath As String)
        Dim oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" &
        "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;" &
        "Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" &
        "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;" &
        "Data Source=" & sPath)
        oConn.Open()

        If oConn.TableExists(msUniqueID & "_TradePlans") = True Then Call oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_TradePlans]")
        If oConn.TableExists(msUniqueID & "_Data") = True Then Call oConn.ExecuteNonQuery("DROP TABLE [" & msUniqueID & "_Data]")
        oConn.Close()
        oConn.Dispose()
    End Sub

#End Region

#Region " Analysis "

    ''' <summary>
    ''' Rebuilds the timeframe list with CPeriod as both key and comparer. nNumPCs of 0 yields an
    ''' empty list, and two identical periods make SortedList.Add throw ArgumentException.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim nCounter As Int32
        Dim oPeriod As CPeriod

        mcolTimeframes = New SortedList(New CPeriod, nNumPCs)
        For nCounter = 0 To nNumPCs - 1
            oPeriod = New CPeriod(CType(anPeriodicity.GetValue(nCounter), enuPeriodicity), CType(anCompression.GetValue(nCounter), Short))
            Call mcolTimeframes.Add(oPeriod, oPeriod)
        Next nCounter
    End Sub


    ''' <summary>
    ''' Publishes the fourteen optimizer parameter names with their field kinds. SetParameters reads
    ''' the same names, several of which map onto differently named fulcrum properties, such as
    ''' Indefinite to AlwaysActive and FulcrumZone to FulcrumCushion.
    ''' </summary>
    Public Overrides Sub GetParameterList(colList As SortedList)
        colList.Add("ArmRule", enuFieldType.enuEnumField)
        colList.Add("TradeRule", enuFieldType.enuEnumField)
        colList.Add("Indefinite", enuFieldType.enuBooleanField)
        colList.Add("ActiveFor", enuFieldType.enuEnumField)
        colList.Add("ReactivateCount", enuFieldType.enuEnumField)
        colList.Add("AdjustPosition", enuFieldType.enuBooleanField)
        colList.Add("UseTradeCushion", enuFieldType.enuBooleanField)
        colList.Add("TradeCushion", enuFieldType.enuNumericField)
        colList.Add("TradeCushionUnit", enuFieldType.enuEnumField)
        colList.Add("UseFulcrumZone", enuFieldType.enuBooleanField)
        colList.Add("FulcrumZone", enuFieldType.enuNumericField)
        colList.Add("FulcrumZoneUnit", enuFieldType.enuEnumField)
        colList.Add("ATRPeriods", enuFieldType.enuEnumField)
        colList.Add("ArmWhenInZone", enuFieldType.enuBooleanField)
    End Sub

    ''' <summary>
    ''' Without a fulcrum nothing is applied. Otherwise only the names present in colList overwrite
    ''' fulcrum properties, with values converted by CType.
    ''' </summary>
    Public Overrides Sub SetParameters(colList As SortedList, bResetTraining As Boolean)
        If moFulcrum Is Nothing Then Exit Sub

        If colList.Contains("ArmRule") = True Then moFulcrum.ArmedRule = CType(colList.Item("ArmRule"), IFulcrum.enuFulcrumArmedRule)
        If colList.Contains("TradeRule") = True Then moFulcrum.TradeRule = CType(colList.Item("TradeRule"), IFulcrum.enuFulcrumTradeRule)
        If colList.Contains("Indefinite") = True Then moFulcrum.AlwaysActive = CType(colList.Item("Indefinite"), Boolean)
        If colList.Contains("ActiveFor") = True Then moFulcrum.PeriodsActive = CType(colList.Item("ActiveFor"), Int32)
        If colList.Contains("ReactivateCount") = True Then moFulcrum.ReActivateCount = CType(colList.Item("ReactivateCount"), Int32)
        If colList.Contains("AdjustPosition") = True Then moFulcrum.AdjustPosition = CType(colList.Item("AdjustPosition"), Boolean)
        If colList.Contains("UseTradeCushion") = True Then moFulcrum.TradingCushionActive = CType(colList.Item("UseTradeCushion"), Boolean)
        If colList.Contains("TradeCushion") = True Then moFulcrum.TradingCushion = CType(colList.Item("TradeCushion"), Single)
        If colList.Contains("TradeCushionUnit") = True Then moFulcrum.TradingCushionUnit = CType(colList.Item("TradeCushionUnit"), IOrder.enuOffsetUnit)
        If colList.Contains("UseFulcrumZone") = True Then moFulcrum.FulcrumCushionActive = CType(colList.Item("UseFulcrumZone"), Boolean)
        If colList.Contains("FulcrumZone") = True Then moFulcrum.FulcrumCushion = CType(colList.Item("FulcrumZone"), Single)
        If colList.Contains("FulcrumZoneUnit") = True Then moFulcrum.FulcrumCushionUnit = CType(colList.Item("FulcrumZoneUnit"), IOrder.enuOffsetUnit)
        If colList.Contains("ATRPeriods") = True Then moFulcrum.ATRPeriods = CType(colList.Item("ATRPeriods"), Int32)
        If colList.Contains("ArmWhenInZone") = True Then moFulcrum.ArmWithinZone = CType(colList.Item("ArmWhenInZone"), Boolean)

        ' The settings date moves to now even when no listed name was present, while mbDirty is
        ' left alone.
        mdSettingsDate = VB.Now
    End Sub

#End Region

#Region " Doppelgangers "

    ''' <summary>
    ''' Loads the settings of a copy of this block, identified by strategy name and unique id at
    ''' nIndex. It regenerates the base block's position scripts from them and, with bSaveSettings,
    ''' rewrites the base strategy's tables under this block's own id.
    ''' </summary>
    Public Overrides Sub SetBlocks(sBaseStrategy As String, asBaseUniqueID() As String, asStrategy() As String, asUniqueID() As String, nIndex As Integer, bSaveSettings As Boolean)
        Dim sStrategyPath As String
        Dim sStrategy As String
        Dim sUniqueID As String
        Dim oConn As CADOConnection
        Dim sOrigUniqueID As String
        Dim oIni As CIni
        Dim sScriptName As String

        ' When asStrategy is Nothing the copy lives in the base strategy itself. For example,
        ' nIndex 2 selects sBaseStrategy and asBaseUniqueID(2).
        If asStrategy Is Nothing = True Then
            sStrategy = sBaseStrategy
            sUniqueID = asBaseUniqueID(nIndex)
        Else
            sStrategy = asStrategy(nIndex)
            sUniqueID = asUniqueID(nIndex)
        End If

        ' The copy's file is located under the user application path's Strategies folder with the
        ' .ots extension, and the connection is opened without a password.
        sStrategyPath = UserAppPath & "\Strategies\" & sStrategy & ".ots"
        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;" &
                                   "Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;" &
                                   "Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;" &
                                   "Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;" &
                                   "Data Source=" & sStrategyPath, "")
        ' LoadTemplateData and the ini read data keyed by msUniqueID, so the id is switched to the
        ' copy's for these loads and restored afterwards.
        sOrigUniqueID = msUniqueID
        msUniqueID = sUniqueID

        oConn.Open()

        ' Unlike LoadSettings, the strategy name itself is passed as the display name here.
        moTemplate = moTradePlanBlock.LoadTemplateData(moTradePlanMgr, sStrategy, msUniqueID, oConn)

        oConn.Close()
        oConn.Dispose()

        oIni = New CIni(sStrategyPath, msUniqueID, "", Nothing)
        ' Replaces moFulcrum and the position expressions with the copy's values.
        Call LoadFulcrumData(oIni)

        ' Recreate VBA Script if not existing already.
        sScriptName = CALMEVIA.CIDE.ScriptNameFix(sBaseStrategy & "_" & asBaseUniqueID(nIndex) & "_")
        Call CStrategyManager.DeleteScriptsOfThisBlock(sBaseStrategy, sScriptName, Nothing)

        ' All data loaded, apply the settings to the block
        Call Me.ApplySettings(oIni)
        Call Me.SaveScripts(sScriptName)
        Call Me.ApplySettings(oIni)

        oIni.Dispose()

        ' From here on, the block acts again under its own id while holding the copy's settings.
        msUniqueID = sOrigUniqueID

        ' Dropping first makes SaveSettings' resave branch recreate the trade-plan table before
        ' saving the copy's template and ini under the original id.
        If bSaveSettings = True Then
            ' Make the copy look as it has been opened and optimized before saving it
            sStrategyPath = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
            Call Me.DeleteSettings(sStrategyPath)
            Call Me.SaveSettings(sStrategyPath, True)
        End If
    End Sub

#End Region

#Region " Analysis "

    ''' <summary>
    ''' Reads the entry vote, gathers exit votes from the other children and computes position
    ''' series. For each entry signal it opens a fulcrum window, arms it per bar, and when
    ''' DetermineOrderAction returns an entry it runs the trade plan from that bar. The results are
    ''' written back as a new vote line plus the list of orders with fulcrum start and end records.
    ''' </summary>
    Public Overrides Sub Analyze(oDP As CNSDPBase, nPeriodicity As enuPeriodicity, nCompression As Short, nStartRec As Integer, nNumRec As Integer, bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, oSymbol As LandeBex, oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)

        Dim oVoteSignals As CVotingSignalsBase
        Dim oOTDP As COTDPBase = oDP

        Dim aoOrders() As COrderStrategy = Nothing
        Dim aoFoundOrders() As COrderStrategy = Nothing
        Dim oOrder As COrderStrategy

        Dim anSig() As Integer
        Dim anFulcrumSig() As Integer
        Dim anOrigSig() As Integer
        Dim anNewSig() As Integer
        Dim anDexterityScoreLong() As Short
        Dim anDexterityScoreShort() As Short

        Dim nNumSig As Integer
        Dim nNumFulcrumSig As Integer
        Dim nNumOrders As Integer

        Dim nSigCntr As Integer
        Dim nSig As Integer
        Dim nFulcrumRec As Integer

        Dim nTickStart As Long
        Dim bNotApplicable As Boolean

        Dim nAction As IOrder.enuOrderAction

        Dim bFulcrumLong As Boolean
        Dim bFulcrumShort As Boolean
        Dim bFulcrumLongArmed As Boolean
        Dim bFulcrumShortArmed As Boolean
        Dim bFulcrumArmedOnce As Boolean
        Dim bLongPosition As Boolean
        Dim bShortPosition As Boolean
        Dim afPositionLong() As Single
        Dim afPositionShort() As Single
        Dim fPositionLong As Single
        Dim fPositionShort As Single

        Dim sStrategyName As String
        Dim nEndFulcrumRec As Integer

        Dim nPPCntr As Short
        Dim nOTPPCntr As Short

        Dim nCounter As Integer
        Dim nLastRec As Integer
        Dim nVal As Integer

        Dim nNumRecFulcrum As Integer

        Dim fFulcrum As Single

        ' The start time is kept for TraceTiming, which runs only when orders were produced.
        nTickStart = VB.Now.Ticks
        mbOneOrderOnly = True

        ' 1) Apply vote
        nNumSig = oSignals.NumChildSignals

        If nNumSig > 1 Then
            oVoteSignals = oSignals.ChildSignals(0)
            ' Fills anSig and the long and short scores across records 0 to NumRec. nNumSig
            ' becomes the number of entries returned.
            nNumSig = oVoteSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anSig, Nothing, anDexterityScoreLong, anDexterityScoreShort)
        Else
            nNumSig = oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anSig, Nothing, anDexterityScoreLong, anDexterityScoreShort)
        End If

        ' Each condition independently makes the block produce an empty vote line: no data, an
        ' empty range, no template, no signals or no authorization.
        bNotApplicable = oDP.NumRec <= 0
        bNotApplicable = bNotApplicable Or nNumRec <= 0
        bNotApplicable = bNotApplicable Or moTemplate Is Nothing
        bNotApplicable = bNotApplicable Or nNumSig <= 0
        bNotApplicable = bNotApplicable Or goSecurity.AuthorizedFulcrumBlock = False

        If bNotApplicable = True Then
            Call oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
        Else
            ' A template aimed at optionables first loads option data if none is attached. If the
            ' symbol still does not support options, the vote line is left empty.
            If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.OptionablesOnly = True Then
                If oDP.OptionData Is Nothing Then oDP.OptionData = goGlobals.goOptionsDataManager.LoadOptionable(oDP.Symbol, oDP.Country, oDP.Exchange, enuSymbolType.Optionable)
            End If
            If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.OptionablesOnly = True AndAlso oDP.SupportsOptions = False Then
                Call oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
            Else

                ' Collects children 1 onward into a fresh container. Children with a vote are
                ' taken as they are, track-only children are first voted by moVote so they have a
                ' vote line, and children with neither are skipped.
                oVoteSignals = New CVotingSignals("", False, False, False, 0)
                For nSigCntr = 1 To oSignals.NumChildSignals - 1
                    If oSignals.ChildSignals(nSigCntr).HasVote = True Then
                        oVoteSignals.NumChildSignals += 1
                        oVoteSignals.ChildSignals(oVoteSignals.NumChildSignals - 1) = oSignals.ChildSignals(nSigCntr)
                    ElseIf oSignals.ChildSignals(nSigCntr).HasTracks = True Then
                        moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals.ChildSignals(nSigCntr), Nothing, Nothing)
                        oVoteSignals.NumChildSignals += 1
                        oVoteSignals.ChildSignals(oVoteSignals.NumChildSignals - 1) = oSignals.ChildSignals(nSigCntr)
                    End If
                Next nSigCntr
                ' Several exit children are combined by moVote, and a single one is read directly.
                ' With none, nNumFulcrumSig keeps its default 0 and no exit signals are passed to
                ' ApplyPlan.
                If oVoteSignals.NumChildSignals > 0 Then
                    If oVoteSignals.NumChildSignals > 1 Then
                        moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oVoteSignals, Nothing, Nothing)
                        nNumFulcrumSig = oVoteSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anFulcrumSig, Nothing, Nothing, Nothing)
                    Else
                        nNumFulcrumSig = oVoteSignals.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anFulcrumSig, Nothing, Nothing, Nothing)
                    End If
                End If
                If nNumFulcrumSig = 0 Then anFulcrumSig = Nothing

                ' The loop reads entries from this copy while anNewSig, zeroed by ReDim, collects
                ' the output. Entries marked on later bars therefore never start fulcrums of their
                ' own.
                ReDim anOrigSig(nNumSig - 1)
                Call anSig.CopyTo(anOrigSig, 0)
                ReDim anNewSig(nNumSig - 1)

                ' ApplyPlan and Plot read the helper's BaseTemplate, so it must be current before
                ' the loop.
                moTradePlanBlock.BaseTemplate = moTemplate

                sStrategyName = IO.Path.GetFileNameWithoutExtension(msStrategyPath)
                ' If neither position script yields data, the method leaves without writing a vote
                ' line or orders.
                If moTradePlanBlock.CalculateFulcrumPosition(sStrategyName, msUniqueID, oDP, afPositionLong, afPositionShort, bLongPosition, bShortPosition) = False Then Exit Sub

                ' Record 0 never starts a fulcrum. A record starts one when its original signal
                ' has bit 1 or bit 2 set and its output slot is either still empty or carries any
                ' of the bits 2048, 4096 or 8192 that make up 14336.
                For nSigCntr = 1 To nNumSig - 1
                    nSig = anOrigSig(nSigCntr)
                    If ((nSig And 1) <> 0 OrElse (nSig And 2) <> 0) AndAlso (anNewSig(nSigCntr) = 0 OrElse (anNewSig(nSigCntr) And 14336) <> 0) Then
                        ' The scores of the signal bar are kept so they can be copied onto the bar
                        ' where the entry actually happens.
                        nPPCntr = anDexterityScoreLong(nSigCntr)
                        nOTPPCntr = anDexterityScoreShort(nSigCntr)

                        nNumRecFulcrum = 0
                        ' Positions are read only for sides whose script produced data. Otherwise
                        ' the value from an earlier fulcrum stays.
                        If bLongPosition = True Then fPositionLong = afPositionLong(nSigCntr)
                        If bShortPosition = True Then fPositionShort = afPositionShort(nSigCntr)

                        bFulcrumArmedOnce = False
                        bFulcrumLongArmed = False
                        bFulcrumShortArmed = False

                        ' The window runs to the last record when AlwaysActive is set, and
                        ' otherwise spans PeriodsActive bars. For example, signal 100 with
                        ' PeriodsActive 5 and nNumSig 103 gives 104, clamped to 102.
                        nEndFulcrumRec = IIf(moFulcrum.AlwaysActive = True, nNumSig - 1, nSigCntr + moFulcrum.PeriodsActive - 1)
                        nEndFulcrumRec = System.Math.Min(nNumSig - 1, nEndFulcrumRec)

                        ' A side may trade only if it has a position, the entry type allows it,
                        ' and, with RespectSignalDirection, the signal is not purely the opposite
                        ' flag. For example, nSig 2 disables long, while nSig 3 allows both.
                        bFulcrumLong = bLongPosition AndAlso (mnEntryType <> ITradePlan.enuEntryType.enuAsShort) AndAlso IIf(moFulcrum.RespectSignalDirection = True, nSig <> 2, True)
                        bFulcrumShort = bShortPosition AndAlso (mnEntryType <> ITradePlan.enuEntryType.enuAsLong) AndAlso IIf(moFulcrum.RespectSignalDirection = True, nSig <> 1, True)

                        ' A placeholder order with this window's start and end is created at index
                        ' nNumOrders without being counted. A found order later overwrites it, and
                        ' otherwise the check after the loop counts it.
                        Call PrepareNextFulcrum(nSigCntr, nEndFulcrumRec, nSig, nNumOrders, aoOrders)
                        Call DetermineDirection(bFulcrumLong, bFulcrumShort, aoOrders(nNumOrders))

                        For nCounter = nSigCntr To nEndFulcrumRec
                            ' Levels are recomputed from the signal bar on every bar until the
                            ' fulcrum first arms. After that they stay fixed until the latch is
                            ' reset after an entry.
                            If bFulcrumArmedOnce = False Then Call moFulcrumMgr.EstablishFulcrumLevels(oDP, nSigCntr, fPositionLong, fPositionShort, moFulcrum)

                            If bFulcrumLong = True Then
                                If moFulcrum.ArmedRule = IFulcrum.enuFulcrumArmedRule.OnClose Then
                                    fFulcrum = oDP.Close(nCounter)
                                Else
                                    fFulcrum = oDP.High(nCounter)
                                End If
                                ' The side counts as armed outright when the fulcrum cushion is
                                ' inactive or it was already armed. Only an unarmed side with an
                                ' active cushion asks the manager, using Close or High per
                                ' ArmedRule, whether the price is armed against the cushion
                                ' levels.
                                bFulcrumLongArmed = Not (bFulcrumLongArmed = False AndAlso moFulcrum.FulcrumCushionActive = True) OrElse moFulcrumMgr.Armed(moFulcrum, fFulcrum, moFulcrum.FulcrumLowerCushionLevel, moFulcrum.FulcrumUpperCushionLevel, True)
                            End If
                            If bFulcrumShort = True Then
                                If moFulcrum.ArmedRule = IFulcrum.enuFulcrumArmedRule.OnClose Then
                                    fFulcrum = oDP.Close(nCounter)
                                Else
                                    fFulcrum = oDP.Low(nCounter)
                                End If
                                ' The short side mirrors the long test but uses Low in place of
                                ' High and passes False to the manager.
                                bFulcrumShortArmed = Not (bFulcrumShortArmed = False AndAlso moFulcrum.FulcrumCushionActive = True) OrElse moFulcrumMgr.Armed(moFulcrum, fFulcrum, moFulcrum.FulcrumLowerCushionLevel, moFulcrum.FulcrumUpperCushionLevel, False)
                            End If
                            bFulcrumArmedOnce = bFulcrumArmedOnce OrElse bFulcrumLongArmed OrElse bFulcrumShortArmed

                            If bFulcrumArmedOnce = True Then
                                ' Only an entry action triggers a trade. Any other result waits
                                ' for the next bar, and the last result is still in nAction after
                                ' the loop.
                                nAction = Me.DetermineOrderAction(bFulcrumLongArmed, bFulcrumShortArmed, nSigCntr, nCounter, oDP, fPositionLong, fPositionShort)
                                If nAction = IOrder.enuOrderAction.enuEnterOpenLong Or nAction = IOrder.enuOrderAction.enuEnterOpenShort Then
                                    ' Long entries set bit 1 and short entries bit 2 on the entry
                                    ' bar, alongside any bits already there.
                                    nVal = IIf(nAction = IOrder.enuOrderAction.enuEnterOpenLong, 1, 2)
                                    anNewSig(nCounter) = anNewSig(nCounter) Or nVal

                                    ' cheating, so that the Players can possibly perform also.
                                    anDexterityScoreLong(nCounter) = nPPCntr
                                    anDexterityScoreShort(nCounter) = nOTPPCntr

                                    oOTDP = oDP
                                    ' Runs the trade plan from the entry bar to the end of the
                                    ' analysis window, nStartRec + nNumRec - 1, using the
                                    ' collected exit signals. Orders it finds come back in
                                    ' aoFoundOrders.
                                    nLastRec = moTradePlanBlock.ApplyPlan(oDP, oOTDP, oOTDP.ArrTBO, CType(oOTDP, CNSDPBase).ArrClose, oOTDP.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anDexterityScoreLong, anDexterityScoreShort, anNewSig, anFulcrumSig, nNumSig, aoFoundOrders, nCounter, nStartRec + nNumRec - 1, MechanicalExits, True, moTemplate, msUniqueID, msStrategyDisplayName, mnEntryType)
                                    If aoFoundOrders Is Nothing = False AndAlso aoFoundOrders.Length > 0 Then
                                        oOrder = aoFoundOrders(0)

                                        ' The first order of a fulcrum, or every order when
                                        ' AdjustPosition is set, starts at the current signal
                                        ' record, which is remembered. Later orders otherwise
                                        ' reuse that remembered start, so plotted lines share one
                                        ' origin.
                                        If moFulcrum.AdjustPosition = True Or nNumRecFulcrum = 0 Then
                                            oOrder.nFulcrumRec = nSigCntr
                                            nFulcrumRec = nSigCntr
                                        Else
                                            oOrder.nFulcrumRec = nFulcrumRec
                                        End If
                                        oOrder.nFulcrumEndRec = oOrder.nExitRec
                                        oOrder.bMechanical = True

                                        ' The found order takes the placeholder's slot, and the
                                        ' ReDim keeps the same size. Only now does nNumOrders
                                        ' advance.
                                        ReDim Preserve aoOrders(nNumOrders)
                                        aoOrders(nNumOrders) = aoFoundOrders(0)
                                        Call DetermineDirection(bFulcrumLong, bFulcrumShort, aoOrders(nNumOrders))
                                        nNumOrders += 1
                                        nNumRecFulcrum += 1
                                        ' An exit record of 0 means the order did not close, and
                                        ' the entry mark is removed from that bar again.
                                        If oOrder.nExitRec = 0 Then anNewSig(nCounter) = anNewSig(nCounter) And Not nVal
                                        ' Both counters jump so the next loop pass starts at the
                                        ' exit bar. For example, exit 110 with nCounter 104 sets
                                        ' nCounter 109, and Next moves to 110. The loop end was
                                        ' fixed on entry, so an exit past nEndFulcrumRec ends the
                                        ' window.
                                        If oOrder.nExitRec > nSigCntr Then nSigCntr = oOrder.nExitRec - 1
                                        If oOrder.nExitRec > nCounter Then nCounter = oOrder.nExitRec - 1

                                        ' The fulcrum stays active only after a losing or flat
                                        ' trade that exited inside the window and before the last
                                        ' record, and while no more than ReActivateCount orders
                                        ' were taken. For example, count 5 stops after the sixth
                                        ' order, and a 2.5% gross profit stops at once.
                                        If (oOrder.nExitRec <> nNumSig - 1 AndAlso oOrder.nExitRec <= nEndFulcrumRec AndAlso oOrder.fProfitPctGross <= 0.0F) = False OrElse moFulcrum.ReActivateCount < nNumRecFulcrum Then Exit For
                                        oOrder = Nothing
                                    End If

                                    ' prepare fulcrum for Adjust position
                                    Call PrepareNextFulcrum(nSigCntr, nEndFulcrumRec, nSig, nNumOrders, aoOrders)
                                    If moFulcrum.AdjustPosition = True Then
                                        aoOrders(nNumOrders).nFulcrumRec = nSigCntr + 1
                                    Else
                                        aoOrders(nNumOrders).nFulcrumRec = nFulcrumRec
                                    End If
                                    Call DetermineDirection(bFulcrumLong, bFulcrumShort, aoOrders(nNumOrders))
                                    ' Clearing the latch makes the next bar re-establish levels
                                    ' before arming is tested again.
                                    bFulcrumArmedOnce = False
                                    nSigCntr += 1
                                    If moFulcrum.AdjustPosition = True AndAlso nSigCntr < nNumSig Then
                                        If bLongPosition = True Then fPositionLong = afPositionLong(nSigCntr)
                                        If bShortPosition = True Then fPositionShort = afPositionShort(nSigCntr)
                                    End If
                                End If
                            End If
                        Next nCounter
                        ' A placeholder left uncounted at the end of the array is counted, so a
                        ' fulcrum window without a trade still appears in the order list.
                        If aoOrders.Length > nNumOrders Then
                            nNumOrders += 1
                        End If
                        ' A window that ended without any entry resumes the outer scan after its
                        ' last bar. For example, window 100 to 104 leaves nCounter 105, so Next
                        ' continues at 105.
                        If nAction = IOrder.enuOrderAction.enuStay Then nSigCntr = nCounter - 1

                    End If
                Next nSigCntr

                ' The new vote line holds only fulcrum entries, each with the scores copied from
                ' its signal bar.
                Call oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, 0, nNumSig, anNewSig, Nothing, anDexterityScoreLong, anDexterityScoreShort)

                ' Orders are published and the tick count bumped only when at least one fulcrum or
                ' order was recorded.
                If aoOrders Is Nothing = False Then
                    Call oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, aoOrders.Length, aoOrders)
                    oSignals.TickCount(oPeriod.Periodicity, oPeriod.Compression) = oSignals.TickCount(oPeriod.Periodicity, oPeriod.Compression) + 1

                    Call TraceTiming(nTickStart, "Analyzing Fulcrums: ")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the helper's template and path if Analyze hasn't, delegates the trade-plan drawing, and
    ''' then draws fulcrum lines when a global fulcrum manager exists. That global manager is used
    ''' for the drawing, not moFulcrumMgr.
    ''' </summary>
    Public Overrides Sub Plot(sUniqueID As String, sName As String, oDP As CNSDPBase,
                              nPeriodicity As enuPeriodicity, nCompression As Short, nStartRec As Integer, nNumRec As Integer,
                              oSymbol As LandeBex, oResult As CVotingResultBase, oSignals As CVotingSignalsBase,
                              oPlot As CSystemPlotExBase, oDisplaySettings As INSDisplaySettings,
                              ByRef tSettings As TypeAnalyzeSettings)
        If moTradePlanBlock.BaseTemplate Is Nothing = True Then moTradePlanBlock.BaseTemplate = moTemplate
        If moTradePlanBlock.msStrategyPath Is Nothing = True OrElse moTradePlanBlock.msStrategyPath.Length = 0 Then moTradePlanBlock.msStrategyPath = msStrategyPath
        Call moTradePlanBlock.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)

        If goBrokerManager.GlobalTradePlanManager Is Nothing = False AndAlso goBrokerManager.GlobalTradePlanManager.FulcrumManager Is Nothing = False Then
            Call Me.PlotFulcrums(sUniqueID, msStrategyDisplayName, oDP, nStartRec, nNumRec, oPlot, True, moFulcrum, goBrokerManager.GlobalTradePlanManager.FulcrumManager, mnEntryType, oSignals, oDisplaySettings)
        End If
    End Sub

    ''' <summary>
    ''' Draws, for each order exiting inside the visible range, horizontal segments from the order's
    ''' fulcrum start to its fulcrum end. These cover the position level per side and, when active,
    ''' the trading cushion and fulcrum zone levels, all collected and drawn in one call.
    ''' </summary>
    Private Sub PlotFulcrums(sUniqueID As String, sStrategyName As String, oDP As CNSDPBase, nStartRec As Integer, nNumRec As Integer, oPlot As CSystemPlotExBase,
                             bFulcrum As Boolean, oFulcrum As IFulcrum, oFulcrumMgr As IFulcrumManager, nEntryType As ITradePlan.enuEntryType, oSignals As CVotingSignalsBase,
                             oDisplaySettings As INSDisplaySettings)
        Dim fPositionLong As Single
        Dim fPositionShort As Single
        Dim af2()() As Single
        Dim af2Color()() As Single
        Dim an2Color() As Int32
        Dim anRGB() As Short
        Dim nNumLines As Int32

        Dim nOrderCntr As Int32
        Dim nCounter As Int32
        Dim aoOrders() As COrderStrategy = Nothing
        Dim oFoundOrder As COrderStrategy

        Dim bLong As Boolean
        Dim bShort As Boolean

        Dim abLongPosition() As Single
        Dim abShortPosition() As Single

        Dim bLongPosition As Boolean
        Dim bShortPosition As Boolean

        Dim nNumSig As Integer

        Dim anLineColor() As Integer
        Dim anLineWidth() As Short
        Dim anLineStyle() As enuLineStyle
        Dim atFulcrumInfo() As CPlottableBase.TypeFulcrumPlotInfo
        Dim nFulcrumRec As Integer

        Dim nBlockDefaultLineStyle As enuLineStyle

        Dim sStrategy As String

        Dim oVoteSignals As CVotingSignalsBase

        ' Only price plots get fulcrum lines. A missing plot object is not rejected here.
        If oPlot Is Nothing = False AndAlso CType(oPlot, CSystemPlotBase).PlotType <> enuPlotType.enuPricePlot Then Exit Sub

        sStrategy = IO.Path.GetFileNameWithoutExtension(msStrategyPath)
        ' With several children, the child whose id equals the strategy name supplies this block's
        ' signals, and the last match wins. If none is found, nothing is drawn.
        If oSignals.NumChildSignals > 1 Then
            For nOrderCntr = 0 To oSignals.NumChildSignals - 1
                If oSignals.ChildSignals(nOrderCntr).UniqueID = sStrategy Then
                    oVoteSignals = oSignals.ChildSignals(nOrderCntr).GetSignals(sUniqueID)
                End If
            Next nOrderCntr
        Else
            oVoteSignals = oSignals.GetSignals(sUniqueID)
        End If
        If oVoteSignals Is Nothing Then Exit Sub

        nNumSig = CType(oVoteSignals, CVoteLineBase).VotedSignals(oDP.Periodicity, oDP.Compression, Nothing, Nothing, Nothing, Nothing, Nothing)

        Call CType(oVoteSignals, CVoteLineBase).GetOrders(oDP.Periodicity, oDP.Compression, aoOrders)
        If aoOrders Is Nothing Then Exit Sub

        ' Positions are recomputed from the same scripts Analyze used. Without any position data
        ' no fulcrum lines are drawn.
        If bFulcrum = True Then bFulcrum = CalculateFulcrumPosition(sStrategyName, sUniqueID, oDP, abLongPosition, abShortPosition, bLongPosition, bShortPosition)

        If bFulcrum = True Then
            ' Four line kinds are styled from display settings keyed "Fulcrum_" plus their name,
            ' for example "Fulcrum_Trade Cushion". Defaults are black, width 1, solid for the two
            ' positions and dashed for the cushion and zone.
            ReDim atFulcrumInfo(3)
            atFulcrumInfo(0).sName = "Long Position"
            atFulcrumInfo(1).sName = "Short Position"
            atFulcrumInfo(2).sName = "Trade Cushion"
            atFulcrumInfo(3).sName = "Fulcrum Zone"
            nBlockDefaultLineStyle = enuLineStyle.enuSolid
            For nCounter = 0 To atFulcrumInfo.Length - 1
                atFulcrumInfo(nCounter).nColor = oDisplaySettings.LineColor("Fulcrum_" & atFulcrumInfo(nCounter).sName, "Color", System.Drawing.ColorTranslator.ToWin32(System.Drawing.Color.Black))
                atFulcrumInfo(nCounter).nWidth = oDisplaySettings.LineWidth("Fulcrum_" & atFulcrumInfo(nCounter).sName, "Width", 1)
                If nCounter > 1 Then nBlockDefaultLineStyle = enuLineStyle.enuDash
                atFulcrumInfo(nCounter).nStyle = oDisplaySettings.LineStyle("Fulcrum_" & atFulcrumInfo(nCounter).sName, "Style", nBlockDefaultLineStyle)
            Next nCounter
            For Each oFoundOrder In aoOrders
                ' Only orders whose exit record falls in the visible range are drawn. For example,
                ' start 200 and count 50 accept exits 200 to 249.
                If oFoundOrder.nExitRec >= nStartRec And oFoundOrder.nExitRec <= nStartRec + nNumRec - 1 Then
                    nFulcrumRec = oFoundOrder.nFulcrumRec
                    If bFulcrum = True And nFulcrumRec > 0 Then
                        If bLongPosition = True Then fPositionLong = abLongPosition(nFulcrumRec)
                        If bShortPosition = True Then fPositionShort = abShortPosition(nFulcrumRec)

                        ' The shared fulcrum's levels are re-established at each order's start
                        ' record, so the cushion levels read below belong to that order.
                        Call oFulcrumMgr.EstablishFulcrumLevels(oDP, nFulcrumRec, fPositionLong, fPositionShort, oFulcrum)

                        ' The sides are chosen as in Analyze, except that the order's bLong stands
                        ' in for the signal flags.
                        bLong = bLongPosition AndAlso nEntryType <> ITradePlan.enuEntryType.enuAsShort AndAlso IIf(oFulcrum.RespectSignalDirection = True, oFoundOrder.bLong, True)
                        bShort = bShortPosition AndAlso nEntryType <> ITradePlan.enuEntryType.enuAsLong AndAlso IIf(oFulcrum.RespectSignalDirection = True, oFoundOrder.bLong = False, True)

                        If bLong = True Then
                            ' Each PlotLine adds one segment. The style entry for that segment is
                            ' then written at index nNumLines - 1.
                            Call PlotLine(nFulcrumRec, fPositionLong, oFoundOrder.nFulcrumEndRec, fPositionLong, nNumLines, af2, af2Color, an2Color, anRGB, nNumLines)
                            Call AddFulcrumDiplayLine(nNumLines, atFulcrumInfo(0), anLineColor, anLineWidth, anLineStyle)
                        End If
                        If bShort = True Then
                            Call PlotLine(nFulcrumRec, fPositionShort, oFoundOrder.nFulcrumEndRec, fPositionShort, nNumLines, af2, af2Color, an2Color, anRGB, nNumLines)
                            Call AddFulcrumDiplayLine(nNumLines, atFulcrumInfo(1), anLineColor, anLineWidth, anLineStyle)
                        End If

                        ' The upper cushion level is drawn for long and the lower one for short.
                        ' The fulcrum zone below follows the same rule.
                        If oFulcrum.TradingCushionActive = True Then
                            If bLong = True Then
                                Call PlotLine(nFulcrumRec, oFulcrum.TradingUpperCushionLevel, oFoundOrder.nFulcrumEndRec, oFulcrum.TradingUpperCushionLevel, nNumLines, af2, af2Color, an2Color, anRGB, nNumLines)
                                Call AddFulcrumDiplayLine(nNumLines, atFulcrumInfo(2), anLineColor, anLineWidth, anLineStyle)
                            End If
                            If bShort = True Then
                                Call PlotLine(nFulcrumRec, oFulcrum.TradingLowerCushionLevel, oFoundOrder.nFulcrumEndRec, oFulcrum.TradingLowerCushionLevel, nNumLines, af2, af2Color, an2Color, anRGB, nNumLines)
                                Call AddFulcrumDiplayLine(nNumLines, atFulcrumInfo(2), anLineColor, anLineWidth, anLineStyle)
                            End If
                        End If
                        If oFulcrum.FulcrumCushionActive = True Then
                            If bLong = True Then
                                Call PlotLine(nFulcrumRec, oFulcrum.FulcrumUpperCushionLevel, oFoundOrder.nFulcrumEndRec, oFulcrum.FulcrumUpperCushionLevel, nNumLines, af2, af2Color, an2Color, anRGB, nNumLines)
                                Call AddFulcrumDiplayLine(nNumLines, atFulcrumInfo(3), anLineColor, anLineWidth, anLineStyle)
                            End If
                            If bShort = True Then
                                Call PlotLine(nFulcrumRec, oFulcrum.FulcrumLowerCushionLevel, oFoundOrder.nFulcrumEndRec, oFulcrum.FulcrumLowerCushionLevel, nNumLines, af2, af2Color, an2Color, anRGB, nNumLines)
                                Call AddFulcrumDiplayLine(nNumLines, atFulcrumInfo(3), anLineColor, anLineWidth, anLineStyle)
                            End If
                        End If
                    End If
                End If
            Next oFoundOrder
            ' All collected segments are drawn in one call spanning the whole record range.
            Call PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, af2, af2Color, an2Color, anRGB, nNumLines, anLineColor, anLineStyle, anLineWidth)
        End If
    End Sub

    ''' <summary>
    ''' Stores the color, width and style of the most recently added line at index nNumLines - 1,
    ''' growing all three arrays together by 16. For example, length 16 with nNumLines 16 grows them
    ''' to 32 before writing index 15. Zero lines writes nothing.
    ''' </summary>
    Private Sub AddFulcrumDiplayLine(nNumLines As Integer, atFulcrumInfo As CPlottableBase.TypeFulcrumPlotInfo, ByRef anLineColor() As Integer, ByRef anLineWidth() As Short, ByRef anLineStyle() As enuLineStyle)
        Dim nMaxNumLines As Integer

        If nNumLines = 0 Then Exit Sub
        If anLineColor Is Nothing = False Then nMaxNumLines = anLineColor.Length

        If nNumLines + 1 > nMaxNumLines Then
            nMaxNumLines += 16

            ReDim Preserve anLineColor(nMaxNumLines - 1)
            ReDim Preserve anLineWidth(nMaxNumLines - 1)
            ReDim Preserve anLineStyle(nMaxNumLines - 1)
        End If

        anLineColor(nNumLines - 1) = atFulcrumInfo.nColor
        anLineWidth(nNumLines - 1) = atFulcrumInfo.nWidth
        anLineStyle(nNumLines - 1) = atFulcrumInfo.nStyle
    End Sub

    ''' <summary>
    ''' Runs the two float scripts named strategy, id and PositionLong or PositionShort against the
    ''' data, filling one array per side. The flags report which side produced data, and the result
    ''' is True if either did.
    ''' </summary>
    Friend Function CalculateFulcrumPosition(sStrategyName As String, sUniqueID As String, oDP As CNSDPBase, ByRef afPositionLong() As Single, ByRef afPositionShort() As Single, ByRef bLongPosition As Boolean, ByRef bShortPosition As Boolean) As Boolean
        Dim oIndiLib As New GartaRa.CIndicatorLib
        Dim oFunc As CALMEVIA.CVBAFuncFloat
        Dim sName As String

        sName = CALMEVIA.CIDE.ScriptNameFix(sStrategyName & "_" & sUniqueID & "_" & "PositionLong")
        oFunc = New CALMEVIA.CVBAFuncFloat(sName)
        bLongPosition = oFunc.GetFloatData(oDP, oIndiLib, afPositionLong)
        oFunc.Dispose()
        sName = CALMEVIA.CIDE.ScriptNameFix(sStrategyName & "_" & sUniqueID & "_" & "PositionShort")
        oFunc = New CALMEVIA.CVBAFuncFloat(sName)
        bShortPosition = oFunc.GetFloatData(oDP, oIndiLib, afPositionShort)
        oFunc.Dispose()
        Return bLongPosition Or bShortPosition
    End Function

    Public Overrides Sub GetCurrentStops(sUniqueId As String, oDP As CNSDPBase, oSignals As CVotingSignalsBase, oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, oStopInfo As CStopInfoBase)
    End Sub

#End Region

#Region " User Interface "

    Public Overrides Sub ClickTrack(nButton As Short, nShift As Short, sUniqueID As String, oDP As CNSDPBase, oResult As CVotingResultBase,
                                    oSignals As CVotingSignalsBase, nPeriodicity As enuPeriodicity, nCompression As Short,
                                    ByRef tSettings As TypeAnalyzeSettings, sName As String, nType As enuTrackType)
    End Sub

    ''' <summary>
    ''' A left click without shift opens the assistant, and a left click with shift goes to
    ''' DoVoteProbe. Other combinations are ignored.
    ''' </summary>
    Public Overrides Sub ClickVote(nButton As Short, nShift As Short, sStrategyID As String, sBlockID As String, oDP As CNSDPBase,
                                   oResult As CVotingResultBase, oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings,
                                   oSymbol As LandeBex, nPeriodicity As enuPeriodicity, nCompression As Short, lRec As Integer, sStrategyPath As String)
        If nButton = 1 And nShift = 0 Then
            Call DoAssistant(oDP, oResult)
        ElseIf nButton = 1 And nShift = 1 Then
            Call DoVoteProbe(oDP, oSignals, lRec)
        End If
    End Sub

    ''' <summary>
    ''' Returns False as soon as any condition in any step of either plan uses a
    ''' CStops_NextPivotPoint stop, and True otherwise, including when there is no template. Analyze
    ''' passes this result to ApplyPlan.
    ''' </summary>
    Public Overrides Function MechanicalExits() As Boolean
        Dim oStep As ITradeStep
        Dim oCondition As ITradeCondition

        If moTemplate Is Nothing = False Then
            For Each oStep In moTemplate.LongPlan.Steps
                For Each oCondition In oStep.Conditions
                    If oCondition.Stop Is Nothing = False Then
                        If TypeOf oCondition.Stop Is CStops_NextPivotPoint = True Then Return False
                    End If
                Next oCondition
            Next oStep
            For Each oStep In moTemplate.ShortPlan.Steps
                For Each oCondition In oStep.Conditions
                    If oCondition.Stop Is Nothing = False Then
                        If TypeOf oCondition.Stop Is CStops_NextPivotPoint = True Then Return False
                    End If
                Next oCondition
            Next oStep
        End If

        Return True
    End Function

    ''' <summary>
    ''' The result is True whenever a fulcrum is loaded, and False before one exists.
    ''' </summary>
    Public Overrides Function NoOptimization() As Boolean
        If moFulcrum Is Nothing Then Return False Else Return True
    End Function

#End Region

#Region " Script Notification "

    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            ' Notifications use the same name the block reports as its Name.
            Return Name()
        End Get
    End Property

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            Return enumNotifyPriority.NormalPriority
        End Get
    End Property

    ''' <summary>
    ''' Reacts only to deleted broker scripts, and only after a load has set the strategy path.
    ''' </summary>
    Public Overrides Sub VBAScriptDeleted(nType As enumVBAScriptType, sProgID As String)
        If nType <> enumVBAScriptType.enumBrokerScript Then Exit Sub
        If msStrategyPath Is Nothing = True Then Exit Sub

        Call moTradePlanMgr.UpdateSDKCollections()
    End Sub

    ''' <summary>
    ''' If any changed script is a broker script, SDK collections are refreshed and VBA stops of
    ''' both plans prepared again. Other changes are ignored, as is everything before the first
    ''' load.
    ''' </summary>
    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
        Dim nCounter As Int32
        Dim bBrokerScriptsChanged As Boolean

        If msStrategyPath Is Nothing = True Then Exit Sub

        For nCounter = 0 To anType.Length - 1
            If CType(anType.GetValue(nCounter), enumVBAScriptType) = enumVBAScriptType.enumBrokerScript Then
                bBrokerScriptsChanged = True
                Exit For
            End If
        Next nCounter

        If bBrokerScriptsChanged = True Then
            Call moTradePlanMgr.UpdateSDKCollections()
            If moTemplate Is Nothing = False Then
                Call moTradePlanBlock.PrepareVBAStops(moTemplate.LongPlan)
                Call moTradePlanBlock.PrepareVBAStops(moTemplate.ShortPlan)
            End If
        End If
    End Sub

    Public Overrides Sub VBAScriptChangedFinalCall()
    End Sub

    ''' <summary>
    ''' Broker script, broker step exit, stops and strategy projects are skipped. Any other project
    ''' triggers re-preparation of both plans' VBA stops.
    ''' </summary>
    Public Overrides Sub DelegatesUpdated(nType As enuVBACompileProject)
        If nType = enuVBACompileProject.enuBrokerScript Or nType = enuVBACompileProject.enuBrokerStepExit Or nType = enuVBACompileProject.enuStops Or nType = enuVBACompileProject.enuStrategy Then
            Exit Sub
        End If
        If moTemplate Is Nothing = False Then
            Call moTradePlanBlock.PrepareVBAStops(moTemplate.LongPlan)
            Call moTradePlanBlock.PrepareVBAStops(moTemplate.ShortPlan)
        End If
    End Sub

#End Region

#Region "Additional Helper Functions"

    ''' <summary>
    ''' Writes every fulcrum field, both position expressions, the entry type and the settings date.
    ''' It is used for saving, for the serialization snapshot and for change detection in
    ''' EditSettingsEx, and it needs moFulcrum to exist.
    ''' </summary>
    Friend Sub SaveINISettings(oIni As CIni)
        Call oIni.SaveData("Settings", "AccountName", moFulcrum.AccountName)
        Call oIni.SaveData("Settings", "InitialQuantity", moFulcrum.InitialQuantity)
        Call oIni.SaveData("Settings", "TradeCondition", moFulcrum.TradeCondition)
        Call oIni.SaveData("Settings", "TradePlan", moFulcrum.TradePlan)
        Call oIni.SaveData("Settings", "ArmedRule", moFulcrum.ArmedRule)
        Call oIni.SaveData("Settings", "TradeRule", moFulcrum.TradeRule)
        Call oIni.SaveData("Settings", "PeriodsActive", moFulcrum.PeriodsActive)
        Call oIni.SaveData("Settings", "AlwaysActive", moFulcrum.AlwaysActive)
        Call oIni.SaveData("Settings", "ReActivateCount", moFulcrum.ReActivateCount)
        Call oIni.SaveData("Settings", "AdjustPosition", moFulcrum.AdjustPosition)
        Call oIni.SaveData("Settings", "TradingCushionActive", moFulcrum.TradingCushionActive)
        Call oIni.SaveData("Settings", "TradingCushion", moFulcrum.TradingCushion)
        Call oIni.SaveData("Settings", "TradingCushionUnit", moFulcrum.TradingCushionUnit)
        Call oIni.SaveData("Settings", "FulcrumCushionActive", moFulcrum.FulcrumCushionActive)
        Call oIni.SaveData("Settings", "FulcrumCushion", moFulcrum.FulcrumCushion)
        Call oIni.SaveData("Settings", "FulcrumCushionUnit", moFulcrum.FulcrumCushionUnit)
        Call oIni.SaveData("Settings", "ATRPeriods", moFulcrum.ATRPeriods)
        Call oIni.SaveData("Settings", "ArmWithinZone", moFulcrum.ArmWithinZone)
        Call oIni.SaveData("Settings", "RespectDirection", moFulcrum.RespectSignalDirection)

        Call oIni.SaveData("Settings", "PositionLong", msPositionLong)
        Call oIni.SaveData("Settings", "PositionShort", msPositionShort)

        Call oIni.SaveData("TradePlanExecution", "EnterTrades", mnEntryType)

        Call oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

    ''' <summary>
    ''' Replaces moFulcrum with a fresh instance and reads each field with its default. For example,
    ''' PeriodsActive and ReActivateCount default to 5, and the cushions to 1.0 and 0.75 in base
    ''' points. Key names must match SaveINISettings.
    ''' </summary>
    Private Sub LoadFulcrumData(ByVal oIni As CIni)
        moFulcrum = moFulcrumMgr.InitializeFulcrum

        moFulcrum.AccountName = oIni.LoadData("Settings", "AccountName", "Default")
        moFulcrum.InitialQuantity = oIni.LoadData("Settings", "InitialQuantity", 100)
        moFulcrum.TradeCondition = CType(oIni.LoadData("Settings", "TradeCondition", IFulcrum.enuFulcrumTradeCondition.Undeterminded), IFulcrum.enuFulcrumTradeCondition)
        moFulcrum.TradePlan = oIni.LoadData("Settings", "TradePlan", "Default")
        moFulcrum.ArmedRule = CType(oIni.LoadData("Settings", "ArmedRule", IFulcrum.enuFulcrumArmedRule.OnIntraday), IFulcrum.enuFulcrumArmedRule)
        moFulcrum.TradeRule = CType(oIni.LoadData("Settings", "TradeRule", IFulcrum.enuFulcrumTradeRule.OnIntraday), IFulcrum.enuFulcrumTradeRule)
        moFulcrum.PeriodsActive = oIni.LoadData("Settings", "PeriodsActive", 5)
        moFulcrum.AlwaysActive = oIni.LoadData("Settings", "AlwaysActive", False)
        moFulcrum.ReActivateCount = oIni.LoadData("Settings", "ReActivateCount", 5)
        moFulcrum.AdjustPosition = oIni.LoadData("Settings", "AdjustPosition", False)
        moFulcrum.TradingCushionActive = oIni.LoadData("Settings", "TradingCushionActive", True)
        moFulcrum.TradingCushion = oIni.LoadData("Settings", "TradingCushion", 1.0)
        moFulcrum.TradingCushionUnit = CType(oIni.LoadData("Settings", "TradingCushionUnit", IOrder.enuOffsetUnit.BasePoint), IOrder.enuOffsetUnit)
        moFulcrum.FulcrumCushionActive = oIni.LoadData("Settings", "FulcrumCushionActive", True)
        moFulcrum.FulcrumCushion = oIni.LoadData("Settings", "FulcrumCushion", 0.75)
        moFulcrum.FulcrumCushionUnit = CType(oIni.LoadData("Settings", "FulcrumCushionUnit", IOrder.enuOffsetUnit.BasePoint), IOrder.enuOffsetUnit)
        moFulcrum.ATRPeriods = oIni.LoadData("Settings", "ATRPeriods", 14)
        moFulcrum.ArmWithinZone = oIni.LoadData("Settings", "ArmWithinZone", True)
        moFulcrum.RespectSignalDirection = oIni.LoadData("Settings", "RespectDirection", False)

        msPositionLong = oIni.LoadData("Settings", "PositionLong", "C")
        msPositionShort = oIni.LoadData("Settings", "PositionShort", "C")
    End Sub

    ''' <summary>
    ''' Shows the assistant dialog modally, titled and identified by the block's unique id, and
    ''' disposes it afterwards.
    ''' </summary>
    Public Sub DoAssistant(oDP As CNSDPBase, oResult As CVotingResultBase)
        Dim oAssistantForm As FrmSystemAssistant
        Dim sTitle As String
        Dim sStrategyID As String

        sTitle = "Assistant for " & msUniqueID
        sStrategyID = msUniqueID

        oAssistantForm = New FrmSystemAssistant(sTitle, Nothing, sStrategyID, "", "", "", "", False, enuSystemClass.enuMoneyManagementClass)
        Call oAssistantForm.ShowDialog()
        oAssistantForm.Dispose()
    End Sub

    Public Sub DoVoteProbe(oDP As CNSDPBase, oSignals As CVotingSignalsBase, nRec As Integer)
    End Sub

    ''' <summary>
    ''' Encodes the allowed sides on the order as -8 for both, -1 for long only and -4 for short
    ''' only. When neither side is allowed, the order keeps its current value.
    ''' </summary>
    Private Sub DetermineDirection(bFulcrumLong As Boolean, bFulcrumShort As Boolean, ByRef oOrder As COrderStrategy)
        If True = bFulcrumLong And True = bFulcrumShort Then
            oOrder.nFulcrumDirection = -8
        ElseIf True = bFulcrumLong Then
            oOrder.nFulcrumDirection = -1
        ElseIf True = bFulcrumShort Then
            oOrder.nFulcrumDirection = -4
        Else
            ' Worst case remain as is
        End If

    End Sub

    ''' <summary>
    ''' Grows the array to nNumOrders + 1 and puts a fresh mechanical order from this block at index
    ''' nNumOrders without advancing the count. bLong comes from bit 1, so nSig 3 gives True and
    ''' nSig 2 gives False.
    ''' </summary>
    Private Sub PrepareNextFulcrum(nRec As Integer, nFulcrumEndRec As Integer, nSig As Integer, nNumOrders As Integer, ByRef aoOrders() As COrderStrategy)
        ReDim Preserve aoOrders(nNumOrders)
        aoOrders(nNumOrders) = New COrderStrategy
        aoOrders(nNumOrders).nFulcrumRec = nRec
        aoOrders(nNumOrders).nFulcrumEndRec = nFulcrumEndRec
        aoOrders(nNumOrders).bMechanical = True
        aoOrders(nNumOrders).sSource = msUniqueID
        aoOrders(nNumOrders).bLong = (nSig And 1) <> 0
    End Sub

    ''' <summary>
    ''' Exposes the helper's ApplyPlan with this block's template, id, display name and entry type
    ''' filled in.
    ''' </summary>
    Friend Function ApplyPlan(oDP As CNSDPBase, oOTDP As COTDPBase, ByVal anTBO() As Integer, ByVal afClose() As Single, ByVal nNumBarsPerYear As Integer, tCommissions As TypeTradeCommissions, anLongScore() As Short, anShortScore() As Short, ByRef anSig() As Integer, ByVal anExitSig() As Integer, ByVal nNumSig As Integer, ByRef aoOrders() As COrderStrategy, ByVal nBeg As Integer, ByVal nEnd As Integer, ByVal bMechanicalExits As Boolean) As Integer
        Return moTradePlanBlock.ApplyPlan(oDP, oOTDP, anTBO, afClose, nNumBarsPerYear, tCommissions, anLongScore, anShortScore, anSig, anExitSig, nNumSig, aoOrders, nBeg, nEnd, bMechanicalExits, True, moTemplate, msUniqueID, msStrategyDisplayName, mnEntryType)
    End Function

    ''' <summary>
    ''' Evaluates each armed side through the fulcrum manager after writing the state, condition and
    ''' price for that side into moFulcrum. Those writes remain afterwards, and SaveINISettings
    ''' stores TradeCondition. If both sides enter, the bar decides: Close &gt;= Open gives long.
    ''' Otherwise a long entry wins, and failing that the short side's result is returned.
    ''' </summary>
    Private Function DetermineOrderAction(bArmedLong As Boolean, bArmedShort As Boolean, nFulcrumRec As Integer, nCurrentRec As Integer, oDP As CNSDPBase, fLongPosition As Single, fShortPosition As Single) As IOrder.enuOrderAction
        Dim nActionLong As IOrder.enuOrderAction = IOrder.enuOrderAction.enuStay
        Dim nActionShort As IOrder.enuOrderAction = IOrder.enuOrderAction.enuStay
        Dim fValue As Single

        moFulcrum.State = IFulcrum.enuFulcrumState.enuIsActive

        If True = bArmedLong Then
            moFulcrum.ArmedCondition = IFulcrum.enuFulcrumTradeCondition.DirectWeight
            moFulcrum.TradeCondition = moFulcrum.ArmedCondition
            moFulcrum.Price1 = fLongPosition
            moFulcrum.Price2 = moFulcrum.Price1
            nActionLong = moFulcrumMgr.AnalyzeFulcrum(moFulcrum, oDP, nFulcrumRec, nCurrentRec, True, fValue)
        End If
        If True = bArmedShort Then
            moFulcrum.ArmedCondition = IFulcrum.enuFulcrumTradeCondition.InverseWeight
            moFulcrum.TradeCondition = moFulcrum.ArmedCondition
            moFulcrum.Price1 = fShortPosition
            moFulcrum.Price2 = moFulcrum.Price1
            nActionShort = moFulcrumMgr.AnalyzeFulcrum(moFulcrum, oDP, nFulcrumRec, nCurrentRec, True, fValue)
        End If

        If nActionLong = IOrder.enuOrderAction.enuEnterOpenLong And nActionShort = IOrder.enuOrderAction.enuEnterOpenShort Then
            If oDP.Close(nCurrentRec) >= oDP.Open(nCurrentRec) Then
                Return IOrder.enuOrderAction.enuEnterOpenLong
            Else
                Return IOrder.enuOrderAction.enuEnterOpenShort
            End If
        ElseIf nActionLong = IOrder.enuOrderAction.enuEnterOpenLong Then
            Return nActionLong
        Else
            Return nActionShort
        End If
    End Function

    Public Property OneOrderOnly As Boolean
        Get
            Return mbOneOrderOnly
        End Get
        Set(value As Boolean)
            mbOneOrderOnly = value
        End Set
    End Property

    ''' <summary>
    ''' For each non-blank position expression, saves a strategy function whose body is "Return "
    ''' plus the expression, for example "Return C", then compiles the strategy project. It returns
    ''' True when compilation reports no error text.
    ''' </summary>
    Private Function SaveScripts(sVBARootName As String) As Boolean
        Dim sResult As String
        Dim sError As String
        Dim sScriptName As String
        Dim sStrategyName As String

        sStrategyName = IO.Path.GetFileNameWithoutExtension(msStrategyPath)
        If msPositionLong.Trim.Length > 0 Then
            sScriptName = sVBARootName & "PositionLong"
            sResult = CALMEVIA.CIDE.SaveScript(enumVBAScriptType.enumStrategyFunction, sStrategyName, sScriptName, "Return " & msPositionLong, True)
        End If
        If msPositionShort.Trim.Length > 0 Then
            sScriptName = sVBARootName & "PositionShort"
            sResult = CALMEVIA.CIDE.SaveScript(enumVBAScriptType.enumStrategyFunction, sStrategyName, sScriptName, "Return " & msPositionShort, True)
        End If
        Call CALMEVIA.CIDE.GetInstance.Compile(enuVBACompileProject.enuStrategy, sStrategyName, False, False, False, False, Nothing, sError)
        If sError Is Nothing = True OrElse sError.Length = 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Runs UpdateVersion, then migrates stored data when the ini version differs from VERSION. A
    ''' "2005 R1" block without a _Data table is only stamped current. Otherwise the migrations run
    ''' in ascending order, each followed by writing sVersion back, so if a step advances sVersion
    ''' the next test matches in the same call. A version matching none of the listed strings passes
    ''' through unchanged.
    ''' </summary>
    Private Sub CheckVersion(oIni As CIni, oConn As CADOConnection)
        Dim sVersion As String

        Call UpdateVersion(oIni)

        sVersion = oIni.LoadData("General", "StrategyVersion", "")
        If StrComp(sVersion, VERSION, CompareMethod.Text) = 0 Then
            ' All good, same version
        Else
            If StrComp(sVersion, "2005 R1", CompareMethod.Text) = 0 Then
                If oConn.TableExists(msUniqueID & "_Data") = True Then
                    Call moTradePlanBlock.UpdateTo2010PR3G(oConn, msUniqueID, sVersion)
                    Call oIni.SaveData("General", "StrategyVersion", sVersion)
                Else
                    Call oIni.SaveData("General", "StrategyVersion", VERSION)
                    Exit Sub
                End If
            End If

            If StrComp(sVersion, "2010 PR3G", CompareMethod.Text) = 0 Then
                Call moTradePlanBlock.UpdateTo2010PR3H(oConn, msUniqueID, sVersion)
                Call oIni.SaveData("General", "StrategyVersion", sVersion)
            End If

            If StrComp(sVersion, "2010 PR3H", CompareMethod.Text) = 0 Then
                Call moTradePlanBlock.UpdateTo2010PR3I(oConn, msUniqueID, sVersion)
                Call oIni.SaveData("General", "StrategyVersion", sVersion)
            End If

            If StrComp(sVersion, "2010 PR3I", CompareMethod.Text) = 0 Then
                Call moTradePlanBlock.UpdateTo2010PR3K(oConn, msUniqueID, sVersion)
                Call oIni.SaveData("General", "StrategyVersion", sVersion)
            End If

            If StrComp(sVersion, "2010 PR3K", CompareMethod.Text) = 0 Then
                Call moTradePlanBlock.UpdateTo2010PR3L(oConn, msUniqueID, sVersion)
                Call oIni.SaveData("General", "StrategyVersion", sVersion)
            End If

            If StrComp(sVersion, "2010 PR3L", CompareMethod.Text) = 0 Then
                Call moTradePlanBlock.UpdateTo2011PR3L(oConn, msUniqueID, sVersion)
                Call oIni.SaveData("General", "StrategyVersion", sVersion)
            End If

            If StrComp(sVersion, "2011 PR3L", CompareMethod.Text) = 0 Then
                Call moTradePlanBlock.UpdateTo2011PR3X(oConn, msUniqueID, sVersion)
                Call oIni.SaveData("General", "StrategyVersion", sVersion)
            End If

            If StrComp(sVersion, "2011 PR3X", CompareMethod.Text) = 0 Then
                Call moTradePlanBlock.UpdateTo2013PR2G(oConn, msUniqueID, sVersion)
                Call oIni.SaveData("General", "StrategyVersion", sVersion)
            End If

        End If

    End Sub

#End Region

End Class
#End Region
