' Turns trade plan conditions into VBA functions, saves each as a condition script under a folder
' chosen by a key, compiles them through the shared CIDE compiler and reports compile errors as
' text. CompilePlan and CompileScript both name functions with GetFunctionName and write them
' through SaveScript before compiling. FunctionObject later rebuilds the same folder and name so a
' saved function can be loaded. VBAKey ties folder, function names and compile scope together, so
' its format must stay the same in every method. CompileScript works in a fixed "CompilerServices"
' key folder that it clears before and after a successful test compile.
Imports CallaRo, PelviLix, CALMEVIA
Imports System.IO

''' <summary>
''' Internal utility class to help with generation of VBA conditions.
''' </summary>
''' <remarks></remarks>
Friend Class CVBAUtils

    ''' <summary>
    ''' Only Exit and Stability conditions whose VirtualType is Unknown become scripts. If the plan
    ''' is Nothing, has no steps or yields no such condition, nothing is compiled and the result is
    ''' True. sErrorMsg is set only when False is returned.
    ''' </summary>
    Friend Shared Function CompilePlan(nMode As enuMode, oTradePlan As ITradePlan, ByRef sErrorMsg As String) As Boolean
        Dim oStep As ITradeStep
        Dim oCondition As ITradeCondition
        Dim sFunction As String
        Dim sVBAKey As String
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim bSave As Boolean
        Dim sFailures As String
        Dim oErrors As CIDE.VBAErrorMsg()

        Dim oFunctionsToSave As New HashSet(Of String)

        If oTradePlan Is Nothing = False _
        AndAlso oTradePlan.Steps.Count > 0 Then
            sVBAKey = VBAKey(nMode, oTradePlan.Symbol, oTradePlan.Country, oTradePlan.Exchange, oTradePlan.SymbolType)
            For nStep = 0 To oTradePlan.Steps.Count - 1
                oStep = oTradePlan.Steps(nStep)
                For nCondition = 0 To oStep.Conditions.Count - 1
                    oCondition = oStep.Conditions(nCondition)
                    If oCondition.ConditionType = ITradeCondition.enuConditionType.Exit _
                    Or oCondition.ConditionType = ITradeCondition.enuConditionType.Stability Then
                        If oCondition.VirtualType = ITradeCondition.enuVirtualType.Unknown Then
                            sFunction = GetFunctionName(sVBAKey, nStep, nCondition)
                            ' The name returned by SaveScript is collected, and a HashSet keeps a
                            ' repeated name only once.
                            oFunctionsToSave.Add(SaveScript(sVBAKey, sFunction, oCondition.VBARule))
                            bSave = True
                        End If
                    End If
                Next
            Next
        End If

        If bSave Then
            ' Runs after every script of this pass has been saved and before the compile, and
            ' receives the set of names just written.
            CIDE.DeleteProjectScripts(enuVBACompileProject.TradePlanProject, sVBAKey, oFunctionsToSave)

            CIDE.GetInstance.Compile(enuVBACompileProject.TradePlanProject, sVBAKey, False, False, False, False, Nothing, sFailures)
            ' Any failure text that is not blank counts as a failed compile. The failed scripts
            ' are deleted, and the message is built from the parsed errors.
            If sFailures Is Nothing = False _
            AndAlso sFailures.Trim.Length > 0 Then


                oErrors = CIDE.GetFailedFileVBAErrorMsg(sFailures)
                CIDE.DeleteFailedScripts(oErrors, enumVBAScriptType.ConditionScripts, sVBAKey)

                sErrorMsg = CIDE.ConvertErrorMsgIntoString(oErrors, False, True, "Trade Plans")
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Checks a single rule on its own. The scratch folder is emptied first, so the compile sees
    ''' only this rule. On failure the rule's script is also deleted by name, and False is returned
    ''' with sErrorMsg filled.
    ''' </summary>
    Friend Shared Function CompileScript(nTradeStep As Integer, nCondition As Integer, sRule As String, ByRef sErrorMsg As String) As Boolean
        Dim oErrors As CIDE.VBAErrorMsg()
        Dim sFunction As String
        Dim oDi As DirectoryInfo
        Dim sDirectory As String
        Dim sFailures As String

        sDirectory = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(enumVBAScriptType.ConditionScripts, "CompilerServices")
        oDi = New DirectoryInfo(sDirectory)
        If oDi.Exists Then
            CIDE.DeleteAllVBAFiles(sDirectory, "*", True)
        End If

        sFunction = GetFunctionName("CompilerServices", nTradeStep, nCondition)

        SaveScript("CompilerServices", sFunction, sRule)

        CIDE.GetInstance().Compile(enuVBACompileProject.TradePlanProject, "CompilerServices", False, False, False, False, Nothing, sFailures)
        If sFailures Is Nothing = False _
        AndAlso sFailures.Trim.Length > 0 Then

            oErrors = CIDE.GetFailedFileVBAErrorMsg(sFailures)
            CIDE.DeleteFailedScripts(oErrors, enumVBAScriptType.ConditionScripts, "CompilerServices")

            sErrorMsg = CIDE.ConvertErrorMsgIntoString(oErrors, False, True, "Trade Plans")
            CIDE.DeleteScript(sFunction, enumVBAScriptType.ConditionScripts, "CompilerServices")
            Return False
        End If

        ' DirectoryInfo keeps the Exists state it read earlier, and the folder may only have been
        ' created by SaveScript after oDi was built, so the state is read again.
        oDi.Refresh()
        If oDi.Exists Then
            CIDE.DeleteAllVBAFiles(sDirectory, "*", True)
        End If

        Return True

    End Function

    Friend Shared Sub CleanVBADirectory()
        Dim sPath As String
        Dim oDir As DirectoryInfo

        ' An empty key is passed instead of a symbol key, and the whole directory tree found at
        ' that path is deleted recursively.
        sPath = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(enumVBAScriptType.ConditionScripts, "")
        oDir = New DirectoryInfo(sPath)
        If oDir.Exists Then
            oDir.Delete(True)
        End If

    End Sub

    Friend Shared Sub DeleteAllVBAFiles(nMode As enuMode,
                                        sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType)

        Dim sVBAKey As String
        Dim sDirectory As String
        Dim oDi As DirectoryInfo

        ' Only the folder for this one mode and symbol combination is cleared, and only if it
        ' exists.
        sVBAKey = VBAKey(nMode, sSymbol, sCountry, sExchange, nSymbolType)
        sDirectory = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(enumVBAScriptType.ConditionScripts, sVBAKey)
        oDi = New DirectoryInfo(sDirectory)
        If oDi.Exists Then
            CIDE.DeleteAllVBAFiles(sDirectory, "*", False)
        End If

    End Sub

    Friend Shared Function FunctionObject(nMode As enuMode,
                                            sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType,
                                          nTradeStep As Integer, nCondition As Integer) As CVBAFuncBool

        Dim sVBAKey As String
        Dim sDirectory As String
        Dim oFuncBool As CVBAFuncBool

        sVBAKey = VBAKey(nMode, sSymbol, sCountry, sExchange, nSymbolType)
        sDirectory = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(enumVBAScriptType.ConditionScripts, sVBAKey)

        ' The path must match where CompilePlan saved the script. With the same key and the same
        ' step and condition indices it points at that function's file.
        oFuncBool = New CVBAFuncBool(sDirectory & "\" & GetFunctionName(sVBAKey, nTradeStep, nCondition))

        Return oFuncBool

    End Function

    Friend Shared Function GetFunctionName(sVBAKey As String, nStep As Integer, nCondition As Integer) As String
        ' For key "_1_ABC_US_NYSE_0", step 2 and condition 0, the text "_1_ABC_US_NYSE_0_2_0" is
        ' passed through ScriptNameFix and then trimmed.
        Return CIDE.ScriptNameFix(sVBAKey & "_" & CType(nStep, String) & "_" & CType(nCondition, String)).Trim
    End Function

    ''' <summary>
    ''' Saves the script.
    ''' </summary>
    Friend Shared Function SaveScript(sVBAKey As String, sFunction As String, sScript As String) As String

        ' The rule is joined onto one line, so the prefix check below looks at the start of the
        ' whole rule.
        sScript = sScript.Replace(ControlChars.NewLine, " ").Trim

        'All scripts need to start with "Return", otherwise VBA will interpret the
        'strComputation as a sub-routine call with subsequent compiler errors
        If InStr(sScript, "Return", CompareMethod.Text) <> 1 Then
            ' InStr is one-based and uses a text compare, so "return a>b" stays as it is, while
            ' "a>b" becomes "Return a>b".
            sScript = "Return " & sScript
        End If

        ' The returned name is what CompilePlan collects into its set of saved functions.
        Return CIDE.SaveScript(enumVBAScriptType.ConditionScripts, sVBAKey, sFunction, sScript, True)

    End Function

    Friend Shared Function VBAKey(nMode As enuMode, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As String
        ' Enums are converted to their numeric text. For example, mode 1, "ABC", "US", "NYSE" and
        ' symbol type 0 give "_1_ABC_US_NYSE_0", and empty parts leave adjacent underscores.
        Return "_" & CType(nMode, String) & "_" & sSymbol & "_" & sCountry & "_" & sExchange & "_" & CType(nSymbolType, String)
    End Function

    ''' <summary>
    ''' Swaps every "&lt;" with "&gt;" and every "&gt;" with "&lt;", copying all other characters
    ''' unchanged, so "a&lt;b" becomes "a&gt;b". Nothing or an empty formula returns "".
    ''' </summary>
    Friend Shared Function InvertVBAFormula(sVBAFormula As String) As String
        Dim nChar As Integer
        Dim sInvertedFormula As String = ""

        If sVBAFormula Is Nothing = False _
        AndAlso sVBAFormula.Length > 0 Then
            For nChar = 0 To sVBAFormula.Length - 1
                Select Case True
                    Case StrComp(sVBAFormula(nChar), "<", CompareMethod.Text) = 0
                        sInvertedFormula &= ">"
                    Case StrComp(sVBAFormula(nChar), ">", CompareMethod.Text) = 0
                        sInvertedFormula &= "<"
                    Case Else
                        sInvertedFormula &= CType(sVBAFormula(nChar), String)
                End Select
            Next
        End If

        Return sInvertedFormula

    End Function

End Class
