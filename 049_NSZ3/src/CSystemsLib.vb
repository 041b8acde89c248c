Imports CallaRo

''' <summary>
''' Library entry that sends error setup to CallaRo and reports a fixed ID and name.
''' </summary>
Public Class CSystemsLib
    Inherits CallaRo.CLibraryBase

   Public Overrides Sub InitError(sPath As String, _
                                  sLogFile As String)
      Call CallaRo.modOTError.InitError(sPath, sLogFile)
   End Sub

   Public Overrides ReadOnly Property LibraryID() As Integer
      Get
         Return 271
      End Get
   End Property

   Public Overrides ReadOnly Property Name() As String
      Get
         Return "Z3"
      End Get
   End Property

End Class
