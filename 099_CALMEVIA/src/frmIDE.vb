' Provides a script editor window that pairs a tree of project folders and script files with a
' syntax editor, a building-block inserter and bottom tabs for build, debug and runtime output.
' SetFiles fills the tree and the file-name-to-path table; selecting a node saves the outgoing
' text through SaveCode and then loads the new file through DisplaySelection and LoadCode, which
' set msFileName and msCode. Compiling is not done here: the form raises Compile, and the host
' reports results back through ShowBuildMessage, ShowDebugMessage and ShowRuntimeMessage.
' InitializeEditorControl must run before any member that touches the editor, and Initialize loads
' the stored layout only on its first call. Closing is cancelled so the form is only hidden and
' its state survives.
Imports PelviLix
Imports CallaRo
Imports Editor
Imports System.IO

Public Class frmIDE
    Inherits frmBase

#Region "Declarations"

    ''' <summary>
    ''' sErrors is passed ByRef so the handler can hand back error text; SaveAndCompile treats an
    ''' empty string as success. The compile type picks all projects, the global folder or one named
    ''' folder, and bForce comes from the caller.
    ''' </summary>
    Public Event Compile(ByVal sender As Object, ByVal nCompileType As enuVBACompileProject, ByVal sProject As String, ByVal bForce As Boolean, ByRef sErrors As String)
    ''' <summary>
    ''' Raised with the full path after the file's node has been dropped and the editor emptied;
    ''' removing the file from disk is left to the handler.
    ''' </summary>
    Public Event Delete(sFileName As String)

    ''' <summary>
    ''' Caps the number of appended debug messages; at the cap one notice is appended and later
    ''' appends are ignored until a non-append call resets the count.
    ''' </summary>
    Private Const MAXLINESDEBUG As Integer = 100
    ''' <summary>
    ''' Same cap for runtime messages, applied in ShowRuntimeMessage.
    ''' </summary>
    Private Const MAXLINESRUNTIME As Integer = 100
    ''' <summary>
    ''' Created in InitializeEditorControl and Nothing until then, so that method must run before
    ''' Initialize, SetFiles or any handler that uses the editor.
    ''' </summary>
    Friend moTextEditorControl As TextEditorControl
    ''' <summary>
    ''' Passed as the first constructor argument of the editor; nothing shown changes it.
    ''' </summary>
    Private mbADVANCDEDMODE As Boolean = False
    ''' <summary>
    ''' Maps a bare file name to its full path. ProcessErrorLine uses it to resolve names found in
    ''' build output, and CreateNewFile uses it to reject duplicate names. Because only the name is
    ''' the key, two files with the same name in different folders share one entry, and SetFiles
    ''' keeps the first one it sees.
    ''' </summary>
    Private moFilePathTable As SortedList
    ''' <summary>
    ''' Holds only the text of the selected node; it is written to the settings file and later
    ''' matched by text, not by path.
    ''' </summary>
    Private msSelectedNode As String
    ''' <summary>
    ''' Set True whenever a file is written or deleted, and cleared after a compile run or after
    ''' SetFiles rebuilds the tree.
    ''' </summary>
    Private mbDirty As Boolean
    ''' <summary>
    ''' Full path of the file shown in the editor. An empty string means no file is open, and the
    ''' menus, shortcuts and SaveCode all use Length &gt; 0 as that test.
    ''' </summary>
    Private msFileName As String = ""
    ''' <summary>
    ''' Text as last loaded or saved. SaveCode compares the editor text against it, so an edit that
    ''' ends with the same text (cut everything, then paste it back) writes nothing.
    ''' </summary>
    Private msCode As String = ""
    ''' <summary>
    ''' Collects debug output for txtDebug; a non-append call replaces it with a new builder.
    ''' </summary>
    Private msDebugMsg As New Text.StringBuilder
    ''' <summary>
    ''' Values chosen by callers of SwitchToTab to bring one bottom tab to the front.
    ''' </summary>
    Friend Enum enuSwitchToTab
        enuBuild = 0
        enuDebug = 1
        enuRuntime = 2
    End Enum
#End Region


    ''' <summary>
    ''' The case-insensitive comparer makes "Calc.txt" and "calc.TXT" the same key in
    ''' moFilePathTable. The editor is not created here.
    ''' </summary>
    Sub New()
        InitializeComponent()
        moFilePathTable = New SortedList(New CaseInsensitiveComparer())
    End Sub

    ''' <summary>
    ''' The editor is built at runtime instead of by the designer. Layout is suspended while its
    ''' properties are set. Location (4,4) and a size 8 pixels smaller than the panel leave a
    ''' 4-pixel margin on every side, and the four anchors keep that margin as the panel resizes.
    ''' </summary>
    Public Sub InitializeEditorControl()

        ' syntax editor control
        moTextEditorControl = New TextEditorControl(mbADVANCDEDMODE, modAppUtils.AppPath, msLanguageDll, True, True)
        moTextEditorControl.SuspendLayout()
        moTextEditorControl.Name = "TextEditorControl"
        pnlTopFill.Controls.Add(moTextEditorControl)
        moTextEditorControl.Location = New Point(4, 4)
        moTextEditorControl.Size = New Size(pnlTopFill.Width - 8, pnlTopFill.Height - 8)
        moTextEditorControl.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        moTextEditorControl.IsIconBarVisible = False
        moTextEditorControl.ShowVRuler = True
        ' Kept out of the tab order; OnKeyDown handles Tab itself when focus is on another
        ' control.
        moTextEditorControl.TabStop = False
        moTextEditorControl.TextEditorProperties.VerticalRulerRow = 599
        moTextEditorControl.ShowLineNumbers = True
        moTextEditorControl.ResumeLayout()

        moTextEditorControl.Show()

    End Sub


    ''' <summary>
    ''' Gives the host direct access to the editor; it returns Nothing if InitializeEditorControl
    ''' has not run.
    ''' </summary>
    Public ReadOnly Property GetEditor() As TextEditorControl
        Get
            Return moTextEditorControl
        End Get
    End Property


    ''' <summary>
    ''' Layout is saved before the code. Busy and Done sit in Try/Finally so the cursor is restored
    ''' even if the save throws, and the form is hidden rather than closed so it can be shown again
    ''' with its state.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        SaveUI()
        goMouse.Busy()
        Try
            SaveCode(False)
        Finally
            goMouse.Done()
        End Try
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Follows the same save-then-hide path as the OK button. Because Cancel is set, the instance
    ''' is never disposed by a close.
    ''' </summary>
    Private Sub frmIDE_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' Mark this event as canceled. We'll just hide the form
        e.Cancel = True

        ' Save our data
        SaveUI()
        goMouse.Busy()
        Try
            SaveCode(False)
        Finally
            goMouse.Done()
        End Try
        Me.Hide()

    End Sub

    ''' <summary>
    ''' The shortcuts assigned here are the values OnKeyDown compares against, so a key changed here
    ''' also changes what OnKeyDown dispatches. The measurement items are hidden on every call,
    ''' whatever the argument.
    ''' </summary>
    Private Sub InitShortcutMenus(ByVal bAuthorizedPro As Boolean)

        ' set shortcut keys
        mnuFilePrint.Shortcut = Shortcut.CtrlP
        mnuFileSave.Shortcut = Shortcut.CtrlS

        mnuEditCut.Shortcut = Shortcut.CtrlX
        mnuEditCopy.Shortcut = Shortcut.CtrlC
        mnuEditPaste.Shortcut = Shortcut.CtrlV
        mnuEditDelete.Shortcut = Shortcut.Del
        mnuEditGoTo.Shortcut = Shortcut.CtrlG
        mnuEditSelectAll.Shortcut = Shortcut.CtrlA
        mnuEditUndo.Shortcut = Shortcut.CtrlZ
        mnuEditRedo.Shortcut = Shortcut.CtrlY

        mnuHelpContents.Shortcut = Shortcut.CtrlShiftF1
        mnuHelpIndex.Shortcut = Shortcut.CtrlShiftF2
        mnuHelpSearch.Shortcut = Shortcut.CtrlShiftF3

        mnuFileNewMeasurement.Visible = False
        mnuPopupNewMeasurement.Visible = False

    End Sub

    ''' <summary>
    ''' We use this overide to handle shortcut keys.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        Dim nKey As Shortcut
        Dim bFileOpen As Boolean

        ' Tab moves focus to the next control only when the editor is not active; inside the
        ' editor the key continues to the Select Case below.
        If e.KeyData = Keys.Tab And Not ActiveControl Is moTextEditorControl Then
            SelectNextControl(ActiveControl, True, True, False, True)
            Exit Sub
        End If


        ' is a file open?
        bFileOpen = msFileName.Length > 0

        ' get current key
        nKey = e.KeyCode Or e.Modifiers

        ' File and edit commands need an open file. The build and help commands run whether or not
        ' a file is open. The recompile-current shortcut is routed to mnuBuildCompile_Click, which
        ' calls SaveAndCompile(False).
        Select Case nKey

            Case mnuFileSave.Shortcut

                If bFileOpen Then mnuFileSave_Click(mnuFileSave, New EventArgs)

            Case mnuFilePrint.Shortcut

                If bFileOpen Then mnuFilePrint_Click(mnuFilePrint, New EventArgs)

            Case mnuEditGoTo.Shortcut

                If bFileOpen Then mnuEditGoTo_Click(mnuEditGoTo, New EventArgs)

            Case mnuEditSelectAll.Shortcut

                If bFileOpen Then mnuEditSelectAll_Click(mnuEditSelectAll, New EventArgs)

            Case mnuBuildReCompileCurrent.Shortcut

                mnuBuildCompile_Click(mnuBuildReCompileCurrent, New EventArgs)

            Case mnuBuildReCompileAll.Shortcut

                mnuBuildCompileAll_Click(mnuBuildReCompileAll, New EventArgs)

            Case mnuHelpContents.Shortcut

                mnuHelpContents_Click(mnuHelpContents, New EventArgs)

            Case mnuHelpIndex.Shortcut

                mnuHelpIndex_Click(mnuHelpIndex, New EventArgs)

            Case mnuHelpSearch.Shortcut

                mnuHelpSearch_Click(mnuHelpSearch, New EventArgs)

        End Select

    End Sub

    ''' <summary>
    ''' Handles display & event handlers encaps in the Popup event handler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuFile_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFile.Popup

        Dim bFileOpen As Boolean

        ' is a file open?
        bFileOpen = msFileName.Length > 0
        ' Enablement is recomputed each time the menu drops down, so it always reflects whether a
        ' file is open at that moment.
        mnuFileDelete.Enabled = bFileOpen
        mnuFilePrint.Enabled = bFileOpen
        mnuFileSave.Enabled = bFileOpen
        mnuFileSaveAs.Enabled = bFileOpen

    End Sub

    ''' <summary>
    ''' Handles display & event handlers encaps in the Popup event handler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mnuPopup_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPopup.Popup

        Dim bFileOpen As Boolean

        ' is a file open?
        bFileOpen = msFileName.Length > 0
        ' Mirrors mnuFile_Popup for the tree's context menu.
        mnuPopupDelete.Enabled = bFileOpen
        mnuPopupPrint.Enabled = bFileOpen
        mnuPopupSave.Enabled = bFileOpen
        mnuPopupSaveAs.Enabled = bFileOpen

    End Sub

    ''' <summary>
    ''' SaveAndCompile saves the open file before it raises Compile, so the build sees the current
    ''' text. Layout is then saved and the form hidden.
    ''' </summary>
    Private Sub mnuFileClose_Click(sender As Object, e As EventArgs) Handles mnuFileClose.Click

        ' if any errors were generated, they will be added to the weighting function file
        ' So, lets save it
        SaveAndCompile(False)

        SaveUI()
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Handles both the File menu and the context menu; nothing is written unless the text changed
    ''' since the last load or save.
    ''' </summary>
    Private Sub mnuFileSave_Click(sender As Object, e As EventArgs) Handles mnuFileSave.Click, mnuPopupSave.Click

        SaveCode(False)

    End Sub

    Private Sub cmdCompile_Click(sender As Object, e As EventArgs) Handles cmdCompile.Click

        SaveAndCompile(False)

    End Sub

    Private Sub mnuPopupCompile_Click(sender As Object, e As EventArgs) Handles mnuPopupCompile.Click

        SaveAndCompile(False)

    End Sub

    ''' <summary>
    ''' The editor is set back to the last saved text (msCode) while CreateNewFile runs. Selecting
    ''' the new node fires AfterSelect, and its SaveCode then finds nothing changed, so the original
    ''' file keeps its saved content. On success the edited text is put back and force-saved under
    ''' the new name; on failure it is simply restored.
    ''' </summary>
    Private Sub mnuFileSaveAs_Click(sender As Object, e As EventArgs) Handles mnuFileSaveAs.Click, mnuPopupSaveAs.Click

        Dim sText As String
        Dim nScriptType As enumVBAScriptType

        sText = moTextEditorControl.GetCurrentText
        moTextEditorControl.Text = msCode

        nScriptType = CIDE.DetermineScriptType(msFileName)
        If CreateNewFile(nScriptType) Then
            moTextEditorControl.Text = sText
            SaveCode(True)
            mbDirty = True
        Else
            moTextEditorControl.Text = sText
        End If

    End Sub

    ''' <summary>
    ''' The current file is saved before CreateNewFile changes the selection and the editor text.
    ''' The Boolean result is ignored here and in the three handlers below.
    ''' </summary>
    Private Sub mnuFileNewIndicator_Click(sender As Object, e As EventArgs) Handles mnuFileNewIndicator.Click, mnuPopupNewIndicator.Click
        SaveCode(False)
        CreateNewFile(enumVBAScriptType.enuIndicator)
    End Sub

    Private Sub mnuFileNewSystem_Click(sender As Object, e As EventArgs) Handles mnuFileNewSystem.Click, mnuPopupNewSystem.Click
        SaveCode(False)
        CreateNewFile(enumVBAScriptType.enuSystem)
    End Sub

    Private Sub mnuFileNewStop_Click(sender As Object, e As EventArgs) Handles mnuFileNewStop.Click, mnuPopupNewStop.Click
        SaveCode(False)
        CreateNewFile(enumVBAScriptType.enuStop)
    End Sub

    Private Sub mnuFileNewMeasurement_Click(sender As Object, e As EventArgs) Handles mnuFileNewMeasurement.Click, mnuPopupNewMeasurement.Click
        SaveCode(False)
        CreateNewFile(enumVBAScriptType.enuMeasurement)
    End Sub

    ''' <summary>
    ''' Creates a project as a folder under UserAppPath\VBA and adds it as a root node. Saving first
    ''' keeps unsaved edits from being lost when the new node is selected.
    ''' </summary>
    Private Sub mnuFileNewProject_Click(sender As Object, e As EventArgs) Handles mnuFileNewProject.Click, mnuPopupNewProject.Click

        Dim oNode As TreeNode
        Dim sName As String
        Dim sFileName As String

        Call SaveCode(False)

        ' get a name
        sName = InputBox(TL("Enter the name for the project."), TL("New Project")).Trim

        ' abort?
        If Len(sName) = 0 Then
            Exit Sub
        End If

        ' replaces all invalid filename characters with _, . should be OK, but sometimes carries significance
        sFileName = FileNameFixup(sName)

        ' is the name ok?
        If sFileName <> sName Then

            ' no, show error message
            MsgBox(TL("'%1' is an invalid project name! Projects cannot include the characters \/:?*""<>|", sName), _
                MsgBoxStyle.Exclamation, TL("Invalid project name"))

        Else

            ' is this a unique file name?
            If Directory.Exists(UserAppPath & "\VBA\" & sFileName) Then

                ' this file already exists!
                MsgBox(TL("A project with this name already exists! Please enter a unique name."), _
                    MsgBoxStyle.Exclamation, TL("Not unique file name: %1", UserAppPath & "\VBA\" & sFileName))
                ' An existing folder with this name, including one that has no node in the tree,
                ' blocks creation.
                Exit Sub

            End If

            ' create the folder
            Directory.CreateDirectory(UserAppPath & "\VBA\" & sFileName)

            ' Selecting the new root node fires AfterSelect, which disables and empties the editor
            ' because a root node is not a file.
            oNode = TreeView1.Nodes.Add(sFileName)

            TreeView1.SelectedNode = oNode

        End If

    End Sub

    ''' <summary>
    ''' Only child nodes can be deleted, since root nodes are project folders. The path is built
    ''' from the node text and its parent's text, so the file is expected directly under
    ''' UserAppPath\VBA\&lt;parent&gt;. Confirmation is asked before DeleteVBAFile runs.
    ''' </summary>
    Private Sub mnuFileDelete_Click(sender As Object, e As EventArgs) Handles mnuFileDelete.Click, mnuPopupDelete.Click

        Dim sFile As String
        Dim sPath As String
        Dim sProject As String
        Dim nAns As DialogResult

        SaveCode(False)


        ' nothing selected?
        If TreeView1.SelectedNode Is Nothing Then

            MessageBox.Show(TL("Select a file to delete"), TL("Error"), MessageBoxButtons.OK, MessageBoxIcon.Stop)

        Else

            ' get the file name
            If TreeView1.SelectedNode.Parent Is Nothing Then

                MessageBox.Show(TL("Select a valid file to be deleted"), TL("Error"), MessageBoxButtons.OK, MessageBoxIcon.Stop)

            Else

                sFile = TreeView1.SelectedNode.Text
                sProject = TreeView1.SelectedNode.Parent.Text
                ' Example: parent "Proj", node "calc.txt" gives UserAppPath\VBA\Proj\calc.txt.
                sPath = UserAppPath & "\VBA\" & sProject & "\" & sFile

                ' are you sure
                nAns = MessageBox.Show(TL("Are you sure you want to delete '%1'?", sFile), _
                                        TL("File Delete"), MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

                ' yeah
                If nAns = DialogResult.OK Then

                    ' delete the file
                    DeleteVBAFile(sPath)

                End If

            End If

        End If

    End Sub

    Private Sub mnuFilePrint_Click(sender As Object, e As EventArgs) Handles mnuFilePrint.Click, mnuPopupPrint.Click

        Dim oPrintText As New CPrintText
        Dim sPath As String

        ' Builds a label of the last folder name and the file name, e.g. "...\VBA\Proj\calc.txt"
        ' becomes "Proj\calc.txt". The editor text is printed, including any unsaved edits.
        sPath = System.IO.Path.GetFileName(System.IO.Path.GetDirectoryName(msFileName)) & "\" & System.IO.Path.GetFileName(msFileName)
        oPrintText.Print(sPath, "", moTextEditorControl.Text)

    End Sub

    ''' <summary>
    ''' Every item is first enabled or disabled by whether a file is open; the items that need more
    ''' than that are then set individually.
    ''' </summary>
    Private Sub mnuEdit_Popup(sender As Object, e As EventArgs) Handles mnuEdit.Popup

        Dim oMenu As MenuItem
        Dim bFileOpen As Boolean
        Dim bHasSelection As Boolean
        Dim oiData As IDataObject
        Dim bHasText As Boolean

        ' file open?
        bFileOpen = msFileName.Length > 0

        ' determine if we have something selected in the text editor
        bHasSelection = moTextEditorControl.ActiveTextAreaControl.SelectionManager.HasSomethingSelected

        ' does the clipboard have text?
        oiData = Clipboard.GetDataObject()
        ' GetDataObject can return Nothing, so that is checked before asking whether text is
        ' present.
        bHasText = Not oiData Is Nothing AndAlso oiData.GetDataPresent(System.Windows.Forms.DataFormats.Text)

        For Each oMenu In mnuEdit.MenuItems
            oMenu.Enabled = bFileOpen
        Next

        ' handle undo/redo
        mnuEditUndo.Enabled = bFileOpen AndAlso moTextEditorControl.Document.UndoStack.CanUndo
        mnuEditRedo.Enabled = bFileOpen AndAlso moTextEditorControl.Document.UndoStack.CanRedo

        '  handle cut/copy/delete items
        mnuEditCut.Enabled = If(bFileOpen, bHasSelection, False)
        mnuEditCopy.Enabled = If(bFileOpen, bHasSelection, False)
        mnuEditPaste.Enabled = If(bFileOpen, bHasText, False)
        mnuEditDelete.Enabled = If(bFileOpen, bHasSelection, False)

    End Sub

    Private Sub mnuEditUndo_Click(sender As Object, e As EventArgs) Handles mnuEditUndo.Click

        moTextEditorControl.Undo()

    End Sub

    Private Sub mnuEditRedo_Click(sender As Object, e As EventArgs) Handles mnuEditRedo.Click

        moTextEditorControl.Redo()

    End Sub

    Private Sub mnuEditCut_Click(sender As Object, e As EventArgs) Handles mnuEditCut.Click

        moTextEditorControl.CutText()

    End Sub

    Private Sub mnuEditCopy_Click(sender As Object, e As EventArgs) Handles mnuEditCopy.Click

        moTextEditorControl.CopyText()

    End Sub

    Private Sub mnuEditPaste_Click(sender As Object, e As EventArgs) Handles mnuEditPaste.Click

        moTextEditorControl.PasteText()

    End Sub

    Private Sub mnuEditDelete_Click(sender As Object, e As EventArgs) Handles mnuEditDelete.Click

        moTextEditorControl.Delete()

    End Sub

    Private Sub mnuEditComment_Click(sender As Object, e As EventArgs) Handles mnuEditComment.Click

        moTextEditorControl.AddCommentBlock()

    End Sub

    Private Sub mnuEditUncomment_Click(sender As Object, e As EventArgs) Handles mnuEditUncomment.Click

        moTextEditorControl.RemoveCommentBlock()

    End Sub

    Private Sub mnuEditIncreaseIndent_Click(sender As Object, e As EventArgs) Handles mnuEditIncreaseIndent.Click

        moTextEditorControl.IncreaseLineIndent()

    End Sub

    Private Sub mnuEditDecreaseIndent_Click(sender As Object, e As EventArgs) Handles mnuEditDecreaseIndent.Click

        moTextEditorControl.DecreaseLineIndent()

    End Sub

    Private Sub mnuEditSelectAll_Click(sender As Object, e As EventArgs) Handles mnuEditSelectAll.Click

        moTextEditorControl.SelectAll()

    End Sub

    ''' <summary>
    ''' Example: in a 50-line document, entering 80 gives index 79, which is clamped to 49 (the last
    ''' line); entering 0 gives -1, which is clamped to 0. Cancelling the prompt returns an empty
    ''' string and the method exits.
    ''' </summary>
    Private Sub mnuEditGoTo_Click(sender As Object, e As EventArgs) Handles mnuEditGoTo.Click

        Dim nLine As Integer
        Dim nLines As Integer
        Dim sLine As String

        If Not moTextEditorControl.Enabled Then Exit Sub

        nLines = moTextEditorControl.Document.TotalNumberOfLines

        ' get current line number
        nLine = moTextEditorControl.ActiveTextAreaControl.Caret.Line + 1

        ' ask the user for the line number to go to
        sLine = InputBox(TL("Line number (1 - %1)", nLines), TL("Go To Line"), nLine.ToString)

        ' did they enter a value?
        If sLine.Length <= 0 Then Exit Sub

        ' is the value numeric?
        If Not IsNumeric(sLine) Then

            ' no, display error
            MsgBox("You must enter a numeric value!", MsgBoxStyle.Exclamation)

        Else

            ' get the line number
            nLine = CInt(sLine) - 1

            ' is the line number outside the bounds of the document?
            If nLine < 0 Then
                nLine = 0
            ElseIf nLine > (nLines - 1) Then
                nLine = (nLines - 1)
            End If

            ' go to the line number, clear any current selection and scroll to caret
            moTextEditorControl.Focus()
            moTextEditorControl.ActiveTextAreaControl.SelectionManager.ClearSelection()
            moTextEditorControl.ActiveTextAreaControl.Caret.Line = nLine
            moTextEditorControl.ActiveTextAreaControl.ScrollToCaret()

        End If

    End Sub

    Private Sub mnuBuildCompile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBuildCompile.Click

        SaveAndCompile(False)

    End Sub
    ''' <summary>
    ''' Compile the Current Project
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>

    Private Sub mnuBuildCompileCurrent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBuildReCompileCurrent.Click

        Dim sErrors As String
        Dim sSelectedProject As String

        If TreeView1.SelectedNode Is Nothing Then Exit Sub
        If TreeView1.SelectedNode.Parent Is Nothing Then
            sSelectedProject = TreeView1.SelectedNode.Text
        Else
            sSelectedProject = TreeView1.SelectedNode.Parent.Text
        End If

        ' The open file is saved inside the Try so Done always runs, even if the save or the
        ' Compile handler throws.
        goMouse.Busy()
        Try

            SaveCode(False)


            If CIDE.IsGlobalDirectory(UserAppPath & "\VBA\" & sSelectedProject) Then
                RaiseEvent Compile(Me, enuVBACompileProject.CompileGlobalFolder, "", True, sErrors)
            Else
                RaiseEvent Compile(Me, enuVBACompileProject.CompileSelectedFolder, sSelectedProject, True, sErrors)
            End If

        Finally
            goMouse.Done()
        End Try

    End Sub
    ''' <summary>
    ''' Recompile All the Projects
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>

    Private Sub mnuBuildCompileAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBuildReCompileAll.Click

        ' Forces a rebuild of all projects through the same path as a normal compile.
        SaveAndCompile(True)
    End Sub

    Private Sub mnuPopupRecompileAll_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        SaveAndCompile(True)

    End Sub

    ''' <summary>
    ''' Each help command passes the form and the same help file path under AppPath; only the view
    ''' opened differs.
    ''' </summary>
    Private Sub mnuHelpContents_Click(sender As Object, e As EventArgs) Handles mnuHelpContents.Click

        CHTMLHelp.DisplayContents(Me, AppPath & "\Manuals\OmniLanguage.chm")

    End Sub

    Private Sub mnuHelpIndex_Click(sender As Object, e As EventArgs) Handles mnuHelpIndex.Click

        CHTMLHelp.DisplayIndex(Me, AppPath & "\Manuals\OmniLanguage.chm")

    End Sub

    Private Sub mnuHelpSearch_Click(sender As Object, e As EventArgs) Handles mnuHelpSearch.Click

        CHTMLHelp.DisplaySearch(Me, AppPath & "\Manuals\OmniLanguage.chm")

    End Sub

    ''' <summary>
    ''' The save must come first: DisplaySelection replaces msFileName, and saving afterwards would
    ''' write the old text into the newly selected file.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect

        SaveCode(False)
        DisplaySelection(e.Node)

    End Sub

    ''' <summary>
    ''' The node under the pointer is selected before the menu opens, so the menu acts on it and
    ''' AfterSelect loads it. Right-clicking empty space can leave no node selected, and then the
    ''' delete command shows its error.
    ''' </summary>
    Private Sub TreeView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseUp

        If e.Button = MouseButtons.Right Then
            TreeView1.SelectedNode = TreeView1.GetNodeAt(e.X, e.Y)
            mnuPopup.Show(TreeView1, New Point(e.X, e.Y))
        End If

    End Sub

    ''' <summary>
    ''' A missing node, a root node or any node with children shows an empty, disabled editor with
    ''' no open file. For a leaf, the parent folder is searched first, then the trade plan, system
    ''' and filter script directories for that parent, and the first existing file wins. Files found
    ''' in those script directories open read-only (editor disabled). If none exists, LoadCode gets
    ''' the parent-folder path, so the editor starts empty and the first changed save creates the
    ''' file there.
    ''' </summary>
    Private Sub DisplaySelection(ByVal oNode As TreeNode)

        Dim sBasePath As String

        msSelectedNode = ""

        If (oNode Is Nothing OrElse oNode.Parent Is Nothing) OrElse oNode.GetNodeCount(False) > 0 Then

            moTextEditorControl.Enabled = False
            moTextEditorControl.NewFile()
            moTextEditorControl.ShowLineNumbers = False
            msCode = ""
            msFileName = ""

        Else
            moTextEditorControl.Enabled = True
            moTextEditorControl.ShowLineNumbers = True
            sBasePath = UserAppPath & "\VBA\"

            If File.Exists(sBasePath & oNode.Parent.Text & "\" & oNode.Text) Then

                LoadCode(sBasePath & oNode.Parent.Text & "\" & oNode.Text)

            ElseIf File.Exists(sBasePath & CIDE.GetScriptDirectory(enumVBAScriptType.enuTradePlans, oNode.Parent.Text) & "\" & oNode.Text) Then

                LoadCode(sBasePath & CIDE.GetScriptDirectory(enumVBAScriptType.enuTradePlans, oNode.Parent.Text) & "\" & oNode.Text)
                moTextEditorControl.Enabled = False
                msSelectedNode = oNode.Text

            ElseIf File.Exists(sBasePath & CIDE.GetScriptDirectory(enumVBAScriptType.enuSystem, oNode.Parent.Text) & "\" & oNode.Text) Then

                LoadCode(sBasePath & CIDE.GetScriptDirectory(enumVBAScriptType.enuSystem, oNode.Parent.Text) & "\" & oNode.Text)
                moTextEditorControl.Enabled = False

            ElseIf File.Exists(sBasePath & CIDE.GetScriptDirectory(enumVBAScriptType.enuFilter, oNode.Parent.Text) & "\" & oNode.Text) Then

                LoadCode(sBasePath & CIDE.GetScriptDirectory(enumVBAScriptType.enuFilter, oNode.Parent.Text) & "\" & oNode.Text)
                moTextEditorControl.Enabled = False

            Else
                LoadCode(sBasePath & oNode.Parent.Text & "\" & oNode.Text)

            End If

        End If

        ' update our closing and saving node
        If Not oNode Is Nothing Then msSelectedNode = oNode.Text

    End Sub

#Region "TXTBox Handlers"

    ''' <summary>
    ''' Double-clicking an output line that names a file opens that file at the reported line; see
    ''' ProcessErrorLine.
    ''' </summary>
    Private Sub txtBuild_doubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles txtBuild.DoubleClick

        ProcessErrorLine(txtBuild)

    End Sub

    Private Sub txtRuntimeErrors_doubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles txtRuntimeErrors.DoubleClick

        ProcessErrorLine(txtRuntimeErrors)

    End Sub

#End Region

#Region "Building Block Handlers"

    ''' <summary>
    ''' The toolbox supplies the text; the button and the toolbox's own insert event share
    ''' InsertBuildingBlock.
    ''' </summary>
    Private Sub cmdInsert_Click(sender As Object, e As EventArgs) Handles cmdInsert.Click

        InsertBuildingBlock(ctlFormulaBuildingBlocks1.InsertText)

    End Sub

    Private Sub ctlFormulaBuildingBlocks1_InsertSelectedBlock(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlFormulaBuildingBlocks1.InsertSelectedBlock

        InsertBuildingBlock(ctlFormulaBuildingBlocks1.InsertText)

    End Sub

    ''' <summary>
    ''' Category tests are case-insensitive. The code-only option is enabled for "All" and "Criteria
    ''' Library". The long-names option is enabled for "All" and for every category except the two
    ''' named in the second test. The column settings are then rechecked.
    ''' </summary>
    Private Sub ctlFormulaBuildingBlocks1_CategoryChanged(ByVal sNewCategory As String) Handles ctlFormulaBuildingBlocks1.CategoryChanged

        Dim bMain As Boolean

        ' disable / enable check boxes based on category
        bMain = (StrComp(ctlFormulaBuildingBlocks1.Category, "All", CompareMethod.Text) = 0)
        chkInsertCodeOnly.Enabled = bMain OrElse _
            StrComp(ctlFormulaBuildingBlocks1.Category, "Criteria Library", CompareMethod.Text) = 0
        chkInsertLongNames.Enabled = bMain OrElse
                (StrComp(ctlFormulaBuildingBlocks1.Category, "OmniLanguage", CompareMethod.Text) <> 0 AndAlso _
                StrComp(ctlFormulaBuildingBlocks1.Category, "Plotting", CompareMethod.Text) <> 0)

        ' adjust column settings
        ctlFormulaBuildingBlocks1.CheckColumnSettings()

    End Sub

    Private Sub chkInsertParams_CheckedChanged(sender As Object, e As EventArgs) Handles chkInsertParams.CheckedChanged

        ctlFormulaBuildingBlocks1.InsertParameters = chkInsertParams.Checked

    End Sub

    Private Sub chkInsertLongNames_CheckedChanged(sender As Object, e As EventArgs) Handles chkInsertLongNames.CheckedChanged

        ctlFormulaBuildingBlocks1.InsertLongNames = chkInsertLongNames.Checked

    End Sub

    Private Sub chkInsertCodeOnly_CheckedChanged(sender As Object, e As EventArgs) Handles chkInsertCodeOnly.CheckedChanged

        ctlFormulaBuildingBlocks1.InsertCodeOnly = chkInsertCodeOnly.Checked

    End Sub
    ''' <summary>
    ''' Guards the one-time part of Initialize; it becomes True after the first full call.
    ''' </summary>
    Private mbConstruct As Boolean
    ''' <summary>
    ''' Building blocks are reinitialized on every call, but LoadUI and the shortcuts run only once.
    ''' On the first call the building blocks are initialized before LoadUI, so they use the
    ''' designer's checkbox values; the stored category is applied afterwards through SetCategory.
    ''' </summary>
    Friend Sub Initialize(ByVal bAuthorizedPro As Boolean)

        ' this calls the building blocks initialize
        InitializeBuildingBlocks()

        ' load ui
        If mbConstruct Then
            Exit Sub
        End If
        LoadUI()
        InitShortcutMenus(bAuthorizedPro)
        mbConstruct = True
    End Sub

    ''' <summary>
    ''' Passes the current category, the two checkbox states and the settings file path, then adds
    ''' the extra language entries to the same toolbox.
    ''' </summary>
    Friend Sub InitializeBuildingBlocks()

        ' building blocks
        ctlFormulaBuildingBlocks1.Initialize(ctlFormulaBuildingBlocks1.Category, _
                                            chkInsertLongNames.Checked, _
                                            chkInsertParams.Checked, _
                                            UserAppPath & "\OT.otd", True, True, True, True, Editor.Enums.UserType.OmniLanguage)
        CFormulaBuildingBlockOmniLanguage.AddOmniLanguage(ctlFormulaBuildingBlocks1)

    End Sub

    ''' <summary>
    ''' Rebuilds the tree from scratch. First come the three script-type roots (only when
    ''' bAuthorizedPro is True), then every folder directly under VBA that passes the ignore test,
    ''' then the given files. The Substring(1) drops the leading character of each script directory
    ''' string, which elsewhere is appended straight after a base path.
    ''' </summary>
    Friend Sub SetFiles(ByVal asPaths() As String, ByVal bAuthorizedPro As Boolean)

        Dim nSubType As enumVBAScriptType
        Dim sBase As String
        Dim asFolder() As String
        Dim i As Integer
        Dim bIgnore As Boolean

        ' clear the tree
        TreeView1.Nodes.Clear()

        If bAuthorizedPro Then
            ' add the default directories
            TreeView1.Nodes.Add(CIDE.GetScriptDirectory(enumVBAScriptType.enuIndicator, "").Substring(1))
            TreeView1.Nodes.Add(CIDE.GetScriptDirectory(enumVBAScriptType.enuSystem, "").Substring(1))
            TreeView1.Nodes.Add(CIDE.GetScriptDirectory(enumVBAScriptType.enuStop, "").Substring(1))
        End If

        ' we want to add all the directories at the root of the directory to the tool.
        ' Except for the temporary working folder, and the script type folders
        sBase = UserAppPath & "\VBA"
        asFolder = System.IO.Directory.GetDirectories(sBase)
        For i = 0 To asFolder.Length - 1
            ' bIgnore stays True once set, so a folder is skipped if any script type matches it.
            bIgnore = False
            For nSubType = enumVBAScriptType.enuIndicator To enumVBAScriptType.enuEndEnum
                ' A folder is ignored when it equals a script-type directory, equals VBA\Temp, or
                ' contains a script-type directory. For example, if a script directory is VBA\X\Y,
                ' folder VBA\X is skipped because "...\VBA\X\Y" starts with "...\VBA\X\". The
                ' trailing separator keeps VBA\Xa from matching. Paths are compared in full form
                ' and case-insensitively.
                bIgnore = Not (Not bIgnore AndAlso StrComp(Path.GetFullPath(asFolder(i)), Path.GetFullPath(sBase & CIDE.GetScriptDirectory(nSubType, "")), CompareMethod.Text) <> 0 AndAlso _
                    StrComp(Path.GetFullPath(asFolder(i)), Path.GetFullPath(sBase & "\Temp"), CompareMethod.Text) <> 0) OrElse _
                    Path.GetFullPath(sBase & CIDE.GetScriptDirectory(nSubType, "")).StartsWith(Path.GetFullPath(asFolder(i)) & Path.DirectorySeparatorChar)
            Next
            If Not bIgnore Then TreeView1.Nodes.Add(Path.GetFileName(asFolder(i)))
        Next

        ' add the files to tree by default under different sections
        For i = 0 To asPaths.Length - 1
            ' Files are added under their folder node without selecting anything, so no
            ' AfterSelect fires per file.
            AddFileToTree(asPaths(i), True, False)
            ' save the path data here so we can always get relative paths
            If Not moFilePathTable.ContainsKey(Path.GetFileName(asPaths(i))) Then
                moFilePathTable.Add(Path.GetFileName(asPaths(i)), asPaths(i))
            End If
        Next i

        ' we now have the complete list of files. Lets set expanded nodes and selected nodes here.
        mbDirty = False

        ' Restoring expansion and selection last makes sure every node the stored settings name
        ' already exists.
        SetTreeViewNodesExpandedAndSelected()

    End Sub

    ''' <summary>
    ''' Switches to the given tabControl on the bottom
    ''' </summary>
    ''' <param name="nTab"></param>
    ''' <remarks></remarks>
    Friend Sub SwitchToTab(ByVal nTab As enuSwitchToTab)

        Select Case nTab
            Case enuSwitchToTab.enuBuild
                Me.tabControl.SelectedTab = tabBuild
            Case enuSwitchToTab.enuDebug
                Me.tabControl.SelectedTab = tabDebug
            Case enuSwitchToTab.enuRuntime
                Me.tabControl.SelectedTab = tabRuntime
        End Select

    End Sub

    ''' <summary>
    ''' Displays a runtime message on the last line, or on a new line
    ''' </summary>
    ''' <param name="sMessage"></param>
    ''' <remarks></remarks>
    Friend Sub ShowRuntimeMessage(ByVal sMessage As String, ByVal bAppend As Boolean)

        ' A Static local, so the count persists between calls on this form. A non-append call sets
        ' it to 1, and appends add lines until it reaches 100; the 100th-count append writes the
        ' notice instead (count 101), and later appends do nothing until the next non-append call.
        Static nLines As Integer

        If bAppend Then
            If nLines < MAXLINESRUNTIME Then
                nLines += 1
                ' Each append inserts a CrLf before the message, so lines stay separated.
                txtRuntimeErrors.Text += ControlChars.CrLf + sMessage
            ElseIf nLines = MAXLINESRUNTIME Then
                nLines += 1
                txtRuntimeErrors.Text += ControlChars.CrLf + "Too many runtime errors. Runtime error logging disabled. Re-compile to re-enable."
            Else
                ' nothing more to do
            End If
        Else
            nLines = 1
            txtRuntimeErrors.Text = sMessage
        End If


    End Sub

    ''' <summary>
    ''' Displays a debugging messages in the debug window
    ''' </summary>
    ''' <param name="sMessage"></param>
    ''' <remarks></remarks>
    Friend Sub ShowDebugMessage(ByVal sMessage As String, ByVal bAppend As Boolean)

        ' Same counting as ShowRuntimeMessage, but messages are appended without a separator, so
        ' callers must supply their own line breaks.
        Static nLines As Integer

        If bAppend Then
            If nLines < MAXLINESDEBUG Then
                nLines += 1
                msDebugMsg.Append(sMessage)

            ElseIf nLines = MAXLINESDEBUG Then
                nLines += 1
                msDebugMsg.Append("Too many debug messages. DebugMessages disabled. Re-compile to re-enable debug messages.")
            Else
                ' nothing more to do
            End If
        Else
            nLines = 1

            msDebugMsg = New Text.StringBuilder(sMessage)

        End If

        ' The text box is rewritten on every call, even when the message was dropped.
        txtDebug.Text = msDebugMsg.ToString()

    End Sub

    ''' <summary>
    ''' This message caches the compiler output.
    ''' </summary>
    ''' <param name="sMessage"></param>
    ''' <param name="bAppend"></param>
    ''' <remarks></remarks>
    Friend Sub ShowBuildMessage(ByVal sMessage As String, ByVal bAppend As Boolean)

        ' Text is appended as given, then the caret is moved to the end and scrolled into view.
        ' Refresh repaints at once because compiling runs on the UI thread.
        If bAppend Then
            txtBuild.Text += sMessage
        Else
            txtBuild.Text = sMessage
        End If
        txtBuild.SelectionStart = txtBuild.TextLength
        txtBuild.ScrollToCaret()
        txtBuild.Refresh()

    End Sub

    ''' <summary>
    ''' Forces the debug box to repaint while a long operation still holds the UI thread.
    ''' </summary>
    Friend Sub FlushDebugWindow()
        txtDebug.Refresh()
    End Sub

    ''' <summary>
    ''' The open file name and baseline are cleared first, so any SaveCode reached later, for
    ''' instance through a selection change, finds no open file and writes nothing to the deleted
    ''' path. The node and its table entry go next, and the editor is emptied before the Delete
    ''' event fires. The editor is then refreshed for whatever node is now selected.
    ''' </summary>
    Friend Sub DeleteVBAFile(ByVal sPath As String)

        msFileName = ""
        msCode = ""
        goMouse.Busy()

        ' delete from the tree view
        RemoveFileFromTree(sPath)

        ' new file, and fire event
        moTextEditorControl.NewFile()
        RaiseEvent Delete(sPath)
        mbDirty = True

        DisplaySelection(TreeView1.SelectedNode)
        goMouse.Done()

    End Sub

#End Region

#Region "Support Functions & Utilities"

    ''' <summary>
    ''' Only root nodes are checked, so the saved list holds expanded project folders, joined by
    ''' tabs, e.g. "ProjA&lt;Tab&gt;ProjB". The selected node text is saved beside it in the
    ''' settings file.
    ''' </summary>
    Private Sub SaveTreeViewNodesExpandedAndSelected()


        Dim oIni As CIni
        Dim sTempFile As String
        Dim nodeCurrent As TreeNode = Nothing
        Dim sExpandedNodes As String = ""

        sTempFile = UserAppPath & "\\OT.otd"
        oIni = New CIni(sTempFile, "INI")

        ' now save our expanded node values
        For Each nodeCurrent In Me.TreeView1.Nodes
            If nodeCurrent.IsExpanded Then
                If sExpandedNodes.Length > 0 Then
                    sExpandedNodes += ControlChars.Tab + nodeCurrent.Text
                Else
                    sExpandedNodes = nodeCurrent.Text
                End If
            End If
        Next

        ' now save the selected node value
        oIni.SaveData("frmIDE", "ExpandedNodes", sExpandedNodes)
        oIni.SaveData("frmIDE", "SelectedNode", msSelectedNode)

        oIni.Dispose()

    End Sub

    ''' <summary>
    ''' Setup the form when it is activated
    ''' expand and select the node that was left selected.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetTreeViewNodesExpandedAndSelected()

        Dim oIni As CIni
        Dim sTempFile As String
        Dim nodeCurrent As TreeNode = Nothing
        Dim nNode As Integer
        Dim sExpandedNodes As String = ""
        Dim oExpandedNodes As String()
        Dim oSep(0) As String

        sTempFile = UserAppPath & "\\OT.otd"
        oIni = New CIni(sTempFile, "INI")
        sExpandedNodes = oIni.LoadData("frmIDE", "ExpandedNodes", sExpandedNodes)

        'If the Expanded Nodes list is empty, select the first available script
        If sExpandedNodes.Length = 0 Then

            SelectFirstAvailableScript()

        Else

            oSep(0) = vbTab
            ' RemoveEmptyEntries drops blanks left by doubled or trailing tabs.
            oExpandedNodes = sExpandedNodes.Split(oSep, StringSplitOptions.RemoveEmptyEntries)

            ' run through all nodes, and expand if necessary
            For Each nodeCurrent In Me.TreeView1.Nodes
                For nNode = 0 To oExpandedNodes.Length - 1
                    If StrComp(nodeCurrent.Text, oExpandedNodes(nNode), CompareMethod.Text) = 0 Then
                        nodeCurrent.Expand()
                    End If
                Next nNode
            Next

            ' now select the node that was left selected
            msSelectedNode = oIni.LoadData("frmIDE", "SelectedNode", "")
            SetSelectNode(msSelectedNode)

        End If

        oIni.Dispose()

    End Sub

    ''' <summary>
    ''' Example: "...\VBA\Proj\calc.txt" gives sFile "calc.txt" and sDir "Proj". When a root node
    ''' named sDir exists, the file node is added under it (bAdd) or looked up among its children,
    ''' and is optionally selected. Selecting a node fires AfterSelect, which saves and loads.
    ''' </summary>
    Friend Sub AddFileToTree(ByVal sPath As String, ByVal bAdd As Boolean, ByVal bSelectNode As Boolean)
        Dim nodeCur, oNode As TreeNode
        Dim sFile As String
        Dim sDir As String
        Dim oScriptType As enumVBAScriptType
        Dim sParentFolderName As String

        sFile = Path.GetFileName(sPath)
        sDir = Path.GetDirectoryName(sPath)
        sDir = Path.GetFileName(sDir)

        ' first, find the directory node
        For Each nodeCur In TreeView1.Nodes
            If StrComp(nodeCur.Text, sDir, CompareMethod.Text) = 0 Then
                If bAdd Then
                    oNode = nodeCur.Nodes.Add(sFile)
                Else
                    ' we need to find the file node and select it
                    For Each oNode In nodeCur.Nodes
                        If StrComp(oNode.Text, sFile, CompareMethod.Text) = 0 Then Exit For
                    Next
                End If
                If bSelectNode And Not (oNode Is Nothing) Then TreeView1.SelectedNode = oNode
                Exit Sub
            End If
        Next nodeCur

        ' When no root matches, the grouping below runs only in debug mode; otherwise the file is
        ' left out of the tree.
        If Not gbDebug Then Exit Sub 'Only show folders and indicators in debug mode

        ' add the node
        oScriptType = CIDE.DetermineScriptType(sPath)

        'Sort lists and strategies into folders based on project
        If oScriptType = enumVBAScriptType.enuFilter Then
            oNode = FindNode(TreeView1.Nodes, "Lists")
            If oNode Is Nothing Then oNode = TreeView1.Nodes.Add("Lists")
            oNode = oNode.Nodes.Add(sDir)
        ElseIf oScriptType = enumVBAScriptType.enuTradePlans Or oScriptType = enumVBAScriptType.enuSystem Then
            oNode = FindNode(TreeView1.Nodes, "Strategies")
            If oNode Is Nothing Then oNode = TreeView1.Nodes.Add("Strategies")
            ' Example: "...\VBA\Proj\Sub\run.txt" gives "Proj".
            sParentFolderName = Path.GetFileName(Path.GetDirectoryName(Path.GetDirectoryName(sPath)))
            nodeCur = FindNode(oNode.Nodes, sParentFolderName)
            If nodeCur Is Nothing Then
                oNode = oNode.Nodes.Add(sParentFolderName)
            Else
                oNode = nodeCur
            End If
        Else
            oNode = TreeView1.Nodes.Add(sDir)
        End If

        ' add to the file node, if requested
        If bAdd Then
            oNode = oNode.Nodes.Add(sFile)
        End If

        ' select the node
        If bSelectNode Then TreeView1.SelectedNode = oNode

    End Sub

    ''' <summary>
    ''' Searches one level only and returns the first case-insensitive text match, or Nothing.
    ''' </summary>
    Private Shared Function FindNode(ByVal oNodes As TreeNodeCollection, ByVal sNode As String) As TreeNode

        For Each oNode As TreeNode In oNodes
            If StrComp(oNode.Text, sNode, CompareMethod.Text) = 0 Then Return oNode
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Handles removing the file path/node from the treeview
    ''' </summary>
    ''' <param name="sPath"></param>
    ''' <remarks></remarks>
    Private Sub RemoveFileFromTree(ByVal sPath As String)

        Dim nodeCur, oNode As TreeNode
        Dim sFile As String
        Dim sDir As String

        sFile = Path.GetFileName(sPath)
        sDir = Path.GetDirectoryName(sPath)
        sDir = Path.GetFileName(sDir)

        'try and remove the VBA file from the path table before looping through the tree
        moFilePathTable.Remove(sFile)

        ' first, find the directory node
        For Each nodeCur In TreeView1.Nodes
            If StrComp(nodeCur.Text, sDir, CompareMethod.Text) = 0 Then

                ' we need to find the node/file selected, remove it and get out of here
                For Each oNode In nodeCur.Nodes
                    If StrComp(oNode.Text, sFile, CompareMethod.Text) = 0 Then
                        TreeView1.Nodes.Remove(oNode)
                        Exit Sub
                    End If
                Next

            End If
        Next nodeCur

    End Sub

    ''' <summary>
    ''' Picks the first child of the first root, in tree order, that has children. That child may
    ''' itself be a folder node in grouped trees.
    ''' </summary>
    Private Sub SelectFirstAvailableScript()

        Dim nodeCur As TreeNode
        Dim nodeSel As TreeNode

        ' go through all root nodes
        For Each nodeCur In TreeView1.Nodes

            ' check for a child node
            nodeSel = nodeCur.FirstNode
            If Not nodeSel Is Nothing Then
                TreeView1.SelectedNode = nodeSel
                Exit Sub
            End If

        Next

    End Sub

    ''' <summary>
    ''' Matching is by text only and covers roots and their direct children, with each root checked
    ''' before its own children. When the same file name appears in two projects, the first project
    ''' in tree order wins.
    ''' </summary>
    Private Sub SetSelectNode(ByVal sNodeText As String)

        Dim nodeCur As TreeNode
        Dim nodeSel As TreeNode

        ' loop through all nodes
        For Each nodeCur In Me.TreeView1.Nodes

            ' if text is the same, select and exit
            If StrComp(nodeCur.Text, sNodeText, CompareMethod.Text) = 0 Then
                TreeView1.SelectedNode = nodeCur
                Exit Sub
            End If

            ' check all nodes for the selected node
            For Each nodeSel In nodeCur.Nodes
                If (Not nodeSel Is Nothing) Then
                    If StrComp(nodeSel.Text, sNodeText, CompareMethod.Text) = 0 Then
                        TreeView1.SelectedNode = nodeSel
                        Exit Sub
                    End If
                End If
            Next

        Next

    End Sub

    Private Sub ProcessErrorLine(ByVal oControl As TextBox)

        Dim sTxt As String
        Dim nPos As Integer
        Dim sLine As String
        Dim sFile As String
        Dim sLineNbr As String
        Dim nLineNbr As Integer
        Dim i As Integer
        Dim asLines() As String
        Dim asParts() As String
        Dim sPath As String

        sTxt = oControl.Text
        asLines = Split(sTxt, ControlChars.CrLf)
        For i = 0 To asLines.Length - 1

            ' extract the line
            sLine = asLines(i).Trim

            If InStr(sLine, "FileName", CompareMethod.Text) > 0 Then

                ' determine the position of the error line that was double clicked
                nPos = GetStartPosInSelection(sTxt, sLine, oControl.SelectionStart)

                ' skip the line if error line not found, or double click occured outside of the error line
                If nPos = -1 Then Continue For

                'select error line
                oControl.Select(nPos, sLine.Length)

                ' get the file name
                asParts = Split(sLine, ";")
                ' The file name is taken from between the first and second colon of the part
                ' before the first semicolon.
                sFile = Split(asParts(0), ":")(1).Trim
                sPath = CStr(moFilePathTable.Item(sFile))

                ' open the file within the editor, add the file node
                moTextEditorControl.Enabled = True
                SaveCode(False)

                AddFileToTree(sPath, False, True)
                LoadCode(sPath)

                ' and parse to line to troubleshoot
                If asParts(1).IndexOf(":") <> -1 Then
                    sLineNbr = Split(asParts(1), ":")(1).Trim
                    nLineNbr = Integer.Parse(sLineNbr) - 1
                    moTextEditorControl.Focus()
                    moTextEditorControl.ActiveTextAreaControl.SelectionManager.ClearSelection()
                    moTextEditorControl.ActiveTextAreaControl.Caret.Line = nLineNbr
                    moTextEditorControl.ActiveTextAreaControl.ScrollToCaret()
                    Exit For
                End If

            End If

        Next i

    End Sub
    ''' <summary>
    ''' Returns the line's start offset only when nSelStart falls inside it (start inclusive, end
    ''' exclusive). Example: a line starting at 5 with length 21 accepts offsets 5 to 25, so a caret
    ''' at 10 returns 5 and a caret at 2 returns -1. IndexOf finds the first occurrence, so two
    ''' identical lines both map to the first.
    ''' </summary>
    Private Function GetStartPosInSelection(ByVal sTxt As String, ByVal sLine As String, ByVal nSelStart As Integer) As Integer

        Dim nStartPos As Integer

        ' get the start position of the line
        nStartPos = sTxt.IndexOf(sLine)

        ' if character range selected is outside of the error line, return -1
        If nSelStart < nStartPos + sLine.Length AndAlso nSelStart >= nStartPos Then
            Return nStartPos
        Else
            Return -1
        End If

    End Function


    ''' <summary>
    ''' Swaps the compile button for the cancel button and locks the mouse. The caller's cancel flag
    ''' is recorded and reset to False so a stale cancel cannot stop this build, then restored in
    ''' Finally. The open file is saved, Compile is raised for all projects, and a final status line
    ''' is appended: canceled, completed when sErrors stays empty, or failed.
    ''' </summary>
    Private Sub SaveAndCompile(ByVal bForce As Boolean)

        ' Starts as String.Empty because success is judged by comparing against String.Empty.
        Dim sErrors As String = String.Empty
        'Cancelation
        cmdCancelBuild.Visible = True
        cmdCompile.Visible = False

        ' save current cursor
        Dim oCursor As Windows.Forms.Cursor = txtBuild.Cursor
        Dim bCanceled As Boolean

        ' is the process canceled?
        bCanceled = goProcess.ProcessIsCanceled

        ' enable cancel
        goIDE.EnableCancelation = True

        ' do not allow clicking on the screen during recalc

        goMouse.Locked = True
        Me.Cursor = System.Windows.Forms.Cursors.AppStarting
        txtBuild.Cursor = System.Windows.Forms.Cursors.AppStarting
        goProcess.ProcessIsCanceled = False

        Try
            ' Lets the button swap and cursor change paint before the Compile handler holds the UI
            ' thread.
            Application.DoEvents()

            SaveCode(False)

            RaiseEvent Compile(Me, enuVBACompileProject.CompileAll, "", bForce, sErrors)

            If goProcess.ProcessIsCanceled Then
                ShowBuildMessage("Build canceled.", True)
            Else
                If sErrors = String.Empty Then 'kept getting null values for sErrors in debug mode
                    ShowBuildMessage("Build completed.", True)
                Else
                    ShowBuildMessage("Build failed.", True)
                End If
            End If

        Finally
            ' Runs even if the save or the handler throws, so the buttons, cursors, lock and
            ' cancel flag always return to their earlier state.
            cmdCancelBuild.Visible = False
            cmdCompile.Visible = True

            ' clear cancel
            goIDE.EnableCancelation = False
            goProcess.ProcessIsCanceled = bCanceled

            ' reset the cursor
            Me.Cursor = System.Windows.Forms.Cursors.Default
            txtBuild.Cursor = oCursor

            ' release current cursor
            goMouse.Locked = False

            ' not dirty
            mbDirty = False
        End Try

    End Sub

#End Region

#Region "File Management"

    ''' <summary>
    ''' Logic to handle saving the code. Honors the bForceSave
    ''' Also sets the dirty flag to true.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub SaveCode(ByVal bForceSave As Boolean)

        ' Is there a file loaded AND,
        ' has something really changed OR do we not care (bForceSave=true)?
        ' ie. load code, cut and then paste the text. this registers as a change. 
        ' do not pester user on this. intelligently checks the data before asking the
        ' user is they want to save the changes.
        If (msFileName.Length > 0 AndAlso _
            moTextEditorControl.GetCurrentText <> msCode) OrElse bForceSave Then

            ' save the current code
            msCode = moTextEditorControl.GetCurrentText
            moTextEditorControl.SaveFile(msFileName)
            mbDirty = True
        End If

    End Sub

    ''' <summary>
    ''' A Nothing path becomes an empty string. If the file exists, the text returned by LoadFile
    ''' becomes the change baseline. Otherwise the editor is emptied and msFileName still keeps the
    ''' path, so the next changed save creates the file there.
    ''' </summary>
    Private Sub LoadCode(ByVal sFileName As String)

        If sFileName Is Nothing Then sFileName = ""

        If msFileName <> sFileName Then msFileName = sFileName

        If File.Exists(msFileName) Then
            msCode = moTextEditorControl.LoadFile(sFileName, 0, True)
        Else
            msCode = ""
            moTextEditorControl.NewFile()
        End If

    End Sub

#End Region

#Region "I/O"

    ''' <summary>
    ''' Reads the same keys SaveUI writes. Each pane defaults to 150 pixels and the toolbox category
    ''' to "All". The stored category is applied to the building blocks after the checkboxes are
    ''' set.
    ''' </summary>
    Private Sub LoadUI()

        Dim oIni As New CIni(UserAppPath & "\\OT.otd", "INI")

        ' set size and location
        oIni.RestoreFormPosition(Me, Me.Location, Me.Size)
        pnlTopLeft.Width = oIni.LoadData("frmIDE", "LeftPane", 150)
        pnlTopRight.Width = oIni.LoadData("frmIDE", "RightPane", 150)
        pnlBottom.Height = oIni.LoadData("frmIDE", "BottomPane", 150)

        chkInsertCodeOnly.Checked = oIni.LoadData("FormulaBuilder", "InsertCodeOnly", False)
        chkInsertLongNames.Checked = oIni.LoadData("FormulaBuilder", "InsertLongNames", False)
        chkInsertParams.Checked = oIni.LoadData("FormulaBuilder", "InsertParams", True)
        Dim sCategory As String = oIni.LoadData("FormulaBuilder", "ToolboxCategory", "All")
        Me.ctlFormulaBuildingBlocks1.SetCategory(sCategory)

        oIni.Dispose()

    End Sub

    ''' <summary>
    ''' Saves form position, pane sizes, checkbox states and category, then the toolbox's own
    ''' settings and the tree state, all to the same settings file.
    ''' </summary>
    Private Sub SaveUI()

        Dim sTempFile As String
        Dim nodeCurrent As TreeNode = Nothing
        Dim oIni As CIni

        sTempFile = UserAppPath & "\\OT.otd"
        oIni = New CIni(sTempFile, "INI")

        ' save form's position & size
        oIni.SaveFormPosition(Me)
        oIni.SaveData("frmIDE", "LeftPane", pnlTopLeft.Width)
        oIni.SaveData("frmIDE", "RightPane", pnlTopRight.Width)
        oIni.SaveData("frmIDE", "BottomPane", pnlBottom.Height)

        ' save the form's state
        oIni.SaveData("FormulaBuilder", "InsertLongNames", chkInsertLongNames.Checked)
        oIni.SaveData("FormulaBuilder", "InsertParams", chkInsertParams.Checked)
        oIni.SaveData("FormulaBuilder", "InsertCodeOnly", chkInsertCodeOnly.Checked)
        oIni.SaveData("FormulaBuilder", "ToolboxCategory", ctlFormulaBuildingBlocks1.Category)

        ' save the category settings
        ctlFormulaBuildingBlocks1.SaveSettings(sTempFile)

        ' save tree and expand nodes
        SaveTreeViewNodesExpandedAndSelected()

        oIni.Dispose()

    End Sub
    ''' <summary>
    ''' Returns True only after the new file is registered, shown and saved. An empty name, a name
    ''' that fails SafeVBAName, a duplicate name or no selected node returns False with nothing
    ''' created.
    ''' </summary>
    Private Function CreateNewFile(ByVal nScriptType As enumVBAScriptType) As Boolean

        Dim nodeSel As TreeNode
        Dim sName As String
        Dim sFileName As String
        Dim sProject As String

        sName = InputBox(TL("Enter the name for the function"), TL("Function Name")).Trim

        ' abort?
        If Len(sName) = 0 Then
            Return False
        End If

        ' replaces all invalid filename characters with , underscore . should be OK, but sometimes carries significance
        sFileName = FileNameFixup(sName)
        If Not CIDE.SafeVBAName(sName) Then
            Return False
        End If

        ' Any name not ending in .txt or .vb gets ".txt" appended, so "Calc" becomes "Calc.txt"
        ' while "Calc.vb" is kept.
        If StrComp(Path.GetExtension(sFileName), ".txt", CompareMethod.Text) <> 0 AndAlso _
            StrComp(Path.GetExtension(sFileName), ".vb", CompareMethod.Text) <> 0 Then
            sFileName += ".txt"
        End If

        ' is this a unique file name?
        If moFilePathTable.ContainsKey(sFileName) Then

            ' this file already exists!
            Dim sParentFolderName As String = Path.GetFileName(Path.GetDirectoryName(CStr(Me.moFilePathTable.Item(sFileName)))) + "\" + Path.GetFileName(sFileName)
            MsgBox(TL("A file with this name already exists! Please enter a unique name."), _
                MsgBoxStyle.Exclamation, TL("Not unique file name: %1", sParentFolderName))
            Return False

        End If

        ' set the directory for the file
        nodeSel = TreeView1.SelectedNode
        ' The target project is the selected root, or the parent of a selected file.
        If nodeSel Is Nothing Then Return False
        If nodeSel.Parent IsNot Nothing Then nodeSel = nodeSel.Parent
        sProject = nodeSel.Text

        ' New scripts in a global directory go to the script-type directory for nScriptType
        ' instead; that folder is created if missing.
        If CIDE.IsGlobalDirectory(UserAppPath & "\VBA\" & sProject) Then
            sProject = CIDE.GetScriptDirectory(nScriptType, "")
        End If
        If Not Directory.Exists(UserAppPath & "\VBA\" & sProject) Then
            Directory.CreateDirectory(UserAppPath & "\VBA\" & sProject)
        End If

        ' add the file
        Me.moFilePathTable.Add(sFileName, UserAppPath & "\VBA\" & sProject & "\" & sFileName)
        ' Adding the node selected fires AfterSelect, which saves the previous file and opens the
        ' new, not-yet-existing path as an empty editor.
        AddFileToTree(UserAppPath & "\VBA\" & sProject & "\" & sFileName, True, True)

        ' and display the selection
        DisplaySelection(TreeView1.SelectedNode)

        ' now save
        ' Create a blank script and save it
        If nScriptType <> enumVBAScriptType.enuMeasurement OrElse StrComp(sProject, CIDE.GetScriptDirectory(enumVBAScriptType.enuMeasurement, ""), CompareMethod.Text) <> 0 Then
            moTextEditorControl.Text = CIDE.GetScriptDirective(nScriptType) + ControlChars.CrLf + ControlChars.CrLf
        Else
            moTextEditorControl.Text = ""
        End If

        ' New indicator scripts also get a default return line so they have a value to return.
        If nScriptType = enumVBAScriptType.enuIndicator Then
            moTextEditorControl.Text = moTextEditorControl.Text + "Return 0     ' Return the value calculated by the indicator" + ControlChars.CrLf
        End If

        ' Forced because the file does not exist yet; this write creates it with the starting
        ' text.
        SaveCode(True)
        moTextEditorControl.Refresh()
        moTextEditorControl.Focus()

        Return True

    End Function

#End Region

    ''' <summary>
    ''' Text goes in at the editor's current position, and focus returns to the editor so typing can
    ''' continue.
    ''' </summary>
    Private Sub InsertBuildingBlock(ByVal sInsertText As String)

        moTextEditorControl.InsertText(sInsertText)
        moTextEditorControl.Focus()

    End Sub
    ''' <summary>
    ''' Sets every caption and tooltip through TL; the ampersands mark each control's access key.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        Me.Text = TL("OmniLanguage IDE")
        tabBuild.Text = TL("Build")
        tabRuntime.Text = TL("Runtime Errors")
        tabDebug.Text = TL("Debug")
        cmdOK.Text = TL("&OK")
        cmdCompile.Text = TL("&Compile")
        cmdInsert.Text = TL("&Insert")
        chkInsertParams.Text = TL("Insert &Parameters")
        chkInsertLongNames.Text = TL("Insert &Long Names")
        chkInsertCodeOnly.Text = TL("Insert &Code Only")

        ' File Menu
        mnuFile.Text = TL("&File")
        mnuFileNew.Text = TL("&New...")
        Me.mnuFileNewIndicator.Text = TL("&Indicator...")
        Me.mnuFileNewSystem.Text = TL("&System...")
        Me.mnuFileNewStop.Text = TL("S&top...")
        Me.mnuFileNewProject.Text = TL("&Project...")
        mnuFileSave.Text = TL("&Save")
        Me.mnuFileSaveAs.Text = TL("&Save As...")
        mnuFileDelete.Text = TL("&Delete...")
        mnuFilePrint.Text = TL("&Print...")
        mnuFileClose.Text = TL("&Close")

        ' popup menu
        mnuPopupNew.Text = TL("&New...")
        Me.mnuPopupNewIndicator.Text = TL("&Indicator...")
        Me.mnuPopupNewSystem.Text = TL("&System...")
        Me.mnuPopupNewStop.Text = TL("S&top...")
        Me.mnuPopupNewProject.Text = TL("&Project...")
        Me.mnuPopupSave.Text = TL("&Save")
        Me.mnuPopupSaveAs.Text = TL("&Save As...")
        mnuPopupDelete.Text = TL("&Delete...")
        mnuPopupPrint.Text = TL("&Print...")
        mnuPopupCompile.Text = TL("&Compile")

        ' Edit Menu
        mnuEdit.Text = TL("&Edit")
        mnuEditUndo.Text = TL("&Undo")
        mnuEditRedo.Text = TL("&Redo")
        mnuEditCut.Text = TL("Cu&t")
        mnuEditCopy.Text = TL("&Copy")
        mnuEditPaste.Text = TL("&Paste")
        mnuEditDelete.Text = TL("&Delete")
        mnuEditSelectAll.Text = TL("Select &All")
        mnuEditGoTo.Text = TL("&Go To...")
        mnuEditComment.Text = TL("Co&mment Selection")
        mnuEditUncomment.Text = TL("Unc&omment Selection")
        mnuEditIncreaseIndent.Text = TL("&Increase Line Indent")
        mnuEditDecreaseIndent.Text = TL("Decrea&se Line Indent")

        ' Build Menu
        mnuBuild.Text = TL("&Build")
        mnuBuildCompile.Text = TL("&Compile")
        mnuBuildReCompileAll.Text = TL("&Recompile All Projects")
        mnuBuildReCompileCurrent.Text = TL("Recompile Current &Project")

        'Help Menu
        mnuHelp.Text = TL("&Help")
        mnuHelpContents.Text = TL("&Contents")
        mnuHelpIndex.Text = TL("&Index")
        mnuHelpSearch.Text = TL("&Search")

        ' Tooltips
        ToolTip1.SetToolTip(TreeView1, TL("List of projects and files."))
        ToolTip1.SetToolTip(cmdCompile, TL("Compile all projects."))
        ToolTip1.SetToolTip(cmdOK, TL("Close, and Compile if necessary."))
        ToolTip1.SetToolTip(cmdInsert, TL("Insert the selected code"))
        ToolTip1.SetToolTip(chkInsertParams, TL("When inserting code, also insert parameters."))
        ToolTip1.SetToolTip(chkInsertLongNames, TL("Insert long name, or short name."))
        ToolTip1.SetToolTip(chkInsertCodeOnly, TL("Insert code contained inside the formula, or the formula name."))
        tabBuild.ToolTipText = TL("Displays build errors.")
        tabDebug.ToolTipText = TL("Displays debugging information.")
        tabRuntime.ToolTipText = TL("Displays runtime errors.")

    End Sub

    ''' <summary>
    ''' Only sets the flag. SaveAndCompile reads it after the Compile handler returns to choose the
    ''' status line, and then restores the earlier value.
    ''' </summary>
    Private Sub cmdCancelBuild_Click(sender As Object, e As EventArgs) Handles cmdCancelBuild.Click

        'Force the cancel variable to True so that we stop compiling at the next ProcessIsCanceled Property check
        goProcess.ProcessIsCanceled = True

    End Sub
End Class
