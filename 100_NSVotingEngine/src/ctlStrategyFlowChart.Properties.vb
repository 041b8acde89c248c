Option Strict Off
Option Explicit On

Imports System.IO
Imports NSIndicators
Imports CALMEVIA
Imports PelviLix
Imports VelsaNor
Imports CallaRo

Partial Public Class ctlStrategyFlowChart
    Inherits CallaRo.ctlBase

    'BEGIN ####  STRATEGY BLOCK LABELS #### 
    'block labels that define the following blocks:
    '   NOTE: THIS IS THE ORDER THEY SHOULD BE DECLARED IN TO CAUSE LESS OVERLAP
    '           FROM THE RIGHT TO THE LEFT, BOTTOM TO TOP DOWNWARD FLOW.
    '           ASC ORDER FOR PARALLEL BLOCKS, BEST FITS AT 22 SIZE FONT

    '   LEFT COLUMN TOP DOWN

    '   RIGHT COLUMN TOP DOWN

    'BEGIN #### STRATEGY PROPERTIES ####

    'read/write property that shows if a strategy is enabled in this ctl
    Public Property StrategyEnabled() As Boolean
        Get
            Return mbStrategyEnabled
        End Get
        Set(value As Boolean)
            ' Only stores the flag; nothing on the panel is refreshed or enabled by this setter.
            mbStrategyEnabled = value
        End Set
    End Property

    'read/write property that shows if autoselect is checked in this ctl
    Public Property AutoSelectChecked() As Boolean
        Get
            Return mbAutoSelectChcked
        End Get
        Set(value As Boolean)
            mbAutoSelectChcked = value
        End Set
    End Property

    'read/write property that stores the blocks that should be checked from a template
    Public Property TemplateBlockTypes() As List(Of String)
        Get
            ' Returns the stored list itself, so changes made through the returned reference
            ' change what this control holds.
            Return moTemplateCheckedBlockTypes
        End Get
        Set(value As List(Of String))
            moTemplateCheckedBlockTypes = value
        End Set
    End Property

    'read/write property that tells what block is selected
    Public Property BlockID() As String
        Get
            Return msBlockID
        End Get
        Set(value As String)
            ' Only records the id; no block on the flow chart is selected or highlighted by this
            ' setter.
            msBlockID = value
        End Set
    End Property

    'read/write property that tells if the control is in edit mode or not
    Public Property EditMode() As Boolean
        Get
            Return mbEditMode
        End Get
        Set(value As Boolean)
            ' Only stores the flag; controls are not switched into or out of edit mode here.
            mbEditMode = value
        End Set
    End Property

    'read-write property that returns the string name of the file to load into a fc ctl
    Public Property StrategyPath() As String
        Get
            Return msStrategyPath
        End Get
        Set(value As String)
            ' Only stores the path; no file is read when it is set.
            msStrategyPath = value
        End Set
    End Property

    'read-write property that holds the name of the strategy
    Public Property StrategyName() As String
        Get
            Return msStrategyName
        End Get
        Set(value As String)
            msStrategyName = value
        End Set
    End Property

    'read/write property that holds the block tree
    Public Property BlockTree() As CVotingTree
        Get
            Return moTree
        End Get
        Set(value As CVotingTree)
            ' The tree is stored by reference with no copy, so later edits to the passed object
            ' show up here.
            moTree = value
        End Set
    End Property

    'read/write property that holds the original block tree
    Public Property OriBlockTree() As CVotingTree
        Get
            Return moTreeOriginal
        End Get
        Set(value As CVotingTree)
            ' Kept in its own field apart from BlockTree; if both are given the same object, edits
            ' through one show in the other.
            moTreeOriginal = value
        End Set
    End Property

    'read only property for all timeframes
    Public ReadOnly Property AllTimeframes() As Boolean
        Get
            ' There is no setter, so callers can read this flag but not change it through this
            ' property.
            Return mbAllTimeFrames
        End Get
    End Property

    'read only property for dynamic optimization
    Public ReadOnly Property DynamicOptimization() As Boolean
        Get
            ' There is no setter, so callers can read this flag but not change it through this
            ' property.
            Return mbDynamicOptimization
        End Get
    End Property

    'read only property for the strategy notes
    Public ReadOnly Property Notes() As String
        Get
            ' Read live from the text box, so it includes unsaved typing and changes whenever the
            ' user edits the notes.
            Return txtNotes.Text
        End Get
    End Property

    'read only property to get the list of available timeframes
    Public ReadOnly Property TimeframesCollection() As SortedList
        Get
            ' Returns the stored list itself rather than a copy, so a caller that adds or removes
            ' entries changes this control's list.
            Return mcolAllTimeFrames
        End Get
    End Property

    'Holds the profile used in multiple devs to select a strategy
    Public Property ProfileName() As String
        Get
            Return msProfileName
        End Get
        Set(value As String)
            ' Unlike DisableBlocks, changing the profile name only stores it and does not rebuild
            ' the panel.
            msProfileName = value
        End Set
    End Property

    'holds block types to disable in case they are not available in a given profile
    Public Property DisableBlocks() As List(Of String)
        Get
            Return moDisabledBlockTypes
        End Get
        Set(value As List(Of String))
            ' The list is kept by reference, so later edits the caller makes to it trigger no
            ' rebuild; only assigning through this setter reinitializes the panel.
            moDisabledBlockTypes = value

            'if it is initialized then hide the blocks that should not be available
            If mbInitialized = True Then
                ' Before the panel is initialized the list is only stored and no rebuild happens;
                ' once initialized, every assignment rebuilds the panel so hidden blocks match the
                ' new list.
                ReInitialize("")
            End If
        End Set
    End Property


End Class
