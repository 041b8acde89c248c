' Written for this project from its callers (CIDE, CVBCompiler): a script's text, read from and
' written to its file whole.
Friend NotInheritable Class CFile

    Public Shared Function Load(ByVal sPath As String) As String
        Return IO.File.ReadAllText(sPath)
    End Function

    Public Shared Sub Save(ByVal sPath As String, ByVal sText As String)
        IO.File.WriteAllText(sPath, sText)
    End Sub

End Class
