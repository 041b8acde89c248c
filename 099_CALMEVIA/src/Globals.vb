Option Strict Off
Option Explicit On

Imports System.Drawing.Color
Imports CallaRo

''' <summary>
''' Internal module for VBA constants and variables.
''' </summary>
Friend Module modMain
    Friend Const PROJECT_NAME As String = "VBA"
    Friend Const PROJECT_NAME_SHORT As String = "VBA"
    Friend Const PROJECT_NAMESPACE As String = "CALMEVIA"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "C:\Dev\BriviNor\Bin\Dlls\VBA.snk"

    Public Const INI_DB As String = "\OT.otd"

    ''' <summary>
    ''' Added 09Apr2000 because gsPlotFlag not declared by user,
    ''' was giving us grief, "_bPlotFlag"
    ''' </summary>
    ''' <remarks></remarks>
    Public Const gsPlotFlag As String = "_bPlotFlag"

    'Fixed list of references Sent to the compiler
    ' changed to only Language due to 32k line of code limit of compiling without PDB files
    Friend Const msReferences As String = "Microsoft.VisualBasic.dll,System.dll,System.Data.dll,System.Drawing.dll,System.Windows.Forms.dll,System.XML.dll,CallaRo.dll,VelsaNor.dll"

    'Fixed list of imports sent to the compiler
    Friend Const msImports As String = "Microsoft.VisualBasic,System,System.Collections,System.Data,System.Diagnostics,System.Drawing,System.Windows.Forms,System.Drawing.Color,CallaRo,VelsaNor,VelsaNor.Signal"

    Friend Const VOTING_ENG_NAMESPACE As String = "OTVotingEngine"

    'Language DLLs for IDE Parser
    Friend msLanguageDll() As String = New String() {"\Dlls\OTLanguage.dll"}
    'Language DLLs for language parser
    Friend masLanguageDll() As String = New String() {"\Dlls\OTLanguage.dll"}

End Module

Public Module modSDKWrapper
    Public Const SDK_NAMESPACE As String = "SDKWrapper"
    Private Const MODULENSME As String = "_modSDKWrapperDll"
    Private Const EDITOR As String = "MelveTec"
    Friend Const SDKCATEGORY As String = "SDK"


    Private mdLastModified As Date
    Private msOutPutDll As String
    Private msCode As String = String.Empty
    Private msProgIds As String = String.Empty
    Private mbCompiled As Boolean

    Public ReadOnly Property SDKCompiled() As Boolean
        Get
            Return mbCompiled
        End Get
    End Property

    Public ReadOnly Property OutPutDllPath() As String
        Get
            Return msOutPutDll
        End Get
    End Property

    ''' <summary>
    ''' Each call appends its code and a ";"-ended ProgId, and keeps the newest date seen, so the
    ''' outdated check reflects the latest change.
    ''' </summary>
    Public Sub AddToModule(sCode As String, sProgId As String, dLastModified As Date)
        msCode = msCode & vbCrLf & sCode & vbCrLf
        msProgIds = msProgIds & sProgId & ";"
        If dLastModified > mdLastModified Then mdLastModified = dLastModified
    End Sub

    Public Sub Compile()
        Dim sError As String, bOK As Boolean, sTempDll As String, ProgIdsArray(0) As String

        ' With nothing added there is nothing to build, and mbCompiled keeps its current value.
        If msProgIds Is Nothing OrElse msProgIds.Length = 0 Then Exit Sub

        ' This path is relative. It is prefixed with UserAppPath for the output, but the editor
        ' collection gets it as it stands.
        sTempDll = "\VBA\Temp\tmpVBA_SDKWrapper.dll"
        Dim nTokens As Integer
        Dim lChecksum As Long, sChecksumTimeStamp As String
        ' All ProgIds go in as one element, for example "A;B;" after two AddToModule calls.
        ProgIdsArray(0) = msProgIds

        ' If the DLL is up to date it is reused as it is, and no compile happens.
        If Not CIDE.IsOutdatedDLL(CallaRo.enuVBACompileProject.VBA, modSDKWrapper.SDK_NAMESPACE, False, False, ProgIdsArray, mdLastModified.Ticks, Nothing, msOutPutDll, lChecksum, nTokens, sChecksumTimeStamp) Then
            mbCompiled = True
            goIDE.UpdateEditorCollection(sTempDll)
            Exit Sub
        End If

        msOutPutDll = PelviLix.modAppUtils.UserAppPath & sTempDll
        Dim oCompiler As CVBCompiler = New CVBCompiler(modSDKWrapper.SDK_NAMESPACE, enuVBACompileProject.VBAGLOBAL)

        ' The collected code is wrapped in one module, so every added piece must be valid inside a
        ' module body.
        msCode = MakeModule()

        ' References are the fixed list plus MelveTec.dll, looked up in AppPath\Dlls. The imports
        ' literal matches msImports, so keep the two in step.
        bOK = oCompiler.Compile(False, New String() {msCode}, True, False, modMain.msReferences & ",MelveTec.dll", "Microsoft.VisualBasic,System,System.Collections,System.Data,System.Diagnostics,System.Drawing,System.Windows.Forms,System.Drawing.Color,CallaRo,VelsaNor,VelsaNor.Signal", New String() {PelviLix.modAppUtils.AppPath & "\Dlls"}, msOutPutDll, sError, Nothing, Nothing)

        If Not bOK Then
            ' A failed build leaves the state alone when a DLL from an earlier build still exists.
            ' Only the state is cleared when no file is there.
            If Not System.IO.File.Exists(msOutPutDll) Then
                mbCompiled = False
                msOutPutDll = vbNullString
            End If
        Else
            mbCompiled = True
            goIDE.UpdateEditorCollection(sTempDll)
            ' Stats are stored only after a good build, with the same ticks used by the outdated
            ' check.
            Call CIDE.SetCompiledStats(SDK_NAMESPACE, msOutPutDll, String.Empty, Now, mdLastModified.Ticks, lChecksum, nTokens, sChecksumTimeStamp)
        End If

        ' The collected code is cleared after a compile attempt.
        msCode = vbNullString

    End Sub

    ''' <summary>
    ''' For example, code "Sub A()...End Sub" becomes "Public Module _modSDKWrapperDll", that code,
    ''' then "End Module".
    ''' </summary>
    Private Function MakeModule() As String
        Dim sCode As String

        sCode = "Public Module " & MODULENSME & vbCrLf

        sCode = sCode & msCode

        sCode = sCode & "End Module" & vbCrLf

        MakeModule = sCode

    End Function

End Module

Public Module modVBA
    ''' <summary>
    ''' Both lists are replaced by copies of the arrays passed in. An empty array gives an empty
    ''' list, and Nothing throws on Length.
    ''' </summary>
    Public Sub InitializeReferences(ByVal asIDERefs() As String, ByVal asLangParserRefs() As String)
        Dim nUpper As Integer = asIDERefs.Length - 1
        ReDim modMain.msLanguageDll(nUpper)
        asIDERefs.CopyTo(modMain.msLanguageDll, 0)
        nUpper = asLangParserRefs.Length - 1
        ReDim modMain.masLanguageDll(nUpper)
        asLangParserRefs.CopyTo(modMain.masLanguageDll, 0)
    End Sub

    ''' <summary>
    ''' Called by CVBScript to initialize the error handler
    ''' </summary>
    ''' <remarks>Error Handling.</remarks>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        CallaRo.modOTError.InitError(sPath, sLogFileName)
    End Sub

    ''' <summary>
    ''' Function used by IDE to check for any errors that have occurred while running
    '''  CVBScript.ExecutSubOrFunction.
    ''' </summary>
    ''' <remarks>Error Handling.</remarks>
    Public Function ErrorOccurred() As Boolean
        Return CallaRo.modOTError.ErrorOccurred()
    End Function

    ''' <summary>
    ''' Resets the error Information.
    ''' </summary>
    ''' <remarks>Error Handling.</remarks>
    Public Sub ResetError()
        CallaRo.modOTError.ResetError()
    End Sub

    ''' <summary>
    ''' This function tests the error handler by rasising a error.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        ' The error number is -1 when bErrorHasBeenSolved is True and -2 when it is False.
        Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CVotingEngineLib.TestErrorHandling", "Testing error handling")
    End Sub

    ''' <summary>
    ''' Adds a exception type name to the filter so that it gets ignored
    '''  if a system exception is thrown.
    ''' </summary>
    ''' <param name="sExceptionTypeName">Type of the exception to filter.</param>
    ''' <remarks>
    ''' It is possible to put a filter with or without an error number.
    ''' It is recomanded to add the filter by error name, so the filtered
    ''' exception is still beeing displayed if a other error number
    ''' is produced.
    ''' </remarks>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        CallaRo.modOTError.AddFilterException(sExceptionTypeName)
    End Sub

    ''' <summary>
    ''' Adds a exception type name to the filter so that it gets ignored
    '''  if a system exception is thrown.
    ''' </summary>
    ''' <param name="sExceptionTypeName">Type of the exception to filter.</param>
    ''' <param name="nErrorNr">number of the error to filter.</param>
    ''' <remarks>
    ''' Filtering by error number should not be used by the user since
    ''' the number is ambigous, and cannot be known to the user.
    ''' </remarks>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        CallaRo.modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
    End Sub

    ''' <summary>
    ''' Returns True only when nParamID is below NumParameters and the stored name equals sName. An
    ''' empty or Nothing name returns False.
    ''' </summary>
    Friend Function IsParameterInitialized(ByVal nParamID As Integer, ByVal sName As String, ByVal oPlottablebase As CallaRo.CPlottableBase) As Boolean
        If nParamID < oPlottablebase.NumParameters Then
            If Not sName Is Nothing AndAlso sName.Length > 0 Then
                If oPlottablebase.ParameterName(nParamID) = sName Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

End Module
