''' <summary>
''' Splits one SQL statement into a source part, a WHERE part and an ORDER BY part, and joins them
''' back. Initialize does the split whenever a statement arrives through the constructor or the SQL
''' setter, and GetFullSQL rebuilds it for the SQL getter. The Source, Criteria and Sort properties
''' read and write the stored pieces without parsing them, so text set through Criteria or Sort must
''' carry its own WHERE or ORDER BY keyword for SQL to rebuild a complete statement.
''' </summary>
<ComClass("072E98AC-90B4-48B7-9C06-172127E85AAE", "1EAB9679-2A46-433A-B65B-3FC6BB2E5EBA")>
Public Class CSQL
    ' Class to break SQL statements into 
    '   SQL
    '   Source
    '   Criteria
    '   Sort

    Private msSource As String = ""
    Private msCriteria As String = ""
    Private msSort As String = ""

    Public Sub New()
    End Sub
    Public Sub New(ByVal sSQL As String)
        Initialize(sSQL)
    End Sub

    ' *****************
    'Private Methods
    ' *****************
    Private Sub Initialize(ByVal sSQL As String)
        Dim nPos As Integer

        ' Get the sort if it exists
        nPos = InStr(sSQL, "order by ", CompareMethod.Text)
        ' ORDER BY is cut off first so that the later WHERE search only sees the text before it.
        ' InStr with text compare matches any letter case and takes the first occurrence anywhere
        ' in the string.
        If Not nPos = 0 Then
            ' Mid from nPos keeps the keyword in the stored part, and Left up to nPos - 1 leaves
            ' the rest. For example, "SELECT * FROM T WHERE a=1 ORDER BY b" gives Sort "ORDER BY
            ' b", Criteria "WHERE a=1" and Source "SELECT * FROM T".
            msSort = Trim(Mid(sSQL, nPos))
            sSQL = Trim(Microsoft.VisualBasic.Left(sSQL, nPos - 1))
        Else
            msSort = ""
        End If

        ' Get the Criteria if it exists
        nPos = InStr(sSQL, "where ", CompareMethod.Text)
        If Not nPos = 0 Then
            msCriteria = Trim(Mid(sSQL, nPos))
            sSQL = Trim(Microsoft.VisualBasic.Left(sSQL, nPos - 1))
        Else
            msCriteria = ""
        End If

        ' Store just the source
        msSource = Trim(sSQL)
    End Sub
    Private Function GetFullSQL() As String
        GetFullSQL = msSource
        ' Each non-empty part is appended after one space, so whatever spacing separated the parts
        ' in the original statement becomes a single space.
        If msCriteria.Length > 0 Then GetFullSQL &= " " & msCriteria
        If msSort.Length > 0 Then GetFullSQL &= " " & msSort
    End Function

    ' *****************
    'Public Methods
    ' *****************
    Public Property SQL() As String
        Get
            SQL = GetFullSQL()
        End Get
        Set(ByVal Value As String)
            Initialize(Value)
        End Set
    End Property

    Public Property Source() As String
        Get
            Source = msSource
        End Get
        Set(ByVal Value As String)
            ' Setting a part only trims it. Calling Trim on a Nothing value throws.
            msSource = Value.Trim
        End Set
    End Property

    Public Property Criteria() As String
        Get
            Criteria = msCriteria
        End Get
        Set(ByVal Value As String)
            msCriteria = Value.Trim
        End Set
    End Property

    Public Property Sort() As String
        Get
            Sort = msSort
        End Get
        Set(ByVal Value As String)
            msSort = Value.Trim
        End Set
    End Property
End Class
