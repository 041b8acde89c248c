' Stand-in for Visual Basic's FileSystem.Dir, written for this project: under Mono the run-time's
' Dir takes a Windows path (UserAppPath & "\OT.otd", sPath & "\*.his") as one file name and finds
' nothing, so a file that exists reads as missing. This module stands in the global namespace of
' 078 (CallaRo.dll, which compiles this file and which every VB part references), where a part's
' unqualified Dir call finds it before the imported Microsoft.VisualBasic. It takes '\' and '/'
' as separators, drops a drive letter, matches names and folders without regard to letter case,
' and keeps the other matches for the calls of Dir() that follow, as the run-time's Dir does.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Global

    Public Module modDir

        Private ReadOnly masMatches As New Queue(Of String)

        Public Function Dir(ByVal PathName As String, Optional ByVal Attributes As FileAttribute = FileAttribute.Normal) As String
            masMatches.Clear()
            Dim sPath As String = PathName.Replace("\"c, "/"c)
            If sPath.Length >= 2 AndAlso sPath(1) = ":"c Then sPath = sPath.Substring(2)
            Dim sFolder As String = FindFolder(sPath.Substring(0, sPath.LastIndexOf("/"c) + 1))
            Dim sPattern As String = sPath.Substring(sPath.LastIndexOf("/"c) + 1)
            If sFolder Is Nothing Then Return ""
            ' "C:\Folder\" asks whether the folder is there: its first entry is "."
            If sPattern = "" Then Return If((Attributes And FileAttribute.Directory) <> 0, ".", "")
            If sPattern = "*.*" Then sPattern = "*"
            Dim oPattern As New Regex("^" & Regex.Escape(sPattern).Replace("\*", ".*").Replace("\?", ".") & "$", RegexOptions.IgnoreCase)
            For Each sEntry As String In Directory.GetFileSystemEntries(sFolder)
                If Not oPattern.IsMatch(Path.GetFileName(sEntry)) Then Continue For
                If Directory.Exists(sEntry) AndAlso (Attributes And FileAttribute.Directory) = 0 Then Continue For
                masMatches.Enqueue(Path.GetFileName(sEntry))
            Next
            Return Dir()
        End Function

        Public Function Dir() As String
            Return If(masMatches.Count > 0, masMatches.Dequeue(), "")
        End Function

        ' The folder as it stands on disk, each part matched without regard to case; Nothing where none is
        Private Function FindFolder(ByVal sFolder As String) As String
            Dim sFound As String = If(sFolder.StartsWith("/"), "/", ".")
            For Each sPart As String In sFolder.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim sNext As String = Path.Combine(sFound, sPart)
                If Not Directory.Exists(sNext) Then
                    If Not Directory.Exists(sFound) Then Return Nothing
                    sNext = Directory.GetDirectories(sFound).FirstOrDefault(Function(s) String.Equals(Path.GetFileName(s), sPart, StringComparison.OrdinalIgnoreCase))
                    If sNext Is Nothing Then Return Nothing
                End If
                sFound = sNext
            Next
            Return sFound
        End Function

    End Module

End Namespace
