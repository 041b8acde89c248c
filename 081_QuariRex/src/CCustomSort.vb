' Keeps the heading arrows and the per-column sort state of a C1 True DBGrid in step with a sort
' expression of the form "[column] ASC" or "[column] DESC". Each column's current direction lives
' in its DataColumn.Tag. GetSort reads that Tag to build the next expression for a clicked column.
' SetSort and SetSortEx parse an expression back, write the direction into the matching column's
' Tag with an up or down arrow image, and reset every other column to None with no image. The two
' arrow bitmaps are loaded once per instance and shared by every heading it decorates, and Dispose
' releases them.
Option Compare Text

Imports C1.Win.C1TrueDBGrid
Imports System.Drawing
Imports System.Reflection

Public Class CCustomSort
    Implements IDisposable

    Private Const SORT_UP_NAME = ".SortUp.bmp"
    Private Const SORT_DOWN_NAME = ".SortDn.bmp"

    ''' <summary>
    ''' Both bitmaps are loaded in the constructor and handed by reference to column headings;
    ''' Dispose frees them and sets the fields to Nothing.
    ''' </summary>
    Private moSortUp As Bitmap
    Private moSortDown As Bitmap

    Public Sub New()
        Dim oAssembly As Assembly = Assembly.GetExecutingAssembly

        ' Resource names are the executing assembly's simple name followed by the suffix; a
        ' missing resource makes GetManifestResourceStream return Nothing, and building the Bitmap
        ' from it throws, so construction fails.
        moSortUp = New Bitmap(oAssembly.GetManifestResourceStream(oAssembly.GetName.Name + SORT_UP_NAME))
        moSortDown = New Bitmap(oAssembly.GetManifestResourceStream(oAssembly.GetName.Name + SORT_DOWN_NAME))
        ' Red pixels become transparent so the heading background shows around the arrow.
        moSortUp.MakeTransparent(Color.Red)
        moSortDown.MakeTransparent(Color.Red)
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' The Nothing checks make a repeated Dispose call harmless.
        If moSortUp IsNot Nothing Then moSortUp.Dispose()
        If moSortDown IsNot Nothing Then moSortDown.Dispose()
        moSortUp = Nothing
        moSortDown = Nothing
        System.GC.SuppressFinalize(Me)
    End Sub

    Public Function GetSort(ByVal oDisplayColumn As C1DisplayColumn) As String
        Dim sSort As String
        Dim nNewSort As SortDirEnum = Nothing

        ' Toggles the direction stored in Tag: None or Descending leads to Ascending, and any
        ' other value, Ascending included, leads to Descending. The Tag is only read here; it
        ' changes when the returned string goes through SetSort or SetSortEx. Example: DataField
        ' Price with Tag Ascending gives "[Price] DESC".
        Select Case CInt(oDisplayColumn.DataColumn.Tag)
            Case SortDirEnum.None
                nNewSort = SortDirEnum.Ascending
            Case SortDirEnum.Descending
                nNewSort = SortDirEnum.Ascending
            Case Else
                nNewSort = SortDirEnum.Descending
        End Select


        sSort = "[" + oDisplayColumn.DataColumn.DataField + "] "

        If nNewSort = SortDirEnum.Ascending Then
            sSort = sSort + "ASC"
        Else
            sSort = sSort + "DESC"
        End If

        Return sSort
    End Function

    Public Sub SetSort(ByVal colDisplayColumns As C1DisplayColumnCollection, ByVal sSort As String)
        Dim oDisplayColumn As C1DisplayColumn
        Dim nSortDir As SortDirEnum
        Dim sColName As String

        If sSort Is Nothing Then Exit Sub
        If sSort.Length = 0 Then Exit Sub

        ' Any occurrence of DESC in the upper-cased text selects Descending; everything else,
        ' including a bare column name, counts as Ascending.
        If InStr(sSort.ToUpper(), "DESC") > 0 Then
            nSortDir = SortDirEnum.Descending
            sColName = Replace(sSort, " Desc", "")
        Else
            nSortDir = SortDirEnum.Ascending
            sColName = Replace(sSort, " Asc", "")
        End If
        sColName = Replace(sColName, "[", "")
        sColName = Replace(sColName, "]", "")

        ' Columns are matched on the display column Name with StrComp, which is case-insensitive
        ' under Option Compare Text. Every matching column gets the arrow, and a name that matches
        ' none leaves all columns reset.
        For Each oDisplayColumn In colDisplayColumns
            If StrComp(oDisplayColumn.Name, sColName) = 0 Then
                oDisplayColumn.DataColumn.Tag = nSortDir
                If nSortDir = SortDirEnum.Ascending Then
                    oDisplayColumn.HeadingStyle.ForegroundImage = moSortUp
                Else
                    oDisplayColumn.HeadingStyle.ForegroundImage = moSortDown
                End If
                oDisplayColumn.HeadingStyle.ForeGroundPicturePosition = ForeGroundPicturePositionEnum.RightOfText
            Else
                oDisplayColumn.DataColumn.Tag = SortDirEnum.None
                oDisplayColumn.HeadingStyle.ForegroundImage = Nothing
            End If
        Next oDisplayColumn
    End Sub
    Public Sub SetSortEx(ByVal colDisplayColumns As C1DisplayColumnCollection, ByVal sSort As String)
        Dim oDisplayColumn As C1DisplayColumn
        Dim nSortDir As SortDirEnum
        Dim sColName As String

        If sSort Is Nothing Then Exit Sub
        If sSort.Length = 0 Then Exit Sub

        ' Unlike SetSort, descending is detected only when the trimmed expression ends in " DESC"
        ' in any case, and columns are matched on DataColumn.DataField rather than on the display
        ' Name, which is the name GetSort puts in its strings.
        If sSort.TrimEnd().ToUpper().EndsWith(" DESC") Then
            nSortDir = SortDirEnum.Descending
            sColName = Replace(sSort, " Desc", "")
        Else
            nSortDir = SortDirEnum.Ascending
            sColName = Replace(sSort, " Asc", "")
        End If
        sColName = Replace(sColName, "[", "")
        sColName = Replace(sColName, "]", "")

        For Each oDisplayColumn In colDisplayColumns
            If StrComp(oDisplayColumn.DataColumn.DataField, sColName) = 0 Then
                oDisplayColumn.DataColumn.Tag = nSortDir
                If nSortDir = SortDirEnum.Ascending Then
                    oDisplayColumn.HeadingStyle.ForegroundImage = moSortUp
                Else
                    oDisplayColumn.HeadingStyle.ForegroundImage = moSortDown
                End If
                oDisplayColumn.HeadingStyle.ForeGroundPicturePosition = ForeGroundPicturePositionEnum.RightOfText
            Else
                oDisplayColumn.DataColumn.Tag = SortDirEnum.None
                oDisplayColumn.HeadingStyle.ForegroundImage = Nothing
            End If
        Next oDisplayColumn
    End Sub
End Class
