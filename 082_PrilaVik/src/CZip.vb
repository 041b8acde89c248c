' Creates, extends and extracts zip archives with SharpZipLib. ZipFile adds one disk file to a new
' archive, or in append mode rebuilds an existing archive by copying its entries into a fresh
' stream before adding the new one. The two shared ZipFiles overloads build a new archive, one
' from disk paths and one from caller-supplied streams with given entry names. UnZip writes every
' entry under a target folder. Each method opens its own streams, and the writers call Finish in a
' Finally block, so the archive's closing directory is written even when an exception stops the
' loop.
Option Strict Off
Option Explicit On

Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Friend Class CZip

    Private Const mnCompressLevel As Integer = 9

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Writes sFileToZip into sZipFile at compression level 6, named by its file name only. With
    ''' bAppend the archive must already exist, because it is opened with FileMode.Open; otherwise
    ''' any file at sZipFile is replaced.
    ''' </summary>
    Public Sub ZipFile(ByVal sZipFile As String, ByVal sFileToZip As String, ByVal bAppend As Boolean)
        Dim fsIn As FileStream = Nothing
        Dim fsZip As FileStream
        Dim zipOut As ZipOutputStream = Nothing

        Try
            ' Checked before the archive is opened, so a missing source leaves an existing archive
            ' untouched.
            If Not File.Exists(sFileToZip) Then
                Throw New FileNotFoundException("The specified file " & sFileToZip & "could not be found. Zipping aborted.")
            End If

            fsZip = New FileStream(sZipFile, CType(IIf(bAppend, FileMode.Open, FileMode.Create), FileMode))
            zipOut = New ZipOutputStream(fsZip)
            zipOut.SetLevel(6)

            Dim oEntry As ZipEntry
            Dim oEnum As IEnumerator
            If bAppend Then
                ' The whole old archive is read into memory first, because the same file stream is
                ' then truncated and reused as the output of the rebuilt archive.
                Dim abOld As Byte() = New Byte(CInt(fsZip.Length) - 1) {}
                fsZip.Read(abOld, 0, abOld.Length)
                ' The archive is rewritten from the start, with the existing entries copied first.
                fsZip.SetLength(0)
                fsZip.Position = 0
                Dim oOldZip As New ICSharpCode.SharpZipLib.Zip.ZipFile(New MemoryStream(abOld))
                Dim oOldEntry As ZipEntry
                Dim sOld As Stream
                Dim abCopy As Byte() = New Byte(4095) {}
                Dim nCopy As Integer
                oEnum = oOldZip.GetEnumerator()
                While oEnum.MoveNext()
                    oOldEntry = CType(oEnum.Current, ZipEntry)
                    ' Each old entry keeps only its name and timestamp, so its data is
                    ' decompressed and recompressed at level 6; directory entries get a header but
                    ' no data.
                    oEntry = New ZipEntry(oOldEntry.Name)
                    oEntry.DateTime = oOldEntry.DateTime
                    zipOut.PutNextEntry(oEntry)
                    If Not oOldEntry.IsDirectory Then
                        sOld = oOldZip.GetInputStream(oOldEntry)
                        Do
                            nCopy = sOld.Read(abCopy, 0, abCopy.Length)
                            If nCopy <= 0 Then
                                Exit Do
                            End If
                            zipOut.Write(abCopy, 0, nCopy)
                        Loop
                        sOld.Close()
                    End If
                End While
                oOldZip.Close()
            End If

            fsIn = New FileStream(sFileToZip, FileMode.Open, FileAccess.Read)
            ' The array is one byte longer than the file, so only the nRead bytes actually read
            ' are written to the entry.
            Dim abBuffer As Byte() = New Byte(CInt(fsIn.Length)) {}
            Dim nRead As Integer = fsIn.Read(abBuffer, 0, abBuffer.Length)

            oEntry = New ZipEntry(Path.GetFileName(sFileToZip))
            oEntry.DateTime = DateTime.Now
            oEntry.Size = fsIn.Length
            zipOut.PutNextEntry(oEntry)
            zipOut.Write(abBuffer, 0, nRead)
        Finally
            ' Finish writes the archive's closing directory; without it the file would not be a
            ' readable zip.
            If zipOut IsNot Nothing Then
                zipOut.Finish()
                zipOut.Close()
            End If
            If fsIn IsNot Nothing Then
                fsIn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new archive at level 9 from the first nNumFiles paths, replacing any file at
    ''' sZipFile. A missing path throws partway through, and the Finally block still finishes the
    ''' archive with the entries written so far.
    ''' </summary>
    Public Shared Sub ZipFiles(ByVal sZipFile As String, ByVal asFilesToZip As String(), ByVal nNumFiles As Integer)
        Dim fsIn As FileStream = Nothing
        Dim fsZip As FileStream
        Dim zipOut As ZipOutputStream = Nothing

        Try
            fsZip = New FileStream(sZipFile, FileMode.Create)
            zipOut = New ZipOutputStream(fsZip)
            zipOut.SetLevel(9)

            Dim oEntry As ZipEntry
            Dim abBuffer As Byte()
            Dim nRead As Integer
            Dim n As Integer
            For n = 0 To nNumFiles - 1
                If Not File.Exists(asFilesToZip(n)) Then
                    Throw New FileNotFoundException("The specified file " & asFilesToZip(n) & "could not be found. Zipping aborted.")
                End If

                fsIn = New FileStream(asFilesToZip(n), FileMode.Open, FileAccess.Read)
                abBuffer = New Byte(CInt(fsIn.Length)) {}
                nRead = fsIn.Read(abBuffer, 0, abBuffer.Length)

                oEntry = New ZipEntry(Path.GetFileName(asFilesToZip(n)))
                oEntry.DateTime = DateTime.Now
                oEntry.Size = fsIn.Length
                ' The source is closed and cleared before its entry is written, so the Finally
                ' block only closes a file left open by a failed read.
                fsIn.Close()
                fsIn = Nothing

                zipOut.PutNextEntry(oEntry)
                zipOut.Write(abBuffer, 0, nRead)
            Next
        Finally
            If zipOut IsNot Nothing Then
                zipOut.Finish()
                zipOut.Close()
            End If
            If fsIn IsNot Nothing Then
                fsIn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Like the path overload, but each entry is read from aoFilesToZip(n), rewound to position
    ''' zero, and named asEntryNames(n); both arrays need at least nNumFiles items, and the caller's
    ''' streams stay open.
    ''' </summary>
    Public Shared Sub ZipFiles(ByVal sZipFile As String, ByVal aoFilesToZip As Stream(), ByVal asEntryNames As String(), ByVal nNumFiles As Integer)
        Dim fsZip As FileStream = Nothing
        Dim zipOut As ZipOutputStream = Nothing

        Try
            fsZip = New FileStream(sZipFile, FileMode.Create)
            zipOut = New ZipOutputStream(fsZip)
            zipOut.SetLevel(9)

            Dim oEntry As ZipEntry
            Dim abBuffer As Byte()
            Dim nRead As Integer
            Dim n As Integer
            For n = 0 To nNumFiles - 1
                aoFilesToZip(n).Position = 0
                abBuffer = New Byte(CInt(aoFilesToZip(n).Length)) {}
                nRead = aoFilesToZip(n).Read(abBuffer, 0, abBuffer.Length)

                oEntry = New ZipEntry(asEntryNames(n))
                oEntry.DateTime = DateTime.Now
                oEntry.Size = aoFilesToZip(n).Length

                zipOut.PutNextEntry(oEntry)
                zipOut.Write(abBuffer, 0, nRead)
                Erase abBuffer
                abBuffer = Nothing
            Next
        Finally
            If zipOut IsNot Nothing Then
                zipOut.Finish()
                zipOut.Close()
                zipOut = Nothing
            End If
            If fsZip IsNot Nothing Then
                fsZip.Close()
                fsZip = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Extracts every entry under sExtractDir, creating folders as needed and overwriting existing
    ''' files.
    ''' </summary>
    Public Shared Sub UnZip(ByVal sZipFile As String, ByVal sExtractDir As String)
        Dim zipIn As ZipInputStream = Nothing
        Dim oEntry As ZipEntry
        Dim fsOut As FileStream = Nothing
        Dim nSize As Integer
        Dim abBuffer As Byte() = New Byte(256000) {}

        Try
            ' The trailing separator stops a sibling folder from passing the prefix test: with
            ' base C:\out\, the path C:\outer\a does not match.
            Dim sBaseDir As String = Path.GetFullPath(sExtractDir & "\")
            Dim sTarget As String
            zipIn = New ZipInputStream(File.OpenRead(sZipFile))
            oEntry = zipIn.GetNextEntry()
            While Not IsNothing(oEntry)
                ' With sExtractDir C:\out, the entry ..\x.txt resolves to C:\x.txt, fails the
                ' prefix test and aborts extraction, and entries already extracted stay on disk.
                sTarget = Path.GetFullPath(sExtractDir & "\" & oEntry.Name)
                If Not sTarget.StartsWith(sBaseDir, StringComparison.OrdinalIgnoreCase) Then
                    Throw New IOException("The entry " & oEntry.Name & " lies outside the extraction folder. Unzipping aborted.")
                End If
                ' The parent folder is created first, because an archive need not hold separate
                ' folder entries.
                Directory.CreateDirectory(Path.GetDirectoryName(sTarget))
                If oEntry.IsDirectory Then
                    Directory.CreateDirectory(sTarget)
                    oEntry = zipIn.GetNextEntry()
                    Continue While
                End If
                fsOut = New FileStream(sTarget, FileMode.Create, FileAccess.Write)
                Do
                    nSize = zipIn.Read(abBuffer, 0, abBuffer.Length)
                    If nSize <= 0 Then
                        Exit Do
                    End If
                    fsOut.Write(abBuffer, 0, nSize)
                Loop
                fsOut.Close()
                oEntry = zipIn.GetNextEntry()
            End While
        Finally
            If fsOut IsNot Nothing Then
                fsOut.Close()
            End If
            If zipIn IsNot Nothing Then
                zipIn.Close()
            End If
        End Try
    End Sub
End Class
