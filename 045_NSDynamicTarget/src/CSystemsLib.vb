Option Strict Off
Option Explicit On

Imports CallaRo
Imports CallaRo.CSystemBase
Imports CallaRo.setOTError
Imports CallaRo.setGardaRix


''' <summary>
''' Library entry that reports the identifier and display name for these exits.
''' </summary>
Public Class CSystemsLib
  Inherits CLibraryBase

  ''' <summary>
  ''' LibraryID returns this value unchanged.
  ''' </summary>
  Public Const gnLibraryID As Integer = 234


  ''' <summary>
  ''' Error logging is handed to the shared CallaRo handler with the given path and log file.
  ''' </summary>
  Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
    CallaRo.modOTError.InitError(sPath, sLogFile)
  End Sub

  Public Sub New()
  End Sub
  Public Overrides ReadOnly Property LibraryID() As Integer
    Get

      LibraryID = gnLibraryID

    End Get
  End Property

  Public Overrides ReadOnly Property Name() As String
    Get
      Name = "Dynamic Profit"
    End Get
  End Property
End Class
