Imports CallaRo

#Region "Class:  CSystemsLib"
''' <summary>
''' Library class that identifies this plug-in by a fixed ID and name and sets up error logging.
''' </summary>
Public Class CSystemsLib
    Inherits CLibraryBase
#Region "Error Initialization"
    '*******************************************************************************
    'Sub: InitError
    '
    'Description: Initializes the error objects for the library.
    '*******************************************************************************
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' Path and log file name come from the caller, not from the LOGFILE constant in
        ' modMain.
        modOTError.InitError(sPath, sLogFile)
    End Sub
#End Region

#Region "Properties"
    '*******************************************************************************
    'ReadOnly Property: LibraryID()
    '
    'Returns library ID.
    'Must be unique id for all systems libraries.  
    '
    '*******************************************************************************
    Public Overrides ReadOnly Property LibraryID() As Int32
        Get
            ' Fixed value; any other library using 201 would clash with this one.
            Return 201
        End Get
    End Property

    '*******************************************************************************
    ' ReadOnlyProperty: Name()
    '
    ' This is the unique name for your library 
    '*******************************************************************************
    Public Overrides ReadOnly Property Name() As String
        Get
            ' This differs from PROJECT_NAME, which is "Guppy Library".
            Return "Guppy"
        End Get
    End Property
#End Region
End Class
#End Region
