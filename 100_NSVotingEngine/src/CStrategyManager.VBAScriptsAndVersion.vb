Imports CallaRo
Imports CallaRo.modLocalize
Imports PelviLix

Imports System.IO
Imports System.Windows.Forms
Imports PelviLix.modAppUtils
Imports PelviLix.modDBUtils
Imports CallaRo.CAsyncLoop


Partial Public Class CStrategyManager
    Inherits CallaRo.CStrategyBlockBase

    Implements IStrategyManager

#Region "Declarations and Properties"
    'private to us

#End Region

    Public Delegate Sub BestStrategyChangedEventHandler()
    Public Delegate Sub StrategyAddedEventHandler(ByVal sStrategy As String)
    Public Delegate Sub StrategyRemovedEventHandler(ByVal sStrategy As String)

    Private Structure TypeStrategyRun
        Public moStrategy As CStrategyBlockBase
        Public moSignals As CVotingSignalsBase
    End Structure

    'Gui friendly strategy settings
    Public ReadOnly Property NumPeriods As Integer Implements PelviLix.IStrategyManager.NumPeriods
        Get
            ' This is the number of entries in the periods collection, keyed by period name.
            NumPeriods = mcolPeriods.Count
        End Get
    End Property


    Public Function GetBlockSymbols(ByRef atSymbols() As tSymbol) As Integer
        ' No copy is made: atSymbols refers to the same array as matSymbols, so writing
        ' through it changes the block's symbols.
        atSymbols = matSymbols
        ' The count comes from mnNumSymbols, not from the array length.
        GetBlockSymbols = mnNumSymbols
    End Function
    '===================================================================================================================================================================
    '===================================================================================================================================================================
    'Standard Settings Save Scripts
    '===================================================================================================================================================================
    '===================================================================================================================================================================
    ' In this section you should put all the functions that are needed
    ' in order to save the run time settings of the modules. All these functions
    ' are overrides of the settings in the CStrategyBlockBase.
    '
    'NOTE: 1 - If the module does not have any settings that can be changed in runtime you can delete this section
    '       2 - If the module has 'Sub modules' (module that are encapsulate in this module and that have settings that
    '           can be changed in runtime) then you should save their setting as well.

    'Please make sure that any SaveSettings() - LoadSettings refers to an ini file Stored under the 
    'User  - Strategies directory with the user supplied Strategy name  plus an .ini extension
    '

    ' Get VBAScriptNotifyName - gets the name to be notified about if a script has been changed:
    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Return Name
        End Get
    End Property

    ' Get VBAScriptNotifyPriority - gets the priority for notification:
    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            ' The manager asks for low priority when script notices are sent out.
            Return enumNotifyPriority.NP_LOW
        End Get
    End Property

    ' VBAScriptDeleted - this function is called whenever a script of interest is DELETED:
    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
        ' With no profile path the delete is ignored by every block and strategy, and nothing
        ' is saved.
        If msProfilePath = vbNullString OrElse msProfilePath.Length = 0 Then Exit Sub

        ' The flag is read before the voting and ranking blocks run, so the manager saves only
        ' when those calls turn it from clean to dirty; if it was already dirty, nothing is
        ' saved here.
        Dim bDirtyFlag As Boolean = Dirty

        ' call all sub-modules (strategy blocks):
        moVote.VBAScriptDeleted(nType, sProgID)
        moRanking.VBAScriptDeleted(nType, sProgID)

        ' if dirty is a settings flag that indicates whether the manager requires saving:
        If bDirtyFlag = False And Dirty = True Then
            SaveSettings(msProfilePath, False)
        End If

        Dim oStrategy As CStrategyBlockBase
        Dim sStrategy As String
        Dim nStrategy As Integer

        ' iterate all strategies, and call them as well:
        For nStrategy = 0 To mcolStrategies.Count - 1
            ' SortedList index order is key order, so strategies are notified and saved in
            ' sorted path order.
            oStrategy = CType(mcolStrategies.GetByIndex(nStrategy), CStrategyBlockBase)

            oStrategy.VBAScriptDeleted(nType, sProgID)

            ' Unlike the manager, a strategy is saved whenever it is dirty after the call,
            ' even if it was dirty before.
            If oStrategy.Dirty = True Then
                ' get strategy name:
                sStrategy = CStr(mcolStrategies.GetKey(nStrategy))

                ' The collection key is passed as the save location, so the key must be the
                ' strategy's settings path.
                oStrategy.SaveSettings(sStrategy, False)
            End If
        Next nStrategy
    End Sub

    ' VBAScriptChanged - this function is called whenever a script of interest is CHANGED:
    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
        ' With no profile path nothing is forwarded: the voting block, ranking block and
        ' strategies are not notified and nothing is saved.
        If msProfilePath = vbNullString OrElse msProfilePath.Length = 0 Then Exit Sub

        Dim bDirtyFlag As Boolean = Dirty

        ' call all sub-modules (strategy blocks):
        moVote.VBAScriptChanged(anType, asProgID)
        ' The ranking block is notified after the voting block, and both before any strategy.
        moRanking.VBAScriptChanged(anType, asProgID)

        If bDirtyFlag = False And Dirty = True Then
            SaveSettings(msProfilePath, False)
        End If


        Dim oStrategy As CStrategyBlockBase
        Dim sStrategy As String
        Dim nStrategy As Integer

        ' iterate all strategies, and call them as well:
        For nStrategy = 0 To mcolStrategies.Count - 1
            oStrategy = CType(mcolStrategies.GetByIndex(nStrategy), CStrategyBlockBase)

            ' The arrays are passed ByRef, so if an earlier callee reassigns them, the ranking
            ' block and each later strategy see the new arrays.
            oStrategy.VBAScriptChanged(anType, asProgID)

            If oStrategy.Dirty = True Then
                ' get strategy name:
                sStrategy = CStr(mcolStrategies.GetKey(nStrategy))

                oStrategy.SaveSettings(sStrategy, False)
            End If
        Next nStrategy

    End Sub

    ' VBAScriptChangedFinalCall - this function is called when we are done cycling
    ' through all of a files' scripts only when a script of interest is CHANGED
    '
    ' NOTE:  You are given one last oportunity to do any post cleanup code after
    '        finishing handling each new or modified script - or handling all deleted
    '        scripts
    Public Overrides Sub VBAScriptChangedFinalCall()
        ' The same gate and clean-to-dirty save rule as the change and delete handlers apply
        ' here.
        If msProfilePath = vbNullString OrElse msProfilePath.Length = 0 Then Exit Sub
        Dim bDirtyFlag As Boolean = Dirty

        ' call all sub-modules (strategy blocks):
        moVote.VBAScriptChangedFinalCall()
        moRanking.VBAScriptChangedFinalCall()

        If bDirtyFlag = False And Dirty = True Then
            SaveSettings(msProfilePath, False)
        End If

        Dim oStrategy As CStrategyBlockBase
        Dim sStrategy As String
        Dim nStrategy As Integer

        ' iterate all strategies, and call them as well:
        For nStrategy = 0 To mcolStrategies.Count - 1
            oStrategy = CType(mcolStrategies.GetByIndex(nStrategy), CStrategyBlockBase)

            oStrategy.VBAScriptChangedFinalCall()

            ' A strategy is saved whenever it is dirty after the final call, as in the other
            ' handlers.
            If oStrategy.Dirty = True Then
                ' get strategy name:
                sStrategy = CStr(mcolStrategies.GetKey(nStrategy))

                oStrategy.SaveSettings(sStrategy, False)
            End If
        Next nStrategy

    End Sub

    Private Sub CheckVersion(ByVal oIni As CIni)
        ' A missing Version key gives "", which is treated as a file that has never been
        ' converted. Any non-empty value is left untouched.
        Dim sVersion As String = oIni.LoadData("Version", "Number", "")
        Dim bVersionChanged As Boolean
        If sVersion = "" Then
            ConvertSettingsVersionNoneToOT2008PR2E(oIni)
            sVersion = "OT2008 PR2E"
            bVersionChanged = True
        End If

        ' The version is written only after a conversion, so the conversion runs once per
        ' file.
        If bVersionChanged = True Then
            oIni.SaveData("Version", "Number", sVersion)
        End If
    End Sub
    '----------------------------------------------------------------------------
    'ConvertSettingsVersionNoneToOT2008PR2E
    'converts to this from default version
    'modifies settings to be native for version OT2008 PR2.6E
    '----------------------------------------------------------------------------
    Private Sub ConvertSettingsVersionNoneToOT2008PR2E(ByVal oIni As CIni)
        Dim eFilterMethod As CBlockVoting.enuVoteMethod
        ' A missing FilterMethod key is read as 0. Any method other than enuBestRank gets
        ' RateSystemsBy set to 5.
        eFilterMethod = CType(oIni.LoadData("General", "FilterMethod", 0), CBlockVoting.enuVoteMethod)
        'first set the general ranking method as the earlier default
        If eFilterMethod <> CBlockVoting.enuVoteMethod.enuBestRank Then
            'it was other than the new default, so set it as such
            oIni.SaveData("General", "RateSystemsBy", 5)
        End If
    End Sub

    ' checks if the strategy contains requirements that can't be translated to the server so will not run or break
    ' assumes the strategy file has already been saved
    Friend Function CheckServerStrategyRequirements(ByVal sStrategyName As String, _
                    ByVal sSymbolsUsedInBlocks As System.Text.StringBuilder, _
                    ByRef bOptimized As Boolean, _
                    ByRef bMechanicalExits As Boolean, _
                    ByRef bUsesOptions As Boolean, _
                    ByRef bNoTradePlanBlock As Boolean, _
                    ByRef bHasOrdersNotSupported As Boolean, _
                    ByRef bUsesTimeframesConfirmation As Boolean, _
                    ByRef bUsesPartialExits As Boolean) As Boolean

        ' check to make sure the strategy isn't optimized, uses a trade orders block instead of a strategy block, and isn't options
        Dim sMsg As String
        Dim sStrategyPath As String

        ' This must match the path GetNewPath builds for the same name.
        sStrategyPath = UserAppPath & _
                         "\Strategies\" & _
                         sStrategyName & _
                         ".ots"

        Dim oStrategy As CStrategyMain = CType(GetStrategy(sStrategyPath), CStrategyMain)

        ' The shared check sets the ByRef flags, and the messages below are built only from
        ' those flags.
        If CStrategyMain.CheckServerStrategyRequirements(oStrategy.VotingTree, _
                 sSymbolsUsedInBlocks, _
                 bOptimized, _
                 bMechanicalExits, _
                 bUsesOptions, _
                 bNoTradePlanBlock, _
                 bHasOrdersNotSupported, _
                 bUsesTimeframesConfirmation, _
                 bUsesPartialExits) = False Then

            ' Each flag that is set adds one line to the list of conditions shown to the user.
            If bOptimized = True Then
                sMsg &= "- be a mechanical strategy, so no optimization of any kind." & vbNewLine
            End If

            If bNoTradePlanBlock = True Then
                sMsg &= "- contain a trade plan block instead of an orders block." & vbNewLine
            End If

            If bUsesOptions = True Then
                sMsg &= "- not be using an options trade plan." & vbNewLine
            End If

            If bHasOrdersNotSupported = True Then
                sMsg &= "- only use these order types: market & market-on-open." & vbNewLine
            End If

            If bUsesPartialExits = True Then
                sMsg &= "- not be using partial exits." & vbNewLine
            End If

            If bUsesTimeframesConfirmation = True Then
                sMsg &= "- not contain any timeframe confirmation (Current+1, Current-1, etc)." & vbNewLine
            End If

            ' if we don't have the runner disable parms then don't let them 
            ' upload a strategy to the server that doesn't meet the requirements
            If goSecurity.AuthorizedDalrizaInternal AndAlso CIni.LoadStringBooleanFromIni(UserAppPath & "\ServerRouting.ini", "StrategyRunner", "DisableStrategyRequirements", False) Then
                ' See if the want to upload anyway for testing purposes
                If MessageBox.Show(TL("The strategy %1 doesn’t meet the following conditions - it must:", sStrategyName) & _
                        vbNewLine & sMsg & _
                        vbNewLine & TL("Are you sure you want to continue?"), _
                        TL("Strategy Doesn't Meet Conditions"), _
                        MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
                    ' press ahead here
                Else
                    ' return
                    Return False
                End If
            Else
                ' cannot upload.
                MessageBox.Show(TL("The strategy %1 doesn’t meet the following requirements necessary to be uploaded to the server. It must:", sStrategyName) & _
                        vbNewLine & vbNewLine & sMsg, _
                         TL("Strategy Doesn't Meet the Requirements"), _
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)

                ' return
                Return False
            End If
        End If

        ' Check GA 
        Dim aoBlocks As List(Of CBlockGASignals)
        ' This point is reached when the base check passed or when the override prompt was
        ' answered Yes. The GA, scoring and consensus checks still apply either way.
        If CStrategyMain.GetGASignalsBlocks(oStrategy.VotingTree, aoBlocks) > 0 Then
            For Each oBlock In aoBlocks
                ' For dynamic GA blocks only the Stop Manually setting is checked. Training
                ' state is checked only for non-dynamic blocks.
                If oBlock.GADynamic Then
                    ' The first failing block ends the check, so only one GA message is ever
                    ' shown.
                    If oBlock.GAStopManually Then
                        MessageBox.Show(TL("The strategy %1 has a GA block and may not be uploaded if the convergence setting is set to ""Stop Manually.""", sStrategyName), _
                             TL("GA Strategy Doesn't Meet the Requirements"), _
                             MessageBoxButtons.OK, MessageBoxIcon.Warning)

                        ' return
                        Return False
                    End If
                Else
                    If oBlock.Trainable <> TrainingState.Trained Then
                        MessageBox.Show(TL("The strategy %1 has a GA block and may not be uploaded unless it has been trained first.", sStrategyName), _
                         TL("Strategy Doesn't Meet the Requirements"), _
                         MessageBoxButtons.OK, MessageBoxIcon.Warning)

                        ' return
                        Return False
                    End If
                End If

            Next
        End If

        ' Check NSNeural 
        Dim oScoringBlock As CBlockScoring
        ' Only the single block returned by GetScoringBlock is checked.
        oScoringBlock = CStrategyMain.GetScoringBlock(oStrategy.VotingTree)
        If oScoringBlock IsNot Nothing Then
            If oScoringBlock.Trainable <> TrainingState.Trained Then
                MessageBox.Show(TL("Strategy %1 has a NN Score block may not be uploaded unless it has been trained first.", sStrategyName), _
                 TL("Strategy Doesn't Meet the Requirements"), _
                 MessageBoxButtons.OK, MessageBoxIcon.Warning)

                ' return
                Return False
            End If
        End If

        ' Check consensus 
        Dim oConsensusBlock As CBlockConsensus
        oConsensusBlock = CStrategyMain.GetConsensusBlock(oStrategy.VotingTree)
        If oConsensusBlock IsNot Nothing Then
            If oConsensusBlock.Trainable <> TrainingState.Trained Then
                MessageBox.Show(TL("Strategy %1 as a Consensus block may not be uploaded unless it has been trained first.", sStrategyName), _
                 TL("Strategy Doesn't Meet the Requirements"), _
                 MessageBoxButtons.OK, MessageBoxIcon.Warning)

                ' return
                Return False
            End If
        End If

        ' True means every check passed or the user chose to continue past the base
        ' requirements.
        Return True

    End Function

    Friend Sub UploadProfileToOmniVest(ByVal sApplication As String, ByVal sMethodName As String, ByVal listStrategies As List(Of String), ByVal oParentForm As Form, ByVal sSymbolsUsedInBlocks As System.Text.StringBuilder)
    End Sub

    ''' <summary>
    ''' We know that test/runtime/debug scrtipts for a block are named with the name of the block as part of the script name.
    ''' So we can take the safe table name and search for it in the strategy scripts and delete if/when found
    ''' </summary>
    ''' <param name="sStrategy">Name of strategy to check</param>
    ''' <param name="sNameRoot">Safe table name (block name)</param>
    ''' <param name="colExceptFiles"></param>
    Friend Shared Sub DeleteScriptsOfThisBlock(ByVal sStrategy As String, ByVal sNameRoot As String, ByVal colExceptFiles As HashSet(Of String))
        'The exceptFiles allows caller to pass in a collection of scripts to not delete

        Dim sScripts() As String = CALMEVIA.CIDE.GetScriptFilesForProject(enuVBACompileProject.enuVBAScripts, sStrategy)
        Dim nJ As Integer
        Dim asArray() As String
        For nJ = 0 To sScripts.Length - 1
            asArray = Split(sScripts(nJ), "\")
            ' Only the file name after the last backslash is tested. Both sides are trimmed
            ' and case is ignored. The name must start with the root, because InStr must
            ' return 1: root "Trend" matches "trendTest.vb" but not "MyTrend.vb".
            If InStr(asArray(asArray.Length - 1).Trim, sNameRoot.Trim, CompareMethod.Text) = 1 Then
                ' Exceptions are matched against the full script path, not the bare file name.
                ' Passing Nothing deletes every match.
                If colExceptFiles Is Nothing OrElse colExceptFiles.Contains(sScripts(nJ)) = False Then
                    CALMEVIA.CIDE.DeleteScriptWithFullPath(sScripts(nJ))
                End If
            End If
        Next

    End Sub

    Public Shared Function GetNewPath(ByVal sStrategyIn As String, ByVal sReserved As String, ByRef sPath As String, ByRef sStrategyOut As String) As Boolean
        Dim sStrategy As String

        sStrategy = Trim(InputBox(TL("Enter the name for the strategy."), "Save As", sStrategyIn))

        ' Every Exit Function returns False. sStrategyOut and sPath may already hold values on
        ' a False return, so callers must check the result before using them.
        If Len(sStrategy) = 0 Then Exit Function
        ' The limit applies to the trimmed name: 35 characters is refused, 34 is accepted.
        If Len(sStrategy) > MAX_STRATEGY_LEN Then
            MsgBox(TL("'%1' is too long! maximum strategy name length is %2", sStrategy, MAX_STRATEGY_LEN), MsgBoxStyle.Exclamation, TL("Name too long"))
            Exit Function
        End If

        ' The fixed-up name must equal the typed name, so any character FileNameFixup changes
        ' rejects the entry instead of being silently replaced.
        sStrategyOut = FileNameFixup(sStrategy)
        If sStrategyOut <> sStrategy Then
            MsgBox(TL("'%1' is an invalid filename! Filenames cannot include the characters \/:?*""<>|", sStrategy), MsgBoxStyle.Exclamation, TL("Invalid filename"))
            Exit Function
        End If

        ' The same rule again for table-safe names: the name must survive both FileNameFixup
        ' and SafeTableName unchanged.
        sStrategyOut = SafeTableName(sStrategy)
        If sStrategyOut <> sStrategy Then
            MsgBox(TL("'%1' is an invalid name! Strategies cannot include the characters '""[]|`.!;", sStrategy), MsgBoxStyle.Exclamation, TL("Invalid filename"))
            Exit Function
        End If

        ' This must build the same path as CheckServerStrategyRequirements,
        ' UserAppPath\Strategies\<name>.ots.
        sPath = UserAppPath & "\Strategies\" & sStrategyOut & ".ots"
        ' This check runs before the reserved-name check, so a reserved name whose file
        ' already exists shows the duplicate message.
        If FileExists(sPath) Then
            MsgBox(TL("The strategy '%1' already exists!", sStrategyOut), MsgBoxStyle.Exclamation, TL("Duplicate strategy name"))
            Exit Function
        End If

        ' The reserved name is compared without regard to case.
        If StrComp(sStrategyOut, sReserved, CompareMethod.Text) = 0 Then
            MsgBox(TL("The name '%1' is reserved and cannot be used as a strategy name!", sReserved), MsgBoxStyle.Exclamation, TL("Invalid strategy name"))
            Exit Function
        End If

        GetNewPath = True
    End Function
    Private Class CCachedStrategyInfo
        Public StrategyFileDate As Date
        Public Property StrategyRecord As TypeStrategyRecord
    End Class
End Class
