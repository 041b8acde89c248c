' Hosts a code editor in a dialog where the user edits a technical formula and passes the text to
' listeners through the ApplyTechnicalRuleChange event. The constructor builds the editor inside
' the group box and sizes it. The FormulaText getter reads the live editor text, and its setter
' also records that text as the last applied text. Apply raises the event and then updates that
' record. Close compares the record with the editor text to decide whether to ask about unapplied
' changes.
Imports CallaRo
Imports PelviLix

Public Class frmTechFormulaEditor
    Public Event ApplyTechnicalRuleChange(ByVal sNewRuleText As String)

    Private WithEvents txtTechnicalFormulaIDE As Editor.TextEditorControl

    Private masTechnicalLanguageDll() As String = New String() {"\OTLanguage2005.dll"}

#Region "Public Properties"

    ''' <summary>
    ''' Holds the last text that was set or applied, and cmdClose compares the editor against it.
    ''' Because it starts empty, an editor that is still blank counts as unchanged.
    ''' </summary>
    Private msAppliedFormulaText As String = ""

    Public Property FormulaText() As String
        Get
            ' Reads the editor directly, so the result includes edits that have not been applied
            ' yet.
            Return txtTechnicalFormulaIDE.Text
        End Get
        Set(ByVal value As String)
            msAppliedFormulaText = value
            txtTechnicalFormulaIDE.Text = value
        End Set
    End Property


#End Region

#Region "Form Lifetime"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Initialize()

    End Sub

#End Region

#Region "Form Control"

    Private Sub frmTechFormulaEditor_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        txtTechnicalFormulaIDE.Focus()
    End Sub

#End Region

#Region "Initialize"

    Public Sub Initialize()
        ' Later calls keep the existing editor instead of adding a second one to the group.
        If txtTechnicalFormulaIDE Is Nothing Then
            ' Instantiate the Technical Formula Editor
            txtTechnicalFormulaIDE = New Editor.TextEditorControl(True, AppPath, masTechnicalLanguageDll)
            Me.grpTechnicalFormula.Controls.Add(txtTechnicalFormulaIDE)
            InitializeEditorControl(txtTechnicalFormulaIDE, Me.grpTechnicalFormula)
            txtTechnicalFormulaIDE.Show()
        End If

    End Sub

    <CLSCompliant(False)> _
    Public Sub InitializeEditorControl(ByRef txtIDEControl As Editor.TextEditorControl, ByVal ctlParentControl As Control)
        With txtIDEControl
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            .IsIconBarVisible = True
            .Location = New System.Drawing.Point(10, 20)
            .ShowVRuler = True

            ' Leaves 10 px on each side and 20 px above and below, so a 400 by 300 group gives a
            ' 380 by 260 editor.
            .Size = New System.Drawing.Size(ctlParentControl.Width - 20, ctlParentControl.Height - 40)
            .TabStop = False
            .TextEditorProperties.VerticalRulerRow = 599
            .ShowHRuler = False
            .ShowVRuler = True
            .Intellisense()

            .ShowLineNumbers = False

            .AutoScrollMargin = New System.Drawing.Size(0, 0)
            ' The margin is half the editor's size, so a 380 by 260 editor gets 190 by 130.
            .SetAutoScrollMargin(CInt(.Width / 2), CInt(.Height / 2))
        End With
    End Sub

#End Region

#Region "Command Buttons"

    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Dim nPrevAppWindow As IntPtr

        Cursor.Current = Cursors.WaitCursor
        Try
            ' gnAppWindow is cleared only while handlers run, and the Finally block restores it
            ' even if a handler throws.
            nPrevAppWindow = gnAppWindow
            gnAppWindow = System.IntPtr.Zero
            RaiseEvent ApplyTechnicalRuleChange(FormulaText)
        Finally
            gnAppWindow = nPrevAppWindow
            Cursor.Current = Cursors.Default
        End Try

        ' This line runs only if no handler threw, so after a failure the close prompt still
        ' appears.
        msAppliedFormulaText = FormulaText
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Dim nAns As DialogResult

        ' The trimmed comparison means that changes to leading or trailing whitespace alone do not
        ' trigger the prompt.
        If msAppliedFormulaText.Trim() <> FormulaText.Trim() Then
            nAns = MessageBox.Show(TL("Do you want to apply changes to this formula?"), "Technical Formula Editor", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            Select Case nAns
                Case DialogResult.Yes
                    Me.DialogResult = DialogResult.OK
                    RaiseEvent ApplyTechnicalRuleChange(FormulaText)
                Case DialogResult.No
                    Me.DialogResult = DialogResult.Cancel
                Case DialogResult.Cancel
                    ' None keeps a modal dialog open, so the user goes back to editing.
                    Me.DialogResult = DialogResult.None
                    txtTechnicalFormulaIDE.Focus()
            End Select
        End If
    End Sub


#End Region

End Class
