' Collects the pieces a formula can be built from (price fields, operators, language keywords from
' the editor's attribute list, and saved named formulas) into categories. It also answers name
' lookups and naming questions about indicator classes. One shared instance comes from
' GetInstance, which also reloads the shared keyword list that AddLanguageKeywords and
' GetShortName read. Initialize must then run before any lookup, because it creates the All
' category that every add and search goes through. Each block is stored under its own category and
' under All, keyed by short name, and a short name already in All is refused, so the order of the
' Add calls decides which block wins a clash.
Imports CallaRo
Imports VelsaNor
Imports DorleRix
Imports Editor
Imports System.Reflection

Public Class CFormulaBuildingBlocksMgr

    ''' <summary>
    ''' Key of the category that holds every block; AddBlock and every lookup fetch this list, so it
    ''' has to exist before any block is added.
    ''' </summary>
    Public Const ALL_CATEGORY As String = "All"
    ''' <summary>
    ''' Set from the named-formula manager's shared instance each time AddNamedFormulas runs.
    ''' </summary>
    Private WithEvents moNamedFormulaMgr As CNamedFormulaMgr

    ''' <summary>
    ''' Picks which enumeration GetInputData reads the data type from.
    ''' </summary>
    ' The parameter of 084's CGapCounter that holds its gap method (enuGapMethod)
    Private Const mnGAPCOUNTER_METHOD As Integer = 4

    Private Enum enumClassType As Integer
        CMovingAverageEnvelope
        CMovingAverateAdaptive
        CStandardErrorbands
    End Enum

    ''' <summary>
    ''' The single instance handed out by GetInstance; it stays Nothing until the first call.
    ''' </summary>
    Private Shared moFormulaBuildingBlocks As CFormulaBuildingBlocksMgr = Nothing
    Private Shared moTextEditorControl As Editor.TextEditorControl
    ''' <summary>
    ''' Keyword descriptions from the editor, replaced on every GetInstance call;
    ''' AddLanguageKeywords and GetShortName walk it by index, so they see whatever list the latest
    ''' call loaded.
    ''' </summary>
    Private Shared mcolVBAAttributeList As SortedList
    'The categories have the name of the category as the Key and a SortedList of the 
    'member objects
    'Each of the member objects are also stored in the All collection
    Private mcolCategories As New SortedList(10)

    ''' <summary>
    ''' Classes that IsIgnoreClassNames reports; entries are compared trimmed and without regard to
    ''' case, against the part of the name after the last dot.
    ''' </summary>
    Private masIgnorsClassNames() As String = {"CEquityCurve", "CPivotPoints", "CPointAndFigure", "CVotedSignalsInd", "CDSRInd", "CDARInd", "CDANInd", "CGMMAInd"}
    ''' <summary>
    ''' Classes whose names are built from their parameters by GetShortNameAndParamsArray or
    ''' GetRightFullName instead of being looked up in the keyword list.
    ''' </summary>
    Private masSpecialsClassNames() As String = {"CHighestVolume", "CLinearRegressionMA", "CVolumeMA", "CVolumeROC", "CGapCounter", "CIndMovingAverageOfRSIIndicator"}
    ''' <summary>
    ''' Classes whose last parameter is left out of the default parameter text that
    ''' BuildDefaultParametersString builds.
    ''' </summary>
    Private masIgnoreLastParam() As String = {"CShiftedMA", "CMoneyZone", "CValueLine", "CVolumeAtPrice", "CVolumeHeatIndicator", "CIntrinsicTrendIndLine", "CMarketStrength", "CRhinoFirstPrint", "CRhinoHarmonic"}

    ''' <summary>
    ''' Set only at the end of the four-flag Initialize and never cleared, so it stays True across
    ''' later re-initializations.
    ''' </summary>
    Private mbIsInitialized As Boolean

    Public ReadOnly Property IsInitialized() As Boolean
        Get
            Return mbIsInitialized
        End Get
    End Property

    ''' <summary>
    ''' Keys come out in the SortedList's sorted order, so All appears wherever it sorts, not
    ''' necessarily first; an empty category list gives a zero-length array.
    ''' </summary>
    Public ReadOnly Property Categories() As String()
        Get
            Dim asCategories(mcolCategories.Count - 1) As String
            Dim i As Integer
            For i = 0 To mcolCategories.Count - 1
                asCategories(i) = CStr(mcolCategories.GetKey(i))
            Next
            Return asCategories
        End Get
    End Property


    ''' <summary>
    ''' Private so that instances come only from GetInstance.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The editor control is built only on the first call, but the keyword list is fetched again on
    ''' every call, so callers get a fresh list even when the instance already exists.
    ''' </summary>
    Public Shared Function GetInstance() As CFormulaBuildingBlocksMgr
        If moFormulaBuildingBlocks Is Nothing Then
            moFormulaBuildingBlocks = New CFormulaBuildingBlocksMgr
            moTextEditorControl = New TextEditorControl(False, PelviLix.modAppUtils.AppPath, modMain.msLanguageDll)
        End If
        mcolVBAAttributeList = Editor.TextEditorControl.GetAttributeList
        Return moFormulaBuildingBlocks
    End Function


    Public Sub Initialize(ByVal nVBAScriptType As CallaRo.enumVBAScriptType)
        Initialize(True, True, True, True)

    End Sub

    ''' <summary>
    ''' Rebuilds everything from an empty category list. All is created first because AddBlock and
    ''' the lookups fetch it without checking. Groups are added in the order operators, keywords,
    ''' price data, named formulas. Because a short name already in All is refused, an earlier group
    ''' wins: a keyword whose short name is "C" would keep the Close price block out.
    ''' </summary>
    Public Sub Initialize(ByVal bAddOperators As Boolean, _
                          ByVal bAddLanguageKeywords As Boolean, _
                          ByVal bAddPriceData As Boolean, _
                          ByVal bAddNamedFormulas As Boolean)
        'Need to re-instantiate the categories or we end up with duplicates in the All collection
        mcolCategories = New SortedList(10)

        AddCategory(ALL_CATEGORY)
        If bAddOperators Then AddOperators()
        If bAddLanguageKeywords Then AddLanguageKeywords()
        If bAddPriceData Then AddPriceData()
        If bAddNamedFormulas Then AddNamedFormulas()
        mbIsInitialized = True

    End Sub

    ''' <summary>
    ''' Returns False and leaves the existing list alone when the name is already present, so
    ''' callers can call it for every block without checking first.
    ''' </summary>
    Private Function AddCategory(ByVal sCategoryName As String) As Boolean
        If mcolCategories.ContainsKey(sCategoryName) = True Then Return False
        mcolCategories.Add(sCategoryName, New SortedList(10))
        Return True

    End Function

    ''' <summary>
    ''' The category is created before the duplicate test, so a refused block can still leave a new,
    ''' empty category behind. A block reaches its own category only after it has gone into All, and
    ''' False is returned on a duplicate short name.
    ''' </summary>
    Private Function AddBlock(ByVal oBuildingBlock As CFormulaBuildingBlock) As Boolean
        'Add this block to it's category and to the All category
        Dim [cAll] As SortedList
        [cAll] = GetBlockCollection(CFormulaBuildingBlocksMgr.ALL_CATEGORY)

        AddCategory(oBuildingBlock.Category)

        If [cAll].ContainsKey(oBuildingBlock.ShortName) = False Then
            [cAll].Add(oBuildingBlock.ShortName, oBuildingBlock)
            GetBlockCollection(oBuildingBlock.Category).Add(oBuildingBlock.ShortName, oBuildingBlock)
        Else
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Exact lookup by short name through the All list's key search; a long name is not found here.
    ''' Returns Nothing when absent.
    ''' </summary>
    Public Function GetBlock(ByVal sBlockName As String) As CFormulaBuildingBlock
        Dim [cAll] As SortedList

        [cAll] = GetBlockCollection(CFormulaBuildingBlocksMgr.ALL_CATEGORY)

        If [cAll].ContainsKey(sBlockName) = True Then Return [cAll].Item(sBlockName)

        Return Nothing
    End Function

    ''' <summary>
    ''' sExistsInCategory is filled whenever the name is found, even when the Criteria Library
    ''' exclusion then makes the result False.
    ''' </summary>
    Public Function ShortNameExists(ByVal sCheckName As String, ByVal bExcludeCriteriaLibrary As Boolean, ByRef sExistsInCategory As String) As Boolean
        Dim [cAll] As SortedList
        Dim oBlock As CFormulaBuildingBlock

        [cAll] = GetBlockCollection(CFormulaBuildingBlocksMgr.ALL_CATEGORY)
        If [cAll].ContainsKey(sCheckName) = True Then
            oBlock = [cAll].Item(sCheckName)
            sExistsInCategory = oBlock.Category
            If bExcludeCriteriaLibrary AndAlso sExistsInCategory = "Criteria Library" Then Return False
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Linear scan of All comparing long names without regard to case, stopping at the first match
    ''' in short-name order; the same Criteria Library rule as in ShortNameExists applies.
    ''' </summary>
    Public Function LongNameExists(ByVal sCheckName As String, ByVal bExcludeCriteriaLibrary As Boolean, ByRef sExistsInCategory As String) As Boolean
        'Search All Formula Building Blocks
        Dim [cAll] As SortedList
        Dim oBlock As CFormulaBuildingBlock

        [cAll] = GetBlockCollection(CFormulaBuildingBlocksMgr.ALL_CATEGORY)
        For i As Integer = 0 To [cAll].Count - 1
            oBlock = CType([cAll].GetByIndex(i), CFormulaBuildingBlock)
            If String.Compare(oBlock.LongName, sCheckName, True) = 0 Then
                sExistsInCategory = oBlock.Category
                If bExcludeCriteriaLibrary AndAlso sExistsInCategory = "Criteria Library" Then Return False
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' The long-name scan runs only when the short-name check returns False, including when a short
    ''' match was excluded as Criteria Library; that scan can then overwrite sExistsInCategory.
    ''' </summary>
    Public Function NameExists(ByVal sCheckName As String, ByVal bExcludeCriteriaLibrary As Boolean, ByRef sExistsInCategory As String) As Boolean
        Return ShortNameExists(sCheckName, bExcludeCriteriaLibrary, sExistsInCategory) OrElse LongNameExists(sCheckName, bExcludeCriteriaLibrary, sExistsInCategory)
    End Function

    ''' <summary>
    ''' Hands back the stored list itself, so anything a caller adds or removes changes the
    ''' manager's contents; an unknown category gives Nothing.
    ''' </summary>
    Public Function GetBlockCollection(ByVal sCategoryName As String) As SortedList
        If mcolCategories.ContainsKey(sCategoryName) = True Then
            Return mcolCategories.Item(sCategoryName)
        End If

        'Not found
        Return Nothing
    End Function

    ''' <summary>
    ''' Passes every argument to the CFormulaBuildingBlock constructor in the same order.
    ''' </summary>
    Private Function CreateNewBlock(ByVal sCategory As String, _
                                    ByVal sLongName As String, _
                                    ByVal sShortName As String, _
                                    ByVal sLongFormula As String, _
                                    ByVal sShortFormula As String, _
                                    ByVal enuLongOrShort As Editor.CProperty.enuLongsShorts, _
                                    ByVal sDefaultParams As String, _
                                    ByVal sDataParams As String, _
                                    ByVal bUseShortnameOnly As Boolean, _
                                    ByVal sCodeBehind As String, _
                                    ByVal enuMemberType As MemberTypes) As CFormulaBuildingBlock
        Dim oBuildingBlock As New CFormulaBuildingBlock(sCategory, sLongName, sShortName, _
                sLongFormula, sShortFormula, enuLongOrShort, _
                sDefaultParams, sDataParams, bUseShortnameOnly, _
                sCodeBehind, enuMemberType)

        Return oBuildingBlock
    End Function

    ''' <summary>
    ''' Five fields whose long and short names appear as they are in formulas; unlike operators they
    ''' are not marked short-name-only.
    ''' </summary>
    Public Sub AddPriceData()
        Const CAT As String = "Pricing Data"

        AddBlock(CreateNewBlock(CAT, "Open", "O", "Open", "O", CProperty.enuLongsShorts.sBoth, "", "", False, "", MemberTypes.Field))
        AddBlock(CreateNewBlock(CAT, "High", "H", "High", "H", CProperty.enuLongsShorts.sBoth, "", "", False, "", MemberTypes.Field))
        AddBlock(CreateNewBlock(CAT, "Low", "L", "Low", "L", CProperty.enuLongsShorts.sBoth, "", "", False, "", MemberTypes.Field))
        AddBlock(CreateNewBlock(CAT, "Close", "C", "Close", "C", CProperty.enuLongsShorts.sBoth, "", "", False, "", MemberTypes.Field))
        AddBlock(CreateNewBlock(CAT, "Volume", "V", "Volume", "V", CProperty.enuLongsShorts.sBoth, "", "", False, "", MemberTypes.Field))

    End Sub

    ''' <summary>
    ''' Each operator uses its symbol as short name and as both formulas, is marked short-name-only,
    ''' and has no default or data parameters.
    ''' </summary>
    Public Sub AddOperators()
        Dim CAT As String = "Operators"

        AddBlock(CreateNewBlock(CAT, _
        "Add", "+", "+", "+", CProperty.enuLongsShorts.sBoth, "", "", True, "", Reflection.MemberTypes.Field))
        AddBlock(CreateNewBlock(CAT, "Subtract", "-", "-", "-", _
            CProperty.enuLongsShorts.sBoth, "", "", True, "", Reflection.MemberTypes.Field))
        AddBlock(CreateNewBlock(CAT, "Multiply", "*", "*", "*", _
            CProperty.enuLongsShorts.sBoth, "", "", True, "", Reflection.MemberTypes.Field))
        AddBlock(CreateNewBlock(CAT, "Divide", "/", "/", "/", _
            CProperty.enuLongsShorts.sBoth, "", "", True, "", Reflection.MemberTypes.Field))
        AddBlock(CreateNewBlock(CAT, "AND (Connector)", "AND", "AND", "AND", _
            CProperty.enuLongsShorts.sBoth, "", "", True, "", Reflection.MemberTypes.Field))
        AddBlock(CreateNewBlock(CAT, "OR (Connector)", "OR", "OR", "OR", _
            CProperty.enuLongsShorts.sBoth, "", "", True, "", Reflection.MemberTypes.Field))
        AddBlock(CreateNewBlock(CAT, "Greater Than", ">", ">", ">", _
            CProperty.enuLongsShorts.sBoth, "", "", True, "", Reflection.MemberTypes.Field))
        AddBlock(CreateNewBlock(CAT, "Greater Than Or Equal", ">=", ">=", ">=", _
            CProperty.enuLongsShorts.sBoth, "", "", True, "", Reflection.MemberTypes.Field))
        AddBlock(CreateNewBlock(CAT, "Equals", "=", "=", "=", _
            CProperty.enuLongsShorts.sBoth, "", "", True, "", Reflection.MemberTypes.Field))
        AddBlock(CreateNewBlock(CAT, "Less Than Or Equal", "<=", "<=", "<=", _
            CProperty.enuLongsShorts.sBoth, "", "", True, "", Reflection.MemberTypes.Field))
        AddBlock(CreateNewBlock(CAT, "Less Than", "<", "<", "<", _
            CProperty.enuLongsShorts.sBoth, "", "", True, "", Reflection.MemberTypes.Field))

    End Sub
    Public Sub AddLanguageKeywords()
        AddLanguageKeywords("")
    End Sub

    ''' <summary>
    ''' An empty sCategory takes every keyword. Otherwise only keywords whose raw category equals
    ''' it, ignoring case, are taken, and that match is made before the category is translated.
    ''' Known categories are translated with TL; any other keeps its raw text, and a keyword with an
    ''' empty category is skipped.
    ''' </summary>
    Public Sub AddLanguageKeywords(ByVal sCategory As String)
        Dim sTempCat As String
        Dim oKeywordProperty As Editor.TextEditorControl.KeywordProperty
        Dim oBlock As CFormulaBuildingBlock

        For i As Integer = 0 To mcolVBAAttributeList.Count - 1
            oKeywordProperty = mcolVBAAttributeList.GetByIndex(i)
            If sCategory.Length = 0 OrElse StrComp(oKeywordProperty.sCategory, sCategory, CompareMethod.Text) = 0 Then
                Dim bAddBlock As Boolean = True
                Dim bIsFundamental As Boolean = False
                'Translate the category
                Select Case oKeywordProperty.sCategory
                    Case "Math"
                        sTempCat = TL("Math Functions")
                    Case "Indicator"
                        sTempCat = TL("Indicators")
                    Case "Patterns"
                        sTempCat = TL("Patterns")
                        ' Pattern and plugin keywords are kept only if the plottable factory can
                        ' create their class.
                        bAddBlock = gdelCreatePlottable(oKeywordProperty.sClassName) IsNot Nothing
                    Case "Plugins"
                        sTempCat = TL("Plugins")
                        bAddBlock = gdelCreatePlottable(oKeywordProperty.sClassName) IsNot Nothing
                    Case "SDK"
                        sTempCat = TL("SDK")
                    Case "Fundamentals"
                        ' Fundamentals are the only keywords passed as short-name-only.
                        bIsFundamental = True
                        sTempCat = TL("Fundamentals")
                    Case Else
                        sTempCat = oKeywordProperty.sCategory
                End Select
                If Not bAddBlock Then Continue For

                ' Default parameters join the class's fixed parameter values with the keyword's
                ' own parameter text, as GetDefaultParams describes.
                If sTempCat.Length > 0 Then
                    'All fundamental functions use the short name.
                    oBlock = CreateNewBlock(sTempCat, oKeywordProperty.sQualifiedLongName, oKeywordProperty.sQualifiedShortName, _
                        oKeywordProperty.sQualifiedLongName, oKeywordProperty.sQualifiedShortName, oKeywordProperty.enuLongOrShort, _
                        GetDefaultParams(oKeywordProperty.sClassName, oKeywordProperty.sParams), oKeywordProperty.sData, bIsFundamental, "", oKeywordProperty.enuMemberType)
                    ' Excluded user types are not a constructor argument, so they are copied onto
                    ' the block afterwards; IsCategoryAvailableForUserType reads them.
                    oBlock.enuExcludedUserTypes = oKeywordProperty.enuExcludedUserTypes
                    AddBlock(oBlock)
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' The named-formula manager is re-initialized for each of the four script types before its
    ''' collection for that type is read. Each formula becomes a Criteria Library block whose long
    ''' name, short name and both formulas are the formula name, with the formula text as code
    ''' behind. A name that repeats across script types, or clashes with an earlier block, is
    ''' refused by AddBlock, so the first script type in the list wins.
    ''' </summary>
    Private Sub AddNamedFormulas()
        Dim oSC As CFormulaBuildingBlock

        Dim CAT As String = "Criteria Library"
        moNamedFormulaMgr = CNamedFormulaMgr.GetInstance
        Dim nfSortedList As SortedList
        Dim myNamedFormula As CNamedFormula

        For Each scriptType As CallaRo.enumVBAScriptType In {CallaRo.enumVBAScriptType.vbaMiscScript, enumVBAScriptType.vbaTradingStrategy, enumVBAScriptType.vbaGraphsInitializeScript, enumVBAScriptType.vbaGraphsTerminateScript}
            moNamedFormulaMgr.Initialize(scriptType)
            nfSortedList = moNamedFormulaMgr.TechnicalFormulaCollection(scriptType)
            For i As Integer = 0 To nfSortedList.Count - 1
                myNamedFormula = nfSortedList.GetByIndex(i)
                With myNamedFormula
                    oSC = CreateNewBlock(CAT, .FormulaName, .FormulaName, .FormulaName, .FormulaName, CProperty.enuLongsShorts.sBoth, "", "", False, .FormulaText, MemberTypes.Method)
                    AddBlock(oSC)
                End With
            Next
            nfSortedList = Nothing
        Next

    End Sub


    ''' <summary>
    ''' Same result as AddBlock: False when the short name is already present.
    ''' </summary>
    Public Function AddBuildingBlock(ByRef oFormulaBuildingBlock As CFormulaBuildingBlock) As Boolean
        Return AddBlock(oFormulaBuildingBlock)

    End Function


    ''' <summary>
    ''' Returns True for Nothing or an empty list. Entries that are not building blocks are skipped
    ''' without counting as failures. A refused duplicate sets the failure flag, but the loop
    ''' carries on, so every other block is still added.
    ''' </summary>
    Public Function AddBuildingBlocks(ByRef colFormulaBuildingBlocks As SortedList) As Boolean
        Dim x As Integer
        Dim oObj As Object
        Dim bFailed As Boolean

        If Not colFormulaBuildingBlocks Is Nothing Then
            If colFormulaBuildingBlocks.Count > 0 Then
                For x = 0 To colFormulaBuildingBlocks.Count - 1
                    oObj = colFormulaBuildingBlocks.GetByIndex(x)
                    If TypeOf oObj Is CFormulaBuildingBlock Then
                        If AddBlock(colFormulaBuildingBlocks.GetByIndex(x)) = False Then bFailed = True
                    End If
                Next

            End If

        End If

        Return bFailed = False
    End Function

    ''' <summary>
    ''' Asks the editor for the long form of a short name and falls back to the short name itself
    ''' when that comes back empty.
    ''' </summary>
    Private Function GetLongName(ByVal sShortName As String) As String
        Dim sLongName As String
        sLongName = Editor.TextEditorControl.GetOtherName(sShortName, True)
        If sLongName.Length = 0 Then sLongName = sShortName
        Return sLongName

    End Function

    ''' <summary>
    ''' Joins the class's default parameter text and the keyword's own parameter text with a comma,
    ''' leaving out whichever part is empty. Defaults "14,3" and sParams "C" give "14,3,C"; an empty
    ''' class name gives sParams alone, and both empty give "".
    ''' </summary>
    Private Function GetDefaultParams(ByVal sClassName As String, ByVal sParams As String) As String
        Dim sDefaultParams As String
        Dim sDefParams As String

        sDefaultParams = ""
        sDefParams = ""

        If sClassName.Length > 0 Then
            Dim bIgnoreLast As Boolean

            bIgnoreLast = IsIgnoreLastParam(sClassName)

            sDefaultParams += BuildDefaultParametersString(sClassName, bIgnoreLast)
        End If

        If sDefParams.Length > 0 AndAlso sDefaultParams.Length > 0 Then
            sDefParams += ","
        End If
        If sDefaultParams.Length > 0 Then
            sDefParams += sDefaultParams
        End If

        If sDefParams.Length > 0 AndAlso sParams.Length > 0 Then
            sDefParams += ","
        End If
        If sParams.Length > 0 Then
            sDefParams += sParams
        End If

        Return sDefParams

    End Function

    ''' <summary>
    ''' Builds the comma-separated fixed values of a new plottable of the class. Returns "" when no
    ''' factory is set, when the class cannot be created (this is logged) or when it has no
    ''' parameters. String parameters are wrapped in double quotes and others written with ToString,
    ''' so parameters 14, 3 and "C" give 14,3,"C", or 14,3 when bIgnoreLast drops the last one.
    ''' </summary>
    Private Shared Function BuildDefaultParametersString(ByVal sClassName As String, ByVal bIgnoreLast As Boolean) As String
        Dim plottable As CPlottableBase
        Dim sParams As String = Nothing
        Dim i As Integer
        Dim bCKBSqueeze As Boolean

        If gdelCreatePlottable Is Nothing Then
            Return ""
        End If
        plottable = gdelCreatePlottable(sClassName)

        If plottable Is Nothing Then
            modOTError.Log("OmniLanguage error: class name is invalid - " & sClassName)
            Return ""
        End If
        If plottable.NumParameters = 0 Then
            Return ""
        End If

        ' The CKBSqueeze test looks only at the text after the last dot, and it runs only when the
        ' name contains a dot at all.
        If sClassName.LastIndexOf(".") >= 0 AndAlso _
            String.Compare(sClassName.Substring(sClassName.LastIndexOf(".") + 1), "CKBSqueeze", True) = 0 Then
            bCKBSqueeze = True
        End If


        ' The comma is written before each value rather than after, so skipping the last parameter
        ' leaves no trailing comma.
        For i = 0 To plottable.NumParameters - 1
            If i = plottable.NumParameters - 1 AndAlso bIgnoreLast = True Then Continue For

            ' For CKBSqueeze the first five parameters are left out; index 5 then opens the list,
            ' which is why the comma test below uses i > 5 instead of i > 0.
            If bCKBSqueeze AndAlso i < 5 Then Continue For

            If IIf(bCKBSqueeze, i > 5, i > 0) Then sParams += ","

            If plottable.ParameterType(i) = enuParamType.String Then
                sParams += Chr(34) & (plottable.ParameterFixedValueString(i) & Chr(34))
            Else
                sParams += plottable.ParameterFixedValue(i).ToString
            End If
        Next

        Return sParams
    End Function

    ''' <summary>
    ''' Only the special-case test uses the name without its namespace; the keyword-list lookup gets
    ''' sClassName as passed. bFullName is set only on the special path and otherwise keeps the
    ''' caller's value. For CHighestVolume with afParams {10} the result is "HighestHigh(V, 10)".
    ''' </summary>
    Public Function GetShortNameFromClassName(ByVal sClassName As String, ByVal afParams() As Single, ByRef bFullName As Boolean, ByVal bLong As Boolean) As String
        Dim IndiShortName As String = ""
        'sClassName may be full class name
        Dim sShortClassName As String = sClassName
        If sClassName.LastIndexOf(".") >= 0 Then
            sShortClassName = sClassName.Substring(sClassName.LastIndexOf(".") + 1)
        End If
        If IsSpecialCase(sShortClassName, IndiShortName, afParams, bFullName) Then
            Return IndiShortName
        Else
            IndiShortName = GetShortName(sClassName, bLong)

            Return IndiShortName
        End If
    End Function

    ''' <summary>
    ''' Counterpart of the overload above that builds the text through GetRightFullName, so
    ''' parameter names or placeholders appear instead of numbers: CVolumeROC with Nothing gives
    ''' "ROC(V, Periods)".
    ''' </summary>
    Public Function GetShortNameFromClassName(ByVal sClassName As String, ByVal bLong As Boolean, ByRef bFullName As Boolean, ByVal asParamNames() As String) As String
        Dim IndiShortName As String = ""

        'sClassName may be full class name
        Dim sShortClassName As String = sClassName
        If sClassName.LastIndexOf(".") >= 0 Then
            sShortClassName = sClassName.Substring(sClassName.LastIndexOf(".") + 1)
        End If

        If IsSpecialCase(sShortClassName, IndiShortName, asParamNames, bFullName) Then
            Return IndiShortName
        Else
            IndiShortName = GetShortName(sClassName, bLong)

            Return IndiShortName
        End If
    End Function

    ''' <summary>
    ''' Compares class names trimmed and without regard to case. An entry marked for both long and
    ''' short use is remembered, but the scan goes on. The first entry marked exactly for the
    ''' requested kind is returned at once; otherwise the last both-kind match is returned, or ""
    ''' when nothing matches.
    ''' </summary>
    Private Function GetShortName(ByVal sClassName As String, ByVal bLong As Boolean) As String
        Dim sShortName As String = ""


        Dim i As Integer
        Dim oKeywordProperty As Editor.TextEditorControl.KeywordProperty
        Dim enuLongOrShort As Editor.CProperty.enuLongsShorts

        If bLong Then
            enuLongOrShort = CProperty.enuLongsShorts.sLong
        Else
            enuLongOrShort = CProperty.enuLongsShorts.sShort
        End If
        For i = 0 To mcolVBAAttributeList.Count - 1
            oKeywordProperty = mcolVBAAttributeList.GetByIndex(i)
            'Comapre the class names
            If String.Compare(oKeywordProperty.sClassName.Trim, sClassName.Trim, True) = 0 Then
                'If an indis has shortname shortformula, we should add shortname to EasyLanguage even we just need long names
                If oKeywordProperty.enuLongOrShort = CProperty.enuLongsShorts.sBoth Then
                    sShortName = oKeywordProperty.sShortName
                ElseIf oKeywordProperty.enuLongOrShort = enuLongOrShort Then
                    Return oKeywordProperty.sShortName
                End If
            End If
        Next

        Return sShortName
    End Function

    ''' <summary>
    ''' True for any class in the ignore table, after dropping any namespace from the name.
    ''' </summary>
    Public Function IsIgnoreClassNames(ByVal sClassName As String) As Boolean

        If sClassName.LastIndexOf(".") >= 0 Then
            sClassName = sClassName.Substring(sClassName.LastIndexOf(".") + 1)
        End If

        Dim i As Integer
        For i = 0 To masIgnorsClassNames.Length - 1
            If StrComp(sClassName.Trim, masIgnorsClassNames(i).Trim, CompareMethod.Text) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The name is compared without stripping a namespace, so callers pass the bare class name;
    ''' False leaves IndiFullName and bFullName untouched.
    ''' </summary>
    Private Function IsSpecialCase(ByVal sClassName As String, ByRef IndiFullName As String, ByVal asParamNames() As String, ByRef bFullName As Boolean) As Boolean

        Dim i As Integer
        For i = 0 To masSpecialsClassNames.Length - 1
            If StrComp(sClassName.Trim, masSpecialsClassNames(i).Trim, CompareMethod.Text) = 0 Then
                IndiFullName = GetRightFullName(sClassName, asParamNames, bFullName)
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Matches trimmed and case-insensitive against masSpecialsClassNames like the overload above;
    ''' False leaves sFullName and bFullName untouched.
    ''' </summary>
    Private Function IsSpecialCase(ByVal sClassName As String, ByRef sFullName As String, ByVal afParams() As Single, ByRef bFullName As Boolean) As Boolean
        'This overload is used to get the full name used in VBA, not just short name. 

        Dim i As Integer
        For i = 0 To masSpecialsClassNames.Length - 1
            If StrComp(sClassName.Trim, masSpecialsClassNames(i).Trim, CompareMethod.Text) = 0 Then
                sFullName = GetShortNameAndParamsArray(sClassName, afParams, bFullName)
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Same namespace stripping and case-insensitive matching as IsIgnoreClassNames, but against
    ''' the last-parameter table.
    ''' </summary>
    Private Function IsIgnoreLastParam(ByVal sClassName As String) As Boolean

        If sClassName.LastIndexOf(".") >= 0 Then
            sClassName = sClassName.Substring(sClassName.LastIndexOf(".") + 1)
        End If

        Dim i As Integer
        For i = 0 To masIgnoreLastParam.Length - 1
            If StrComp(sClassName.Trim, masIgnoreLastParam(i).Trim, CompareMethod.Text) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Reached only for names in masSpecialsClassNames. The Select is case-insensitive through
    ''' ToUpper. afParams needs one value, or two for CLinearRegressionMA and
    ''' CIndMovingAverageOfRSIIndicator; CVolumeMA with 20
    ''' gives "SMA(V, 20)". A class not matched here returns an empty string with bFullName left
    ''' True.
    ''' </summary>
    Private Function GetShortNameAndParamsArray(ByVal sClassName As String, ByVal afParams() As Single, ByRef bFullName As Boolean) As String

        bFullName = True
        Select Case sClassName.ToUpper

            Case "CHIGHESTVOLUME"
                Return "HighestHigh(V, " & afParams(0) & ")"

            Case "CLINEARREGRESSIONMA"
                Return "SMA(LinearRegressionCurve(" & afParams(0) & "), " & afParams(1) & ")"

            Case "CVOLUMEMA"
                Return "SMA(V, " & afParams(0) & ")"

            Case "CVOLUMEROC"
                Return "ROC(V, " & afParams(0) & ")"

            Case "CIndMovingAverageOfRSIIndicator".ToUpper
                Return "SMA(RSI(" & afParams(0) & "), " & afParams(1) & ")"

            Case "CGapCounter".ToUpper
                bFullName = False
                Return ""

            Case "CMovingAverageAdaptive".ToUpper
                bFullName = False
                Return ""

            Case "CStandardErrorBands".ToUpper
                bFullName = False
                Return ""

            Case Else
        End Select

        Return ""

    End Function


    ''' <summary>
    ''' With asParam Nothing each pattern is filled with placeholder parameter names, otherwise with
    ''' the trimmed entries; CLinearRegressionMA and CIndMovingAverageOfRSIIndicator need two
    ''' entries. CLinearRegressionMA with {" 20", "5"} gives "SMA(LinearRegressionCurve(20), 5)". A
    ''' class with no case returns "" with bFullName True, while CGapCounter and the two other
    ''' marked classes return "" with bFullName False.
    ''' </summary>
    Private Function GetRightFullName(ByVal sClassName As String, ByVal asParam() As String, ByRef bFullName As Boolean) As String
        Dim sShortName As String = ""
        bFullName = True
        Select Case sClassName.ToUpper

            Case "CHIGHESTVOLUME"
                sShortName = "HighestHigh(V, "
                If asParam Is Nothing Then
                    sShortName += "Periods)"
                Else
                    sShortName += asParam(0).Trim & ")"
                End If

            Case "CLINEARREGRESSIONMA"
                sShortName = "SMA(LinearRegressionCurve("
                If asParam Is Nothing Then
                    sShortName += "RegressionPeriods), MovingAveragePeriods)"
                Else
                    sShortName += asParam(0).Trim & "), " & asParam(1).Trim & ")"
                End If

            Case "CVOLUMEMA"
                sShortName = "SMA(V, "
                If asParam Is Nothing Then
                    sShortName += "Periods)"
                Else
                    sShortName += asParam(0).Trim & ")"
                End If

            Case "CVOLUMEROC"
                sShortName = "ROC(V, "
                If asParam Is Nothing Then
                    sShortName += "Periods)"
                Else
                    sShortName += asParam(0).Trim & ")"
                End If

            Case "CGapCounter".ToUpper
                bFullName = False
                sShortName = ""

            Case "CMovingAverageAdaptive".ToUpper
                bFullName = False
                Return ""

            Case "CStandardErrorBands".ToUpper
                bFullName = False
                Return ""

            Case "CIndMovingAverageOfRSIIndicator".ToUpper
                sShortName = "SMA(RSI("
                If asParam Is Nothing Then
                    sShortName += "RSIPeriods), MovingAveragePeriods)"
                Else
                    sShortName += asParam(0).Trim & "), " & asParam(1).Trim & ")"
                End If

            Case Else
        End Select


        Return sShortName

    End Function

    ''' <summary>
    ''' Only CRelativeVolatilityIndex is handled, and asNames needs at least two entries. If the
    ''' second name already contains "period" in any case, nothing is renamed. Otherwise both output
    ''' arrays are replaced with one entry each, index 1 and that name plus "Periods", so "Length"
    ''' becomes "LengthPeriods".
    ''' </summary>
    Public Function ChangeParameterName(ByVal sClassName As String, ByVal asNames() As String, ByRef anIndex() As Integer, ByRef asNewNames() As String) As Boolean
        If sClassName.LastIndexOf(".") >= 0 Then
            sClassName = sClassName.Substring(sClassName.LastIndexOf(".") + 1)
        End If

        If StrComp(sClassName, "CRelativeVolatilityIndex", CompareMethod.Text) = 0 Then
            If InStr(asNames(1), "period", CompareMethod.Text) > 0 Then Return False

            ReDim anIndex(0)
            ReDim asNewNames(0)
            anIndex(0) = 1
            asNewNames(0) = asNames(anIndex(0)) & "Periods"
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Only CGapCounter is handled, and afValues must reach index mnGAPCOUNTER_METHOD. True
    ''' is returned and that index reported as removed even when the value matches none of the
    ''' three types; sShortName is then left unchanged.
    ''' </summary>
    Public Function GetShortNameByEnum(ByVal sClassName As String, ByVal bLong As Boolean, ByVal afValues() As Single, ByRef anRemomvedIndex() As Integer, ByRef sShortName As String) As Boolean
        'sClassName may be full class name
        If sClassName.LastIndexOf(".") >= 0 Then
            sClassName = sClassName.Substring(sClassName.LastIndexOf(".") + 1)
        End If

        If StrComp(sClassName, "CGapCounter", CompareMethod.Text) = 0 Then
            ReDim anRemomvedIndex(0)
            anRemomvedIndex(0) = mnGAPCOUNTER_METHOD
            ' The stored parameter is a Single, so it selects a member only when it equals that
            ' member's underlying value exactly.
            Select Case afValues(mnGAPCOUNTER_METHOD)
                Case CGapCounter.enuGapMethod.enuGapDown
                    sShortName = "GapCounterDown"

                Case CGapCounter.enuGapMethod.enuGapUp
                    sShortName = "GapCounterUp"

                Case CGapCounter.enuGapMethod.enuGapEither 'must be 2
                    sShortName = "GapCounter"

            End Select
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Reports which parameters of the class hold a price-field selector and turns each into its
    ''' price letter; asData(k) belongs to the parameter at anIndexEnumField(k).
    ''' CMovingAverageEnvelope has two such parameters, at indices 0 and 1, so afvalues needs both;
    ''' the other two classes use index 0 only. An unknown class returns False and leaves both
    ''' arrays untouched.
    ''' </summary>
    Public Function HasEnumerationField(ByVal sClassName As String, ByVal afvalues() As Single, ByRef asData() As String, ByRef anIndexEnumField() As Integer) As Boolean

        If sClassName.LastIndexOf(".") >= 0 Then
            sClassName = sClassName.Substring(sClassName.LastIndexOf(".") + 1)
        End If

        Select Case sClassName.ToUpper

            Case "CMovingAverageAdaptive".ToUpper
                ReDim asData(0)
                ReDim anIndexEnumField(0)
                asData(0) = GetInputData(afvalues(0), enumClassType.CMovingAverateAdaptive)
                anIndexEnumField(0) = 0
                Return True

            Case "CMovingAverageEnvelope".ToUpper
                ReDim asData(1)
                ReDim anIndexEnumField(1)
                asData(0) = GetInputData(afvalues(0), enumClassType.CMovingAverageEnvelope)
                anIndexEnumField(0) = 0
                asData(1) = GetInputData(afvalues(1), enumClassType.CMovingAverageEnvelope)
                anIndexEnumField(1) = 1
                Return True

            Case "CStandardErrorBands".ToUpper
                ReDim asData(0)
                ReDim anIndexEnumField(0)
                asData(0) = GetInputData(afvalues(0), enumClassType.CStandardErrorbands)
                anIndexEnumField(0) = 0
                Return True

            Case Else
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Maps three filter names, compared without regard to case, to the names used for the matching
    ''' functions; any other name comes back unchanged.
    ''' </summary>
    Public Function FindTheMissingFunctions(ByVal sFilterName As String) As String
        If StrComp(sFilterName, "GA Seperation", CompareMethod.Text) = 0 Then Return "GA Separation"
        If StrComp(sFilterName, "Volatility Standard Deviation", CompareMethod.Text) = 0 Then Return "Standard Deviation"
        If StrComp(sFilterName, "Triple Exponential Average (TRIX)", CompareMethod.Text) = 0 Then Return "Trix"
        Return sFilterName
    End Function


    ''' <summary>
    ''' Each class has its own price-field enumeration, so the same number is checked against the
    ''' enumeration of the class given. A value equal to none of the four fields returns Nothing
    ''' rather than an empty string.
    ''' </summary>
    Private Function GetInputData(ByVal nDataType As Single, ByVal nClassType As enumClassType) As String
        Dim sInputData As String = Nothing
        Select Case nClassType
            'note it's data type (nDataType)  not data value
            Case enumClassType.CMovingAverateAdaptive
                Select Case nDataType
                    Case CMovingAverageAdaptive.enuPriceField.Close
                        sInputData = "C"
                    Case CMovingAverageAdaptive.enuPriceField.High
                        sInputData = "H"
                    Case CMovingAverageAdaptive.enuPriceField.Low
                        sInputData = "L"
                    Case CMovingAverageAdaptive.enuPriceField.Open
                        sInputData = "O"
                End Select
            Case enumClassType.CMovingAverageEnvelope
                Select Case nDataType
                    Case CMovingAverageEnvelope.enuPriceField.Close
                        sInputData = "C"
                    Case CMovingAverageEnvelope.enuPriceField.High
                        sInputData = "H"
                    Case CMovingAverageEnvelope.enuPriceField.Low
                        sInputData = "L"
                    Case CMovingAverageEnvelope.enuPriceField.Open
                        sInputData = "O"
                End Select
            Case enumClassType.CStandardErrorbands
                Select Case nDataType
                    Case CStandardErrorbands.enuPriceField.Close
                        sInputData = "C"
                    Case CStandardErrorbands.enuPriceField.High
                        sInputData = "H"
                    Case CStandardErrorbands.enuPriceField.Low
                        sInputData = "L"
                    Case CStandardErrorbands.enuPriceField.Open
                        sInputData = "O"
                End Select

        End Select
        Return sInputData
    End Function

    ''' <summary>
    ''' True as soon as one block in the category does not have enuUserType among its excluded
    ''' flags, tested with a bitwise And. Excluded flags 6 with user type 2 give 2, so that block
    ''' does not count; user type 1 gives 0 and makes the category available. An unknown or empty
    ''' category gives False.
    ''' </summary>
    Public Function IsCategoryAvailableForUserType(ByVal sCategoryName As String, ByVal enuUserType As Editor.Enums.UserType) As Boolean
        If mcolCategories.ContainsKey(sCategoryName) Then
            Dim myList As SortedList = mcolCategories.Item(sCategoryName)
            Dim oBlock As CFormulaBuildingBlock

            For i As Integer = 0 To myList.Count - 1
                oBlock = myList.GetByIndex(i)
                If Not Convert.ToBoolean(CInt(oBlock.enuExcludedUserTypes And enuUserType)) Then Return True
            Next
        End If

        Return False
    End Function

End Class
