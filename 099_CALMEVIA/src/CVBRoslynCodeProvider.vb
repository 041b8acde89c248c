Imports System.CodeDom.Compiler
Imports System.Collections.Immutable
Imports System.IO
Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.VisualBasic

' Written for this project: the Visual Basic code provider that CVBCompiler.CompileIntoAssembly
' builds the scripts with. VBCodeProvider hands the compile to vbc.exe, under Mono to vbnc, which is
' not to be had here; this one compiles in process with Roslyn's Visual Basic compiler (the package
' Microsoft.CodeAnalysis.VisualBasic), from the same compiler options, references and library paths,
' and gives back the CompilerResults that vbc's would: its output, its errors, the assembly.
Public Class CVBRoslynCodeProvider
    Inherits VBCodeProvider

    <Obsolete()> _
    Public Overrides Function CreateCompiler() As ICodeCompiler
        Return New CCompiler
    End Function

    Private Class CCompiler
        Implements ICodeCompiler

        Public Function CompileAssemblyFromFileBatch(ByVal oParams As CompilerParameters, ByVal asFileNames() As String) As CompilerResults Implements ICodeCompiler.CompileAssemblyFromFileBatch
            Return Compile(oParams, asFileNames.Select(Function(sFile) New KeyValuePair(Of String, String)(sFile, File.ReadAllText(sFile))))
        End Function

        Public Function CompileAssemblyFromSourceBatch(ByVal oParams As CompilerParameters, ByVal asSources() As String) As CompilerResults Implements ICodeCompiler.CompileAssemblyFromSourceBatch
            Return Compile(oParams, asSources.Select(Function(sSource) New KeyValuePair(Of String, String)("", sSource)))
        End Function

        Public Function CompileAssemblyFromFile(ByVal oParams As CompilerParameters, ByVal sFileName As String) As CompilerResults Implements ICodeCompiler.CompileAssemblyFromFile
            Return CompileAssemblyFromFileBatch(oParams, {sFileName})
        End Function

        Public Function CompileAssemblyFromSource(ByVal oParams As CompilerParameters, ByVal sSource As String) As CompilerResults Implements ICodeCompiler.CompileAssemblyFromSource
            Return CompileAssemblyFromSourceBatch(oParams, {sSource})
        End Function

        Public Function CompileAssemblyFromDom(ByVal oParams As CompilerParameters, ByVal oUnit As CodeDom.CodeCompileUnit) As CompilerResults Implements ICodeCompiler.CompileAssemblyFromDom
            Throw New NotSupportedException("CVBRoslynCodeProvider compiles source text only")
        End Function

        Public Function CompileAssemblyFromDomBatch(ByVal oParams As CompilerParameters, ByVal aoUnits() As CodeDom.CodeCompileUnit) As CompilerResults Implements ICodeCompiler.CompileAssemblyFromDomBatch
            Throw New NotSupportedException("CVBRoslynCodeProvider compiles source text only")
        End Function

        ' Compiles the sources (path, text) as vbc would with these parameters
        Private Function Compile(ByVal oParams As CompilerParameters, ByVal colSources As IEnumerable(Of KeyValuePair(Of String, String))) As CompilerResults
            Dim oResults As New CompilerResults(oParams.TempFiles)
            ' The options as vbc takes them on its command line; references are searched beside the
            ' program (vbc's working folder), in the framework's folder, then in the /libPath folders
            Dim colArgs As New List(Of String)(CommandLineParser.SplitCommandLineIntoArguments(oParams.CompilerOptions, False))
            colArgs.Add(If(oParams.GenerateExecutable, "/target:exe", "/target:library"))
            If oParams.TreatWarningsAsErrors Then colArgs.Add("/warnaserror+")
            For Each sReference As String In oParams.ReferencedAssemblies
                colArgs.Add("/r:" & sReference)
            Next
            Dim sBaseDirectory As String = AppDomain.CurrentDomain.BaseDirectory
            Dim oArgs As VisualBasicCommandLineArguments = VisualBasicCommandLineParser.Default.Parse(colArgs, sBaseDirectory, Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory(), Nothing)
            Dim oResolver As New CReferenceResolver(ImmutableArray.Create(sBaseDirectory).AddRange(oArgs.ReferencePaths))
            Dim sName As String = If(oParams.GenerateInMemory OrElse String.IsNullOrEmpty(oParams.OutputAssembly), "tmpVBA" & Guid.NewGuid().ToString("N"), Path.GetFileNameWithoutExtension(oParams.OutputAssembly))

            Dim colTrees As New List(Of SyntaxTree)
            For Each tSource As KeyValuePair(Of String, String) In colSources
                colTrees.Add(VisualBasicSyntaxTree.ParseText(Microsoft.CodeAnalysis.Text.SourceText.From(tSource.Value, System.Text.Encoding.UTF8), oArgs.ParseOptions, tSource.Key))
            Next
            Dim colReferences As List(Of MetadataReference) = oArgs.ResolveMetadataReferences(oResolver).ToList()
            Dim oCompilation As VisualBasicCompilation = VisualBasicCompilation.Create(sName, colTrees, colReferences.Where(Function(r) TypeOf r IsNot UnresolvedMetadataReference), oArgs.CompilationOptions.WithAssemblyIdentityComparer(DesktopAssemblyIdentityComparer.Default))

            ' Mono reads portable symbol files only, so that is what /debug writes here
            Dim oDll As New MemoryStream, oPdb As New MemoryStream
            Dim oEmit As Emit.EmitResult = oCompilation.Emit(oDll, If(oArgs.EmitPdb, oPdb, Nothing), options:=oArgs.EmitOptions.WithDebugInformationFormat(Emit.DebugInformationFormat.PortablePdb))

            oResults.Output.Add("Microsoft (R) Visual Basic Compiler version " & FileVersionInfo.GetVersionInfo(GetType(VisualBasicCompilation).Assembly.Location).FileVersion)
            oResults.Output.Add("Copyright (C) Microsoft Corporation. All rights reserved.")
            oResults.Output.Add("")
            For Each oDiagnostic As Diagnostic In oEmit.Diagnostics.Where(Function(d) d.Severity >= DiagnosticSeverity.Warning)
                oResults.Output.Add(oDiagnostic.ToString())
                Dim tSpan As FileLinePositionSpan = oDiagnostic.Location.GetMappedLineSpan()
                Dim oError As New CompilerError(If(tSpan.Path, ""), tSpan.StartLinePosition.Line + 1, tSpan.StartLinePosition.Character + 1, oDiagnostic.Id, oDiagnostic.GetMessage())
                oError.IsWarning = oDiagnostic.Severity = DiagnosticSeverity.Warning
                oResults.Errors.Add(oError)
            Next
            ' A reference found in none of the folders fails the compile, as vbc's BC2017 does
            For Each oMissing As UnresolvedMetadataReference In colReferences.OfType(Of UnresolvedMetadataReference)()
                oResults.Output.Add("vbc : error BC2017: could not find library '" & oMissing.Reference & "'")
                oResults.Errors.Add(New CompilerError("", 0, 0, "BC2017", "could not find library '" & oMissing.Reference & "'"))
            Next
            oResults.NativeCompilerReturnValue = If(oEmit.Success AndAlso oResults.Errors.HasErrors = False, 0, 1)
            If oResults.NativeCompilerReturnValue <> 0 Then Return oResults

            If oParams.GenerateInMemory OrElse String.IsNullOrEmpty(oParams.OutputAssembly) Then
                oResults.CompiledAssembly = Reflection.Assembly.Load(oDll.ToArray(), oPdb.ToArray())
            Else
                File.WriteAllBytes(oParams.OutputAssembly, oDll.ToArray())
                If oArgs.EmitPdb Then File.WriteAllBytes(Path.ChangeExtension(oParams.OutputAssembly, ".pdb"), oPdb.ToArray())
                oResults.PathToAssembly = oParams.OutputAssembly
            End If
            Return oResults
        End Function
    End Class

    ' Finds a reference by its file name in the folders, in order
    Private Class CReferenceResolver
        Inherits MetadataReferenceResolver

        Private ReadOnly masFolders As ImmutableArray(Of String)

        Public Sub New(ByVal asFolders As ImmutableArray(Of String))
            masFolders = asFolders
        End Sub

        Public Overrides Function ResolveReference(ByVal sReference As String, ByVal sBaseFilePath As String, ByVal oProperties As MetadataReferenceProperties) As ImmutableArray(Of PortableExecutableReference)
            For Each sFolder As String In masFolders
                Dim sFile As String = Path.Combine(sFolder, sReference)
                ' The file name without regard to letter case, as Windows finds it (System.XML.dll is System.Xml.dll)
                If Not File.Exists(sFile) AndAlso Directory.Exists(Path.GetDirectoryName(sFile)) Then sFile = Directory.GetFiles(Path.GetDirectoryName(sFile)).FirstOrDefault(Function(s) String.Equals(Path.GetFileName(s), Path.GetFileName(sReference), StringComparison.OrdinalIgnoreCase))
                If sFile IsNot Nothing AndAlso File.Exists(sFile) Then Return ImmutableArray.Create(MetadataReference.CreateFromFile(sFile, oProperties))
            Next
            Return ImmutableArray(Of PortableExecutableReference).Empty
        End Function

        Public Overrides Function Equals(ByVal oOther As Object) As Boolean
            Return oOther Is Me
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return masFolders.GetHashCode()
        End Function
    End Class

End Class
