' Compiles Visual Basic source text or source files into an assembly through CVBRoslynCodeProvider
' and then finds and calls methods in that assembly by reflection. A caller creates an instance
' with a namespace and compile type, then calls Compile, or LoadAssembly for a DLL built earlier.
' After that, the instance members pass the held assembly and the namespace to the shared helpers,
' which look up types as "namespace.module". Compiler errors can be turned into text, with line
' numbers remapped through a per-file line table. Each successful compile records the loaded DLL
' path so DLLInUse can report file names already taken.
Imports System.CodeDom.Compiler
Imports System.IO
Imports System.Text.RegularExpressions
Imports CallaRo
Imports NSEditor
Imports PelviLix
Imports DorleRix

Public Class CVBCompiler
  ''' <summary>
  ''' Only public Shared members are found, and name matching ignores case, so every lookup through
  ''' these flags skips instance methods.
  ''' </summary>
  Private Const mnREFLECTIONFLAGS As Reflection.BindingFlags = Reflection.BindingFlags.IgnoreCase _
    Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public

  ''' <summary>
  ''' Holds the namespace after SafeNameSpaceName has processed it; the same value becomes the root
  ''' namespace at compile time and the prefix for every type lookup.
  ''' </summary>
  Private msNameSpace As String = ""
  Private mnCompileType As enuVBACompileProject

  Private masDLLPaths() As String

  Private moAssembly As Reflection.Assembly
  ''' <summary>
  ''' Holds the last compile result; it is Nothing before any Compile and after a Compile given an
  ''' empty code array.
  ''' </summary>
  Private moResult As CodeDom.Compiler.CompilerResults

  Public Sub New(ByVal sNameSpace As String, ByVal nCompileType As enuVBACompileProject)
    msNameSpace = SafeNameSpaceName(sNameSpace)
    mnCompileType = nCompileType
    ' Starts as a zero-length array rather than Nothing, so Length and ReDim Preserve in Compile
    ' work from the first call.
    ReDim masDLLPaths(-1)
  End Sub

  Public ReadOnly Property Compiled() As Boolean
    Get
      Return moAssembly IsNot Nothing
    End Get
  End Property

  Public Function CompileErrors() As CompilerErrorCollection
    ' With no compile result yet, an error with number "-1" is built here, the same one Compile
    ' reports for empty input, so callers always get at least one entry.
    If moResult Is Nothing Then
      Dim colErrors As New CompilerErrorCollection
      colErrors.Add(New CodeDom.Compiler.CompilerError("", 0, 0, "-1", vbCrLf + "No code passed in to compile"))
      Return colErrors
    End If

    Return moResult.Errors
  End Function

  Public Function CompileErrorString() As String
    Dim sCompileErrors As String = ""

    ' No line table is passed, so the raw compiler line numbers are reported.
    ConvertCompileErrorsToString(CompileErrors, Nothing, sCompileErrors)

    Return sCompileErrors
  End Function

  Public ReadOnly Property NameSpaceName() As String
    Get
      Return msNameSpace
    End Get
  End Property

  Public ReadOnly Property CompileType() As enuVBACompileProject
    Get
      Return mnCompileType
    End Get
  End Property

  Public ReadOnly Property DLLPath() As String
    Get
      If Not moAssembly Is Nothing Then
        Return moAssembly.Location
      Else
        Return ""
      End If
    End Get
  End Property

  Public Function DLLInUse(ByVal sPath As String) As Boolean
    ' Matching uses only the file name without folder or extension, ignoring case; for example
    ' "C:\a\Foo.dll" and "D:\b\FOO.DLL" both give "Foo" and count as in use.
    Dim sFileNameWithoutPath As String = Path.GetFileNameWithoutExtension(sPath)

    ' Have we already compiled the same thing before?
    Dim nScan As Integer

    ' masDLLPaths only gains entries from successful Compile calls; assemblies opened by
    ' LoadAssembly are not recorded.
    For nScan = 0 To masDLLPaths.Length - 1
      If StrComp(sFileNameWithoutPath, Path.GetFileNameWithoutExtension(masDLLPaths(nScan)), CompareMethod.Text) = 0 Then
        Return True
      End If
    Next nScan

    Return False
  End Function

  Public Function Compile(ByVal bFiles As Boolean, ByVal asCode() As String, ByVal bDebug As Boolean, ByVal bStrict As Boolean, ByVal sReferences As String, _
  ByVal sImports As String, ByVal asLibPaths() As String, ByVal sOutputDLLPath As String, ByRef sCompilerOutput As String, ByRef sErrors As String, _
  ByVal oHashLineTable As Generic.Dictionary(Of String, Generic.SortedList(Of Integer, Integer))) As Boolean

    ' Cleared here because ConvertCompileErrorsToString appends to the string it is given.
    sErrors = ""
    Dim colCompileErrors As CodeDom.Compiler.CompilerErrorCollection = Nothing
    Dim bSuccess As Boolean

    ' The other overload always sets colCompileErrors, either to a synthesized collection or to
    ' the compiler's, so the conversion below always has a collection.
    bSuccess = Compile(bFiles, asCode, bDebug, bStrict, sReferences, sImports, asLibPaths, sOutputDLLPath, sCompilerOutput, colCompileErrors)

    ConvertCompileErrorsToString(colCompileErrors, oHashLineTable, sErrors)

    Return bSuccess
  End Function

  ''' <summary>
  ''' Formats one line per error through TL, remapping each line number when the table has an entry
  ''' for that file name and line.
  ''' </summary>
  Private Sub ConvertCompileErrorsToString(ByVal colCompileErrors As CodeDom.Compiler.CompilerErrorCollection, ByVal oHashLineTable As Generic.Dictionary(Of String, Generic.SortedList(Of Integer, Integer)), ByRef sErrors As String)
    Dim oCompileError As CodeDom.Compiler.CompilerError
    Dim nLineNr As Integer
    Dim oLineTable As Generic.SortedList(Of Integer, Integer)
    Dim sFileNameWithoutPath As String
    Dim nError As Integer

    For nError = 0 To colCompileErrors.Count - 1
      oCompileError = colCompileErrors(nError)
      sFileNameWithoutPath = Path.GetFileName(oCompileError.FileName)

      nLineNr = oCompileError.Line
      If Not oHashLineTable Is Nothing AndAlso oHashLineTable.ContainsKey(sFileNameWithoutPath) Then
        oLineTable = oHashLineTable(sFileNameWithoutPath)
        If oLineTable.ContainsKey(oCompileError.Line) Then
          nLineNr = oLineTable(oCompileError.Line)
        End If
      End If
      sErrors = sErrors & TL("FileName: %1; Line: %2; Char: %3; Error Number: %4; %5", sFileNameWithoutPath, nLineNr, oCompileError.Column, oCompileError.ErrorNumber, oCompileError.ErrorText) & vbCrLf
    Next nError
  End Sub

  Public Function Compile(ByVal bFiles As Boolean, ByVal asCode() As String, ByVal bDebug As Boolean, ByVal bStrict As Boolean, ByVal sReferences As String, _
  ByVal sImports As String, ByVal asLibPaths() As String, ByVal sOutputDLLPath As String, ByRef sCompilerOutput As String, _
  ByRef colErrors As CodeDom.Compiler.CompilerErrorCollection) As Boolean
    ' Both the result and the loaded assembly are replaced on every call, so a failed compile also
    ' clears any assembly from an earlier compile.
    moResult = CompileIntoAssembly(bFiles, asCode, bDebug, bStrict, msNameSpace, sReferences, sImports, asLibPaths, sOutputDLLPath)

    If moResult Is Nothing Then
      moAssembly = Nothing
      colErrors = New CodeDom.Compiler.CompilerErrorCollection
      colErrors.Add(New CodeDom.Compiler.CompilerError("", 0, 0, "-1", vbCrLf + "No code passed in to compile"))
      Return False
    End If

    Dim nLine As Integer
    Dim sFirstStderrLine As String

    sFirstStderrLine = moResult.Output(0).ToString
    ' The first three output lines are skipped; the rest are appended to the caller's
    ' sCompilerOutput without clearing it first.
    For nLine = 3 To moResult.Output.Count - 1
      sCompilerOutput = sCompilerOutput & moResult.Output(nLine) & vbCrLf
    Next

    sCompilerOutput = sCompilerOutput & "Compiler return value: " & moResult.NativeCompilerReturnValue.ToString

    colErrors = moResult.Errors

    ' Success depends only on the native return value of zero, not on the error count, since
    ' warnings can also appear in Errors.
    If moResult.NativeCompilerReturnValue = 0 Then
      moAssembly = moResult.CompiledAssembly
      If Not moAssembly Is Nothing Then
        '' Remember which dll's are loaded, because they cannot be deleted.
        ReDim Preserve masDLLPaths(masDLLPaths.Length)
        masDLLPaths(masDLLPaths.Length - 1) = moAssembly.Location
      End If
    ElseIf colErrors.Count = 0 Then
      ' A nonzero return with no parsed errors gets one error numbered "-2" that carries the whole
      ' compiler output, so callers still see a reason.
      colErrors.Add(New CodeDom.Compiler.CompilerError("", 0, 0, "-2", vbCrLf + sCompilerOutput))
    End If

    Return moResult.NativeCompilerReturnValue = 0
  End Function

  ' Load a compiled VB DLL from disk
  Public Function LoadAssembly(ByVal sAssembly As String) As Boolean
    ' If the file is missing, the held assembly is cleared. If the load throws, the error is
    ' logged and the file is deleted so a broken DLL is not retried.
    If File.Exists(sAssembly) Then
      Try
        moAssembly = Reflection.Assembly.LoadFile(sAssembly)
      Catch ex As Exception
        LogError(ex, Err.Number, "Failed to load the assembly " & sAssembly & ": " & Err.Description, True)
        Try
          File.Delete(sAssembly)
        Catch ex2 As Exception
          LogError(ex2, Err.Number, "Failed to delete the assembly " & sAssembly & ": " & Err.Description, True)
        End Try
      End Try

    Else
      moAssembly = Nothing
    End If

    Return moAssembly IsNot Nothing
  End Function

  Public Sub ResetAssembly()
    moAssembly = Nothing
  End Sub

  ''' <summary>
  ''' The instance wrappers below pass the held assembly and namespace to the shared helpers of the
  ''' same purpose; they need a successful Compile or LoadAssembly first.
  ''' </summary>
  Public Function GetDelegateFromAssembly(ByVal sModuleName As String, ByVal sMethodName As String, ByVal typeDelegate As Type, ByVal atParamType() As Type, _
    ByVal tReturnType As Type) As System.Delegate

    Return GetDelegate(moAssembly, msNameSpace, sModuleName, sMethodName, typeDelegate, atParamType, tReturnType)

  End Function

  Public Function GetDelegateFromAssembly(ByVal sModuleName As String, ByVal sMethodName As String, ByVal typeDelegate As Type, ByRef oObject As Object) As System.Delegate
    Return GetDelegate(moAssembly, msNameSpace, sModuleName, sMethodName, typeDelegate, oObject)
  End Function

  Public Function InvokeIntoAssembly(ByVal sModuleName As String, ByVal sMethodName As String, ByVal bObject As Boolean, ByVal aoArguments() As Object, _
      ByRef oInvokedObject As Object) As Object
    Return Invoke(moAssembly, msNameSpace, sModuleName, sMethodName, bObject, aoArguments, oInvokedObject)
  End Function

  Public Function MethodExistsInAssembly(ByVal sModuleName As String, ByVal sMethodName As String, ByVal atParamType() As Type) As Boolean
    Return MethodExists(moAssembly, msNameSpace, sModuleName, sMethodName, atParamType)
  End Function

  Public Function MethodInfoFromAssembly(ByVal sModuleName As String, ByVal sMethodName As String, ByVal nNumArguments As Integer, ByRef atParamType() As Type, _
    ByRef tReturnType As Type, ByRef bFoundMethod As Boolean) As Boolean
    Return MethodInfo(moAssembly, msNameSpace, sModuleName, sMethodName, nNumArguments, atParamType, tReturnType, bFoundMethod)
  End Function

  ' This can compile several code listings into a DLL
  '
  ' arguments:
  ' - bFiles === whether or not the string is a list of .vb file paths to compile
  ' - asCode() === array of strings, either updated code in .vb files or .vb file paths
  ' - bDebug === boolean value indicating whether or not to compile as debug
  ' - sNameSpace === a string used to identify the namespace
  ' - sReferences === a string of DLL names to reference
  '
  ' This handles two ways of compiling:
  ' 1. From a list of file paths
  ' 2. From an array of code blocks
  Public Shared Function CompileIntoAssembly(ByVal bFiles As Boolean, ByVal asCode() As String, ByVal bDebug As Boolean, ByVal bStrict As Boolean, _
      ByVal sNameSpace As String, ByVal sReferences As String, ByVal sImports As String, ByVal asLibPaths() As String, ByVal sOutputDLLPath As String) _
      As CodeDom.Compiler.CompilerResults
    'Instantiate a Visual Basic code provider (Roslyn's compiler, in process: see CVBRoslynCodeProvider)
    '
    Dim oProvider As New CVBRoslynCodeProvider
    Dim oParams As New CodeDom.Compiler.CompilerParameters

    Dim oCompiler As ICodeCompiler
    Dim oCompilerResults As CodeDom.Compiler.CompilerResults

    Dim asReference() As String
    Dim nInx As Integer

    Dim sLibPaths As String = ""

    ' An empty array returns Nothing, which Compile and CompileErrors turn into the "-1" "No code
    ' passed in to compile" error.
    If asCode.Length <= 0 Then
      Return Nothing
    End If

    ' Initialize a compiler parameters object
    oParams.TreatWarningsAsErrors = False
    oParams.WarningLevel = 1
    oParams.GenerateExecutable = False
    ' The assembly stays in memory when the output path is Nothing or empty; otherwise it is
    ' written to that path, and the folder is created first if missing.
    If sOutputDLLPath Is Nothing Then
      oParams.GenerateInMemory = True
    Else
      oParams.GenerateInMemory = sOutputDLLPath.Length = 0
      If sOutputDLLPath.Length > 0 Then
        oParams.OutputAssembly = sOutputDLLPath
        If Not Directory.Exists(Path.GetDirectoryName(sOutputDLLPath)) Then
          Directory.CreateDirectory(Path.GetDirectoryName(sOutputDLLPath))
        End If
      End If
    End If

    ' Spaces are stripped before the comma split, so "System.dll, System.Xml.dll" gives the two
    ' references "System.dll" and "System.Xml.dll".
    sImports = sImports.Replace(" ", "")
    sReferences = sReferences.Replace(" ", "")

    ' Include imported references
    asReference = sReferences.Split(","c)
    For nInx = 0 To asReference.Length - 1
      oParams.ReferencedAssemblies.Add(asReference(nInx))
    Next

    ' Library search paths
    For nInx = 0 To asLibPaths.Length - 1
      ' Each path is quoted and followed by a space, for example "/libPath:"C:\lib" ", so folders
      ' with spaces stay one argument.
      sLibPaths = sLibPaths & "/libPath:""" & asLibPaths(nInx) & """ "
    Next

    ' For namespace "Calc" and imports "System", the options read "/optionexplicit
    ' /rootnamespace:Calc /libPath:... /imports:System /debug:full /optimize- /nowarn", so the
    ' code is always built with full debug information and no optimisation.
    oParams.CompilerOptions = "/optionexplicit /rootnamespace:" & sNameSpace & " " & sLibPaths & " /imports:" & sImports _
        & " /debug:full /optimize- /nowarn"
    If bDebug Then
      oParams.CompilerOptions = oParams.CompilerOptions & " /define:DEBUG=True,TRACE=True"
    End If

    ' Add the "/optionstrict" flag
    If bStrict Then
      ' Prepended rather than appended; the order of options does not change how they take effect.
      oParams.CompilerOptions = "/optionstrict " & oParams.CompilerOptions
    End If

    'Instantiate a compiler instance
    '
    oCompiler = oProvider.CreateCompiler()

    'Compile the files or the source code
    '
    If bFiles Then
      ' The same array holds either file paths or source text, chosen by bFiles.
      oCompilerResults = oCompiler.CompileAssemblyFromFileBatch(oParams, asCode)
    Else
      oCompilerResults = oCompiler.CompileAssemblyFromSourceBatch(oParams, asCode)
    End If

    'Release the resources
    oProvider.Dispose()

    Return oCompilerResults
  End Function

  ''' <summary>
  ''' Matches a requested assembly to one already loaded, comparing everything up to and including
  ''' the first comma with case ignored; for example a request for "Calc, Version=..." matches a
  ''' loaded "calc, Culture=...". Requests for resource assemblies get Nothing.
  ''' </summary>
  Public Shared Function ResolveReferences(ByVal sender As Object, ByVal oRequestedAssembly As ResolveEventArgs) As System.Reflection.Assembly
    If oRequestedAssembly.Name.ToLower.Contains(".resources,") Then
      Return Nothing
    End If
    Dim sAssemblySimpleName As String
    Dim asAssemblies() As System.Reflection.Assembly
    Dim nInx As Integer

    ' InStr is 1-based, so the length it returns includes the comma; the loaded names below are
    ' cut the same way, so both sides keep it.
    sAssemblySimpleName = oRequestedAssembly.Name.Substring(0, InStr(oRequestedAssembly.Name, ",", CompareMethod.Binary))

    asAssemblies = AppDomain.CurrentDomain.GetAssemblies
    For nInx = 0 To asAssemblies.Length - 1
      If StrComp(asAssemblies(nInx).FullName.Substring(0, InStr(asAssemblies(nInx).FullName, ",", CompareMethod.Binary)), sAssemblySimpleName, CompareMethod.Text) = 0 Then
        Return asAssemblies(nInx)
      End If
    Next

    Return Nothing
  End Function

  ''' <summary>
  ''' Calls a public Shared method of namespace.module by name, with case ignored, and throws
  ''' ApplicationException if the type or method is missing.
  ''' </summary>
  Public Shared Function Invoke(ByVal oAssembly As Reflection.Assembly, ByVal sNamespace As String, ByVal sModuleName As String, ByVal sMethodName As String, ByVal bObject As Boolean, _
      ByVal aoArguments() As Object, ByRef oInvokedObject As Object) As Object
    Dim oType As Type
    Dim oMethod As Reflection.MethodInfo

    oType = oAssembly.GetType(sNamespace & "." & sModuleName, False, True)
    If oType Is Nothing Then
      Throw New ApplicationException("CVBCompiler.Invoke: Method not found: '" & sNamespace & "." & sModuleName & "'")
    End If

    oMethod = oType.GetMethod(sMethodName, mnREFLECTIONFLAGS)
    If oMethod Is Nothing Then
      Throw New ApplicationException("CVBCompiler.Invoke: Method not found: '" & sNamespace & "." & sModuleName & "." & sMethodName & "'")
    End If

    ' When an object is asked for and none is given, an instance of the type is created and passed
    ' back through oInvokedObject so later calls can reuse it.
    If bObject And (oInvokedObject Is Nothing) Then
      oInvokedObject = oAssembly.CreateInstance(oType.FullName)
    End If

    Try
      Return oMethod.Invoke(oInvokedObject, aoArguments)
    Catch ex As Exception
      ' Add extra info to the log before rethrowing
      DumpSourceCode(ex)
      ' Before the exception is wrapped in CException, the source of the failing script is written
      ' to the log.
      Throw New PelviLix.CException(Err.Number, ex.Message, ex)
    End Try
  End Function

  '' Add extra info to the log upstream of the VBA delegate.
  Private Shared Sub DumpSourceCode(ByVal ex As Exception)
    ' Goes to the innermost exception, takes the file path from the first stack frame that names a
    ' file and line, and writes that file to the log with a numbered prefix on each line.
    Dim oRE As Regex
    Dim oMatches As MatchCollection
    Dim sSourceFile As String
    Dim sSourceCode As String
    Dim asSourceCodeLine() As String
    Dim nInx As Integer

    ' Find innermost exception.
    While Not ex.InnerException Is Nothing
      ex = ex.InnerException
    End While

    ' The match needs a frame of the form "at ... in <path>:line <n>", which only appears when
    ' line information is available, as with the /debug:full option used above.
    oRE = New Regex("\sat .+ in (.+):line [0-9]+", RegexOptions.IgnoreCase)
    oMatches = oRE.Matches(ex.StackTrace)
    If oMatches.Count <= 0 Then Exit Sub
    If oMatches(0).Groups.Count <= 1 Then Exit Sub
    sSourceFile = oMatches(0).Groups(1).ToString
    If Not File.Exists(sSourceFile) Then Exit Sub
    sSourceCode = CFile.Load(sSourceFile)
    asSourceCodeLine = Split(sSourceCode, vbCrLf)
    WLog(sSourceFile)
    '' Dump source code to the log file.
    For nInx = 0 To asSourceCodeLine.Length - 1
      ' Line numbers are padded to three digits, so the seventh line is logged as "007: ..." and
      ' matches the line number in the stack trace.
      WLog(Format(nInx + 1, "000") & ": " & asSourceCodeLine(nInx))
    Next
  End Sub

  ' Find existing method in Dynamically Loaded Assembly and convert to a delegate
  '
  Public Shared Function GetDelegate(ByVal oAssembly As Reflection.Assembly, ByVal sNamespace As String, ByVal sModuleName As String, ByVal sMethodName As String, _
      ByVal typeDelegate As Type, ByVal atParamType() As Type, ByVal tReturnType As Type) As System.Delegate
    Dim oType As Type
    Dim oMethod As Reflection.MethodInfo

    ' Returns Nothing instead of throwing when the type is missing, the method is missing, or the
    ' return type does not match.
    oType = oAssembly.GetType(sNamespace & "." & sModuleName, False, True)
    If oType Is Nothing Then
      Return Nothing
    End If

    ' Without parameter types the lookup is by name only; with them, the overload with exactly
    ' those parameter types is chosen.
    If atParamType Is Nothing Then
      oMethod = oType.GetMethod(sMethodName, mnREFLECTIONFLAGS)
    Else
      oMethod = oType.GetMethod(sMethodName, mnREFLECTIONFLAGS, Nothing, atParamType, Nothing)
    End If
    If oMethod Is Nothing Then
      Return Nothing
    End If

    ' A missing return type means the method must be a Sub, because the match below requires exact
    ' type identity.
    If tReturnType Is Nothing Then
      tReturnType = Type.GetType("System.Void")
    End If

    If Not oMethod.ReturnType Is tReturnType Then
      Return Nothing
    End If

    Return System.Delegate.CreateDelegate(typeDelegate, oMethod)
  End Function

  ''' <summary>
  ''' Binds an instance method by name to an object, creating an instance of namespace.module when
  ''' none is given and passing it back through oObject.
  ''' </summary>
  Public Shared Function GetDelegate(ByVal oAssembly As Reflection.Assembly, ByVal sNamespace As String, ByVal sModuleName As String, ByVal sMethodName As String, _
      ByVal typeDelegate As Type, ByRef oObject As Object) As System.Delegate
    If oObject Is Nothing Then
      oObject = oAssembly.CreateInstance(sNamespace & "." & sModuleName)
    End If

    Return System.Delegate.CreateDelegate(typeDelegate, oObject, sMethodName)
  End Function

  Public Shared Function MethodExists(ByVal oAssembly As Reflection.Assembly, ByVal sNamespace As String, ByVal sModuleName As String, ByVal sMethodName As String, _
      ByVal atParamType() As Type) As Boolean
    Dim oType As Type
    Dim oMethod As Reflection.MethodInfo

    oType = oAssembly.GetType(sNamespace & "." & sModuleName, False, True)
    If oType Is Nothing Then
      Return False
    End If

    ' Uses the same lookup as GetDelegate, without the return-type check.
    If atParamType Is Nothing Then
      oMethod = oType.GetMethod(sMethodName, mnREFLECTIONFLAGS)
    Else
      oMethod = oType.GetMethod(sMethodName, mnREFLECTIONFLAGS, Nothing, atParamType, Nothing)
    End If

    Return Not oMethod Is Nothing
  End Function

  ''' <summary>
  ''' Looks for a method by name, with case ignored, that has exactly nNumArguments parameters, all
  ''' of type Single, and a return type other than Void. For example, with two arguments, F(Single,
  ''' Single) As Single returns True with tReturnType Single, while a Sub or F(Integer, Single) does
  ''' not.
  ''' </summary>
  Public Shared Function MethodInfo(ByVal oAssembly As Reflection.Assembly, ByVal sNamespace As String, ByVal sModuleName As String, ByVal sMethodName As String, _
      ByVal nNumArguments As Integer, ByRef atParamType() As Type, ByRef tReturnType As Type, ByRef bFoundMethod As Boolean) As Boolean
    Dim oType As Type
    Dim aoMethod() As Reflection.MethodInfo
    Dim aoArgument() As Reflection.ParameterInfo
    Dim bOK As Boolean
    Dim nInx As Integer
    Dim nArg As Integer

    bFoundMethod = False
    ' The array is sized before any check, so callers always get nNumArguments slots; zero gives
    ' an empty array.
    ReDim atParamType(nNumArguments - 1)
    tReturnType = Nothing
    If oAssembly Is Nothing Then
      Return False
    End If
    oType = oAssembly.GetType(sNamespace & "." & sModuleName, False, True)
    If oType Is Nothing Then
      Return False
    End If

    aoMethod = oType.GetMethods
    For nInx = 0 To aoMethod.Length - 1
      If StrComp(aoMethod(nInx).Name, sMethodName, CompareMethod.Text) = 0 Then
        ' bFoundMethod is True once any method of that name exists, even if no overload fits, so
        ' callers can tell a wrong signature from a missing method.
        bFoundMethod = True
        aoArgument = aoMethod(nInx).GetParameters
        If aoArgument.Length = nNumArguments Then
          If Not aoMethod(nInx).ReturnType Is GetType(Void) Then
            bOK = True
            For nArg = 0 To nNumArguments - 1
              bOK = bOK AndAlso aoArgument(nArg).ParameterType Is GetType(System.Single)
              ' The types are stored even when the check fails, so after a False return the array
              ' holds the parameters of the last overload examined with the right count.
              atParamType(nArg) = aoArgument(nArg).ParameterType
            Next
            ' With zero arguments the loop does not run and bOK stays True, so the first non-void
            ' parameterless method of that name is accepted.
            If bOK Then
              tReturnType = aoMethod(nInx).ReturnType
              Return True
            End If
          End If
        End If
      End If
    Next

    Return False
  End Function

  Public Shared Function SafeNameSpaceName(ByVal sNameSpace As String) As String
    ' The constructor uses this as well, so names given here and names stored by the instance are
    ' processed the same way.
    Return NSEditor.CIDE.ScriptNameFix(sNameSpace)
  End Function

End Class
