' A voting block that wraps a fixed NSP-31 strategy: it loads that strategy from a support file
' installed beside the application instead of from the user's strategy, and records whether the
' file was found. Analysis runs through the base class only when the file exists and goSecurity
' authorizes NSP-31. Editing never opens an editor; it only explains why the settings cannot be
' changed. Serialization is passed to the base class, and mbDisabled is worked out again on each
' LoadSettings.
Imports System.IO
Imports System.Runtime.Serialization
Imports CallaRo
Imports BraveLor
Imports NSEditor

<Serializable()> _
Public Class CBlockNSP
    Inherits CBlockNSPBase
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Set by LoadSettings when the support file is absent; it blocks both analysis and editing.
    ''' </summary>
    Private mbDisabled As Boolean

    '**************************************************************************************************************
    '* Constructor used to create the block
    '**************************************************************************************************************
    Public Sub New()
        MyBase.New()
    End Sub
    '**************************************************************************************************************
    '* Constructor used to load the block from saved data
    '**************************************************************************************************************
    Public Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        MyBase.New(oData, oContext)
    End Sub

    '**************************************************************************************************************
    '* Get object data to save
    '**************************************************************************************************************
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext) Implements ISerializable.GetObjectData
        MyBase.GetObjectData(oData, oContext)
    End Sub

    '**************************************************************************************************************
    '* Function used to determine the name of the block
    '**************************************************************************************************************
    Public Overrides Function Name() As String
        Name = "NSP"
    End Function
    '**************************************************************************************************************
    '* Function used to determine the description of the block
    '**************************************************************************************************************
    Public Overrides Function Description() As String
        Description = "NSP-31"
    End Function
    '**************************************************************************************************************
    '* Function used to load the settings of the block
    '**************************************************************************************************************
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        Dim sFile As String

        ' Mid takes the second letter, "B", so the folder is AppPath\DataBase and the full file is
        ' AppPath\DataBase\NSP-31.otnsp.
        sFile = PelviLix.modAppUtils.AppPath & "\Data" & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZ", 2, 1) & "ase\N"
        sFile = sFile & "SP-" & 31.ToString & ".otnsp"

        ' With either connection missing, the ID is based on the strategy file; a strategy path
        ' ending in Trend.ots gives "Trend^" followed by msUniqueID.
        If oDB Is Nothing Or oADOConn Is Nothing Then
            moStrategy.UniqueID = Path.GetFileNameWithoutExtension(sStrategyPath) & "^" & msUniqueID
        Else
            moStrategy.UniqueID = Path.GetFileNameWithoutExtension(oDB.Name) & "^" & msUniqueID
        End If

        mbDisabled = Not PelviLix.modAppUtils.FileExists(sFile)
        ' The embedded strategy is read from the support file, not from sStrategyPath, and
        ' receives no database connections.
        If mbDisabled = False Then moStrategy.LoadSettings(sFile, sProfilePath, sResultsPath, "STRATEGY_PASSWORD_PLACEHOLDER", Nothing, Nothing)

        ' Loading is not a user edit, so the block starts out unchanged.
        mbDirty = False
    End Sub
    '**************************************************************************************************************
    '* Function used to compile the strategy
    '**************************************************************************************************************
    Friend Overrides Function CompileStrategy() As Boolean
        Dim sBlockID As String

        ' The block ID comes out as "_~NSP-31" and is handed to CompileNSPBlock, whose result
        ' becomes this function's result.
        sBlockID = "_~N"
        sBlockID = sBlockID & "SP-" & 31.ToString
        CompileStrategy = CompileNSPBlock(sBlockID)
    End Function
    '**************************************************************************************************************
    '* Function used to analyze data
    '**************************************************************************************************************
    Public Overrides Sub Analyze(ByVal oDP As CallaRo.CNSDPBase, ByVal nPeriodicity As CallaRo.enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As CallaRo.TypeAnalyzeSettings, ByVal oSymbol As CallaRo.LandeBex, ByVal oResult As CallaRo.CVotingResultBase, ByRef oSignals As CallaRo.CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        ' When unauthorized or disabled, nothing is analyzed and the score arrays and signals stay
        ' as the caller passed them.
        If goSecurity.AuthorizedNSP31() = False OrElse mbDisabled = True Then Exit Sub
        MyBase.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CallaRo.CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        ' Passing Nothing for the parameter delegate means the Strategy Wizard branch in
        ' EditSettingsEx is always skipped from here.
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
    End Function

    '**************************************************************************************************************
    '* Function used to edit the settings of the block
    '**************************************************************************************************************
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As CallaRo.CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        ' Checked first, so a Strategy Wizard request is refused even if the support file is
        ' missing.
        If Not delAddParam Is Nothing Then
            MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment."), MsgBoxStyle.Information, TL("Strategy Wizard"))
            Exit Function
        End If

        ' No path in this function assigns a result, so it returns False in every case, after
        ' showing a message.
        If mbDisabled = True Then
            MsgBox(TL("The NSP-31 support file is missing.  Please run the installation."), MsgBoxStyle.Exclamation, "Not installed")
            Exit Function
        End If

        If goSecurity.AuthorizedNSP31() Then
            MsgBox(TL("NSP-31 is a proprietary block. You cannot edit settings."), MsgBoxStyle.Exclamation, "Can't edit")
        Else
            MsgBox(TL("You are not authorized to use NSP-31."), MsgBoxStyle.Exclamation, "Not Authorized")
        End If
    End Function

End Class
