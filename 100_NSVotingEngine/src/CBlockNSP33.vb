' Wraps a proprietary NSP-33 strategy as a voting block whose one user setting is an NSP filter
' flag. LoadSettings reads the flag from the strategy INI and picks one of two support files by
' that flag. If the chosen file is absent it marks the block disabled; otherwise it loads the
' inner strategy that the base class holds. Analyze forwards to the base only when the user is
' authorized and the block is enabled. The flag is also serialized, saved back to the INI and used
' to choose the compiled module name.
Imports CallaRo
Imports PelviLix
Imports CallaRo.modLocalize

<Serializable()> _
Public Class CBlockNSP33
    Inherits CBlockNSPBase
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' True selects the plain support file and module, False the ' ARM' variants; LoadSettings
    ''' defaults it to True when the INI has no value.
    ''' </summary>
    Private mbNSPFilter As Boolean
    ''' <summary>
    ''' Set by LoadSettings from whether the support file exists; it is not serialized, so a
    ''' deserialized block counts as enabled until LoadSettings runs.
    ''' </summary>
    Private mbDisabled As Boolean

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)
        MyBase.New(oData, oContext)

        ' Reads back the key written by GetObjectData; a stream without that key makes GetBoolean
        ' throw.
        mbNSPFilter = oData.GetBoolean("mbNSPFilter")
    End Sub
#End Region

    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Shadows Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        MyBase.GetObjectData(oData, oContext)
        oData.AddValue("mbNSPFilter", mbNSPFilter)
    End Sub

#Region "Strategy Block Functions"
    Public Overrides Function Name() As String
        Name = "NSP-33"
    End Function

    Public Overrides Function Description() As String
        Description = "NSP-33"
    End Function

    Public Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String, oDB As dao.Database, oADOConn As OleDb.OleDbConnection)
        Dim sDB As String
        Dim oCIni As CIni

        ' Settings live in the section named by msUniqueID, the full type name set by the base
        ' constructor, so each block type has its own section.
        oCIni = New CIni(sStrategyPath, msUniqueID)
        mbNSPFilter = oCIni.LoadData("NSPFilter", "Value", True)
        oCIni.Dispose()

        ' The support file path is built under AppPath; its name ends in SP-33, then ' ARM' when
        ' the filter is off, then .otnsp.
        sDB = AppPath & "\" & "Data" & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZ", 2, 1) & "ase" & "\" & "_~"
        sDB = sDB & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZ", 14, 1)

        sDB = sDB & "SP-" & (33).ToString & CStr(IIf(mbNSPFilter, "", " ARM")) & ".otnsp"

        'Build the UniqueID as strategy path name + file name
        If oDB Is Nothing Or oADOConn Is Nothing Then
            ' With either database handle missing, the ID prefix comes from the strategy file
            ' name, e.g. a strategy file Trend.ini gives Trend^ followed by the type name.
            moStrategy.UniqueID = IO.Path.GetFileNameWithoutExtension(sStrategyPath) & "^" & msUniqueID
        Else
            ' With both handles present, the prefix comes from the DAO database's file name
            ' instead.
            moStrategy.UniqueID = IO.Path.GetFileNameWithoutExtension(oDB.Name) & "^" & msUniqueID
        End If

        ' A missing file disables the block: Analyze then does nothing and EditSettingsEx stops at
        ' the install message.
        mbDisabled = Not FileExists(sDB)

        If Not mbDisabled Then
            ' The inner strategy loads from the support file with a fixed password and no database
            ' handles; sStrategyPassWord, oDB and oADOConn are not passed on.
            moStrategy.LoadSettings(sDB, sProfilePath, sResultsPath, "<NSP-33 strategy password>", Nothing, Nothing)
        End If

        'This must be here, because child class sets internals of the parent which trigger these flags and they have to be all set to false at the end
        mbDirty = False
    End Sub

    Public Overrides Sub SaveSettings(sPath As String, bReSave As Boolean)
        Dim oCIni As PelviLix.CIni

        oCIni = New PelviLix.CIni(sPath, msUniqueID)
        ' Writes the same key and section that LoadSettings reads, so a saved False survives the
        ' True default.
        oCIni.SaveData("NSPFilter", "Value", mbNSPFilter)
        oCIni.Dispose()
    End Sub

    Friend Overrides Function CompileStrategy() As Boolean
        Dim sNewFile As String
        ' Module name for the compiler, e.g. _~NSP-33 with the filter on or _~NSP-33 ARM with it
        ' off; CompileNSPBlock throws rather than return False.
        sNewFile = "_~N" & "SP" & "-" & (33).ToString & CStr(IIf(mbNSPFilter, "", " ARM"))
        Return CompileNSPBlock(sNewFile)
    End Function

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)

        ' When the user is unauthorized or the block is disabled, nothing is written to oSignals
        ' and the score arrays are left as passed.
        If goSecurity.AuthorizedNSP33 AndAlso Not mbDisabled Then
            MyBase.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
        End If

    End Sub


    Public Overrides Function EditSettings(sProfileName As String, sStrategyPath As String, delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

        ' delAddBlock is ignored and Nothing goes in as the parameter delegate, so the Strategy
        ' Wizard check in EditSettingsEx never fires from here.
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)


    End Function

    Public Overrides Function EditSettingsEx(sProfileName As String, sPath As String, delAddParam As DelegateAddStrategyFinderParameter, delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim frmTmp As frmNSPFilter
        Dim bNSPFilter As Boolean

        If Not delAddParam Is Nothing Then
            MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment."), MsgBoxStyle.Information, TL("Strategy Wizard"))
            Return False
        End If

        If mbDisabled Then
            MsgBox(TL("The NSP-33 support file is missing.  Please run the installation."), MsgBoxStyle.Exclamation, "Not installed")
            Return False
        End If

        If goSecurity.AuthorizedNSP33 = False Then
            MsgBox(TL("You are not authorized to use NSP-33."), MsgBoxStyle.Exclamation, "Not Authorized")
            Return False
        End If

        ' Editing also needs at least one of the three ARM2 authorizations; NSP-33 authorization
        ' alone only lets the block run.
        If Not (goSecurity.AuthorizedARM2Stocks Or goSecurity.AuthorizedARM2Futures Or goSecurity.AuthorizedARM2Funds) Then
            MsgBox(TL("NSP-33 is a proprietary block. You cannot edit settings."), MsgBoxStyle.Exclamation, "Can't edit")
            Return False
        End If


        ' Keeps the old value so the dirty flag below reflects only a real change.
        bNSPFilter = mbNSPFilter
        frmTmp = New frmNSPFilter
        frmTmp.BlockReadOnly = BlockReadOnly
        frmTmp.Initialize(mbNSPFilter, False)
        If frmTmp.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            'Save the data
            frmTmp.GetValues(mbNSPFilter)
            ' Dirty only when the value changed, e.g. True to False gives (True = False) = False,
            ' which is True; cancelling the dialog leaves mbDirty untouched.
            mbDirty = (bNSPFilter = mbNSPFilter) = False
        End If
        frmTmp.Dispose()

    End Function

#End Region


End Class
