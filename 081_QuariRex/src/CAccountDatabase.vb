' Stores the accounts of one brokerage as rows of a DAO table named Accounts; each row holds the
' brokerage, the account name and a binary blob that the account writes with ToBinary and reads
' back with FromBinary. The constructor records the brokerage and the database, then recreates two
' stored delete queries. Remove and RemoveAll run those queries with parameters, and Add calls
' Remove so that it replaces any existing row. Load rebuilds a caller's account collection from
' the rows, while Update rewrites only a row that already exists. Once Dispose has cleared the
' database reference, each public method that uses the database returns at once.
Imports dao

Public Class CAccountDatabase
    Implements IDisposable

    '****************************************************************************************************
    'Private member variables
    '****************************************************************************************************
    Private msBroker As String
    ''' <summary>
    ''' Dispose clears only this reference and does not close the database object.
    ''' </summary>
    Private moBrokerageDB As Database

    '****************************************************************************************************
    'Private constants
    '****************************************************************************************************
    Private Const ACCOUNTS_TABLE As String = "Accounts"
    ''' <summary>
    ''' Appended to the table name to form the stored query names Accounts_DELETE and
    ''' Accounts_DELETE_ALL. SetupQueryDefs creates these queries, and Remove and RemoveAll look
    ''' them up.
    ''' </summary>
    Private Const QUERYDEF_DELETE As String = "_DELETE"
    Private Const QUERYDEF_DELETE_ALL As String = "_DELETE_ALL"

    ''' <summary>
    ''' Read only through the shared GameModeAccountName and LabModeAccountName properties; no
    ''' method of this class compares account names against them.
    ''' </summary>
    Private Const GAME_MODE_ACCOUNT_NAME As String = "GAME_MODE"
    Private Const LAB_MODE_ACCOUNT_NAME As String = "Lab Mode"

    '****************************************************************************************************
    'Class initialization
    '****************************************************************************************************
    <CLSCompliant(False)> _
    Public Sub New(ByVal sBroker As String, ByVal oBrokerageDB As Database)
        ' Both fields must be set before SetupQueryDefs runs, because it works on moBrokerageDB.
        msBroker = sBroker
        moBrokerageDB = oBrokerageDB

        'Setup default querydefs
        SetupQueryDefs()
    End Sub

    '****************************************************************************************************
    'Class destruction
    '****************************************************************************************************
    Public Sub Dispose() Implements IDisposable.Dispose
        moBrokerageDB = Nothing
        GC.SuppressFinalize(Me)
    End Sub

    '****************************************************************************************************
    'Internal functions
    '****************************************************************************************************

    '****************************************************************************************************
    'Public Interface to this class
    '****************************************************************************************************
    Public Sub Load(ByVal colAccounts As CallaRo.IAccountCollection)
        Dim oAccount As CallaRo.IAccount
        Dim sAccountName As String

        'If no database then exit here
        If moBrokerageDB Is Nothing = True Then Exit Sub

        'If no account collection then exit here
        If colAccounts Is Nothing = True Then Exit Sub

        ' The collection is emptied before any row is read, so after a normal return it holds only
        ' this brokerage's accounts. An exception partway through leaves it holding the rows read
        ' so far.
        colAccounts.ClearAccounts()
        Dim sSQL As String = "Select [AccountName], [AccountData] From Accounts " & _
            "Where [Brokerage] = '" & PelviLix.modDBUtils.SQLFixup(msBroker) & "'"
        Dim oRSTemp As Recordset = moBrokerageDB.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenForwardOnly)

        While oRSTemp.EOF = False
            sAccountName = CStr(oRSTemp("AccountName").Value)

            ' CDBUtils.ReadBinaryData turns each blob into a reader, which fills a new CAccount.
            ' The collection key comes from the AccountName column, not from the deserialized
            ' account.
            Dim oBin As System.IO.BinaryReader = CDBUtils.ReadBinaryData(oRSTemp("AccountData"))
            oAccount = New CAccount
            oAccount.FromBinary(oBin)

            'Add the account into the collection
            colAccounts.AddAccount(sAccountName, oAccount)

            'Clean up binary streams
            oBin.Close()

            'Move to the next record
            oRSTemp.MoveNext()
        End While

        oRSTemp.Close()
    End Sub

    Public Sub Add(ByVal oAccount As CallaRo.IAccount)
        'If no database then exit here
        If moBrokerageDB Is Nothing = True Then Exit Sub

        'If no account then exit here
        If oAccount Is Nothing = True Then Exit Sub

        ' Deleting any row with the same name first makes Add act as insert-or-replace. The select
        ' that follows therefore normally returns no rows and serves to give an updatable dynaset
        ' for AddNew.
        Remove(oAccount.AccountName)

        'Open the recordset
        Dim sSQL As String = "Select * From Accounts Where [Brokerage] = '" & PelviLix.modDBUtils.SQLFixup(msBroker) & "' AND" & _
            "       [AccountName] = '" & PelviLix.modDBUtils.SQLFixup(oAccount.AccountName) & "'"
        Dim oRS As Recordset = moBrokerageDB.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)

        'Prepare to write the binary data for this account
        Dim oMemStream As New System.IO.MemoryStream
        Dim oBin As New System.IO.BinaryWriter(oMemStream)

        'Write the account into the binary stream
        oAccount.ToBinary(oBin)

        'Add the new record
        oRS.AddNew()
        oRS("Brokerage").Value = msBroker
        oRS("AccountName").Value = oAccount.AccountName
        CDBUtils.AppendBinaryData(oMemStream, oRS("AccountData"))
        oRS.Update()
        oRS.Close()
    End Sub

    Public Sub Update(ByVal oAccount As CallaRo.IAccount)
        'If no database then exit here
        If moBrokerageDB Is Nothing = True Then Exit Sub

        'If no account then exit here
        If oAccount Is Nothing = True Then Exit Sub

        'Open the recordset
        Dim sSQL As String = "Select * From Accounts Where [Brokerage] = '" & PelviLix.modDBUtils.SQLFixup(msBroker) & "' AND" & _
            "       [AccountName] = '" & PelviLix.modDBUtils.SQLFixup(oAccount.AccountName) & "'"
        Dim oRS As Recordset = moBrokerageDB.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset)

        ' A missing row is not created: when the select finds nothing, the account is not written
        ' at all. Only Add inserts rows.
        If oRS.EOF = False Then
            'Prepare to write the binary data for this account
            Dim oMemStream As New System.IO.MemoryStream
            Dim oBin As New System.IO.BinaryWriter(oMemStream)

            'Write the account into the binary stream
            oAccount.ToBinary(oBin)

            'Edit the existing record
            oRS.Edit()
            oRS("AccountName").Value = oAccount.AccountName
            CDBUtils.AppendBinaryData(oMemStream, oRS("AccountData"))
            oRS.Update()
        End If

        oRS.Close()
    End Sub

    Public Sub Remove(ByVal sAccountName As String)
        'If no database then exit here
        If moBrokerageDB Is Nothing = True Then Exit Sub

        Dim oQuery As dao.QueryDef
        ' Uses the parameterised delete query created in the constructor. The brokerage and name
        ' are bound as parameters rather than placed into SQL text, and a name with no row deletes
        ' nothing.
        oQuery = moBrokerageDB.QueryDefs(ACCOUNTS_TABLE & QUERYDEF_DELETE)
        oQuery.Parameters("parBrokerage").Value = msBroker
        oQuery.Parameters("parAccountName").Value = sAccountName
        oQuery.Execute()
    End Sub

    Public Sub RemoveAll()
        'If no database then exit here
        If moBrokerageDB Is Nothing = True Then Exit Sub

        Dim oQuery As dao.QueryDef
        ' Deletes every row of this brokerage and leaves the rows of other brokerages in place.
        oQuery = moBrokerageDB.QueryDefs(ACCOUNTS_TABLE & QUERYDEF_DELETE_ALL)
        oQuery.Parameters("parBrokerage").Value = msBroker
        oQuery.Execute()
    End Sub

    Private Sub SetupQueryDefs()
        Dim sSQLDelete As String
        Dim sSQLDeleteAll As String

        ' Existing copies of the two queries are deleted first, so that CreateQueryDef does not
        ' meet a stored query with the same name.
        ClearQueryDefs()

        sSQLDelete = "Parameters [parBrokerage] Text, [parAccountName] Text; Delete From [" & PelviLix.modDBUtils.SQLFixup(ACCOUNTS_TABLE) & "] " & _
            "Where [Brokerage] = [parBrokerage] AND " & _
            "[AccountName] = [parAccountName];"
        sSQLDeleteAll = "Parameters [parBrokerage] Text; Delete From [" & PelviLix.modDBUtils.SQLFixup(ACCOUNTS_TABLE) & "] " & _
            "Where [Brokerage] = [parBrokerage];"
        moBrokerageDB.CreateQueryDef(ACCOUNTS_TABLE & QUERYDEF_DELETE, sSQLDelete)
        moBrokerageDB.CreateQueryDef(ACCOUNTS_TABLE & QUERYDEF_DELETE_ALL, sSQLDeleteAll)
    End Sub

    Private Sub ClearQueryDefs()
        Dim iIndex As Integer

        iIndex = 0
        ' The index moves forward only when nothing is deleted, because a deletion shifts the
        ' later queries down one place. With queries A, Accounts_DELETE and B, the query at index
        ' 1 is deleted, B moves to index 1 and is checked next, and the loop then ends at index 2.
        ' Names are compared case-insensitively.
        While iIndex < moBrokerageDB.QueryDefs.Count
            If StrComp(moBrokerageDB.QueryDefs(iIndex).Name, ACCOUNTS_TABLE & QUERYDEF_DELETE, CompareMethod.Text) = 0 Or _
                StrComp(moBrokerageDB.QueryDefs(iIndex).Name, ACCOUNTS_TABLE & QUERYDEF_DELETE_ALL, CompareMethod.Text) = 0 Then
                moBrokerageDB.QueryDefs.Delete(moBrokerageDB.QueryDefs(iIndex).Name)
            Else
                iIndex += 1
            End If
        End While
    End Sub

    '****************************************************************************************************
    'Public Properties of this class
    '****************************************************************************************************
    Public Shared ReadOnly Property GameModeAccountName() As String
        Get
            Return GAME_MODE_ACCOUNT_NAME
        End Get
    End Property

    Public Shared ReadOnly Property LabModeAccountName() As String
        Get
            Return LAB_MODE_ACCOUNT_NAME
        End Get
    End Property
End Class
