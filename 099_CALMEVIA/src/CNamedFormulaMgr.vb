Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports VB = Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports CallaRo
Imports PelviLix

''' <summary>
''' Holds named formulas in four sorted lists keyed by formula name, one per script category.
''' Technical formulas are mirrored as text files, and changes to those files trigger a rebuild of
''' all scripts.
''' </summary>
Public Class CNamedFormulaMgr
    Private Shared moCriteriaLibraryMgr As CNamedFormulaMgr

    Private moBuildingBlocksMgr As CFormulaBuildingBlocksMgr

    'Dictionary of Technical Formulas
    Private mcolNamedFormulaColl As New SortedList(10)
    Private mcolNamedFormulaMarketStateColl As New SortedList(10)
    Private mcolNamedFormulaTradeFilteringColl As New SortedList(10)
    Private mcolNamedFormulaTradeRankingColl As New SortedList(10)
    Private mbIsInitialized As Boolean

    ''' <summary>
    ''' A name must start with a letter and contain only letters, digits and underscores.
    ''' IsValidName ignores case, so "rsi_2" passes while "2RSI" and "MY-F" fail.
    ''' </summary>
    Private msValidationPattern As String = "^([A-Z][_A-Z0-9]*)$"

    Public Event NamedFormulaAdded(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)
    Public Event NamedFormulaDeleted(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)
    Public Event NamedFormulaEdited(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)
    Public Event NamedFormulaDescChange(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)
    Public Event NamedFormulaRenamed(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)

    Public ReadOnly Property NamedFormulaCollection() As SortedList
        Get
            Return mcolNamedFormulaColl
        End Get
    End Property

    Public ReadOnly Property NamedFormulaMarketStateCollection() As SortedList
        Get
            Return mcolNamedFormulaMarketStateColl
        End Get
    End Property

    Public ReadOnly Property NamedFormulaTradeFilteringCollection() As SortedList
        Get
            Return mcolNamedFormulaTradeFilteringColl
        End Get
    End Property

    Public ReadOnly Property NamedFormulaTradeRankingCollection() As SortedList
        Get
            Return mcolNamedFormulaTradeRankingColl
        End Get
    End Property

    Default Public ReadOnly Property TechnicalFormulaCollection(ByVal nVBASCriptType As enumVBAScriptType) As SortedList
        Get
            ' Only the modNamedFormulas case builds a new list. The other cases return the
            ' manager's own collections, so changing those changes the manager.
            Dim colList As New SortedList

            Select Case nVBASCriptType
                Case enumVBAScriptType.modNamedFormulas
                    Dim oNamedFormula As CNamedFormula
                    For lIdx As Integer = 0 To mcolNamedFormulaColl.Count - 1
                        oNamedFormula = mcolNamedFormulaColl.GetByIndex(lIdx)
                        If oNamedFormula.IsTechnical Then colList.Add(oNamedFormula.FormulaName, oNamedFormula)
                    Next

                    Return colList
                Case enumVBAScriptType.modMarketState
                    Return mcolNamedFormulaMarketStateColl
                Case enumVBAScriptType.modStrictTradeFiltering
                    Return mcolNamedFormulaTradeFilteringColl
                Case enumVBAScriptType.modTradeRanking
                    Return mcolNamedFormulaTradeRankingColl
            End Select

            Return mcolNamedFormulaColl '(ok to return here, because we want to give a read-only look up when a wrong
            '                        starting parameter is passed in. This helps with a legacy system when not everything needs to be updated)

        End Get
    End Property

    Public ReadOnly Property FundamentalFormulaCollection() As SortedList
        Get
            Dim colList As New SortedList
            Dim oNamedFormula As CNamedFormula
            For lIdx As Integer = 0 To mcolNamedFormulaColl.Count - 1
                oNamedFormula = mcolNamedFormulaColl.GetByIndex(lIdx)
                If oNamedFormula.IsTechnical = False Then colList.Add(oNamedFormula.FormulaName, oNamedFormula)
            Next
            Return colList
        End Get
    End Property

    Private ReadOnly Property UpperCaseNames() As ArrayList
        Get
            Dim lIdx As Integer
            Dim sNames As New ArrayList

            For lIdx = 0 To mcolNamedFormulaColl.Count - 1
                sNames.Add(Convert.ToString(mcolNamedFormulaColl.GetKey(lIdx)).ToUpper)
            Next
            Return sNames
        End Get
    End Property

    Public Property ValidationPattern() As String
        Get
            Return msValidationPattern
        End Get
        Set(ByVal Value As String)
            msValidationPattern = Value
        End Set
    End Property

    Private ReadOnly Property BuildingBlocksMgr() As CFormulaBuildingBlocksMgr
        Get
            ' The building-blocks manager is created on first use and always initialized for
            ' modNamedFormulas, whatever category is being handled.
            If moBuildingBlocksMgr Is Nothing Then
                moBuildingBlocksMgr = CFormulaBuildingBlocksMgr.GetInstance()
                moBuildingBlocksMgr.Initialize(enumVBAScriptType.modNamedFormulas)
            End If

            Return moBuildingBlocksMgr
        End Get
    End Property

    'This is the shared property to be used when in an ActiveX project reference.
    '   Since we are in the same DLL, the old method used by the ActiveX doesn't work.
    '   Thus this Shared property should be used instead.
    Public Overloads Shared Function GetInstance() As CNamedFormulaMgr
        ' One shared instance is created on the first call and returned from then on.
        If moCriteriaLibraryMgr Is Nothing Then moCriteriaLibraryMgr = New CNamedFormulaMgr
        Return moCriteriaLibraryMgr
    End Function

    Public Sub Initialize(ByVal nVBAScriptType As enumVBAScriptType)
        PopulateNamedFormulasColl(nVBAScriptType)
        ' This is set after loading so that the first load can still show the invalid-name message
        ' box.
        mbIsInitialized = True
    End Sub

    Private Sub PopulateNamedFormulasColl(ByVal nVBAScriptType As enumVBAScriptType)
        Dim sAllFiles() As String
        Dim sFile As String
        Dim oNamedFormula As CNamedFormula
        Dim sMsg As String = ""

        sAllFiles = CIDE.GetScriptFiles(nVBAScriptType)

        ' With no script files, nothing is loaded and no message is shown.
        If sAllFiles Is Nothing Then Exit Sub

        For Each sFile In sAllFiles
            ' Files whose names are not valid file names are logged and listed for the user, and
            ' they are never parsed.
            If CIDE.IsValidFileName(Path.GetFileNameWithoutExtension(sFile)) Then
                If CreateNamedFormulaFromFile(sFile, oNamedFormula) Then AddNamedFormulaToCollection(nVBAScriptType, oNamedFormula)
            Else
                sMsg &= Path.GetFileName(sFile) & "; "
                CallaRo.modOTError.Log(Path.GetFileName(sFile) & " the name of this NamedFormula is a invalid .Net file name. Thus it is not loaded.")
            End If
        Next

        'Give the user feedback that a file name is invalid and thus not loaded
        If Not mbIsInitialized AndAlso sMsg IsNot Nothing AndAlso sMsg.Length > 2 Then
            ' The list ends in "; ", which is cut off: "A.txt; B.txt; " becomes "A.txt; B.txt".
            ' The box is shown only before the first Initialize completes, and later loads only
            ' log.
            sMsg = sMsg.Substring(0, sMsg.Length - 2)
            MessageBox.Show(TL(String.Format("These files '{0}' have invalid file names and are not loaded", sMsg)), "Files Not Loaded", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Function AddNamedFormulaToCollection(ByVal nVBAScriptType As enumVBAScriptType, ByVal oNamedFormula As CNamedFormula) As Boolean

        ' For a script type outside these four, nothing is stored.
        Select Case nVBAScriptType
            Case enumVBAScriptType.modNamedFormulas
                ' A name already in the collection is skipped, and this still returns True, so
                ' reloading keeps existing objects and adds only new names.
                If mcolNamedFormulaColl.Contains(oNamedFormula.FormulaName) Then Return True
                mcolNamedFormulaColl.Add(oNamedFormula.FormulaName, oNamedFormula)
            Case enumVBAScriptType.modMarketState
                If mcolNamedFormulaMarketStateColl.Contains(oNamedFormula.FormulaName) Then Return True
                mcolNamedFormulaMarketStateColl.Add(oNamedFormula.FormulaName, oNamedFormula)
            Case enumVBAScriptType.modStrictTradeFiltering
                If mcolNamedFormulaTradeFilteringColl.Contains(oNamedFormula.FormulaName) Then Return True
                mcolNamedFormulaTradeFilteringColl.Add(oNamedFormula.FormulaName, oNamedFormula)
            Case enumVBAScriptType.modTradeRanking
                If mcolNamedFormulaTradeRankingColl.Contains(oNamedFormula.FormulaName) Then Return True
                mcolNamedFormulaTradeRankingColl.Add(oNamedFormula.FormulaName, oNamedFormula)
        End Select

        Return True
    End Function

    Private Function CreateNamedFormulaFromFile(ByVal sFullPath As String, ByRef oNamedFormula As CNamedFormula) As Boolean
        Dim objReader As StreamReader
        Dim sMC As String
        Dim sText As String
        Dim sFName As String
        Dim sDesc As String
        Dim sSymb As String
        Dim lIdx As Integer
        Dim bFoundReturn As Boolean

        objReader = File.OpenText(sFullPath)

        sMC = ""
        sFName = ""
        sText = ""
        sDesc = ""
        sSymb = ""

        lIdx = sFullPath.LastIndexOf("\"c) + 1
        ' Removes the directory and the last four characters, so a three-letter extension is
        ' assumed: "C:\VBA\RSI.txt" gives "RSI".
        sFName = sFullPath.Substring(lIdx, sFullPath.Length - lIdx - 4)

        Do While objReader.Peek() >= 0
            sMC = objReader.ReadLine()

            ' The header prefixes are cut by fixed length: "'#Symbol: " is 10 characters and
            ' "'#Description: " is 15. A later header line of the same kind replaces an earlier
            ' one.
            If sMC.StartsWith("'#Symbol: ") Then   'store symbol
                sSymb = sMC.Substring(10)
            ElseIf sMC.StartsWith("'#Description: ") Then   'Store Desc:
                sDesc = sMC.Substring(15)
            ElseIf sMC.StartsWith("Return ") Then  'Start of return, therefore store it
                ' Only a line starting with exactly "Return " (7 characters) begins the formula
                ' text. A file with no such line yields no formula and is skipped.
                sText = sMC.Substring(7)
                If sText.EndsWith(" _") Then sText = sText.Substring(0, sText.Length - 2) & vbCrLf
                bFoundReturn = True
            ElseIf bFoundReturn Then  'Already starting formula, so check if it is done
                ' A trailing " _" continuation marker is dropped and replaced by CRLF, so the
                ' stored text keeps the script's line breaks.
                If sMC.EndsWith(" _") Then
                    sText &= sMC.Substring(0, sMC.Length - 2) & vbCrLf    'Chop off the "_", add carraige return
                Else     'Must be the end of the formula
                    sText &= sMC
                End If
            End If
        Loop

        objReader.Close()


        'Populate the NamedFormula Object
        If sFName.Length > 0 AndAlso sText IsNot Nothing AndAlso sText.Length > 0 Then
            oNamedFormula = New CNamedFormula(sFullPath, sFName, sText, sDesc, sSymb)
            Return True
        End If

        Return False
    End Function

    Public Function GetNamedFormula(ByVal sFormulaName As String) As CNamedFormula
        Dim oFormula As CNamedFormula = Nothing
        Dim colNamedFormulaColl As SortedList

        Dim aNamedFormulaCollTypes() As enumVBAScriptType = New enumVBAScriptType() {enumVBAScriptType.modNamedFormulas, _
                                                           enumVBAScriptType.modMarketState, enumVBAScriptType.modStrictTradeFiltering, enumVBAScriptType.modTradeRanking}
        ' Collections are searched in this order, so a name in the main collection wins over the
        ' same name in another category.
        For Each nNamedFormulaCollType As enumVBAScriptType In aNamedFormulaCollTypes

            Select Case nNamedFormulaCollType
                Case enumVBAScriptType.modNamedFormulas 'This is the most important Named Formula Collection
                    colNamedFormulaColl = mcolNamedFormulaColl
                Case enumVBAScriptType.modMarketState
                    colNamedFormulaColl = mcolNamedFormulaMarketStateColl
                Case enumVBAScriptType.modStrictTradeFiltering
                    colNamedFormulaColl = mcolNamedFormulaTradeFilteringColl
                Case enumVBAScriptType.modTradeRanking
                    colNamedFormulaColl = mcolNamedFormulaTradeRankingColl
                Case Else 'This is the most important Named Formula Collection
                    colNamedFormulaColl = mcolNamedFormulaColl
            End Select

            If colNamedFormulaColl IsNot Nothing AndAlso colNamedFormulaColl.Count > 0 Then
                ' The key lookup is exact. The fallback below covers names that differ only in
                ' case, since NameExists ignores case.
                If colNamedFormulaColl.ContainsKey(sFormulaName) Then   'This retreival based on key is much faster
                    oFormula = colNamedFormulaColl.Item(sFormulaName)
                ElseIf NameExists(sFormulaName) Then   'If not by key, try a slow search by value (we don't store this formula name as key, but as object property)
                    ' A failed lookup by index leaves oFormula as Nothing, so the search goes on
                    ' with the next collection.
                    Try
                        oFormula = colNamedFormulaColl.GetByIndex(IndexOfKey(colNamedFormulaColl, sFormulaName))
                    Catch
                    End Try
                End If

                'If name exists in the collection (before or after string personalization) accept it as return value
                If oFormula IsNot Nothing Then Return oFormula
            End If
        Next

        'Nothing found return Nothing
        Return Nothing
    End Function

    Public Function GetAllNames() As ArrayList
        Dim lIdx As Integer
        Dim arrNames As ArrayList

        arrNames = New ArrayList

        For lIdx = 0 To mcolNamedFormulaColl.Count - 1
            arrNames.Add(Convert.ToString(mcolNamedFormulaColl.GetKey(lIdx)))
        Next
        For lIdx = 0 To mcolNamedFormulaMarketStateColl.Count - 1
            arrNames.Add(Convert.ToString(mcolNamedFormulaMarketStateColl.GetKey(lIdx)))
        Next
        For lIdx = 0 To mcolNamedFormulaTradeFilteringColl.Count - 1
            arrNames.Add(Convert.ToString(mcolNamedFormulaTradeFilteringColl.GetKey(lIdx)))
        Next
        For lIdx = 0 To mcolNamedFormulaTradeRankingColl.Count - 1
            arrNames.Add(Convert.ToString(mcolNamedFormulaTradeRankingColl.GetKey(lIdx)))
        Next

        Return arrNames
    End Function

    Public Function GetTechnicalNames() As ArrayList
        Dim lIdx As Integer
        Dim arrNames As ArrayList

        arrNames = New ArrayList

        For lIdx = 0 To mcolNamedFormulaColl.Count - 1
            If CType(mcolNamedFormulaColl.GetByIndex(lIdx), CNamedFormula).IsTechnical Then
                arrNames.Add(Convert.ToString(mcolNamedFormulaColl.GetKey(lIdx)))
            End If
        Next
        Return arrNames
    End Function

    Public Function GetFundamentalNames() As ArrayList
        Dim lIdx As Integer
        Dim arrNames As ArrayList

        arrNames = New ArrayList

        For lIdx = 0 To mcolNamedFormulaColl.Count - 1
            If CType(mcolNamedFormulaColl.GetByIndex(lIdx), CNamedFormula).IsTechnical = False Then
                arrNames.Add(Convert.ToString(mcolNamedFormulaColl.GetKey(lIdx)))
            End If
        Next
        Return arrNames
    End Function

    Private Function OutputToNewFile(ByVal sFileName As String, ByVal sNewText As String) As Boolean
        Try
            Dim fs As FileStream = File.Create(sFileName)
            ' GetBytes does not emit the encoding's preamble, so the file is written without a
            ' byte order mark.
            Dim info As Byte() = New UTF8Encoding(True).GetBytes(sNewText)
            ' Add some information to the file. 
            fs.Write(info, 0, info.Length)
            fs.Close()

            Dim sCurrentErrors As String = ""
            ' Every write rebuilds all script projects. Compile errors are not checked here, and
            ' only an exception makes this return False.
            goIDE.Compile(enuVBACompileProject.eBuildAllProjects, "", False, False, False, True, Nothing, sCurrentErrors)
        Catch
            Return False
        End Try

        Return True
    End Function

    'Function to determine if a Named Formula name already exists
    Public Function NameExists(ByVal sFormulaName As String) As Boolean
        Dim arrNames As ArrayList = GetAllNames()
        ' BinarySearch needs the list sorted with the same comparer it searches with. Both use
        ' CaseInsensitiveComparer, so "rsi" matches "RSI", and a name in any of the four
        ' collections counts.
        arrNames.Sort(New CaseInsensitiveComparer)
        Return (arrNames.BinarySearch(sFormulaName, New CaseInsensitiveComparer) >= 0)
    End Function

    'Function to determine if a Named Formula name already exists
    Private Function IndexOf(ByVal sFormulaName As String) As Integer
        If NameExists(sFormulaName) Then
            Return GetAllNames.BinarySearch(sFormulaName, New CaseInsensitiveComparer)
        End If
        Return -1
    End Function

    'Case-insensitive position of a key within one collection, or -1 when absent
    Private Function IndexOfKey(ByVal colList As SortedList, ByVal sFormulaName As String) As Integer
        For lIdx As Integer = 0 To colList.Count - 1
            If String.Compare(Convert.ToString(colList.GetKey(lIdx)), sFormulaName, True) = 0 Then Return lIdx
        Next
        Return -1
    End Function

    'Collection that holds the given Named Formula object (main collection if none does)
    Private Function GetOwningCollection(ByVal oNamedFormula As CNamedFormula) As SortedList
        For Each colList As SortedList In New SortedList() {mcolNamedFormulaColl, mcolNamedFormulaMarketStateColl, mcolNamedFormulaTradeFilteringColl, mcolNamedFormulaTradeRankingColl}
            If colList.ContainsValue(oNamedFormula) Then Return colList
        Next
        Return mcolNamedFormulaColl
    End Function

    'Function to Validate a NamedFormula name
    Public Function IsValidName(ByVal sFormulaName As String) As Boolean
        Return Regex.IsMatch(sFormulaName, ValidationPattern, RegexOptions.IgnoreCase)
    End Function

    'Function to determine if a Named Formula name is already kept by the system (case sensitive)
    Public Function IsReservedName(ByVal sFormulaName As String, ByRef sExistsInCategory As String) As Boolean

        Return BuildingBlocksMgr.NameExists(sFormulaName, True, sExistsInCategory)

    End Function

    'Function to get a Clone Name for a Named Formula
    Public Function GetCloneName(ByVal sOrigFormulaName As String, ByVal nVBAScriptType As enumVBAScriptType) As String
        Dim sCloneName As String
        Dim lCnt As Integer = 1
        Dim bCloneNameExists As Boolean
        Dim sFilePathFormat As String = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(nVBAScriptType, "") & "\{0}.txt"

        Do
            ' Numbering starts at 2, so "RSI" is tried as "RSI2", "RSI3" and so on. Both the names
            ' in all collections and a file of that name must be free.
            lCnt += 1
            sCloneName = sOrigFormulaName & CStr(lCnt)
            'Check if name already exists
            bCloneNameExists = NameExists(sCloneName) OrElse FileExists(String.Format(sFilePathFormat, sCloneName))
        Loop While bCloneNameExists

        Return sOrigFormulaName & CStr(lCnt)
    End Function

    'Function to get access to a Named Formula File Path
    Private Function GetFilePath(ByVal sFormulaName As String, ByVal nVBAScriptType As enumVBAScriptType) As String
        Dim sPath, sFilePath As String

        sPath = UserAppPath & "\VBA" & CIDE.GetScriptDirectory(nVBAScriptType, "")

        ' Building a path also creates the category directory as a side effect.
        If Not DirectoryExists(sPath) Then Directory.CreateDirectory(sPath)

        sFilePath = sPath & "\" & sFormulaName & ".txt"

        Return sFilePath
    End Function

    'Function to get access to a Default Named Formula name
    Public Function GetDefaultName(ByVal sDefaultName As String) As String
        Dim sFName As String
        Dim lCnt As Integer

        ' Unlike clone names, the plain name is tried first, then "Name1", "Name2" and so on.
        sFName = sDefaultName
        Do While NameExists(sFName)
            lCnt += 1
            sFName = sDefaultName & lCnt.ToString
        Loop

        Return sFName
    End Function

    'Function to add a Named Formula to the collection
    Public Function AddNamedFormula(ByVal sFormulaName As String, ByVal sFormulaText As String, ByVal sDescription As String, ByVal sSymbol As String, ByVal nVBAScriptType As enumVBAScriptType) As Boolean
        Dim oNamedFormula As CNamedFormula
        oNamedFormula = New CNamedFormula("", sFormulaName, sFormulaText, sDescription, sSymbol)
        Return AddNamedFormula(nVBAScriptType, oNamedFormula)
    End Function

    'Function to add a NamedFormula object to the collection
    Public Function AddNamedFormula(ByVal nVBAScriptType As enumVBAScriptType, ByVal oNamedFormula As CNamedFormula) As Boolean
        Dim sFilePath As String

        ' The path is assigned before validation, so a rejected formula still has FilePath set and
        ' its directory created.
        sFilePath = GetFilePath(oNamedFormula.FormulaName, nVBAScriptType)
        oNamedFormula.FilePath = sFilePath

        'The passed in formula must have a valid name
        If Not IsValidName(oNamedFormula.FormulaName) Then Return False

        'The Universe filename must be available
        If FileExists(sFilePath) Then Return False
        'Fail if name already exists
        If NameExists(oNamedFormula.FormulaName) Then Return False

        ' Non-technical formulas are kept only in memory and never written to disk.
        If oNamedFormula.IsTechnical Then
            'Output text file (possibly ensure directory path exists first)
            If Not OutputToNewFile(sFilePath, oNamedFormula.CreateFileText) Then Return False
        End If

        AddNamedFormulaToCollection(nVBAScriptType, oNamedFormula)
        RaiseEvent NamedFormulaAdded(Me, New NamedFormulaEventArgs(oNamedFormula))

        Return True
    End Function

    'Function to edit a NamedFormula from the collection
    Public Function EditNamedFormula(ByVal oNamedFormula As CNamedFormula, ByVal sNewFormulaText As String, ByVal sNewSymbol As String, ByVal sNewDescription As String, ByVal nVBAScriptType As enumVBAScriptType) As Boolean
        Return EditNamedFormula(oNamedFormula.FormulaName, sNewFormulaText, sNewSymbol, sNewDescription, nVBAScriptType)
    End Function

    Public Function EditNamedFormula(ByVal sFormulaName As String, ByVal sNewFormulaText As String, ByVal sNewSymbol As String, ByVal sNewDescription As String, ByVal nVBAScriptType As enumVBAScriptType) As Boolean
        Dim oNamedFormula As CNamedFormula
        Dim isFormulaTextAndNameTheSame As Boolean

        oNamedFormula = GetNamedFormula(sFormulaName)
        If oNamedFormula Is Nothing Then Return False

        ' Only the formula text is compared. A change to just the symbol or the description raises
        ' NamedFormulaDescChange below.
        isFormulaTextAndNameTheSame = (String.Compare(oNamedFormula.FormulaText, sNewFormulaText) = 0)

        If isFormulaTextAndNameTheSame AndAlso String.Compare(oNamedFormula.Description, sNewDescription) = 0 Then
            'No need to do anything!
        End If

        oNamedFormula.FormulaName = sFormulaName
        oNamedFormula.FormulaText = sNewFormulaText
        oNamedFormula.Symbol = sNewSymbol
        oNamedFormula.Description = sNewDescription
        If oNamedFormula.IsTechnical Then
            If oNamedFormula.FilePath.Length = 0 Then oNamedFormula.FilePath = GetFilePath(oNamedFormula.FormulaName, nVBAScriptType)
            If FileExists(oNamedFormula.FilePath) Then File.Delete(oNamedFormula.FilePath)
            ' The object already holds the new values and the old file is already deleted when
            ' this write runs, so a False return leaves them in that state.
            If Not OutputToNewFile(oNamedFormula.FilePath, oNamedFormula.CreateFileText) Then Return False
        End If

        If isFormulaTextAndNameTheSame Then
            'Return a more specific event indicating that the text of the Formula text did not change, and only the description changed. 
            RaiseEvent NamedFormulaDescChange(Me, New NamedFormulaEventArgs(oNamedFormula))
        Else
            'Formula Text Changed
            RaiseEvent NamedFormulaEdited(Me, New NamedFormulaEventArgs(oNamedFormula))
        End If

        Return True
    End Function

    'Function to delete a NamedFormula object from the collection
    Public Function DeleteNamedFormula(ByVal oNamedFormula As CNamedFormula) As Boolean
        Return DeleteNamedFormula(oNamedFormula.FormulaName)
    End Function

    Public Function DeleteNamedFormula(ByVal sFormulaName As String) As Boolean
        Dim oNamedFormula As CNamedFormula

        oNamedFormula = GetNamedFormula(sFormulaName)
        If oNamedFormula Is Nothing Then Return False

        ' The rebuild runs only when a file was actually deleted.
        If oNamedFormula.IsTechnical Then
            If FileExists(oNamedFormula.FilePath) Then
                File.Delete(oNamedFormula.FilePath)

                Dim sCurrentErrors As String = ""
                goIDE.Compile(enuVBACompileProject.eBuildAllProjects, "", False, False, False, True, Nothing, sCurrentErrors)
            End If
        End If

        ' The formula is removed from whichever of the four collections holds it.
        GetOwningCollection(oNamedFormula).Remove(oNamedFormula.FormulaName)
        RaiseEvent NamedFormulaDeleted(Me, New NamedFormulaEventArgs(oNamedFormula))

        Return True
    End Function

    'Function to Rename a NamedFormula object from the collection
    Public Function RenameNamedFormula(ByVal oNamedFormula As CNamedFormula, ByVal sNewFormulaName As String, ByVal nVBAScriptType As enumVBAScriptType) As Boolean
        Return RenameNamedFormula(oNamedFormula.FormulaName, sNewFormulaName, nVBAScriptType)
    End Function

    Public Function RenameNamedFormula(ByVal sOldFormulaName As String, ByVal sNewFormulaName As String, ByVal nVBAScriptType As enumVBAScriptType) As Boolean
        Dim oNamedFormula As CNamedFormula
        Dim sNewFilePath As String

        oNamedFormula = GetNamedFormula(sOldFormulaName)
        sNewFilePath = GetFilePath(sNewFormulaName, nVBAScriptType)

        If oNamedFormula Is Nothing Then Return False
        If oNamedFormula.IsTechnical Then
            ' The file is moved before anything in memory changes. If the move or the rebuild
            ' throws, the formula keeps its old name and path.
            Try
                'Perform the Renaming
                File.Move(oNamedFormula.FilePath, sNewFilePath)

                Dim sCurrentErrors As String = ""
                goIDE.Compile(enuVBACompileProject.eBuildAllProjects, "", False, False, False, True, Nothing, sCurrentErrors)
            Catch
                Return False
            End Try
        End If

        ' A SortedList key cannot be changed in place, so the entry is removed under the old key
        ' and added again under the new one, in the collection that holds the formula.
        Dim colOwner As SortedList = GetOwningCollection(oNamedFormula)
        oNamedFormula.FormulaName = sNewFormulaName
        oNamedFormula.FilePath = sNewFilePath

        'Remove the Named Formula from the Collection before updating the hash table key with new key
        colOwner.Remove(sOldFormulaName)

        'Change the key of the Named Formula in the Hash table (this triggers the collection to recalculate the sort,
        'which propagates the renaming to GetNamedFormula() )
        colOwner.Add(oNamedFormula.FormulaName, oNamedFormula)

        RaiseEvent NamedFormulaRenamed(Me, New NamedFormulaEventArgs(oNamedFormula, sOldFormulaName))

        Return True
    End Function

    'Function to clone a NamedFormula object to the collection with a different name
    'This function always allows cloning of a "built-in" Formula (with a different name)
    Public Function CloneNamedFormula(ByVal sOrigFormulaName As String, ByVal sOrigFormulaText As String, ByVal sOrigDescription As String, ByVal sSymbol As String, ByVal nVBAScriptType As enumVBAScriptType) As CNamedFormula
        Dim oNamedFormula As CNamedFormula
        oNamedFormula = New CNamedFormula("", sOrigFormulaName, sOrigFormulaText, sOrigDescription, sSymbol)
        Return CloneNamedFormula(oNamedFormula, nVBAScriptType)
    End Function

    'Function to clone a NamedFormula object to the collection with a different name
    'This function always allows cloning of a "built-in" Formula (with a different name)
    Public Function CloneNamedFormula(ByVal oNamedFormulaOrig As CNamedFormula, ByVal nVBAScriptType As enumVBAScriptType) As CNamedFormula
        ' The clone's name is taken from the original's name plus a free number.
        Dim oNamedFormula As New CNamedFormula(GetCloneName(oNamedFormulaOrig.FormulaName, nVBAScriptType))

        ' Copy the values of this item to the next fundamental item
        oNamedFormulaOrig.CopyTo(oNamedFormula)

        'Name is auto-generated based in orig name; therefore,
        'Assign the isCloneable, isDeletable, isEditable as true (for a clone it doesn't matter what the orig state was)
        oNamedFormula.IsEditable = True
        ' A clone is always editable, deletable and clonable, whatever the original's flags were.
        oNamedFormula.IsDeletable = True
        oNamedFormula.IsClonable = True
        oNamedFormula.FilePath = GetFilePath(oNamedFormula.FormulaName, nVBAScriptType)

        ' If writing the clone's file fails, Nothing is returned and the clone is not added.
        If oNamedFormula.IsTechnical Then
            'Output text file (possibly ensure directory path exists first)
            If Not OutputToNewFile(oNamedFormula.FilePath, oNamedFormula.CreateFileText) Then Return Nothing
        End If

        AddNamedFormulaToCollection(nVBAScriptType, oNamedFormula)
        RaiseEvent NamedFormulaAdded(Me, New NamedFormulaEventArgs(oNamedFormula))

        'Return the Named Formula Object
        Return oNamedFormula
    End Function

    Public Function CompileNamedFormula(ByVal sFormulaName As String, ByRef sCurrentErrors As String, ByRef sOtherErrors As String) As Boolean
        Dim sAllErrors As String = ""
        Dim prevFName As String = ""
        Dim dummy As Integer

        sCurrentErrors = ""
        sOtherErrors = ""

        goMouse.Busy()

        goIDE.Compile(enuVBACompileProject.eBuildAllProjects, "", False, False, False, False, Nothing, sAllErrors)

        Dim aryVBAErrors As CIDE.VBAErrorMsg() = CIDE.GetFailedFileVBAErrorMsg(sAllErrors)
        For Each err As CIDE.VBAErrorMsg In aryVBAErrors
            ' Matching is on the exact file name, case-sensitive, so "RSI.txt" and "rsi.txt" count
            ' as different files.
            If String.Compare(err.sName, sFormulaName & ".txt") = 0 Then
                sCurrentErrors &= String.Format("{0}Line {1}:{0}{2}{3}", vbTab, err.nLine.ToString, err.sDescription, vbCrLf)
            Else
                ' Errors from other files are counted here. The first nine are listed, the tenth
                ' only adds the "Additional errors not shown..." note, and later ones are dropped.
                ' With 12 such errors, 9 are listed, then the note, and 2 are left out.
                dummy += 1
                If dummy < 10 Then
                    ' A "-FileName:" header is written only when the file differs from the
                    ' previous error's file, with a blank line before every header but the first.
                    ' Errors from one file are grouped only if the compiler reports them next to
                    ' each other.
                    If String.Compare(prevFName, err.sName.ToString) <> 0 Then
                        If dummy <> 1 Then sOtherErrors &= vbCrLf & vbCrLf
                        sOtherErrors &= String.Format("      -FileName: {0}{1}", err.sName.ToString, vbCrLf)
                    End If
                    prevFName = err.sName.ToString
                    sOtherErrors &= String.Format("{0}Line {2}:{0}{3}{4}", vbTab, err.sName.ToString, err.nLine.ToString, err.sDescription, vbCrLf)
                ElseIf dummy = 10 Then
                    sOtherErrors &= vbCrLf & vbTab & "Additional errors not shown..."
                End If
            End If
        Next

        If sCurrentErrors.Length > 0 Then
            sCurrentErrors = String.Format("      -FileName: {0}{1}{2}", sFormulaName & ".txt", vbCrLf, sCurrentErrors)
        End If


        goMouse.Done()


        ' Returns True only when no file at all has errors, not just this formula's file.
        Return (sCurrentErrors.Length = 0 AndAlso sOtherErrors.Length = 0)
    End Function

End Class
