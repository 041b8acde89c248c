' Maps condition strings to integer indexes kept in the DAO table ConditionInfo. SetCondition
' finds the index of a string with a table seek and, if the string is new, inserts it through a
' saved insert query and seeks again. GetCondition does the reverse lookup and caches each
' index-to-string result in memory. The insert and delete methods run saved query definitions
' named from the table name plus a suffix, using the string from the last SetCondition call. The
' database must hold the table, both seek indexes and both query definitions.
Imports dao

Public Class CConditionManager
    Const CONDITION_INFO_TABLE As String = "ConditionInfo"
    Const INDEX_SEEK_INFO As String = "_SEEK_CONDITIONS"
    Const INDEX_SEEK_INDEX As String = "_SEEK_INDEX"
    Const QUERYDEF_INSERT As String = "_INSERT_CONDITION"
    Const QUERYDEF_DELETE As String = "_DELETE_CONDITION"

    Dim moDBResults As Database
    Dim msCondition As String
    Dim mnConditionIndex As Integer
    ''' <summary>
    ''' Cache keyed by condition index; only GetCondition adds entries, and nothing here removes
    ''' them.
    ''' </summary>
    Dim mcolConditions As SortedList

    Sub New(ByVal oDBResults As Database)

        moDBResults = oDBResults
        mcolConditions = New SortedList

    End Sub

    ''' <summary>
    ''' Nothing or an empty string sets index -1 without touching the database; any other string may
    ''' insert a new row as a side effect.
    ''' </summary>
    Public Sub SetCondition(ByVal sCondition As String)
        If sCondition IsNot Nothing AndAlso sCondition.Length > 0 Then
            msCondition = sCondition
            mnConditionIndex = GetConditionIndex()
        Else
            msCondition = ""
            mnConditionIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Checks the cache first; with no database a miss returns "" and caches nothing.
    ''' </summary>
    Function GetCondition(ByVal nConditionIndex As Integer) As String
        If mcolConditions.Contains(nConditionIndex) Then
            GetCondition = CStr(mcolConditions(nConditionIndex))
        Else
            If moDBResults Is Nothing Then
                GetCondition = ""
                Exit Function
            Else
                Dim rec As Recordset
                rec = moDBResults.OpenRecordset(CONDITION_INFO_TABLE, RecordsetTypeEnum.dbOpenTable)
                Try
                    rec.Index = CONDITION_INFO_TABLE & INDEX_SEEK_INDEX
                    rec.Seek("=", nConditionIndex)
                    If rec.NoMatch = False Then
                        GetCondition = CStr(rec.Fields("Condition").Value)
                    Else
                        GetCondition = ""
                    End If
                Finally
                    rec.Close()
                End Try
                ' Stores the result even when it is "", so an unknown index is not looked up in
                ' the table again.
                mcolConditions.Add(nConditionIndex, GetCondition)
            End If
        End If
    End Function

    Public Function InsertConditionInfo() As Boolean

        Dim oQueryDef As QueryDef
        ' Resolves to the query named "ConditionInfo_INSERT_CONDITION"; its parameter is the
        ' current condition string.
        oQueryDef = moDBResults.QueryDefs(CONDITION_INFO_TABLE & QUERYDEF_INSERT)
        oQueryDef.Parameters("parCondition").Value = msCondition
        oQueryDef.Execute()
        InsertConditionInfo = True

    End Function

    Public Function DeleteConditionInfo() As Boolean
        If moDBResults Is Nothing Then Exit Function

        Dim oQueryDef As QueryDef
        oQueryDef = moDBResults.QueryDefs(CONDITION_INFO_TABLE & QUERYDEF_DELETE)
        oQueryDef.Parameters("parCondition").Value = msCondition
        oQueryDef.Execute()
        DeleteConditionInfo = True

    End Function

    ReadOnly Property ConditionIndex() As Integer
        Get
            ConditionIndex = mnConditionIndex
        End Get
    End Property

    ReadOnly Property TableName() As String
        Get
            TableName = CONDITION_INFO_TABLE
        End Get
    End Property

    ''' <summary>
    ''' Returns 0, the default for Integer, when there is no database, so SetCondition("abc") then
    ''' reports index 0 rather than -1.
    ''' </summary>
    Private Function GetConditionIndex() As Integer

        Dim rec As Recordset
        If moDBResults Is Nothing Then Exit Function

        rec = moDBResults.OpenRecordset(CONDITION_INFO_TABLE, RecordsetTypeEnum.dbOpenTable)
        Try
            rec.Index = CONDITION_INFO_TABLE & INDEX_SEEK_INFO
            rec.Seek("=", msCondition)
            If rec.NoMatch = False Then
                GetConditionIndex = CInt(rec.Fields("ConditionIndex").Value)
            Else
                ' Inserts the missing string and seeks it again on the same table recordset; if
                ' that seek still fails, the result stays 0.
                InsertConditionInfo()
                rec.Seek("=", msCondition)
                If rec.NoMatch = False Then
                    GetConditionIndex = CInt(rec.Fields("ConditionIndex").Value)
                End If
            End If
        Finally
            rec.Close()
        End Try

    End Function

End Class
