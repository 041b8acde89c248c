' Declares the delegate signatures for the scans control's list, folder, static-symbol,
' message-box and database notifications. Lists and folders are identified by string IDs, and two
' signatures pass a ByRef argument that the handler can set for the invoking code to read back.
Imports System.ComponentModel.Design
Imports System.Security.Permissions
Imports VB = Microsoft.VisualBasic

Imports CommonDialog = System.Windows.Forms.CommonDialog
Imports System.Math

Imports ICSharpCode.SharpZipLib.Zip

Imports PelviLix
Imports NSEditor
Imports NSIndicators
Imports DorteZo
Imports CALMEVIA
Imports System.Windows.Forms.VisualStyles

Partial Public Class ctlOmniScans
    Inherits CallaRo.ctlVB6UserControlBase

#Region "COM Events"

    Public Delegate Sub ListAddedEventHandler(ByVal sListID As String)
    Public Delegate Sub ListDeletedEventHandler(ByVal sListID As String)
    Public Delegate Sub ListRenamedEventHandler(ByVal sListID As String)
    Public Delegate Sub ListSelectedEventHandler(ByVal sListID As String)
    ''' <summary>
    ''' Passes the new check state along with the list identifier.
    ''' </summary>
    Public Delegate Sub ListCheckStateChangedEventHandler(ByVal sListID As String, ByVal bChecked As Boolean)
    Public Delegate Sub ListRecalculatedEventHandler(ByVal sListID As String)
    ''' <summary>
    ''' bErrors is ByRef, so a handler can set it and the invoking code sees that value once the
    ''' call returns.
    ''' </summary>
    Public Delegate Sub ListRecompileEventHandler(ByVal sListID As String, ByRef bErrors As Boolean)
    Public Delegate Sub EditListEventHandler(ByVal sListID As String)
    Public Delegate Sub FolderAddedEventHandler(ByVal sFolderID As String)
    Public Delegate Sub FolderDeletedEventHandler(ByVal sFolderID As String)
    Public Delegate Sub FolderRenamedEventHandler(ByVal sFolderID As String)
    Public Delegate Sub UpdateSymbolCountEventHandler(ByVal sListID As String)
    Public Delegate Sub StaticSymbolAddedEventHandler(ByVal sListID As String, ByVal sStaticSymbol As String)
    Public Delegate Sub StaticSymbolDeletedEventHandler(ByVal sListID As String, ByVal sStaticSymbol As String)
    ''' <summary>
    ''' nResult is ByRef, so the handler can send its result back to the invoking code; this
    ''' declaration gives no meaning to the integer values of nButtons or nResult.
    ''' </summary>
    Public Delegate Sub MessageBoxEventHandler(ByVal sMessage As String, ByVal nButtons As Integer, ByVal sTitle As String, ByRef nResult As Integer)
    ''' <summary>
    ''' Takes no arguments, like the reopen and restore signatures that follow.
    ''' </summary>
    Public Delegate Sub ReleaseDatabaseObjectsEventHandler()
    Public Delegate Sub ReOpenDatabaseObjectsEventHandler()
    Public Delegate Sub ListUpdateFrequencyChangedEventHandler(ByVal sListID As String)
    Public Delegate Sub RestoreListsEventHandler()
#End Region

End Class
