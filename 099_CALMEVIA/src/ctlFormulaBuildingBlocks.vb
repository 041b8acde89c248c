' User control that lists formula building blocks by category for insertion into an editor.
' Initialize reads column widths from an INI file, initializes the shared block manager and
' selects a category. LoadCategories fills the combo with the categories allowed for the current
' user type, and LoadBuildingBlocks fills the list view, dropping blocks excluded for that user
' type. The list view rows and mcolCurrentBlocks are kept in the same order, so a selected row
' maps straight to its block for InsertText, double-click and drag. Columns are stretched to fill
' the view, while the unstretched widths are kept in fields, restored before each restretch and
' saved by SaveSettings.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports CallaRo
Imports PelviLix

Partial Public Class ctlFormulaBuildingBlocks

    Public Event InsertSelectedBlock(ByVal sender As Object, ByVal e As EventArgs)
    Public Event CategoryChanged(ByVal sNewCategory As String)

    Private Const SCROLLBAR_WIDTH As Integer = 16
    Private Const EXTRA_WIDTH As Integer = 4

    Public Const INI_SECTION As String = "FormulaBuilder"
    Public Const INI_LONGNAMES As String = "InsertLongNames"
    Public Const INI_PARAMS As String = "InsertParams"
    Public Const INI_CODEONLY As String = "InsertCodeOnly"
    Public Const INI_TOOLBOXCATEGORY As String = "ToolboxCategory"
    Friend Const INI_SHORTWIDTH As String = "ShortColumnWidth"
    Friend Const INI_LONGWIDTH As String = "LongColumnWidth"
    Friend Const INI_NAMEWIDTH As String = "NameColumnWidth"

    Private Const MINWIDTH_SHORTNAME As Integer = 40
    Private Const MINWIDTH_LONGNAME As Integer = 60
    Private Const MINWIDTH_NAME As Integer = 60

    Private moBuildingBlocksMgr As CFormulaBuildingBlocksMgr
    ''' <summary>
    ''' Blocks of the shown category after user-type filtering; entry i matches row i of lvBlocks,
    ''' which InsertText relies on.
    ''' </summary>
    Private mcolCurrentBlocks As SortedList

    Private mbInsertParameters As Boolean
    Private mbInsertLongNames As Boolean
    Private mbInsertCodeOnly As Boolean
    ''' <summary>
    ''' mnLongNameWidth and mnNameWidth hold the widths recorded just before SetColumnSizes
    ''' stretches the columns; they are restored before each restretch and written by SaveSettings.
    ''' </summary>
    Private mnLongNameWidth As Integer
    Private mnNameWidth As Integer
    ''' <summary>
    ''' True during Initialize: it blocks the category combo handler and the width restore in
    ''' CheckColumnSettings, whose recorded widths are still zero at that point.
    ''' </summary>
    Private mbLoadingControl As Boolean
    ''' <summary>
    ''' Set while the code itself changes widths, so lvBlocks_ColumnsResized does not run
    ''' SetColumnSizes again.
    ''' </summary>
    Private mbSuspendColumnResizeEvent As Boolean
    ''' <summary>
    ''' Captured after the list is filled; GetFullListViewWidth subtracts the scrollbar width only
    ''' when this is True.
    ''' </summary>
    Private mbIsVerticalScrollbarVisible As Boolean
    Private mnUserType As Editor.Enums.UserType = Editor.Enums.UserType.TradingSystemAuthor


    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Gets the <see cref="CFormulaBuildingBlocksMgr"/> to use.
    ''' </summary>
    Public ReadOnly Property BuildingBlocksMgr() As CFormulaBuildingBlocksMgr
        Get
            If moBuildingBlocksMgr Is Nothing Then
                ' The instance from GetInstance is cached, so later calls reuse it.
                moBuildingBlocksMgr = CFormulaBuildingBlocksMgr.GetInstance()
            End If
            Return moBuildingBlocksMgr
        End Get
    End Property

    Public ReadOnly Property InsertText() As String
        Get
            ' Returns empty when nothing is selected or the selected row lies past the filtered
            ' collection.
            If lvBlocks.SelectedIndices.Count = 0 OrElse lvBlocks.SelectedIndices(0) > (mcolCurrentBlocks.Count - 1) Then
                Return ""
            End If

            ' Row position maps directly to collection position because LoadBuildingBlocks builds
            ' both in the same order.
            Dim oItem As CFormulaBuildingBlock = mcolCurrentBlocks.GetByIndex(lvBlocks.SelectedIndices(0))
            Dim sText As String = oItem.GetBlockText(Me.InsertLongNames, InsertParameters, InsertCodeOnly, False)
            If sText Is Nothing Then sText = ""
            Return sText
        End Get
    End Property

    Public Property InsertParameters() As Boolean
        Get
            Return mbInsertParameters
        End Get
        Set(ByVal value As Boolean)
            mbInsertParameters = value
        End Set
    End Property

    Public Property InsertLongNames() As Boolean
        Get
            Return mbInsertLongNames
        End Get
        Set(ByVal value As Boolean)
            mbInsertLongNames = value
        End Set
    End Property

    Public Property InsertCodeOnly() As Boolean
        Get
            Return Me.mbInsertCodeOnly
        End Get
        Set(ByVal bValue As Boolean)
            Me.mbInsertCodeOnly = bValue
        End Set
    End Property

    Public ReadOnly Property Category() As String
        Get
            Return cboCategories.Text
        End Get
    End Property

    Public Property UserType() As Editor.Enums.UserType
        Get
            Return mnUserType
        End Get
        Set(ByVal value As Editor.Enums.UserType)
            mnUserType = value
        End Set
    End Property


    Public Sub Initialize(ByVal bInsertLongNames As Boolean, ByVal bInsertParams As Boolean, ByVal sIniPath As String, ByVal enuUserType As Editor.Enums.UserType)
        ' Starts on "All" with operators, keywords, price data and named formulas all included.
        Me.Initialize("All", bInsertLongNames, bInsertParams, sIniPath, True, True, True, True, enuUserType)
    End Sub

    Public Sub Initialize(ByVal sDefaultCategory As String, ByVal bInsertLongNames As Boolean, ByVal bInsertParams As Boolean, _
                    ByVal sIniPath As String, ByVal bAddOperators As Boolean, ByVal bAddLanguageKeywords As Boolean, ByVal bAddPriceData As Boolean, _
                    ByVal bAddNamedFormulas As Boolean, ByVal enuUserType As Editor.Enums.UserType)
        Dim oIni As CIni = New CIni(sIniPath, "INI")

        mbLoadingControl = True
        Me.UserType = enuUserType
        mbInsertLongNames = bInsertLongNames
        mbInsertParameters = bInsertParams
        colShortName.Width = oIni.LoadData(ctlFormulaBuildingBlocks.INI_SECTION, ctlFormulaBuildingBlocks.INI_SHORTWIDTH, 70)
        ' The long-name fallback is computed from the current view; e.g. a 300-pixel list view
        ' with no scrollbar recorded gives a full width of 296, so the value passed is 296 - 70 -
        ' 16 = 210.
        colLongName.Width = oIni.LoadData(ctlFormulaBuildingBlocks.INI_SECTION, ctlFormulaBuildingBlocks.INI_LONGWIDTH, Me.GetFullListViewWidth() - colShortName.Width - ctlFormulaBuildingBlocks.SCROLLBAR_WIDTH)
        colName.Width = oIni.LoadData(ctlFormulaBuildingBlocks.INI_SECTION, ctlFormulaBuildingBlocks.INI_NAMEWIDTH, 190)
        ' The manager is initialized before SetCategory, which reads its categories and block
        ' collections.
        Me.BuildingBlocksMgr.Initialize(bAddOperators, bAddLanguageKeywords, bAddPriceData, bAddNamedFormulas)
        ' mbLoadingControl is still True, so the combo's selection change does not load blocks;
        ' LoadControl loads them itself.
        Me.SetCategory(sDefaultCategory)
        mbLoadingControl = False
        oIni.Dispose()
    End Sub

    Public Sub SaveSettings(ByVal sIniPath As String)
        Dim oIni As New CIni(sIniPath, "INI")

        ' The short-name width is saved as shown, but the long-name and name widths come from the
        ' unstretched fields, so stretched widths are not persisted.
        oIni.SaveData(ctlFormulaBuildingBlocks.INI_SECTION, ctlFormulaBuildingBlocks.INI_SHORTWIDTH, colShortName.Width)
        oIni.SaveData(ctlFormulaBuildingBlocks.INI_SECTION, ctlFormulaBuildingBlocks.INI_LONGWIDTH, Me.mnLongNameWidth)
        oIni.SaveData(ctlFormulaBuildingBlocks.INI_SECTION, ctlFormulaBuildingBlocks.INI_NAMEWIDTH, Me.mnNameWidth)
        oIni.Dispose()
    End Sub

    Public Function SetCategory(ByVal sCategoryName As String) As Boolean
        Return LoadControl(sCategoryName)
    End Function

    Public Function LoadControl(ByVal sCategoryName As String) As Boolean
        ' Uses And, not AndAlso, so blocks still load when the requested category is not found;
        ' the result is False in that case.
        Return LoadCategories(sCategoryName) And LoadBuildingBlocks(sCategoryName)
    End Function

    Private Function LoadCategories(ByVal sDefaultCategory As String) As Boolean
        Dim sCategory As String
        Dim bFound As Boolean
        ' Stays 0 when the default is absent, so the first listed category is selected instead.
        Dim nDefaultIndex As Integer = 0
        cboCategories.Items.Clear()

        For Each sCategory In Me.BuildingBlocksMgr.Categories
            'Check to see if a category is available for the set user type.
            If BuildingBlocksMgr.IsCategoryAvailableForUserType(sCategory, Me.UserType) = True Then
                cboCategories.Items.Add(sCategory)
                ' The category match is case-sensitive.
                If String.Compare(sDefaultCategory, sCategory) = 0 Then
                    bFound = True
                    nDefaultIndex = cboCategories.Items.Count - 1
                End If
            End If
        Next

        ' With no categories available nothing is selected. Outside Initialize, setting the index
        ' can fire cboCategories_SelectedIndexChanged, which loads the blocks and raises
        ' CategoryChanged.
        If cboCategories.Items.Count > nDefaultIndex Then
            cboCategories.SelectedIndex = nDefaultIndex
        End If

        Return bFound
    End Function

    Public Function LoadBuildingBlocks(ByVal sCategoryName As String) As Boolean
        lvBlocks.SuspendLayout()

        'Ensure the column settings are maintained depending on the category being viewed, i.e. removing the Short and Long Name columns for
        'Signal PowerLanguage.
        CheckColumnSettings()

        mcolCurrentBlocks = Me.BuildingBlocksMgr.GetBlockCollection(sCategoryName)
        ' Falls back to the "All" collection when the manager returns Nothing for the name.
        If mcolCurrentBlocks Is Nothing Then
            mcolCurrentBlocks = Me.BuildingBlocksMgr.GetBlockCollection("All")
        End If

        lvBlocks.Items.Clear()
        ' Walking backwards lets RemoveAt drop excluded blocks without shifting indices not yet
        ' visited, and inserting each row at position 0 leaves the rows in collection order.
        For nIndex As Integer = mcolCurrentBlocks.Count - 1 To 0 Step -1

            Dim oItem As CFormulaBuildingBlock = mcolCurrentBlocks.GetByIndex(nIndex)
            ' enuExcludedUserTypes is used as a bit mask: any bit shared with the current user
            ' type excludes the block.
            If Convert.ToBoolean(oItem.enuExcludedUserTypes And Me.UserType) = False Then
                ' The row text is the short name, followed by the long name and the short name
                ' again as sub-items for the other columns.
                Dim oListItem As ListViewItem = lvBlocks.Items.Insert(0, oItem.ShortName)
                oListItem.SubItems.Add(oItem.LongName)
                oListItem.SubItems.Add(oItem.ShortName)
            Else
                'Remove this item from the current categories collection if the current Editor UserType has it disabled in the XML cache.
                mcolCurrentBlocks.RemoveAt(nIndex)
            End If
        Next

        'Store whether or not the list box has it's vertical scrollbar shown so if the ColumnWidths are set in the UI and the 
        'user adds a building block with a long enough name requiring a vertical scrollbar to now be shown, then we can automatically adjust
        'the LongName column width accordingly.
        mbIsVerticalScrollbarVisible = Me.lvBlocks.IsScrollbarVisible(True)

        lvBlocks.ResumeLayout()

        Return True
    End Function

    Public Sub CheckColumnSettings()
        ' Single-column mode is chosen for "Criteria Library" (case-sensitive) or for
        ' "OmniLanguage", "Plotting", "VB.Net" or "Signals" (case-insensitive); e.g. "plotting"
        ' gives True and "All" gives False.
        Dim bSingleColumn As Boolean = Not (String.Compare(Me.Category, "Criteria Library") <> 0 AndAlso StrComp(Me.Category, "OmniLanguage", CompareMethod.Text) <> 0 AndAlso StrComp(Me.Category, "Plotting", CompareMethod.Text) <> 0 AndAlso StrComp(Me.Category, "VB.Net", CompareMethod.Text) <> 0) OrElse StrComp(Me.Category, "Signals", CompareMethod.Text) = 0   'Use the OrElse operator to evaluate as little code as ncessary.

        Me.CheckColumnSettings(bSingleColumn)
    End Sub

    ''' <summary>
    ''' Ensures the correct Column's are present and the sizes are correct.
    ''' </summary>
    ''' <param name="bSingleColumn">If true, then displays just the Building Block Name column, otherwise AllColumns</param>
    Public Sub CheckColumnSettings(ByVal bSingleColumn As Boolean)
        ' Columns are removed and added as the same header objects, so each keeps its width while
        ' out of the view.
        With Me.lvBlocks.Columns()
            If bSingleColumn Then
                If .Contains(colShortName) = True Then
                    .Remove(colShortName)
                End If
                If .Contains(colLongName) = True Then
                    .Remove(colLongName)
                End If
                If .Contains(colName) = False Then
                    .Add(colName)
                End If
            Else
                If .Contains(colShortName) = False Then
                    .Add(colShortName)
                End If
                If .Contains(colLongName) = False Then
                    .Add(colLongName)
                End If
                If .Contains(colName) = True Then
                    .Remove(colName)
                End If
            End If

            ' Restores the unstretched widths first, as lvBlocks_Resize does, so SetColumnSizes
            ' records the user's own widths rather than the stretched ones.
            If Not Me.mbLoadingControl Then
                Me.mbSuspendColumnResizeEvent = True
                Me.colLongName.Width = Me.mnLongNameWidth
                Me.colName.Width = Me.mnNameWidth
            End If
            Me.SetColumnSizes(bSingleColumn)
        End With
    End Sub

    ''' <summary>
    ''' Records the current long-name and name widths, then widens the columns to fill the view,
    ''' keeping the minimum widths. The result is always False.
    ''' </summary>
    Private Function SetColumnSizes(ByVal bSingleColumn As Boolean) As Boolean
        Dim nListBoxWidth As Integer = GetFullListViewWidth()
        Dim nOrigShortWidth As Integer = Me.colShortName.Width
        Dim nOrigLongNameWidth As Integer = Me.colLongName.Width
        Dim nOrigNameWidth As Integer = Me.colName.Width

        ' Suppresses lvBlocks_ColumnsResized while widths are set here; it is reset before
        ' returning.
        Me.mbSuspendColumnResizeEvent = True
        Me.mnNameWidth = Me.colName.Width
        ' Example: with a 300-pixel view and the scrollbar recorded as shown, the full width is
        ' 280, so a name column of 190 becomes 280.
        colName.Width = Math.Max(Math.Max(nListBoxWidth, Me.colName.Width), ctlFormulaBuildingBlocks.MINWIDTH_NAME)

        Me.colShortName.Width = Math.Max(Me.colShortName.Width, MINWIDTH_SHORTNAME)

        Me.mnLongNameWidth = Me.colLongName.Width
        ' Continuing the example, with a short name of 70, a long name of 100 becomes max(60,
        ' max(210, 100)) = 210.
        Me.colLongName.Width = Math.Max(ctlFormulaBuildingBlocks.MINWIDTH_LONGNAME, Math.Max(nListBoxWidth - Me.colShortName.Width, Me.colLongName.Width))
        Me.mbSuspendColumnResizeEvent = False

        Return False
    End Function

    Private Function GetFullListViewWidth() As Integer
        ' Subtracts EXTRA_WIDTH and SCROLLBAR_WIDTH when the scrollbar was recorded as visible,
        ' and a fixed 4 pixels otherwise.
        Return IIf(Me.mbIsVerticalScrollbarVisible, (Me.lvBlocks.Width - ctlFormulaBuildingBlocks.EXTRA_WIDTH - ctlFormulaBuildingBlocks.SCROLLBAR_WIDTH), (Me.lvBlocks.Width - 4))
    End Function

    Public Function AddBuildingBlocks(ByRef colFormulaBuildingBlocks As SortedList) As Boolean
        ' Adds the blocks to the shared manager, then reloads the list for the category currently
        ' in the combo.
        BuildingBlocksMgr.AddBuildingBlocks(colFormulaBuildingBlocks)

        LoadControl(cboCategories.Text)
    End Function

    Public Function ReloadBuildingBlocks() As Boolean
        ' Rebuilds the manager for every script type and returns the view to "All".
        BuildingBlocksMgr.Initialize(CallaRo.enumVBAScriptType.ALL)
        LoadControl("All")
    End Function

    Private Sub lvBlocks_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvBlocks.DoubleClick
        ' The event carries no text; the handler has to read InsertText to get the selected block.
        RaiseEvent InsertSelectedBlock(Me, New EventArgs())
    End Sub

    Private Sub lvBlocks_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles lvBlocks.ItemDrag
        ' Drags the selected block's text as a copy; with no selection the dragged string is
        ' empty.
        lvBlocks.DoDragDrop(InsertText(), DragDropEffects.Copy)
    End Sub

    Private Sub cboCategories_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCategories.SelectedIndexChanged
        ' Ignored during Initialize, which loads the blocks itself.
        If mbLoadingControl Then Return
        LoadBuildingBlocks(cboCategories.Text)
        RaiseEvent CategoryChanged(cboCategories.Text)
    End Sub

    Private Sub lvBlocks_ColumnsResized(ByVal sender As Object, ByVal e As CallaRo.ColumnSizeEventArgs) Handles lvBlocks.ColumnResized
        If Me.mbSuspendColumnResizeEvent = False Then
            ' A user drag on a column edge runs the fill logic again; single-column mode is
            ' inferred from whether the Name column is present.
            SetColumnSizes(Me.lvBlocks.Columns().Contains(Me.colName))
            'Set cancel to True, so that any concurrent events are stopped.
            e.Cancel = True
        End If
    End Sub

    Private Sub lvBlocks_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvBlocks.Resize
        lvBlocks.SuspendLayout()

        ' Restores the unstretched widths before SetColumnSizes so that a shrinking view does not
        ' keep widths stretched for a larger one, since SetColumnSizes only ever widens from the
        ' current width.
        Me.colLongName.Width = mnLongNameWidth
        Me.colName.Width = mnNameWidth
        Me.SetColumnSizes(Me.lvBlocks.Columns().Contains(Me.colName))
        lvBlocks.ResumeLayout()
    End Sub

    Protected Overrides Sub TranslateForm()
        colShortName.Text = TL("Short Name")
        colLongName.Text = TL("Long Name")
        colName.Text = TL("Name")
    End Sub
End Class
