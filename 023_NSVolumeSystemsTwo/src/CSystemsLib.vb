Option Strict Off
Option Explicit On

Imports CallaRo

''' <summary>
''' Describes this library to the host: its identifier, name, menu category and error log setup.
''' </summary>
Public Class CSystemsLib
    Inherits CLibraryBase

    '**********************************************************************
    ' Purpose: Initializes Error Logging
    '
    ' Parameters:
    '      sPath - path where the error log should be created
    '      sLogFile - name of the error log file to create
    '
    ' Comments:   called when the library is loaded
    '
    ' Modification history:
    '
    ' 1/25/12    Updated to use local file for error processing
    ' 01/29/10    Created
    '**********************************************************************
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' Forwards to modOTError, so errors from this library are logged to the file given by
        ' sPath and sLogFile.
        modOTError.InitError(sPath, sLogFile)

    End Sub

    '*******************************************************************************
    'Purpose - Returns the IDS code representing the library.
    '
    'Parameters - None
    '
    'Modification history:
    '
    'Date      Reason
    '1/18/2009 Create
    '*******************************************************************************
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' Constant identifier for this library, returned unchanged on every call.
            Return 231
        End Get
    End Property

    '*******************************************************************************
    'Purpose - Returns the name of the library
    '
    'Parameters -
    '
    'Modification history:
    '
    'Date      Reason
    '1/18/2009 Create
    '*******************************************************************************
    Public Overrides ReadOnly Property Name() As String
        Get
            ' Display name of the library.
            Return "Volume Systems 2"
        End Get
    End Property

    '*******************************************************************************
    'Purpose - Returns the menu category that this library will use.
    '
    'Parameters -
    '
    'Modification history:
    '
    'Date      Reason
    '5/29/2009 Added
    '*******************************************************************************
    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            ' The category text is "Volume Systems", without the "2" used in Name.
            Return "Volume Systems"
        End Get
    End Property
End Class
