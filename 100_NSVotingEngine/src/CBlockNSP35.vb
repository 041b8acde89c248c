' Wraps the proprietary NSP-35 strategy as a voting block with no user settings of its own.
' LoadSettings locates a fixed support file and marks the block disabled if the file is absent;
' otherwise it loads the inner strategy held by the base class. Analyze runs the base only for an
' authorized user with the file present. Nothing beyond the base data is serialized or saved, and
' editing only ever shows a message.
Imports CallaRo
Imports PelviLix
Imports CallaRo.modLocalize

<Serializable()> _
Public Class CBlockNSP35
    Inherits CBlockNSPBase
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Set by LoadSettings from whether the support file exists; it is not serialized, so it is
    ''' False after deserialization until LoadSettings runs.
    ''' </summary>
    Private mbDisabled As Boolean

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)
        ' No fields of its own to restore; the base constructor rebuilds the inner strategy.
        MyBase.New(oData, oContext)
    End Sub
#End Region

    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Shadows Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        ' Adds no values, matching the constructor above, which reads none.
        MyBase.GetObjectData(oData, oContext)

    End Sub

#Region "Strategy Block Functions"
    Public Overrides Function Name() As String
        Name = "NSP-35"
    End Function

    Public Overrides Function Description() As String
        Description = "NSP-35"
    End Function

    Public Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String, oDB As dao.Database, oADOConn As OleDb.OleDbConnection)
        Dim sPath As String

        ' There is no filter variant, so every strategy uses the same path: under AppPath, with a
        ' name ending SP-35.otnsp.
        sPath = AppPath & "\" & "Data" & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZ", 2, 1) & "ase" & "\" & "N"
        sPath = sPath & "SP" & "-" & (35).ToString & ".otnsp"

        'Build the UniqueID as strategy path name + file name
        If oDB Is Nothing Or oADOConn Is Nothing Then
            ' Either database handle being Nothing makes the strategy file name the ID prefix;
            ' with both present, the DAO database file name is used.
            moStrategy.UniqueID = IO.Path.GetFileNameWithoutExtension(sStrategyPath) & "^" & msUniqueID
        Else
            moStrategy.UniqueID = IO.Path.GetFileNameWithoutExtension(oDB.Name) & "^" & msUniqueID
        End If

        ' A missing file disables Analyze and makes EditSettingsEx stop at the install message.
        mbDisabled = Not FileExists(sPath)

        If Not mbDisabled Then
            ' Loads with a fixed password and no database handles; the caller's password and
            ' connections are not passed on.
            moStrategy.LoadSettings(sPath, sProfilePath, sResultsPath, "<NSP-35 strategy password>", Nothing, Nothing)
        End If

        'This must be here, because child class sets internals of the parent which trigger these flags and they have to be all set to false at the end
        mbDirty = False
    End Sub

    Friend Overrides Function CompileStrategy() As Boolean
        Dim sNewFile As String
        ' The compiled module name is _~NSP-35 whatever the settings, since the block has none.
        sNewFile = "_~N" & "SP" & "-" & (35).ToString
        Return CompileNSPBlock(sNewFile)
    End Function

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)

        ' Skipped entirely when the user is unauthorized or the block is disabled, leaving
        ' oSignals and the score arrays untouched.
        If goSecurity.AuthorizedNSP35 AndAlso Not mbDisabled Then
            MyBase.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
        End If

    End Sub


    Public Overrides Function EditSettings(sProfileName As String, sStrategyPath As String, delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

        ' delAddBlock is ignored and the parameter delegate is Nothing, so only the install and
        ' authorization checks below apply.
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)


    End Function

    Public Overrides Function EditSettingsEx(sProfileName As String, sPath As String, delAddParam As DelegateAddStrategyFinderParameter, delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

        If Not delAddParam Is Nothing Then
            MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment."), MsgBoxStyle.Information, TL("Strategy Wizard"))
            Return False
        End If

        If mbDisabled Then
            MsgBox(TL("The NSP-35 support file is missing.  Please run the installation."), MsgBoxStyle.Exclamation, "Not installed")
            Return False
        End If

        ' Every path ends with False: an authorized user only gets an explanation that the block
        ' can't be edited, and no form is shown.
        If goSecurity.AuthorizedNSP35 = False Then
            MsgBox(TL("You are not authorized to use NSP-35."), MsgBoxStyle.Exclamation, "Not Authorized")
            Return False
        Else
            MsgBox(TL("NSP-35 is a proprietary block. You cannot edit settings."), MsgBoxStyle.Exclamation, "Can't edit")
        End If

    End Function

#End Region


End Class
