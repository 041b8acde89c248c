Imports System.IO

''' <summary>
''' Written for this project: Visual Basic's Kill as this part calls it, on one file named by a
''' Windows path (folder\file). Mono's own splits the folder from the file name at '/' only, so it
''' finds no such file even where the IOMap stand-in opens it; this one deletes the file itself and
''' hands anything else (wildcards) on to Mono's. (Dir is the stand-in stubs/VBRuntime.)
''' </summary>
Friend Module modFileSystem

    Friend Sub Kill(ByVal sPathName As String)
        If File.Exists(sPathName) Then File.Delete(sPathName) Else FileSystem.Kill(sPathName)
    End Sub

End Module
