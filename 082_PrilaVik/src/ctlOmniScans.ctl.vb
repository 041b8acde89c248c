' Declares the public events this user control exposes for its lists, folders, static symbols,
' message boxes and database objects, each typed by its own handler delegate, so subscribers
' attach with Handles or AddHandler and receive whatever arguments that delegate defines.
Partial Public Class ctlOmniScans
    Inherits CallaRo.ctlVB6UserControlBase

    ''' <summary>
    ''' Handler signatures live in the delegate types, so changing one changes what every subscriber
    ''' of that event must accept.
    ''' </summary>
    Public Event BeforeAddList As BeforeAddListEventHandler
    Public Event ListAdded As ListAddedEventHandler
    Public Event BeforeDeleteList As BeforeDeleteListEventHandler
    Public Event CopySymbolsToList As CopySymbolsToListEventHandler
    Public Event ListDeleted As ListDeletedEventHandler
    Public Event ListRenamed As ListRenamedEventHandler
    Public Event ListSelected As ListSelectedEventHandler
    Public Event ListCheckStateChanged As ListCheckStateChangedEventHandler
    Public Event ListRecalculated As ListRecalculatedEventHandler
    Public Event ListRecompile As ListRecompileEventHandler
    Public Event EditList As EditListEventHandler
    Public Event FolderAdded As FolderAddedEventHandler
    Public Event FolderDeleted As FolderDeletedEventHandler
    Public Event FolderRenamed As FolderRenamedEventHandler
    Public Event UpdateSymbolCount As UpdateSymbolCountEventHandler
    Public Event StaticSymbolAdded As StaticSymbolAddedEventHandler
    Public Event StaticSymbolDeleted As StaticSymbolDeletedEventHandler
    ''' <summary>
    ''' Inside this class an unqualified MessageBox names this event rather than any dialog type.
    ''' </summary>
    Public Event MessageBox As MessageBoxEventHandler
    Public Event ReleaseDatabaseObjects As ReleaseDatabaseObjectsEventHandler
    Public Event ReOpenDatabaseObjects As ReOpenDatabaseObjectsEventHandler
    Public Event ListUpdateFrequencyChanged As ListUpdateFrequencyChangedEventHandler
    Public Event RestoreLists As RestoreListsEventHandler
End Class
