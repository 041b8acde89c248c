Imports System.IO

''' <summary>
''' Written for this project: Visual Basic's Dir and Kill as this part calls them, on one file named
''' by a Windows path (folder\file). Mono's own split the folder from the file name at '/' only, so
''' they find no such file even where the IOMap stand-in opens it; these look for the file itself
''' and hand anything else (wildcards) on to Mono's.
''' </summary>
Friend Module modFileSystem

    Friend Function Dir(ByVal sPathName As String, Optional ByVal nAttributes As FileAttribute = FileAttribute.Normal) As String
        If File.Exists(sPathName) OrElse ((nAttributes And FileAttribute.Directory) <> 0 AndAlso Directory.Exists(sPathName)) Then Return Path.GetFileName(sPathName.Replace("\"c, "/"c))
        Return FileSystem.Dir(sPathName, nAttributes)
    End Function

    Friend Sub Kill(ByVal sPathName As String)
        If File.Exists(sPathName) Then File.Delete(sPathName) Else FileSystem.Kill(sPathName)
    End Sub

End Module
