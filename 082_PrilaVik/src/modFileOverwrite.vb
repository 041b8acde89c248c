' Written for this project from its caller CCustomGroup.Rename: how a file is renamed onto a name
' that may be taken.
Public Module modFileOverwrite

    Public Enum enuFileOverwriteMode
        ' The file takes the new name, replacing a file of that name
        Rename
    End Enum

    Public Sub RenameFile(ByVal sOldPath As String, ByVal sNewPath As String, ByVal nMode As enuFileOverwriteMode)
        If String.Compare(sOldPath, sNewPath, True) = 0 Then Exit Sub
        If System.IO.File.Exists(sNewPath) Then System.IO.File.Delete(sNewPath)
        System.IO.File.Move(sOldPath, sNewPath)
    End Sub

End Module
