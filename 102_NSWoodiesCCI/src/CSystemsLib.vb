' Identifies this systems library to the CallaRo host by a fixed numeric ID and the name
' "WoodiesCCI", and passes error-log setup to the shared CallaRo error module.
Option Strict On
Option Explicit On
Option Infer Off
Imports CallaRo
Imports NSIndicators

Public Class CSystemsLib : Inherits CLibraryBase

#Region "Library Properties"
   Public Overrides ReadOnly Property LibraryID() As Integer
      Get
         Return 212
      End Get
   End Property

   Public Overrides ReadOnly Property Name() As String
      Get
         Return "WoodiesCCI"
      End Get
   End Property
#End Region

   Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
      Call CallaRo.modOTError.InitError(sPath, sLogFile)
   End Sub

End Class
