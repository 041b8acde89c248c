' Partial form class that holds the genetic-algorithm signals form's tuning switches, its
' construction and disposal, and its GA settings control fields. The constructor runs
' InitializeComponent while mbInit is still True, then clears it.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports CallaRo
Imports NSEditor
Imports BraveLor
Imports NSTARmethods
Imports CALMEVIA
Imports OpocMatSvr
Imports stdole
Partial Friend Class frmBlockGASignals
    Inherits CallaRo.frmBase

    Public ctlAITarget1 As New ctlAITarget

    Public mbTuning_TunePPT As Boolean = True  '  For init at 0 variables, PPT and HR are not default into the stack chromosome
    Public mbTuning_TuneHR As Boolean = True   '  optimize --> try these variables

    ''' <summary>
    ''' Unlike PPT and HR, EC, APR, uniqueness and hits tuning start switched off.
    ''' </summary>
    Public mbTuning_TuneEC As Boolean = False

    Public mbTuning_TuneAPR As Boolean = False
    Public mbTuning_TuneUniqueness As Boolean = False
    Public mbTuning_TuneHits As Boolean = False

    Friend BLOCK As String = TL("GA Signals Block")

    ''' <summary>
    ''' Stays True for the whole of InitializeComponent and is cleared only afterwards, so code can
    ''' tell setup-time events from later edits.
    ''' </summary>
    Public mbInit As Boolean = True

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        mbInit = False

    End Sub

    ''' <summary>
    ''' Components are released only on an explicit dispose, not from a finalizer, but the base
    ''' class is always told to dispose.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    ''' <summary>
    ''' WithEvents lets handlers declared with Handles attach to these controls, and reassigning a
    ''' field moves those handlers to the new control.
    ''' </summary>
    Public WithEvents fraGASettings As System.Windows.Forms.GroupBox
    Public WithEvents txtMutation As System.Windows.Forms.TextBox
    Public WithEvents txtPopSize As System.Windows.Forms.TextBox
    Public WithEvents lblIterations As System.Windows.Forms.Label
    Public WithEvents lblMutation As System.Windows.Forms.Label
    Public WithEvents lblPopSize As System.Windows.Forms.Label
    Public WithEvents txtNumRules As System.Windows.Forms.TextBox
    Public WithEvents lblNumRules As System.Windows.Forms.Label
    Public WithEvents txtIterations As System.Windows.Forms.TextBox
    Public WithEvents txtReInitialize As System.Windows.Forms.TextBox
    Public WithEvents txtMinGenes As System.Windows.Forms.TextBox
    Public WithEvents lblMinGenes As System.Windows.Forms.Label
    Public WithEvents lblMinProfit As System.Windows.Forms.Label
    Public WithEvents txtBarsPriorTo As System.Windows.Forms.TextBox

End Class
