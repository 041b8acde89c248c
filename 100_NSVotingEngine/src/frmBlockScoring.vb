' A form that edits a neural-network scoring block: inputs in ctlAIEditor1, targets in
' ctlAITarget1 and network parameters in ctlNNSettings1. Initialize must run first. It stores the
' database path, the block ID, both network objects and the add-parameter delegate, fills the
' three controls, and checks the Jet database for saved networks to decide which buttons to show.
' On OK, edits that changed the block delete the stored results and compact the database, and
' NNReset then reports this. The caller reads the edited state back through GetValues. Reset
' deletes the trained networks directly, and Duplicate copies the long-side tables to short-side
' names.
Imports CallaRo
Imports NSNeuralNetworkSolver
Imports NSNeuralNetworkSolver.CNeuralNetwork

Friend Class frmBlockScoring
    Inherits CallaRo.frmBase

    ''' <summary>
    ''' Database file path. It is the Data Source of every connection, and its bare file name is
    ''' passed to the input and target editors.
    ''' </summary>
    Private msPath As String
    ''' <summary>
    ''' Block identifier. It keys DeleteResults and CheckNetworkExistance and prefixes the table
    ''' names used by Duplicate, such as msUniqueID &amp; "_Grid-L".
    ''' </summary>
    Private msUniqueID As String
    Private msVBABaseName As String
    ''' <summary>
    ''' Set when an input is added, merged with the target and settings controls' Dirty flags on OK,
    ''' and cleared at the end of Initialize.
    ''' </summary>
    Private mbDirty As Boolean
    ''' <summary>
    ''' The caller's network objects, handed to ctlNNSettings1 unchanged. Reset and input changes
    ''' act on these same objects.
    ''' </summary>
    Private moLongNN As CNeuralNetwork
    Private moShortNN As CNeuralNetwork
    ''' <summary>
    ''' Filled ByRef by CheckNetworkExistance and refreshed after Reset. Together with mbShort it
    ''' decides whether OK asks before deleting and whether Reset stays visible.
    ''' </summary>
    Private mbLong As Boolean
    Private mbShort As Boolean
    ''' <summary>
    ''' Read by callers through NNReset. Initialize sets it False, and it becomes True once OK or
    ''' Reset deletes stored results.
    ''' </summary>
    Private mbNNReset As Boolean
    ''' <summary>
    ''' Initialize copies the caller's bShowLong into this field and copies bResearch into
    ''' mbExtraTargets.
    ''' </summary>
    Private mbShowLong As Boolean
    Private mbInitialized As Boolean
    Private mbExtraTargets As Boolean
    ''' <summary>
    ''' When set, the form is in parameter mode: OK becomes Close, Cancel is hidden, Reset is
    ''' disabled and retraining is forced on.
    ''' </summary>
    Private mdelAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter

    ''' <summary>
    ''' Declared WithEvents so that tdbAIEditor_AddNewInput can handle the editor's AddNewInput
    ''' event.
    ''' </summary>
    Friend WithEvents ctlAIEditor1 As New ctlAIEditor
    Friend ctlAITarget1 As New ctlAITarget
    Friend ctlNNSettings1 As New NSNeuralNetworkSolver.ctlNNSettings

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Sets the translated captions and tooltips. The OK and Cancel captions depend on whether the
    ''' add-parameter delegate has already been stored.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Text = TL("NN Score")

        If mdelAddParam Is Nothing Then
            cmdOK.Text = TL("&OK")
            cmdCancel.Text = TL("&Cancel")
        Else
            cmdOK.Text = TL("&Close")
            cmdCancel.Visible = False
        End If
        cmdReset.Text = TL("Reset NN")
        chkRetrain.Text = TL("Train NN")
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        ToolTip1.SetToolTip(cmdReset, TL("Delete the trained networks."))
        ToolTip1.SetToolTip(chkRetrain, TL("Enable this network for training."))
    End Sub

    ''' <summary>
    ''' Sizes each hosted control to its placeholder label on the form.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()
        ctlAIEditor1.SetControlSize(lblctlAIEditor)
        ctlAITarget1.SetControlSize(lblctlAITarget)
        ctlNNSettings1.SetControlSize(lblctlNNSettings)
    End Sub

    ''' <summary>
    ''' Only when both the path and the ID are non-empty, this opens and disposes a CIni for that
    ''' path and ID as the form closes.
    ''' </summary>
    Private Sub frmBlockScoring_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        If Len(Me.msPath) > 0 And Len(Me.msUniqueID) > 0 Then
            Dim oIni As New PelviLix.CIni(msPath, msUniqueID)
            oIni.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order: a read-only block closes as Cancel, no inputs leaves the
    ''' form open, failed validation leaves it open, and only after confirmation are results deleted
    ''' and the form closed with OK.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim nInputs As Integer
        Dim oConn As New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                       "Jet OLEDB:Engine Type=5;" & _
                                       "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                       "Jet OLEDB:Create System Database=False;" & _
                                       "Jet OLEDB:Database Locking Mode=1;" & _
                                       "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                       "Jet OLEDB:Encrypt Database=False;" & _
                                       "Jet OLEDB:Global Bulk Transactions=1;" & _
                                       "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                       "Jet OLEDB:Registry Path=;" & _
                                       "Jet OLEDB:SFP=False;" & _
                                       "Jet OLEDB:System database=;" & _
                                       "Extended Properties=;" & _
                                       "Mode=Share Deny None;" & _
                                       "Persist Security Info=False;" & _
                                       "Data Source=" & msPath)

        ' A read-only block returns Cancel before anything is validated or deleted, so the caller
        ' ignores any edits.
        If Me.mbBlockReadOnly Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Return
        End If

        Dim colInputs As Collection
        ' The editor fills colInputs ByRef. A count of zero keeps the dialog open after the
        ' warning.
        ctlAIEditor1.GetValues(colInputs)
        nInputs = colInputs.Count
        If nInputs = 0 Then
            MsgBox(TL("No inputs were specified!"), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, TL("NN Score"))
            Return
        End If

        If Not Me.ValidateInput() Then Return

        ' Combines this form's own changes, made by adding an input, with the change flags of the
        ' target and settings controls.
        mbDirty = mbDirty Or ctlAITarget1.Dirty Or ctlNNSettings1.Dirty

        Dim bContinue1 As Boolean
        ' The warning appears only when a trained network exists. For example, with mbLong True
        ' and mbDirty True, choosing Cancel returns with nothing deleted and the form still open.
        If (mbLong Or mbShort) And mbDirty Then
            bContinue1 = MsgBox(TL("The changes you have made require that you delete the trained networks.  Are you sure?"), MsgBoxStyle.OkCancel, TL("NN Score")) = MsgBoxResult.Ok
        Else
            bContinue1 = True
        End If

        If Not bContinue1 Then Return
        If mbDirty Then
            'delete all possibly saved results from the DB
            CNeuralNetwork.DeleteResults(msPath, msUniqueID, False)
            ' Compacts the database after the results are deleted.
            PelviLix.modDBUtils.DBCompact(msPath)
            Me.mbNNReset = True
            ' If a network existed before, Train is checked so that the caller retrains the
            ' cleared network.
            If mbLong Or mbShort Then
                chkRetrain.Checked = True
            End If
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()


    End Sub
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' After a Yes answer, this deletes the stored results, compacts the database, clears both
    ''' in-memory networks, and then re-reads which networks still exist to update the controls.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        Dim oNN As New CNeuralNetwork
        Dim sMsg As String
        Dim oConnector As PelviLix.CADOConnection
        Dim bOC As Boolean
        Dim bOS As Boolean
        Dim bRSL As Boolean
        Dim bRCL As Boolean


        sMsg = TL("Do you want to delete the trained network(s)?")
        If MsgBox(sMsg, MsgBoxStyle.YesNo, TL("Reset")) = MsgBoxResult.Yes Then
            CNeuralNetwork.DeleteResults(msPath, msUniqueID, False)
            PelviLix.modDBUtils.DBCompact(msPath)
            ' Clears the caller's network objects as well as the saved tables, so the in-memory
            ' networks match the emptied database.
            moLongNN.ResetNetwork()
            moShortNN.ResetNetwork()
            mbNNReset = True

            oConnector = New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                                       "Jet OLEDB:Engine Type=5;" & _
                                                       "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                                       "Jet OLEDB:Create System Database=False;" & _
                                                       "Jet OLEDB:Database Locking Mode=1;" & _
                                                       "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                                       "Jet OLEDB:Encrypt Database=False;" & _
                                                       "Jet OLEDB:Global Bulk Transactions=1;" & _
                                                       "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                                       "Jet OLEDB:Registry Path=;" & _
                                                       "Jet OLEDB:SFP=False;" & _
                                                       "Jet OLEDB:System database=;" & _
                                                       "Extended Properties=;" & _
                                                       "Mode=Share Deny None;" & _
                                                       "Persist Security Info=False;" & _
                                                       "Data Source=" & msPath)

            oConnector.Open()
            ' Refreshes mbLong and mbShort from the database. The four other flags are not used
            ' here.
            oNN.CheckNetworkExistance(oConnector, msUniqueID, mbLong, mbShort, bOC, bOS, bRSL, bRCL)
            oConnector.Close()
            oConnector.Dispose()

            ' For example, if both flags come back False, Reset is hidden and Train is checked,
            ' because nothing trained is left.
            cmdReset.Visible = mbLong Or mbShort

            chkRetrain.Checked = Not (mbLong Or mbShort)

        End If
        oNN = Nothing
    End Sub


    ''' <summary>
    ''' Recounts the inputs separately for the long side (True) and the short side (False), then
    ''' pushes the new sizes to the settings control, saves them and reapplies automatic settings
    ''' for each side.
    ''' </summary>
    Private Sub tdbAIEditor_AddNewInput() Handles ctlAIEditor1.AddNewInput
        Dim colInputs As Collection

        ctlAIEditor1.GetValues(colInputs)
        moLongNN.Inputs = PelviLix.modMiningUtils.CountInputs(colInputs, True)
        moShortNN.Inputs = PelviLix.modMiningUtils.CountInputs(colInputs, False)

        ctlNNSettings1.ChangeInput(moLongNN.Inputs, moShortNN.Inputs)

        ctlNNSettings1.SaveSettings(moLongNN.Inputs, moShortNN.Inputs)
        ctlNNSettings1.SetAutomaticSettings(moLongNN.Inputs, True)
        ctlNNSettings1.SetAutomaticSettings(moShortNN.Inputs, False)

        ' Adding an input marks the block dirty, so OK will ask to delete any trained networks.
        mbDirty = True
    End Sub

    ''' <summary>
    ''' Copies the trained long network's tables to the short-side names, so that both sides use the
    ''' long training.
    ''' </summary>
    Private Sub cmdDuplicate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDuplicate.Click
        Dim oConn As PelviLix.CADOConnection

        ' Allowed only when the long network is trained for longs alone; any other TrainFor value
        ' shows the warning and stops.
        If Not moLongNN.TrainFor = enuTrainFor.enuTrainLong Then
            MsgBox(TL("Train the network for Longs only to use this feature!"), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, TL("NN Score Block"))
            Exit Sub
        End If

        oConn = New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                                "Jet OLEDB:Engine Type=5;" & _
                                                "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                                "Jet OLEDB:Create System Database=False;" & _
                                                "Jet OLEDB:Database Locking Mode=1;" & _
                                                "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                                "Jet OLEDB:Encrypt Database=False;" & _
                                                "Jet OLEDB:Global Bulk Transactions=1;" & _
                                                "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                                "Jet OLEDB:Registry Path=;" & _
                                                "Jet OLEDB:SFP=False;" & _
                                                "Jet OLEDB:System database=;" & _
                                                "Extended Properties=;" & _
                                                "Mode=Share Deny None;" & _
                                                "Persist Security Info=False;" & _
                                                "Data Source=" & msPath)
        oConn.Open()
        Try
            ' Each pair maps a table ending in -L to the same name ending in -S. For example, ID
            ' "B1" copies B1_Grid-L to B1_Grid-S.
            CopyTable(oConn, msUniqueID & "_Winputhidden-L", msUniqueID & "_Winputhidden-S")
            CopyTable(oConn, msUniqueID & "_Whiddenhidden-L", msUniqueID & "_Whiddenhidden-S")
            CopyTable(oConn, msUniqueID & "_Whiddenoutput-L", msUniqueID & "_Whiddenoutput-S")
            CopyTable(oConn, msUniqueID & "_Grid-L", msUniqueID & "_Grid-S")
            CopyTable(oConn, msUniqueID & "_Certainty-L", msUniqueID & "_Certainty-S")

        Finally
            oConn.Close()
            oConn.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Loads the block's current state into the form. Call this before showing the dialog, because
    ''' the other handlers use the networks and path stored here.
    ''' </summary>
    Public Overloads Sub Initialize(ByVal sPath As String, _
                                        ByVal sUniqueID As String, _
                                        ByVal colInputs As Collection, _
                                        ByVal oStopNBar As CallaRo.CStopBase, _
                                        ByVal oStopNPP As CallaRo.CStopBase, _
                                        ByVal nTargetType As CNeuralNetwork.enuTargetType, _
                                        ByVal bRetrain As Boolean, _
                                        ByVal bShowLong As Boolean, _
                                        ByVal oLongNN As CNeuralNetwork, _
                                        ByVal oShortNN As CNeuralNetwork, _
                                        ByVal sVBABaseName As String, _
                                        ByVal bResearch As Boolean, _
                                        ByVal fParameter As Single, _
                                        ByVal sVBATargetLong As String, _
                                        ByVal sVBATargetShort As String, _
                                        ByVal bCollect As Boolean, _
                                        ByVal delAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        Dim oNN As New CNeuralNetwork
        Dim oConnector As PelviLix.CADOConnection
        Dim bOC As Boolean
        Dim bOS As Boolean
        Dim bRSL As Boolean
        Dim bRCL As Boolean
        ' A fixed window of 10 is passed to the target control. GetValues later reads its window
        ' back but does not return it.
        Dim nWindow As Integer = 10

        mdelAddParam = delAddParam
        msPath = sPath
        msUniqueID = sUniqueID
        Me.mbNNReset = False
        Me.mbShowLong = bShowLong
        msVBABaseName = sVBABaseName
        Me.mbExtraTargets = bResearch

        moLongNN = oLongNN
        moShortNN = oShortNN

        ' The database file name without folder or extension, for example "Scores" from a path
        ' ending in Scores.mdb, becomes the editors' name, while msVBABaseName gets "Input" or
        ' "Target" appended.
        ctlAIEditor1.Initialize(colInputs, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", False, 0, False, False, True, False, False, Nothing, mdelAddParam)
        ctlAITarget1.Initialize(IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Target", _
                                        oStopNBar, oStopNPP, nTargetType, False, bResearch, fParameter, sVBATargetLong, sVBATargetShort, _
                                        nWindow, False, 0, False, 0, mdelAddParam)
        ctlNNSettings1.Initialize(oLongNN, oShortNN, bShowLong, True, bResearch, mdelAddParam)

        oConnector = New PelviLix.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                                    "Jet OLEDB:Engine Type=5;" & _
                                                    "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                                    "Jet OLEDB:Create System Database=False;" & _
                                                    "Jet OLEDB:Database Locking Mode=1;" & _
                                                    "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                                   "Jet OLEDB:Encrypt Database=False;" & _
                                                   "Jet OLEDB:Global Bulk Transactions=1;" & _
                                                   "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                                   "Jet OLEDB:Registry Path=;" & _
                                                   "Jet OLEDB:SFP=False;" & _
                                                   "Jet OLEDB:System database=;" & _
                                                   "Extended Properties=;" & _
                                                   "Mode=Share Deny None;" & _
                                                   "Persist Security Info=False;" & _
                                                   "Data Source=" & msPath)

        oConnector.Open()
        ' Sets mbLong and mbShort ByRef, together with the bOC and bOS flags used just below.
        oNN.CheckNetworkExistance(oConnector, msUniqueID, mbLong, mbShort, bOC, bOS, bRSL, bRCL)
        oConnector.Close()
        oConnector.Dispose()


        ' Reset is shown if any trained network or any of the extra flags from the existence check
        ' is present.
        cmdReset.Visible = mbLong Or mbShort Or bOC Or bOS

        chkRetrain.Checked = bRetrain
        If bResearch Then
            chkCollect.Checked = bCollect
        End If

        ' Duplicate needs research mode and an existing long network. Collect is visible only in
        ' research mode.
        cmdDuplicate.Visible = bResearch And mbLong
        chkCollect.Visible = bResearch

        ' Parameter mode overrides bRetrain: training is always on and cannot be switched off, and
        ' Reset cannot be used.
        If mdelAddParam IsNot Nothing Then
            cmdReset.Enabled = False
            chkRetrain.Checked = True
            chkRetrain.Enabled = False
        End If

        ' Cleared last so that filling the controls above does not count as a user change.
        mbDirty = False
        mbInitialized = True

        oNN = Nothing
    End Sub
    ''' <summary>
    ''' Copies only when the long table exists and the short one does not, so an existing short
    ''' table is never overwritten. With neither table present, nothing happens.
    ''' </summary>
    Private Sub CopyTable(ByVal oConn As PelviLix.CADOConnection, ByVal sTableLong As String, ByVal sTableShort As String)
        If oConn.TableExists(sTableLong) And Not oConn.TableExists(sTableShort) Then
            oConn.CopyTable(msPath, sTableLong, sTableShort)
        End If
    End Sub

    ''' <summary>
    ''' Returns the edited state through ByRef parameters. The target control supplies the target as
    ''' an Integer, which is converted to enuTargetType, and the checkboxes give bRetrain and
    ''' bCollect.
    ''' </summary>
    Public Overloads Sub GetValues(ByRef colInputs As Collection, _
                                    ByRef oStopNBar As CallaRo.CStopBase, _
                                    ByRef oStopNPP As CallaRo.CStopBase, _
                                    ByRef nTargetType As CNeuralNetwork.enuTargetType, _
                                    ByRef bRetrain As Boolean, _
                                    ByRef bShowLong As Boolean, _
                                    ByRef oLongNN As CNeuralNetwork, _
                                    ByRef oShortNN As CNeuralNetwork, _
                                    ByRef fParameter As Single, _
                                    ByRef sVBATargetLong As String, _
                                    ByRef sVBATargetShort As String, _
                                    ByRef bCollect As Boolean)
        Dim nTarget As Integer
        Dim nWindow As Integer

        'get new inputs
        ctlAIEditor1.GetValues(colInputs)

        'get new targets
        ctlAITarget1.GetValues(oStopNBar, oStopNPP, nTarget, fParameter, sVBATargetLong, sVBATargetShort, nWindow, False, 0, False, 0)
        'get new settings
        ctlNNSettings1.GetValues(oLongNN, oShortNN, bShowLong)

        nTargetType = CType(nTarget, CNeuralNetwork.enuTargetType)
        bRetrain = chkRetrain.Checked
        bCollect = chkCollect.Checked
    End Sub
    ''' <summary>
    ''' Checks the target control first and stops at its first failure. The settings control is
    ''' checked only if the targets pass.
    ''' </summary>
    Private Function ValidateInput() As Boolean

        If Not ctlAITarget1.ValidateInput() Then
            Return False
        End If

        If Not ctlNNSettings1.ValidateInput(True) Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Tells the caller whether stored results were deleted while the form was open.
    ''' </summary>
    Friend ReadOnly Property NNReset() As Boolean
        Get
            NNReset = mbNNReset
        End Get
    End Property

End Class
