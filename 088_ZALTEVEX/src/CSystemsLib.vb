' Describes the library to its host: it passes error-log setup on to modOTError and reports a
' fixed ID, a proprietary flag and a name.
Imports CallaRo.INSSystemLib
Imports CallaRo.modLLUtils
Imports CallaRo

Public Class CSystemsLib
  Inherits CLibraryBase

  Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
    modOTError.InitError(sPath, sLogFile)
  End Sub

  Public Overrides ReadOnly Property LibraryID() As Integer
    Get
      ' CSystemNSP31 passes this same ID, 215, to InitializeDescription.
      Return 215
    End Get
  End Property 'LibraryID

  Public Overrides ReadOnly Property Proprietary() As Boolean
    Get
      Return True
    End Get
  End Property 'Proprietary
  Public Overrides ReadOnly Property Name() As String
    Get
      Return "NSP-31"
    End Get
  End Property 'Name

End Class 'CSystemsLib
