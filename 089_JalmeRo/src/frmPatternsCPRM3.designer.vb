Partial Class frmPatternsCPRM3
    Inherits CallaRo.frmBase

    Public Sub New()
        ctlPlottableSettings1 = New PelviLix.ctlPlottableSettings()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents cmdEditPattern As Button
    Friend WithEvents tdbPatterns As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdClose As Button
    Friend WithEvents optTagVisibilityNone As RadioButton
    Friend WithEvents optTagVisibilityRightEdge As RadioButton
    Friend WithEvents optTagVisibilityAll As RadioButton
    Friend WithEvents optPatternVisibilityNone As RadioButton
    Friend WithEvents optPatternVisibilityRightEdge As RadioButton
    Friend WithEvents optPatternVisibilityAll As RadioButton
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents fraPatterns As GroupBox
    Friend WithEvents fraTags As GroupBox
    Friend WithEvents optPatternVisibilityMostRecent As RadioButton
    Friend WithEvents optTagVisibilityMostRecent As RadioButton
    Friend WithEvents cmdStrength As Button
    Friend WithEvents fraPivots As GroupBox
    Friend WithEvents chkPivotsST As CheckBox
    Friend WithEvents chkPivotsMT As CheckBox
    Friend WithEvents chkPivotsLT As CheckBox
    Friend WithEvents fraAssistantDisplay As GroupBox
    Friend WithEvents cmdChangeTextColor As Button
    Friend WithEvents dlgColor As ColorDialog
    Friend WithEvents lblAssistantTextColor As Label
    Friend WithEvents lblAssistantText As Label
    Friend WithEvents fraFibonacci As GroupBox
    Friend WithEvents chkFibST As CheckBox
    Friend WithEvents chkFibMT As CheckBox
    Friend WithEvents chkFibLT As CheckBox
    Friend WithEvents txtBarsToRun As TextBox
    Friend WithEvents fraAnalyzeSettings As GroupBox
    Friend WithEvents lblAnalyzeBars As Label
    Friend WithEvents lblNumBarsToAnalyze As Label
    Friend WithEvents fraRightEdge As GroupBox
    Friend WithEvents lblDisplayBars As Label
    Friend WithEvents txtRightEdge As TextBox
    Friend WithEvents lblRightEdge As Label
    Friend WithEvents tdbSubPatterns As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents chkEnabled As CheckBox
    Friend WithEvents chkShort As CheckBox
    Friend WithEvents chkMedium As CheckBox
    Friend WithEvents chkLong As CheckBox
    Friend WithEvents chkFL As CheckBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents fraStats As GroupBox
    Friend WithEvents cmdReport As Button
    Friend WithEvents tdbStatistics As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents lblMinNum As Label
    Friend WithEvents txtMinNum As TextBox
    Friend WithEvents fraFilter As GroupBox
    Friend WithEvents lblMinPPT As Label
    Friend WithEvents txtMinPPT As TextBox
    Friend WithEvents lblMinHR As Label
    Friend WithEvents txtMinHR As TextBox
    Friend WithEvents cmdApply As Button
    Friend WithEvents lblMaxADD As Label
    Friend WithEvents txtMaxADD As TextBox
    Friend WithEvents lblMinAPR As Label
End Class
