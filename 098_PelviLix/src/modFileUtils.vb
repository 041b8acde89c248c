Option Explicit On
Option Strict On

Imports System.IO

''' <summary>
''' Values start at 1, so a default (zero) enuOverwriteMode reaches the Case Else in CopyDirectory
''' and throws.
''' </summary>
Public Module modFileUtils
    Public Enum enuOverwriteMode
        enuDontOverwrite = 1
        eReplace = 2
        enuAlwaysOverwrite = 2
        enuOverwriteWhenReadOnly = 3
        enuOverwriteIfOlder = 4
        None = enuDontOverwrite
        Overwrite = enuAlwaysOverwrite
    End Enum

    ''' <summary>Copies all the files in a directory to another directory.</summary>
    ''' <param name="sSrc">The source directory.</param>
    ''' <param name="bErrorIfSrcNotFound">A Boolean value that determines whether to throw an error if the source directory
    ''' does not exists. If you specify True, and the source directory does not exits, a
    ''' DirectoryNotFoundException exception is thrown if you specify False, and the source directory
    ''' does not exists, no action is taken.</param>
    ''' <param name="sDst">The destination directory.</param>
    ''' <param name="bErrorIfDstFound">A Boolean value that determines whether to throw an error if the destination directory
    ''' already exists. If you specify True, and the destination directory already exists, an
    ''' ApplicationException exception is thrown; if you specify a false, and the destination directory
    ''' already exists, the procedure continues normally.</param>
    ''' <param name="bRecursive">A Boolean value that determines whether to copy, recursively, the subdirectories
    ''' of the source directory to the destination directory. If you specify True, the procedure copies
    ''' everything starting from the source directory, otherwise the procedure just copies the files
    ''' in the source directory.</param>
    ''' <param name="nOverwriteMode">A enuOverwriteMode enumerated value that determines if and how to overwrite existing
    ''' files.</param>
    ''' <remarks>If the source directory is empty (that is, it does not contain files or subdirectories), the
    ''' target directory is created anyway.</remarks>
    Public Sub CopyDirectory(ByVal sSrc As String, ByVal bErrorIfSrcNotFound As Boolean, _
       ByVal sDst As String, ByVal bErrorIfDstFound As Boolean, _
       ByVal bRecursive As Boolean, ByVal nOverwriteMode As enuOverwriteMode)
        ' An empty extension matches every entry, because EndsWith("") is True for any string, so
        ' this overload copies everything.
        CopyDirectory(sSrc, bErrorIfSrcNotFound, sDst, bErrorIfDstFound, bRecursive, nOverwriteMode, "")
    End Sub

    ''' <summary>
    ''' sExtension filters file names only; with bRecursive every subdirectory is copied, its files
    ''' filtered alike.
    ''' </summary>
    Public Sub CopyDirectory(ByVal sSrc As String, ByVal bErrorIfSrcNotFound As Boolean, _
       ByVal sDst As String, ByVal bErrorIfDstFound As Boolean, _
       ByVal bRecursive As Boolean, ByVal nOverwriteMode As enuOverwriteMode, _
       ByVal sExtension As String)
        ' check if the source directory exists
        If Not Directory.Exists(sSrc) Then
            If bErrorIfSrcNotFound Then
                Throw New DirectoryNotFoundException("The directory " & sSrc & " does not exists")
            Else
                Return
            End If
        End If
        ' if requested, fail when the destination directory already exists
        If bErrorIfDstFound AndAlso Directory.Exists(sDst) Then
            ' This check also runs for every recursed subdirectory, so with bErrorIfDstFound set,
            ' an existing destination subfolder stops the copy after earlier files were already
            ' written.
            Throw New ApplicationException("The directory " & sDst & " already exists")
        End If
        ' be sure the destination path terminates with a directory separator
        If sDst.Substring(sDst.Length - 1, 1) <> System.IO.Path.DirectorySeparatorChar Then _
           sDst &= System.IO.Path.DirectorySeparatorChar
        ' if the destination directory doesn't exists, create it
        If Not Directory.Exists(sDst) Then Directory.CreateDirectory(sDst)
        ' gather the list of files and folders in the source directory
        Dim sEntry As String
        For Each sEntry In Directory.GetFileSystemEntries(sSrc)
            If sEntry.EndsWith(sExtension) OrElse Directory.Exists(sEntry) Then
                If Directory.Exists(sEntry) Then
                    ' this entry is a subdirectory; recursively copy that subdirectory
                    If bRecursive Then
                        ' The same sExtension is passed on, so subdirectories are filtered alike.
                        CopyDirectory(sEntry, bErrorIfSrcNotFound, sDst & System.IO.Path.GetFileName(sEntry), _
                           bErrorIfDstFound, bRecursive, nOverwriteMode, sExtension)
                    End If
                Else
                    ' this entry is a file; copy if this is not an exception
                    Dim sDstFile As String = sDst & System.IO.Path.GetFileName(sEntry)
                    Select Case nOverwriteMode
                        Case enuOverwriteMode.enuAlwaysOverwrite
                            ' A read-only destination makes this copy throw; use
                            ' enuOverwriteWhenReadOnly for such targets.
                            File.Copy(sEntry, sDstFile, True)
                        Case enuOverwriteMode.enuOverwriteWhenReadOnly
                            If File.Exists(sDstFile) Then
                                Dim fa As System.IO.FileAttributes = File.GetAttributes(sDstFile)
                                ' File.Copy with overwrite fails on a read-only destination, so
                                ' the attribute is cleared first; setting Normal also drops
                                ' Hidden, System and Archive.
                                If (fa And FileAttributes.ReadOnly) <> 0 Then
                                    ' reset the Read-only attribute if necessary
                                    File.SetAttributes(sDstFile, FileAttributes.Normal)
                                End If
                            End If
                            ' copy and overwrite the file even if Read-only
                            File.Copy(sEntry, sDstFile, True)
                        ' An existing destination file is kept without error, whatever its date.
                        Case enuOverwriteMode.enuDontOverwrite
                            ' copy the file only if it doesn't exist
                            If Not File.Exists(sDstFile) Then File.Copy(sEntry, sDstFile, False)
                        Case enuOverwriteMode.enuOverwriteIfOlder
                            ' UTC times keep daylight-saving changes from skewing the comparison;
                            ' equal timestamps leave the destination as it is.
                            If Not File.Exists(sDstFile) OrElse File.GetLastWriteTimeUtc(sDstFile) < File.GetLastWriteTimeUtc(sEntry) Then
                                File.Copy(sEntry, sDstFile, True)
                            End If
                        Case Else
                            Throw New ArgumentOutOfRangeException("Overwrite mode not supported: " & CInt(nOverwriteMode))
                    End Select
                End If
            End If
        Next
    End Sub

    ''' <summary>Deletes a directory and all its subdirectories even if some file or subdirectory in the
    ''' source directory has the Read-only attribute set.</summary>
    ''' <param name="sDirectory">The directory to delete.</param>
    Public Sub DeleteDirectory(ByVal sDirectory As String)
        ' get the list of files and folders in the source directory
        Dim asFiles() As String = Directory.GetFiles(sDirectory)
        ' Both lists are taken before anything is deleted, so the loops do not enumerate entries
        ' while they are being removed.
        Dim asDirs() As String = Directory.GetDirectories(sDirectory)
        ' delete all files and folders from this directory first
        Dim sEntry As String
        For Each sEntry In asFiles
            ' File.Delete fails on read-only files, hence the attribute reset just before it.
            File.SetAttributes(sEntry, FileAttributes.Normal)
            File.Delete(sEntry)
        Next
        ' then recursively delete subdirectories
        For Each sEntry In asDirs
            ' Children go first so that the non-recursive Directory.Delete below finds this
            ' directory empty.
            File.SetAttributes(sEntry, File.GetAttributes(sEntry) And Not FileAttributes.ReadOnly)
            DeleteDirectory(sEntry)
        Next
        ' finally delete this directory
        Directory.Delete(sDirectory, False)
    End Sub

End Module
