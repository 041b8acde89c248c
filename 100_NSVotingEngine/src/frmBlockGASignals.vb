' Declares the state of a dialog form built on CallaRo.frmBase: its Windows Forms controls and the
' private fields that hold settings for a genetic algorithm run. The controls are WithEvents
' fields, so handlers declared with Handles attach to whichever instance each field holds. Beside
' them sit a DaldeVex.CGeneticAlgorithm reference, flags for direction, samples and reset, a
' parameter-adding delegate and data-set validation settings.
Option Strict On
Imports CallaRo.CGlobal.CRuleBase.EnumGARuleType
Imports DaldeVex.CGeneticAlgorithm.EnumTrainGrid
Imports CallaRo.CGlobal.EnumOperatorTypes
Imports CallaRo.CGlobal
Partial Friend Class frmBlockGASignals
    Inherits CallaRo.frmBase

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents, so assigning a new Button to this field moves any Handles-bound click
    ''' handlers to the new instance and detaches them from the old one.
    ''' </summary>
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblIterations2 As System.Windows.Forms.Label
    Friend WithEvents lblReinitialize As System.Windows.Forms.Label
    Friend WithEvents lblDiscretization As System.Windows.Forms.Label
    Friend WithEvents txtDiscretization As System.Windows.Forms.TextBox
    Friend WithEvents optManual As System.Windows.Forms.RadioButton
    Friend WithEvents optMaxIter As System.Windows.Forms.RadioButton
    Friend WithEvents chkDontCare As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutomatic As System.Windows.Forms.CheckBox
    Friend WithEvents lblIter As System.Windows.Forms.Label
    Friend WithEvents fraConstraints As System.Windows.Forms.GroupBox
    Friend WithEvents txtHitRate As System.Windows.Forms.TextBox
    Friend WithEvents chkHitRate As System.Windows.Forms.CheckBox
    Friend WithEvents txtMinHits As System.Windows.Forms.TextBox
    Friend WithEvents txtProfit As System.Windows.Forms.TextBox
    Friend WithEvents chkMinHits As System.Windows.Forms.CheckBox
    Friend WithEvents chkProfit As System.Windows.Forms.CheckBox
    Friend WithEvents chkAPR As System.Windows.Forms.CheckBox
    Friend WithEvents txtAPR As System.Windows.Forms.TextBox
    Friend WithEvents txtMinProfit As System.Windows.Forms.TextBox
    Friend WithEvents optBoth As System.Windows.Forms.RadioButton
    Friend WithEvents optShorts As System.Windows.Forms.RadioButton
    Friend WithEvents optLongs As System.Windows.Forms.RadioButton
    Friend WithEvents fraGenRules As System.Windows.Forms.GroupBox
    Friend WithEvents chkRerun As System.Windows.Forms.CheckBox
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents lblBarsPriorTo As System.Windows.Forms.Label
    Friend WithEvents optCustomDate As System.Windows.Forms.RadioButton
    Friend WithEvents optBacktest As System.Windows.Forms.RadioButton
    Friend WithEvents fraDataPeriod As System.Windows.Forms.GroupBox
    Friend WithEvents lblctlAIEditor As System.Windows.Forms.Label
    Friend WithEvents fraConvergenceSettings As System.Windows.Forms.GroupBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

    Dim msPath As String
    Dim msUniqueID As String
    Dim msVBABaseName As String

    Dim mbDirty As Boolean 'relevent for the GA settings, otherwise need to regenerate a new population and new gene numbering, or the numbers no longer line up 
    Dim mbNeedNewSamples As Boolean 'ok to change winzero, but then the population numbers don't line up.

    ''' <summary>
    ''' Starts as Nothing until a CGeneticAlgorithm is assigned; mbDirty and mbNeedNewSamples above
    ''' record when its population and gene numbering stop lining up.
    ''' </summary>
    Dim moGA As DaldeVex.CGeneticAlgorithm

    Dim mbLong As Boolean
    Dim mbShort As Boolean
    Dim mbSamples As Boolean 'keep track of which samples are selected so we can keep track of which optimization resets are necessary
    Dim mbReset As Boolean
    Dim mbWindows10 As Boolean

    Dim mdelAddParam As CallaRo.CStrategyBlockBase.DelegateAddStrategyFinderParameter

    ''' <summary>
    ''' Created by New as part of constructing the form, before the constructor body runs, so this
    ''' field and the next hold two separate ctlAIEditor instances from the start.
    ''' </summary>
    Friend WithEvents ctlAIEditor1 As New ctlAIEditor
    Friend WithEvents ctlAIDataFilters1 As New ctlAIEditor
    ''' <summary>
    ''' Enum and Integer fields start at zero, so the validation method is the enum's zero member
    ''' and all three counts are 0 until assigned.
    ''' </summary>
    Dim mnDataSetValidationMethod As DaldeVex.CGADataSet.EnumDataSetMethod
    Dim mnNumValidationDataSets As Integer
    Dim mnValidationTrainNumBars As Integer
    Dim mnValidateNumBars As Integer


    'move to GA, since dialog changed, caused a recalculation

End Class
