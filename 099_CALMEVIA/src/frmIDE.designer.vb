<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIDE
    Inherits CallaRo.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents tabControl As System.Windows.Forms.TabControl
    Friend WithEvents tabBuild As System.Windows.Forms.TabPage
    Friend WithEvents tabRuntime As System.Windows.Forms.TabPage
    Friend WithEvents tabDebug As System.Windows.Forms.TabPage
    Friend WithEvents txtRuntimeErrors As System.Windows.Forms.TextBox
    Friend WithEvents txtDebug As System.Windows.Forms.TextBox
    Friend WithEvents txtBuild As System.Windows.Forms.TextBox
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents mnuMainMenu As System.Windows.Forms.MainMenu
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdCompile As Button
    Friend WithEvents mnuFileNew As MenuItem
    Friend WithEvents mnuFileSave As MenuItem
    Friend WithEvents mnuFileClose As MenuItem
    Friend WithEvents mnuFile As MenuItem
    Friend WithEvents mnuPopup As ContextMenu
    Friend WithEvents mnuPopupNew As MenuItem
    Friend WithEvents mnuPopupSave As MenuItem
    Friend WithEvents mnuPopupDelete As MenuItem
    Friend WithEvents mnuPopupCompile As MenuItem
    Friend WithEvents pnlTop As Panel
    Friend WithEvents pnlBottom As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents pnlTopLeft As Panel
    Friend WithEvents SplitterBottom As Splitter
    Friend WithEvents pnlTopRight As Panel
    Friend WithEvents pnlTopFill As Panel
    Friend WithEvents SplitterTopLeft As Splitter
    Friend WithEvents SplitterTopRight As Splitter
    Friend WithEvents cmdOK As Button
    Friend WithEvents chkInsertParams As CheckBox
    Friend WithEvents cmdInsert As Button
    Friend WithEvents ctlFormulaBuildingBlocks1 As ctlFormulaBuildingBlocks
    Friend WithEvents chkInsertLongNames As CheckBox
    Friend WithEvents chkInsertCodeOnly As CheckBox
    Friend WithEvents mnuEdit As MenuItem
    Friend WithEvents mnuEditCut As MenuItem
    Friend WithEvents mnuEditCopy As MenuItem
    Friend WithEvents mnuEditPaste As MenuItem
    Friend WithEvents mnuEditDelete As MenuItem
    Friend WithEvents mnuEditSelectAll As MenuItem
    Friend WithEvents mnuEditGoTo As MenuItem
    Friend WithEvents mnuBuild As MenuItem
    Friend WithEvents mnuBuildReCompileCurrent As MenuItem
    Friend WithEvents mnuBuildReCompileAll As MenuItem
    Friend WithEvents mnuFileDelete As MenuItem
    Friend WithEvents mnuHelp As MenuItem
    Friend WithEvents mnuHelpContents As MenuItem
    Friend WithEvents mnuEditUndo As MenuItem
    Friend WithEvents mnuEditRedo As MenuItem
    Friend WithEvents mnuEditComment As MenuItem
    Friend WithEvents mnuEditUncomment As MenuItem
    Friend WithEvents mnuEditIncreaseIndent As MenuItem
    Friend WithEvents mnuEditDecreaseIndent As MenuItem
    Friend WithEvents mnuHelpIndex As MenuItem
    Friend WithEvents mnuHelpSearch As MenuItem
    Friend WithEvents mnuFilePrint As MenuItem
    Friend WithEvents mnuFileSaveAs As MenuItem
    Friend WithEvents mnuPopupSaveAs As MenuItem
    Friend WithEvents mnuPopupPrint As MenuItem
    Friend WithEvents mnuFileNewIndicator As MenuItem
    Friend WithEvents mnuFileNewSystem As MenuItem
    Friend WithEvents mnuFileNewStop As MenuItem
    Friend WithEvents mnuFileNewProject As MenuItem
    Friend WithEvents mnuFileNewSeparator1 As MenuItem
    Friend WithEvents mnuFileSeparator1 As MenuItem
    Friend WithEvents menuFileSeperator2 As MenuItem
    Friend WithEvents mnuEditSeparator1 As MenuItem
    Friend WithEvents mnuEditSeparator2 As MenuItem
    Friend WithEvents mnuEditSeparator3 As MenuItem
    Friend WithEvents mnuEditSeparator4 As MenuItem
    Friend WithEvents mnuPopupSeparator1 As MenuItem
    Friend WithEvents mnuPopupSeparator2 As MenuItem
    Friend WithEvents mnuPopupNewIndicator As MenuItem
    Friend WithEvents mnuPopupNewStop As MenuItem
    Friend WithEvents MenuItem4 As MenuItem
    Friend WithEvents mnuPopupNewProject As MenuItem
    Friend WithEvents mnuPopupNewSystem As MenuItem
    Friend WithEvents mnuFileNewMeasurement As MenuItem
    Friend WithEvents mnuBuildCompile As MenuItem
    Friend WithEvents cmdCancelBuild As Button
    Friend WithEvents mnuPopupNewMeasurement As MenuItem

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmIDE))
        Me.tabControl = New System.Windows.Forms.TabControl()
        Me.tabBuild = New System.Windows.Forms.TabPage()
        Me.txtBuild = New System.Windows.Forms.TextBox()
        Me.tabRuntime = New System.Windows.Forms.TabPage()
        Me.txtRuntimeErrors = New System.Windows.Forms.TextBox()
        Me.tabDebug = New System.Windows.Forms.TabPage()
        Me.txtDebug = New System.Windows.Forms.TextBox()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.mnuMainMenu = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnuFile = New System.Windows.Forms.MenuItem()
        Me.mnuFileNew = New System.Windows.Forms.MenuItem()
        Me.mnuFileNewIndicator = New System.Windows.Forms.MenuItem()
        Me.mnuFileNewSystem = New System.Windows.Forms.MenuItem()
        Me.mnuFileNewStop = New System.Windows.Forms.MenuItem()
        Me.mnuFileNewMeasurement = New System.Windows.Forms.MenuItem()
        Me.mnuFileNewSeparator1 = New System.Windows.Forms.MenuItem()
        Me.mnuFileNewProject = New System.Windows.Forms.MenuItem()
        Me.mnuFileSave = New System.Windows.Forms.MenuItem()
        Me.mnuFileSaveAs = New System.Windows.Forms.MenuItem()
        Me.mnuFileDelete = New System.Windows.Forms.MenuItem()
        Me.mnuFileSeparator1 = New System.Windows.Forms.MenuItem()
        Me.mnuFilePrint = New System.Windows.Forms.MenuItem()
        Me.menuFileSeperator2 = New System.Windows.Forms.MenuItem()
        Me.mnuFileClose = New System.Windows.Forms.MenuItem()
        Me.mnuEdit = New System.Windows.Forms.MenuItem()
        Me.mnuEditUndo = New System.Windows.Forms.MenuItem()
        Me.mnuEditRedo = New System.Windows.Forms.MenuItem()
        Me.mnuEditSeparator1 = New System.Windows.Forms.MenuItem()
        Me.mnuEditCut = New System.Windows.Forms.MenuItem()
        Me.mnuEditCopy = New System.Windows.Forms.MenuItem()
        Me.mnuEditPaste = New System.Windows.Forms.MenuItem()
        Me.mnuEditDelete = New System.Windows.Forms.MenuItem()
        Me.mnuEditSeparator2 = New System.Windows.Forms.MenuItem()
        Me.mnuEditSelectAll = New System.Windows.Forms.MenuItem()
        Me.mnuEditSeparator3 = New System.Windows.Forms.MenuItem()
        Me.mnuEditGoTo = New System.Windows.Forms.MenuItem()
        Me.mnuEditSeparator4 = New System.Windows.Forms.MenuItem()
        Me.mnuEditComment = New System.Windows.Forms.MenuItem()
        Me.mnuEditUncomment = New System.Windows.Forms.MenuItem()
        Me.mnuEditIncreaseIndent = New System.Windows.Forms.MenuItem()
        Me.mnuEditDecreaseIndent = New System.Windows.Forms.MenuItem()
        Me.mnuBuild = New System.Windows.Forms.MenuItem()
        Me.mnuBuildCompile = New System.Windows.Forms.MenuItem()
        Me.mnuBuildReCompileCurrent = New System.Windows.Forms.MenuItem()
        Me.mnuBuildReCompileAll = New System.Windows.Forms.MenuItem()
        Me.mnuHelp = New System.Windows.Forms.MenuItem()
        Me.mnuHelpContents = New System.Windows.Forms.MenuItem()
        Me.mnuHelpIndex = New System.Windows.Forms.MenuItem()
        Me.mnuHelpSearch = New System.Windows.Forms.MenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCompile = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.mnuPopup = New System.Windows.Forms.ContextMenu()
        Me.mnuPopupNew = New System.Windows.Forms.MenuItem()
        Me.mnuPopupNewIndicator = New System.Windows.Forms.MenuItem()
        Me.mnuPopupNewSystem = New System.Windows.Forms.MenuItem()
        Me.mnuPopupNewStop = New System.Windows.Forms.MenuItem()
        Me.mnuPopupNewMeasurement = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.mnuPopupNewProject = New System.Windows.Forms.MenuItem()
        Me.mnuPopupSave = New System.Windows.Forms.MenuItem()
        Me.mnuPopupSaveAs = New System.Windows.Forms.MenuItem()
        Me.mnuPopupDelete = New System.Windows.Forms.MenuItem()
        Me.mnuPopupSeparator1 = New System.Windows.Forms.MenuItem()
        Me.mnuPopupPrint = New System.Windows.Forms.MenuItem()
        Me.mnuPopupSeparator2 = New System.Windows.Forms.MenuItem()
        Me.mnuPopupCompile = New System.Windows.Forms.MenuItem()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.pnlTopFill = New System.Windows.Forms.Panel()
        Me.SplitterTopLeft = New System.Windows.Forms.Splitter()
        Me.SplitterTopRight = New System.Windows.Forms.Splitter()
        Me.pnlTopRight = New System.Windows.Forms.Panel()
        Me.chkInsertCodeOnly = New System.Windows.Forms.CheckBox()
        Me.cmdInsert = New System.Windows.Forms.Button()
        Me.chkInsertParams = New System.Windows.Forms.CheckBox()
        Me.chkInsertLongNames = New System.Windows.Forms.CheckBox()
        Me.ctlFormulaBuildingBlocks1 = New ctlFormulaBuildingBlocks()
        Me.pnlTopLeft = New System.Windows.Forms.Panel()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.cmdCancelBuild = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SplitterBottom = New System.Windows.Forms.Splitter()
        Me.tabControl.SuspendLayout()
        Me.tabBuild.SuspendLayout()
        Me.tabRuntime.SuspendLayout()
        Me.tabDebug.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.pnlTopRight.SuspendLayout()
        Me.pnlTopLeft.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabControl
        '
        Me.tabControl.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.tabControl.Controls.Add(Me.tabBuild)
        Me.tabControl.Controls.Add(Me.tabRuntime)
        Me.tabControl.Controls.Add(Me.tabDebug)
        Me.tabControl.Location = New System.Drawing.Point(4, 0)
        Me.tabControl.Name = "tabControl"
        Me.tabControl.SelectedIndex = 0
        Me.tabControl.ShowToolTips = True
        Me.tabControl.Size = New System.Drawing.Size(852, 128)
        Me.tabControl.TabIndex = 2
        '
        'tabBuild
        '
        Me.tabBuild.Controls.Add(Me.txtBuild)
        Me.tabBuild.Location = New System.Drawing.Point(4, 22)
        Me.tabBuild.Name = "tabBuild"
        Me.tabBuild.Size = New System.Drawing.Size(844, 102)
        Me.tabBuild.TabIndex = 0
        Me.tabBuild.Text = "Build"
        '
        'txtBuild
        '
        Me.txtBuild.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtBuild.BackColor = System.Drawing.SystemColors.Control
        Me.txtBuild.Location = New System.Drawing.Point(4, 4)
        Me.txtBuild.MaxLength = 0
        Me.txtBuild.Multiline = True
        Me.txtBuild.Name = "txtBuild"
        Me.txtBuild.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtBuild.Size = New System.Drawing.Size(837, 100)
        Me.txtBuild.TabIndex = 3
        '
        'tabRuntime
        '
        Me.tabRuntime.Controls.Add(Me.txtRuntimeErrors)
        Me.tabRuntime.Location = New System.Drawing.Point(4, 22)
        Me.tabRuntime.Name = "tabRuntime"
        Me.tabRuntime.Size = New System.Drawing.Size(844, 102)
        Me.tabRuntime.TabIndex = 1
        Me.tabRuntime.Text = "Runtime Errors"
        '
        'txtRuntimeErrors
        '
        Me.txtRuntimeErrors.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtRuntimeErrors.Location = New System.Drawing.Point(4, 4)
        Me.txtRuntimeErrors.Multiline = True
        Me.txtRuntimeErrors.Name = "txtRuntimeErrors"
        Me.txtRuntimeErrors.ReadOnly = True
        Me.txtRuntimeErrors.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRuntimeErrors.Size = New System.Drawing.Size(837, 100)
        Me.txtRuntimeErrors.TabIndex = 0
        '
        'tabDebug
        '
        Me.tabDebug.Controls.Add(Me.txtDebug)
        Me.tabDebug.Location = New System.Drawing.Point(4, 22)
        Me.tabDebug.Name = "tabDebug"
        Me.tabDebug.Size = New System.Drawing.Size(844, 102)
        Me.tabDebug.TabIndex = 2
        Me.tabDebug.Text = "Debug"
        '
        'txtDebug
        '
        Me.txtDebug.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtDebug.Location = New System.Drawing.Point(4, 4)
        Me.txtDebug.MaxLength = 0
        Me.txtDebug.Multiline = True
        Me.txtDebug.Name = "txtDebug"
        Me.txtDebug.ReadOnly = True
        Me.txtDebug.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDebug.Size = New System.Drawing.Size(837, 100)
        Me.txtDebug.TabIndex = 1
        '
        'TreeView1
        '
        Me.TreeView1.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TreeView1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeView1.HideSelection = False
        Me.TreeView1.ItemHeight = 18
        Me.TreeView1.Location = New System.Drawing.Point(4, 4)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(225, 243)
        Me.TreeView1.TabIndex = 0
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.Filter = "Text Files (*.txt) | *.txt"
        '
        'mnuMainMenu
        '
        Me.mnuMainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuEdit, Me.mnuBuild, Me.mnuHelp})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileNew, Me.mnuFileSave, Me.mnuFileSaveAs, Me.mnuFileDelete, Me.mnuFileSeparator1, Me.mnuFilePrint, Me.menuFileSeperator2, Me.mnuFileClose})
        Me.mnuFile.Text = "&File"
        '
        'mnuFileNew
        '
        Me.mnuFileNew.Index = 0
        Me.mnuFileNew.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileNewIndicator, Me.mnuFileNewSystem, Me.mnuFileNewStop, Me.mnuFileNewMeasurement, Me.mnuFileNewSeparator1, Me.mnuFileNewProject})
        Me.mnuFileNew.Text = "&New..."
        '
        'mnuFileNewIndicator
        '
        Me.mnuFileNewIndicator.Index = 0
        Me.mnuFileNewIndicator.Text = "Indicator..."
        '
        'mnuFileNewSystem
        '
        Me.mnuFileNewSystem.Index = 1
        Me.mnuFileNewSystem.Text = "System..."
        '
        'mnuFileNewStop
        '
        Me.mnuFileNewStop.Index = 2
        Me.mnuFileNewStop.Text = "Stop..."
        '
        'mnuFileNewMeasurement
        '
        Me.mnuFileNewMeasurement.Index = 3
        Me.mnuFileNewMeasurement.Text = "Measurement..."
        '
        'mnuFileNewSeparator1
        '
        Me.mnuFileNewSeparator1.Index = 4
        Me.mnuFileNewSeparator1.Text = "-"
        '
        'mnuFileNewProject
        '
        Me.mnuFileNewProject.Index = 5
        Me.mnuFileNewProject.Text = "Project..."
        '
        'mnuFileSave
        '
        Me.mnuFileSave.Index = 1
        Me.mnuFileSave.Text = "&Save"
        '
        'mnuFileSaveAs
        '
        Me.mnuFileSaveAs.Index = 2
        Me.mnuFileSaveAs.Text = "Save As..."
        '
        'mnuFileDelete
        '
        Me.mnuFileDelete.Index = 3
        Me.mnuFileDelete.Text = "&Delete"
        '
        'mnuFileSeparator1
        '
        Me.mnuFileSeparator1.Index = 4
        Me.mnuFileSeparator1.Text = "-"
        '
        'mnuFilePrint
        '
        Me.mnuFilePrint.Index = 5
        Me.mnuFilePrint.Text = "Print"
        '
        'menuFileSeperator2
        '
        Me.menuFileSeperator2.Index = 6
        Me.menuFileSeperator2.Text = "-"
        '
        'mnuFileClose
        '
        Me.mnuFileClose.Index = 7
        Me.mnuFileClose.Text = "&Close"
        '
        'mnuEdit
        '
        Me.mnuEdit.Index = 1
        Me.mnuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuEditUndo, Me.mnuEditRedo, Me.mnuEditSeparator1, Me.mnuEditCut, Me.mnuEditCopy, Me.mnuEditPaste, Me.mnuEditDelete, Me.mnuEditSeparator2, Me.mnuEditSelectAll, Me.mnuEditSeparator3, Me.mnuEditGoTo, Me.mnuEditSeparator4, Me.mnuEditComment, Me.mnuEditUncomment, Me.mnuEditIncreaseIndent, Me.mnuEditDecreaseIndent})
        Me.mnuEdit.Text = "&Edit"
        '
        'mnuEditUndo
        '
        Me.mnuEditUndo.Index = 0
        Me.mnuEditUndo.Text = "Undo"
        '
        'mnuEditRedo
        '
        Me.mnuEditRedo.Index = 1
        Me.mnuEditRedo.Text = "Redo"
        '
        'mnuEditSeparator1
        '
        Me.mnuEditSeparator1.Index = 2
        Me.mnuEditSeparator1.Text = "-"
        '
        'mnuEditCut
        '
        Me.mnuEditCut.Index = 3
        Me.mnuEditCut.Text = "Cu&t"
        '
        'mnuEditCopy
        '
        Me.mnuEditCopy.Index = 4
        Me.mnuEditCopy.Text = "&Copy"
        '
        'mnuEditPaste
        '
        Me.mnuEditPaste.Index = 5
        Me.mnuEditPaste.Text = "&Paste"
        '
        'mnuEditDelete
        '
        Me.mnuEditDelete.Index = 6
        Me.mnuEditDelete.Text = "&Delete"
        '
        'mnuEditSeparator2
        '
        Me.mnuEditSeparator2.Index = 7
        Me.mnuEditSeparator2.Text = "-"
        '
        'mnuEditSelectAll
        '
        Me.mnuEditSelectAll.Index = 8
        Me.mnuEditSelectAll.Text = "Select &All"
        '
        'mnuEditSeparator3
        '
        Me.mnuEditSeparator3.Index = 9
        Me.mnuEditSeparator3.Text = "-"
        '
        'mnuEditGoTo
        '
        Me.mnuEditGoTo.Index = 10
        Me.mnuEditGoTo.Text = "Go To"
        '
        'mnuEditSeparator4
        '
        Me.mnuEditSeparator4.Index = 11
        Me.mnuEditSeparator4.Text = "-"
        '
        'mnuEditComment
        '
        Me.mnuEditComment.Index = 12
        Me.mnuEditComment.Text = "Comment Selection"
        '
        'mnuEditUncomment
        '
        Me.mnuEditUncomment.Index = 13
        Me.mnuEditUncomment.Text = "Uncomment Selection"
        '
        'mnuEditIncreaseIndent
        '
        Me.mnuEditIncreaseIndent.Index = 14
        Me.mnuEditIncreaseIndent.Text = "Increase Line Indent"
        '
        'mnuEditDecreaseIndent
        '
        Me.mnuEditDecreaseIndent.Index = 15
        Me.mnuEditDecreaseIndent.Text = "Decrease Line Indent"
        '
        'mnuBuild
        '
        Me.mnuBuild.Index = 2
        Me.mnuBuild.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuBuildCompile, Me.mnuBuildReCompileCurrent, Me.mnuBuildReCompileAll})
        Me.mnuBuild.Text = "Build"
        '
        'mnuBuildCompile
        '
        Me.mnuBuildCompile.Index = 0
        Me.mnuBuildCompile.Shortcut = System.Windows.Forms.Shortcut.F2
        Me.mnuBuildCompile.Text = "Compile"
        '
        'mnuBuildReCompileCurrent
        '
        Me.mnuBuildReCompileCurrent.Index = 1
        Me.mnuBuildReCompileCurrent.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftB
        Me.mnuBuildReCompileCurrent.Text = "Recompile Current Project"
        '
        'mnuBuildReCompileAll
        '
        Me.mnuBuildReCompileAll.Index = 2
        Me.mnuBuildReCompileAll.Shortcut = System.Windows.Forms.Shortcut.CtrlB
        Me.mnuBuildReCompileAll.Text = "Recompile All Projects"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 3
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpContents, Me.mnuHelpIndex, Me.mnuHelpSearch})
        Me.mnuHelp.Text = "Help"
        '
        'mnuHelpContents
        '
        Me.mnuHelpContents.Index = 0
        Me.mnuHelpContents.Text = "Contents"
        '
        'mnuHelpIndex
        '
        Me.mnuHelpIndex.Index = 1
        Me.mnuHelpIndex.Text = "Index"
        '
        'mnuHelpSearch
        '
        Me.mnuHelpSearch.Index = 2
        Me.mnuHelpSearch.Text = "Search"
        '
        'cmdCompile
        '
        Me.cmdCompile.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.cmdCompile.Location = New System.Drawing.Point(724, 132)
        Me.cmdCompile.Name = "cmdCompile"
        Me.cmdCompile.Size = New System.Drawing.Size(64, 24)
        Me.cmdCompile.TabIndex = 0
        Me.cmdCompile.Text = "Com&pile"
        Me.ToolTip1.SetToolTip(Me.cmdCompile, "Compile files")
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.cmdOK.Location = New System.Drawing.Point(792, 132)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Compile files")
        '
        'mnuPopup
        '
        Me.mnuPopup.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPopupNew, Me.mnuPopupSave, Me.mnuPopupSaveAs, Me.mnuPopupDelete, Me.mnuPopupSeparator1, Me.mnuPopupPrint, Me.mnuPopupSeparator2, Me.mnuPopupCompile})
        '
        'mnuPopupNew
        '
        Me.mnuPopupNew.Index = 0
        Me.mnuPopupNew.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPopupNewIndicator, Me.mnuPopupNewSystem, Me.mnuPopupNewStop, Me.mnuPopupNewMeasurement, Me.MenuItem4, Me.mnuPopupNewProject})
        Me.mnuPopupNew.Text = "New..."
        '
        'mnuPopupNewIndicator
        '
        Me.mnuPopupNewIndicator.Index = 0
        Me.mnuPopupNewIndicator.Text = "Indicator..."
        '
        'mnuPopupNewSystem
        '
        Me.mnuPopupNewSystem.Index = 1
        Me.mnuPopupNewSystem.Text = "System..."
        '
        'mnuPopupNewStop
        '
        Me.mnuPopupNewStop.Index = 2
        Me.mnuPopupNewStop.Text = "Stop..."
        '
        'mnuPopupNewMeasurement
        '
        Me.mnuPopupNewMeasurement.Index = 3
        Me.mnuPopupNewMeasurement.Text = "Measurement..."
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 4
        Me.MenuItem4.Text = "-"
        '
        'mnuPopupNewProject
        '
        Me.mnuPopupNewProject.Index = 5
        Me.mnuPopupNewProject.Text = "Project..."
        '
        'mnuPopupSave
        '
        Me.mnuPopupSave.Index = 1
        Me.mnuPopupSave.Text = "Save"
        '
        'mnuPopupSaveAs
        '
        Me.mnuPopupSaveAs.Index = 2
        Me.mnuPopupSaveAs.Text = "Save As..."
        '
        'mnuPopupDelete
        '
        Me.mnuPopupDelete.Index = 3
        Me.mnuPopupDelete.Text = "Delete..."
        '
        'mnuPopupSeparator1
        '
        Me.mnuPopupSeparator1.Index = 4
        Me.mnuPopupSeparator1.Text = "-"
        '
        'mnuPopupPrint
        '
        Me.mnuPopupPrint.Index = 5
        Me.mnuPopupPrint.Text = "Print"
        '
        'mnuPopupSeparator2
        '
        Me.mnuPopupSeparator2.Index = 6
        Me.mnuPopupSeparator2.Text = "-"
        '
        'mnuPopupCompile
        '
        Me.mnuPopupCompile.Index = 7
        Me.mnuPopupCompile.Text = "Compile"
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.pnlTopFill)
        Me.pnlTop.Controls.Add(Me.SplitterTopLeft)
        Me.pnlTop.Controls.Add(Me.SplitterTopRight)
        Me.pnlTop.Controls.Add(Me.pnlTopRight)
        Me.pnlTop.Controls.Add(Me.pnlTopLeft)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(860, 252)
        Me.pnlTop.TabIndex = 6
        '
        'pnlTopFill
        '
        Me.pnlTopFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopFill.Location = New System.Drawing.Point(238, 0)
        Me.pnlTopFill.Name = "pnlTopFill"
        Me.pnlTopFill.Size = New System.Drawing.Size(428, 252)
        Me.pnlTopFill.TabIndex = 6
        '
        'SplitterTopLeft
        '
        Me.SplitterTopLeft.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitterTopLeft.Location = New System.Drawing.Point(232, 0)
        Me.SplitterTopLeft.MinExtra = 100
        Me.SplitterTopLeft.MinSize = 10
        Me.SplitterTopLeft.Name = "SplitterTopLeft"
        Me.SplitterTopLeft.Size = New System.Drawing.Size(6, 252)
        Me.SplitterTopLeft.TabIndex = 5
        Me.SplitterTopLeft.TabStop = False
        '
        'SplitterTopRight
        '
        Me.SplitterTopRight.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitterTopRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.SplitterTopRight.Location = New System.Drawing.Point(666, 0)
        Me.SplitterTopRight.MinExtra = 100
        Me.SplitterTopRight.MinSize = 10
        Me.SplitterTopRight.Name = "SplitterTopRight"
        Me.SplitterTopRight.Size = New System.Drawing.Size(6, 252)
        Me.SplitterTopRight.TabIndex = 4
        Me.SplitterTopRight.TabStop = False
        '
        'pnlTopRight
        '
        Me.pnlTopRight.Controls.Add(Me.chkInsertCodeOnly)
        Me.pnlTopRight.Controls.Add(Me.cmdInsert)
        Me.pnlTopRight.Controls.Add(Me.chkInsertParams)
        Me.pnlTopRight.Controls.Add(Me.chkInsertLongNames)
        Me.pnlTopRight.Controls.Add(Me.ctlFormulaBuildingBlocks1)
        Me.pnlTopRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlTopRight.Location = New System.Drawing.Point(672, 0)
        Me.pnlTopRight.Name = "pnlTopRight"
        Me.pnlTopRight.Size = New System.Drawing.Size(188, 252)
        Me.pnlTopRight.TabIndex = 3
        '
        'chkInsertCodeOnly
        '
        Me.chkInsertCodeOnly.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.chkInsertCodeOnly.Location = New System.Drawing.Point(4, 201)
        Me.chkInsertCodeOnly.Name = "chkInsertCodeOnly"
        Me.chkInsertCodeOnly.Size = New System.Drawing.Size(176, 17)
        Me.chkInsertCodeOnly.TabIndex = 4
        Me.chkInsertCodeOnly.Text = "Insert &Code Only"
        '
        'cmdInsert
        '
        Me.cmdInsert.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.cmdInsert.Location = New System.Drawing.Point(120, 225)
        Me.cmdInsert.Name = "cmdInsert"
        Me.cmdInsert.Size = New System.Drawing.Size(64, 24)
        Me.cmdInsert.TabIndex = 0
        Me.cmdInsert.Text = "&Insert"
        '
        'chkInsertParams
        '
        Me.chkInsertParams.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.chkInsertParams.Checked = True
        Me.chkInsertParams.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkInsertParams.Location = New System.Drawing.Point(4, 169)
        Me.chkInsertParams.Name = "chkInsertParams"
        Me.chkInsertParams.Size = New System.Drawing.Size(176, 16)
        Me.chkInsertParams.TabIndex = 2
        Me.chkInsertParams.Text = "Insert &Parameters"
        '
        'chkInsertLongNames
        '
        Me.chkInsertLongNames.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.chkInsertLongNames.Location = New System.Drawing.Point(4, 185)
        Me.chkInsertLongNames.Name = "chkInsertLongNames"
        Me.chkInsertLongNames.Size = New System.Drawing.Size(176, 16)
        Me.chkInsertLongNames.TabIndex = 3
        Me.chkInsertLongNames.Text = "Insert &Long Names"
        '
        'ctlFormulaBuildingBlocks1
        '
        Me.ctlFormulaBuildingBlocks1.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.ctlFormulaBuildingBlocks1.InsertCodeOnly = False
        Me.ctlFormulaBuildingBlocks1.InsertLongNames = False
        Me.ctlFormulaBuildingBlocks1.InsertParameters = False
        Me.ctlFormulaBuildingBlocks1.Location = New System.Drawing.Point(0, 0)
        Me.ctlFormulaBuildingBlocks1.Name = "ctlFormulaBuildingBlocks1"
        Me.ctlFormulaBuildingBlocks1.Size = New System.Drawing.Size(188, 169)
        Me.ctlFormulaBuildingBlocks1.TabIndex = 1
        Me.ctlFormulaBuildingBlocks1.UserType = Editor.Enums.UserType.Standard
        '
        'pnlTopLeft
        '
        Me.pnlTopLeft.Controls.Add(Me.TreeView1)
        Me.pnlTopLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlTopLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlTopLeft.Name = "pnlTopLeft"
        Me.pnlTopLeft.Size = New System.Drawing.Size(232, 252)
        Me.pnlTopLeft.TabIndex = 2
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.cmdCompile)
        Me.pnlBottom.Controls.Add(Me.cmdCancelBuild)
        Me.pnlBottom.Controls.Add(Me.cmdOK)
        Me.pnlBottom.Controls.Add(Me.tabControl)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 258)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(860, 160)
        Me.pnlBottom.TabIndex = 7
        '
        'cmdCancelBuild
        '
        Me.cmdCancelBuild.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.cmdCancelBuild.Location = New System.Drawing.Point(723, 132)
        Me.cmdCancelBuild.Name = "cmdCancelBuild"
        Me.cmdCancelBuild.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancelBuild.TabIndex = 3
        Me.cmdCancelBuild.Text = "Stop"
        Me.cmdCancelBuild.UseVisualStyleBackColor = True
        Me.cmdCancelBuild.Visible = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(64, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 4)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label1"
        '
        'SplitterBottom
        '
        Me.SplitterBottom.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitterBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterBottom.Location = New System.Drawing.Point(0, 252)
        Me.SplitterBottom.MinSize = 85
        Me.SplitterBottom.Name = "SplitterBottom"
        Me.SplitterBottom.Size = New System.Drawing.Size(860, 6)
        Me.SplitterBottom.TabIndex = 8
        Me.SplitterBottom.TabStop = False
        '
        'frmIDE
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(860, 418)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.SplitterBottom)
        Me.Controls.Add(Me.pnlBottom)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.mnuMainMenu
        Me.MinimumSize = New System.Drawing.Size(300, 200)
        Me.Name = "frmIDE"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "IDE"
        Me.tabControl.ResumeLayout(False)
        Me.tabBuild.ResumeLayout(False)
        Me.tabBuild.PerformLayout()
        Me.tabRuntime.ResumeLayout(False)
        Me.tabRuntime.PerformLayout()
        Me.tabDebug.ResumeLayout(False)
        Me.tabDebug.PerformLayout()
        Me.pnlTop.ResumeLayout(False)
        Me.pnlTopRight.ResumeLayout(False)
        Me.pnlTopLeft.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
