' Wraps the proprietary NSP-41 strategy as a voting block with one setting: whether short signals
' are allowed. LoadSettings reads that flag from the strategy INI and locates the fixed support
' file; it disables the block if the file is missing and otherwise loads the inner strategy held
' by the base. Analyze runs the base and, when shorts are off, rewrites the base's vote line to
' keep only buy signals, using fresh score arrays. The flag is serialized, saved back to the INI
' and edited through the same filter form NSP-33 uses.
Imports CallaRo
Imports PelviLix
Imports CallaRo.modLocalize

<Serializable()> _
Public Class CBlockNSP41
    Inherits CBlockNSPBase
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' True keeps the base's vote line as it is; False makes Analyze strip it down to buy signals.
    ''' LoadSettings defaults it to True when the INI has no value.
    ''' </summary>
    Private mbAllowShorts As Boolean
    ''' <summary>
    ''' Set by LoadSettings from whether the support file exists; not serialized.
    ''' </summary>
    Private mbDisabled As Boolean

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)
        MyBase.New(oData, oContext)

        ' Must match the key GetObjectData writes; a missing entry makes GetBoolean throw.
        mbAllowShorts = oData.GetBoolean("mbAllowShorts")
    End Sub
#End Region

    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Shadows Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        MyBase.GetObjectData(oData, oContext)
        oData.AddValue("mbAllowShorts", mbAllowShorts)
    End Sub

#Region "Strategy Block Functions"
    Public Overrides Function Name() As String
        Name = "NSP-41"
    End Function

    Public Overrides Function Description() As String
        Description = "NSP-41"
    End Function

    Public Overrides Sub LoadSettings(sStrategyPath As String, sProfilePath As String, sResultsPath As String, sStrategyPassWord As String, oDB As dao.Database, oADOConn As OleDb.OleDbConnection)
        Dim sPath As String
        Dim oCIni As CIni

        oCIni = New CIni(sStrategyPath, msUniqueID)
        ' Read from the section named by msUniqueID, the full type name set in the base
        ' constructor.
        mbAllowShorts = oCIni.LoadData("AllowShorts", "Value", True)
        oCIni.Dispose()

        sPath = AppPath & "\" & "Data" & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZ", 2, 1) & "ase" & "\" & "N"
        ' The path does not depend on the flag: shorts are removed afterwards in Analyze, not
        ' through a separate file.
        sPath = sPath & "SP" & "-" & (41).ToString & ".otnsp"

        'Build the UniqueID as strategy path name + file name
        If oDB Is Nothing Or oADOConn Is Nothing Then
            moStrategy.UniqueID = IO.Path.GetFileNameWithoutExtension(sStrategyPath) & "^" & msUniqueID
        Else
            moStrategy.UniqueID = IO.Path.GetFileNameWithoutExtension(oDB.Name) & "^" & msUniqueID
        End If

        mbDisabled = Not FileExists(sPath)

        If Not mbDisabled Then
            ' Fixed password and no database handles; the caller's password and connections are
            ' not used.
            moStrategy.LoadSettings(sPath, sProfilePath, sResultsPath, "<NSP-41 strategy password>", Nothing, Nothing)
        End If

        'This must be here, because child class sets internals of the parent which trigger these flags and they have to be all set to false at the end
        mbDirty = False
    End Sub


    Public Overrides Sub SaveSettings(sPath As String, bReSave As Boolean)
        Dim oCIni As PelviLix.CIni

        oCIni = New PelviLix.CIni(sPath, msUniqueID)
        ' Same key and section that LoadSettings reads, so a saved False overrides the True
        ' default.
        oCIni.SaveData("AllowShorts", "Value", mbAllowShorts)
        oCIni.Dispose()
    End Sub

    Friend Overrides Function CompileStrategy() As Boolean
        Dim sNewFile As String
        sNewFile = "_~N" & "SP" & "-" & (41).ToString
        Return CompileNSPBlock(sNewFile)
    End Function

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As LandeBex, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim n As Integer, nSignals As Integer
        Dim anSignalType() As Integer, alSignals() As Integer
        Dim anAS() As Integer, alAS() As Integer

        If goSecurity.AuthorizedNSP41 AndAlso Not mbDisabled Then
            ' The caller's score arrays are passed through to the base, which fills them. When
            ' shorts are not allowed they are rebuilt below.
            MyBase.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
            If Not mbAllowShorts Then
                ' Fresh zeroed arrays replace the ones the base filled, and the caller receives
                ' them through ByRef. The size is nStartRec + nNumRec, e.g. 100 and 50 give
                ' indices 0 to 149.
                anScoreLong = New Short((nStartRec + nNumRec - 1)) {}
                anScoreShort = New Short((nStartRec + nNumRec - 1)) {}
                ' Reads back the vote line the base just wrote into oSignals, getting signal types
                ' and record positions, and passes in the new score arrays.
                oSignals.VotedSignals(nPeriodicity, nCompression, anSignalType, alSignals, Nothing, anScoreLong, anScoreShort)
                ' Writes a vote line with zero signals and no arrays, so if no buy signal is found
                ' below, the block ends with an empty vote line.
                oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                For n = 0 To anSignalType.Length - 1
                    'Add only buy signals
                    If anSignalType(n) = 1 Then
                        ' Each kept signal's record goes to AddSignal together with anAS, alAS and
                        ' nSignals, which start as Nothing and zero.
                        AddSignal(alSignals(n), True, anAS, alAS, nSignals)
                    End If
                Next
                ' alAS stays Nothing when there were no buy signals, keeping the empty vote line
                ' from above; otherwise its length gives the signal count.
                If Not alAS Is Nothing Then
                    oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, alAS.Length, anAS, alAS, Nothing, anScoreLong, anScoreShort)
                End If
            End If
        End If

    End Sub

    Public Overrides Function EditSettings(sProfileName As String, sStrategyPath As String, delAddBlock As DelegateAddStrategyMakerBlock) As Boolean

        ' delAddBlock is ignored and the parameter delegate is Nothing, so the Strategy Wizard
        ' message never appears from here.
        Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)

    End Function

    Public Overrides Function EditSettingsEx(sProfileName As String, sPath As String, delAddParam As DelegateAddStrategyFinderParameter, delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim frmTmp As frmNSPFilter
        Dim bValue As Boolean

        If Not delAddParam Is Nothing Then
            MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment."), MsgBoxStyle.Information, TL("Strategy Wizard"))
            Return False
        End If

        If mbDisabled Then
            MsgBox(TL("The NSP-41 support file is missing.  Please run the installation."), MsgBoxStyle.Exclamation, "Not installed")
            Return False
        End If

        If goSecurity.AuthorizedNSP41 = False Then
            MsgBox(TL("You are not authorized to use NSP-41."), MsgBoxStyle.Exclamation, "Not Authorized")
            Return False
        End If


        ' Keeps the old value so the dirty flag below marks only a real change.
        bValue = mbAllowShorts
        frmTmp = New frmNSPFilter
        frmTmp.BlockReadOnly = BlockReadOnly
        ' Same form as NSP-33, but here it is given the shorts flag as the value and True as the
        ' second argument.
        frmTmp.Initialize(mbAllowShorts, True)
        If frmTmp.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            'Save the data
            frmTmp.GetValues(mbAllowShorts)
            ' Dirty only when the value changed, e.g. True to False gives (True = False) = False,
            ' which is True; cancelling the dialog leaves mbDirty untouched.
            mbDirty = (bValue = mbAllowShorts) = False
        End If
        frmTmp.Dispose()

    End Function

#End Region


End Class
